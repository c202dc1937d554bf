''' <summary>
''' Runs a file, such as a setup .bat, and waits for it to end.
''' </summary>
Class ShellWait

#Region "CLASS FUNCTIONS"

    ''' <summary>
    ''' Returns the exit code of the process. A file that can't be started throws.
    ''' </summary>
    Public Shared Function WaitProcessToExit(ByVal FilePath As String, ByVal Style As AppWinStyle) As Integer
        Dim startInfo As New ProcessStartInfo(FilePath)

        Select Case Style
            Case AppWinStyle.Hide
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
            Case AppWinStyle.MinimizedFocus, AppWinStyle.MinimizedNoFocus
                startInfo.WindowStyle = ProcessWindowStyle.Minimized
            Case AppWinStyle.MaximizedFocus
                startInfo.WindowStyle = ProcessWindowStyle.Maximized
            Case Else
                startInfo.WindowStyle = ProcessWindowStyle.Normal
        End Select

        Using aProcess As Process = Process.Start(startInfo)
            aProcess.WaitForExit()
            Return aProcess.ExitCode
        End Using
    End Function

#End Region

End Class
