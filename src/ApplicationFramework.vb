''' <summary>
''' Starts the program's window: applies the start-up settings, then runs the main form's message
''' loop until the program ends.
''' </summary>
Public Class ApplicationFramework

#Region "ENUMS"
    Public Enum ShutdownModes As Integer
        CLOSE_WHEN_LAST_FORM_CLOSES
    End Enum
#End Region

#Region "CONSTRUCTOR / DESTRUCTOR"

    ''' <summary>
    ''' Returns only when the program ends. The main form is the program's only window, so in
    ''' CLOSE_WHEN_LAST_FORM_CLOSES the program ends when it closes.
    ''' </summary>
    Public Sub New(ByVal mainForm As Form,
                   ByVal shutdownMode As ShutdownModes,
                   ByVal enableVisualStyles As Boolean,
                   ByVal useCompatibleTextRendering As Boolean)
        If enableVisualStyles Then
            Application.EnableVisualStyles()
        End If
        Application.SetCompatibleTextRenderingDefault(useCompatibleTextRendering)

        Application.Run(mainForm)
    End Sub

#End Region

End Class
