' STAND-IN for Windows Script Host's COM library (IWshRuntimeLibrary), which is not there outside
' Windows. Only the members that NetSetUp calls. A shortcut is saved as a plain text file that
' holds its target and icon, not as a Windows .lnk.
Imports System.IO

Namespace Global.IWshRuntimeLibrary

    Public Class WshShell

        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Public Class WshShellClass
        Inherits WshShell
    End Class

    Public Class WshShortcut

        Private ReadOnly _PathLink As String

        Public Sub New(ByVal PathLink As String)
            _PathLink = PathLink
        End Sub

        Public Property TargetPath As String = String.Empty

        Public Property IconLocation As String = String.Empty

        ''' <summary>
        ''' Writes the shortcut at the path given to CreateShortcut. Its folder must exist.
        ''' </summary>
        Public Sub Save()
            File.WriteAllText(_PathLink, String.Format("TargetPath={0}{1}IconLocation={2}{1}", TargetPath, vbCrLf, IconLocation))
        End Sub
    End Class

End Namespace
