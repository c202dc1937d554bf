' STAND-IN for Microsoft.VisualBasic's Interaction.Shell, in the call form that FrmMain uses. Mono's
' Shell fails with "File not found" on a path written with backslashes; this one starts the file
' with Process.Start. Being a module of the program's own namespace, it is found ahead of
' Microsoft.VisualBasic's.
Module Interaction

    ''' <summary>
    ''' Starts the file and returns its process id. The window style is left to the system.
    ''' </summary>
    Public Function Shell(ByVal PathName As String, ByVal Style As AppWinStyle) As Integer
        Return Process.Start(PathName).Id
    End Function

End Module
