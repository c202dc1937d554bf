' Defines an exception for a file that could not be deleted, built in two steps: construct it,
' then call a Load overload, which fills in the message, hints and details and returns this same
' instance so it can be thrown in one expression. The three shorter overloads supply a default
' caller type (this class) or this exception's own StackTrace, and all of them end in the
' four-argument overload.
Namespace Exceptions
Public NotInheritable Class FileDeletionException
    Inherits EException

    Public Sub New()
        MyBase.new()
        Me.Source = Me.ToString
    End Sub
    Public Overloads Function Load(ByVal FilePath As String) As FileDeletionException
        Return Load(FilePath, Me.GetType)
    End Function
    Public Overloads Function Load(ByVal FilePath As String, ByVal caller As Type) As FileDeletionException
        Return Load(FilePath, Me.StackTrace, caller)
    End Function
    Public Overloads Function Load(ByVal FilePath As String, ByVal __StackTrace As String) As FileDeletionException
        Return Load(FilePath, __StackTrace, Me.GetType)
    End Function

    Public Overloads Function Load(ByVal FilePath As String, ByVal __StackTrace As String, ByVal caller As Type) As FileDeletionException
        Try
            ' With a null path the message and hints stay as set by the constructor, but Source is
            ' still replaced.
            If FilePath IsNot Nothing Then

                MyBase.Load(String.Format("Sorry, this file [{0}] can not be deleted!", FilePath), {"Check to see that you have typed the correct file path.", "Increase the permission of this application to Administrator.", "Check to see that the file is not in use."}, New String() {__StackTrace})
            End If

            ' Any failure in this block, including a null caller, is caught and ignored, so Load
            ' always returns the instance.
            Me.Source = caller.FullName

        Catch ex As Exception


        End Try
        Return Me
    End Function

End Class
End Namespace
