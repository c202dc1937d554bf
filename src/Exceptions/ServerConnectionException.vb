' Exception for failed server connections: the inner message and stack trace become the causes,
' two fixed hints are the solutions, and the one-string constructor reuses its title as the first
' cause.
Namespace Exceptions
Public Class ServerConnectionException
    Inherits EException
    Public Sub New(ex As Exception)
        Me.New(ex.Message, ex)
    End Sub
    Public Sub New(ByVal Title As String, ex As Exception)
        MyBase.Load(Title, New String() {"Check to see that the connection parameters are correct", "Check to see that the same database file name doesn't exist in the SQL Data Directory"}, ex.Message, ex.StackTrace)
    End Sub
    Public Sub New(ByVal Title As String)
        Me.New(New Exception(Title))

    End Sub
End Class
End Namespace
