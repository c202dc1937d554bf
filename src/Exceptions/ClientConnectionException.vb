' Exception for failed client connections: the title is the problem, the inner exception's message
' and stack trace are the causes, and two fixed checks are the solutions.
Namespace Exceptions
Public Class ClientConnectionException
    Inherits EException
    Public Sub New(ex As Exception)
        Me.New(ex.Message, ex)
    End Sub

    Public Sub New(ByVal Title As String, ex As Exception)
        MyBase.Load(Title, New String() {"Check to see that the connection parameters are correct", "Check to see if this pc can ping the server ip."}, ex.Message, ex.StackTrace)
    End Sub

    Public Sub New(ByVal Title As String)
        Me.New(New Exception(Title))
    End Sub


End Class
End Namespace
