' Defines an exception for a folder that a file could not be written into. It is used by
' constructing it and then calling a Load overload, which returns this same instance. The shorter
' overloads default the caller to this class or the stack trace to this exception's own, and all
' of them end in the four-argument overload.
Namespace Exceptions
Public NotInheritable Class FolderAccessException
    Inherits EException

    Public Sub New()
        MyBase.new()
        Me.Source = Me.ToString
    End Sub
    Public Overloads Function Load(ByVal FilePath As String) As FolderAccessException
        Return Load(FilePath, Me.GetType)
    End Function
    Public Overloads Function Load(ByVal FilePath As String, ByVal caller As Type) As FolderAccessException
        Return Load(FilePath, Me.StackTrace, caller)
    End Function
    Public Overloads Function Load(ByVal FilePath As String, ByVal __StackTrace As String) As FolderAccessException
        Return Load(FilePath, __StackTrace, Me.GetType)
    End Function

    Public Overloads Function Load(ByVal FilePath As String, ByVal __StackTrace As String, ByVal caller As Type) As FolderAccessException
        Try
            If FilePath IsNot Nothing Then
                ' The path is split so the message can name the folder and the details can name
                ' the file; for example, C:\data\a.txt gives the name a.txt and the parent
                ' C:\data.
                Dim _fileName = FileIO.FileSystem.GetName(FilePath)
                Dim _parentFolder = FileIO.FileSystem.GetParentPath(FilePath)
                MyBase.Load(String.Format("Sorry, this folder [{0}] can not be accessed!", _parentFolder), {"Check to see that you have full permission to the folder.", "Increase the permission of this application to Administrator"}, New String() {String.Format("This file [{0}] could not be written to the folder", _fileName), __StackTrace})
            End If

            ' Source is set even when the path is null, and any exception raised here is caught
            ' and ignored.
            Me.Source = caller.FullName

        Catch ex As Exception


        End Try
        Return Me
    End Function
End Class
End Namespace
