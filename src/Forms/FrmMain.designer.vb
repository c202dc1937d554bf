Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblCurrentAction = New System.Windows.Forms.Label()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.LinkLblURL = New System.Windows.Forms.LinkLabel()
        Me.lblCurrentActionDetail = New System.Windows.Forms.Label()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblStatusDownload = New System.Windows.Forms.Label()
        Me.DownloadProgressBar = New System.Windows.Forms.ProgressBar()
        Me.cmdFinish = New System.Windows.Forms.Button()
        Me.tmrBeginCheckComponentOrUseAThread = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblCurrentAction)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(814, 456)
        Me.SplitContainer1.SplitterDistance = 111
        Me.SplitContainer1.TabIndex = 0
        '
        'lblCurrentAction
        '
        Me.lblCurrentAction.BackColor = System.Drawing.Color.White
        Me.lblCurrentAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCurrentAction.Font = New System.Drawing.Font("Tahoma", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentAction.Location = New System.Drawing.Point(0, 0)
        Me.lblCurrentAction.Name = "lblCurrentAction"
        Me.lblCurrentAction.Padding = New System.Windows.Forms.Padding(5)
        Me.lblCurrentAction.Size = New System.Drawing.Size(814, 111)
        Me.lblCurrentAction.TabIndex = 3
        Me.lblCurrentAction.Text = "Please Wait"
        Me.lblCurrentAction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.LinkLblURL)
        Me.SplitContainer2.Panel1.Controls.Add(Me.lblCurrentActionDetail)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer2.Size = New System.Drawing.Size(814, 341)
        Me.SplitContainer2.SplitterDistance = 274
        Me.SplitContainer2.TabIndex = 0
        '
        'LinkLblURL
        '
        Me.LinkLblURL.AutoEllipsis = True
        Me.LinkLblURL.BackColor = System.Drawing.Color.White
        Me.LinkLblURL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLblURL.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLblURL.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLblURL.Location = New System.Drawing.Point(19, 177)
        Me.LinkLblURL.Name = "LinkLblURL"
        Me.LinkLblURL.Size = New System.Drawing.Size(783, 66)
        Me.LinkLblURL.TabIndex = 7
        Me.LinkLblURL.TabStop = True
        Me.LinkLblURL.Text = "LinkLabel1"
        Me.LinkLblURL.Visible = False
        '
        'lblCurrentActionDetail
        '
        Me.lblCurrentActionDetail.AutoEllipsis = True
        Me.lblCurrentActionDetail.BackColor = System.Drawing.Color.White
        Me.lblCurrentActionDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCurrentActionDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentActionDetail.Location = New System.Drawing.Point(0, 0)
        Me.lblCurrentActionDetail.Name = "lblCurrentActionDetail"
        Me.lblCurrentActionDetail.Padding = New System.Windows.Forms.Padding(5)
        Me.lblCurrentActionDetail.Size = New System.Drawing.Size(814, 274)
        Me.lblCurrentActionDetail.TabIndex = 6
        Me.lblCurrentActionDetail.Text = "Loading ..."
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.cmdCancel)
        Me.SplitContainer3.Panel1.Controls.Add(Me.lblStatusDownload)
        Me.SplitContainer3.Panel1.Controls.Add(Me.DownloadProgressBar)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.cmdFinish)
        Me.SplitContainer3.Size = New System.Drawing.Size(814, 63)
        Me.SplitContainer3.SplitterDistance = 653
        Me.SplitContainer3.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(546, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(101, 54)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Visible = False
        '
        'lblStatusDownload
        '
        Me.lblStatusDownload.AutoSize = True
        Me.lblStatusDownload.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusDownload.ForeColor = System.Drawing.Color.White
        Me.lblStatusDownload.Location = New System.Drawing.Point(12, 21)
        Me.lblStatusDownload.Name = "lblStatusDownload"
        Me.lblStatusDownload.Size = New System.Drawing.Size(97, 13)
        Me.lblStatusDownload.TabIndex = 13
        Me.lblStatusDownload.Text = "50Kb of 3.05Mb"
        Me.lblStatusDownload.Visible = False
        '
        'DownloadProgressBar
        '
        Me.DownloadProgressBar.Location = New System.Drawing.Point(6, 36)
        Me.DownloadProgressBar.Name = "DownloadProgressBar"
        Me.DownloadProgressBar.Size = New System.Drawing.Size(514, 18)
        Me.DownloadProgressBar.TabIndex = 12
        Me.DownloadProgressBar.Visible = False
        '
        'cmdFinish
        '
        Me.cmdFinish.Enabled = False
        Me.cmdFinish.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFinish.Location = New System.Drawing.Point(3, 3)
        Me.cmdFinish.Name = "cmdFinish"
        Me.cmdFinish.Size = New System.Drawing.Size(138, 54)
        Me.cmdFinish.TabIndex = 9
        Me.cmdFinish.Text = "Finished"
        Me.cmdFinish.UseVisualStyleBackColor = True
        '
        'tmrBeginCheckComponentOrUseAThread
        '
        Me.tmrBeginCheckComponentOrUseAThread.Interval = 1000
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gray
        Me.ClientSize = New System.Drawing.Size(814, 456)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(820, 480)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "  Installer"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblCurrentAction As System.Windows.Forms.Label
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblCurrentActionDetail As System.Windows.Forms.Label
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdFinish As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatusDownload As System.Windows.Forms.Label
    Friend WithEvents DownloadProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents tmrBeginCheckComponentOrUseAThread As System.Windows.Forms.Timer
    Friend WithEvents LinkLblURL As System.Windows.Forms.LinkLabel

End Class
End Namespace
