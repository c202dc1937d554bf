' Exception for failed SQL: the query text is the problem, and the inner message and stack trace
' are the causes.
Namespace Exceptions
Public Class SQLCodeException
    Inherits EException

    Public Sub New(ex As Exception)
        Me.New(ex.Message, ex)
    End Sub
    Public Sub New(ByVal SQLCode As String, ex As Exception)
        MyBase.Load(SQLCode, New String() {"Check SQL Query Syntax."}, ex.Message, ex.StackTrace)
    End Sub
End Class
End Namespace
