' Entry point of the setup program. Main loads the main ini from the executable's folder,
' optionally applies a one-shot add-on ini, then starts the application framework with the main
' installation form. The ini readers are exposed as shared read-only properties, so other code can
' read them after Main has set them.
Imports System.Windows.Forms
Imports NetSetUp.INIs

Public NotInheritable Class Program

#Disable Warning
  Public Shared TARGET__RESOLUTION As Drawing.Point
#Enable Warning

  Private Shared ___NetSetupIniReader As NetSetupIni
  Public Shared ReadOnly Property NetSetupIniReader As NetSetupIni
    Get
      Return Program.___NetSetupIniReader
    End Get
  End Property

  Private Shared ___NetSetupAddOnIniReader As NetSetupIni___AddOn
  Public Shared ReadOnly Property NetSetupAddOnIniReader As NetSetupIni___AddOn
    Get
      Return Program.___NetSetupAddOnIniReader
    End Get
  End Property

  Public Shared ReadOnly Property ApplicationPath As String
    Get
      ' The folder holding the running executable, without a trailing backslash, which is why Main
      ' adds one before the ini file name.
      Return FileIO.FileSystem.GetParentPath(Application.ExecutablePath)
    End Get
  End Property

#Disable Warning
  <STAThread()> _
  Public Shared Sub Main()
#Enable Warning
    Program.___NetSetupIniReader = New NetSetupIni(String.Format("{0}\NetSetupIni.ini", Program.ApplicationPath))
    ' The add-on file at the fixed temp path is read and then deleted, so its settings apply to
    ' this run only.
    If IO.File.Exists(NET_SET_UP__ADDON) = True Then
      Program.___NetSetupAddOnIniReader = New NetSetupIni___AddOn(NET_SET_UP__ADDON)
      EPRO.Library.v3._5.EIO.DeleteFileIfExists(NET_SET_UP__ADDON)
    End If

    ' Silent mode is overridden only when both files name the same application GUID, compared
    ' ignoring case.
    If (NetSetupAddOnIniReader IsNot Nothing) AndAlso ((NetSetupIniReader.ApplicationGUID.equalsIgnoreCase(NetSetupAddOnIniReader.ApplicationGUID))) Then
      NetSetupIniReader.isNetSetupInSilentMode = NetSetupAddOnIniReader.RunNetSetupInSilentMode
    End If

#Disable Warning
    If NetSetupIniReader.isNetSetupInSilentMode.toBoolean = True Then
      Dim lFramework As EPRO.Library.v3._5.AppConfigurations.Framework = New EPRO.Library.v3._5.AppConfigurations.Framework(New Forms.frmInstallationMain, EPRO.Library.v3._5.AppConfigurations.Framework.ShutdownModes.ApplicationExitCall, True, True, False)
    Else
      Dim lFramework As EPRO.Library.v3._5.AppConfigurations.Framework = New EPRO.Library.v3._5.AppConfigurations.Framework(New Forms.frmInstallationMain, EPRO.Library.v3._5.AppConfigurations.Framework.ShutdownModes.ApplicationExitCall, True, True, False)
    End If
#Enable Warning
  End Sub

  Private Const NET_SET_UP__ADDON As String = "C:\Windows\Temp\netsetup__addup.ini"

  Private Shared __Logger As CODERiT.Logger.v._3._5.Log1
  Public Shared ReadOnly Property Logger As CODERiT.Logger.v._3._5.Log1
    Get
      Return Program.__Logger
    End Get
  End Property

End Class
