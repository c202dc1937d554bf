' Converts loosely typed values to Integer and returns 0 instead of throwing.
Imports System

Namespace Objects
Public NotInheritable Class EInt
    Public Shared Function valueOf(ByVal obj As String) As Integer
        Try
            If IsNothing(obj) Then
                Return 0
            End If
            If obj = "" Then
                Return 0
            End If
            If obj.Trim() = "" Then
                Return 0
            End If
            ' CInt parses using the current culture and rounds half to even, so "2.5" gives 2.
            ' Text that does not parse gives 0.
            Return CInt(obj)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As DBNull) As Integer
        Return 0
    End Function

    Public Shared Function valueOf(ByVal obj As Double) As Integer
        Try
            ' An overflow beyond the Integer range gives 0, and 3.5 rounds to 4.
            Return CInt(obj)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As Object) As Integer
        If obj Is Nothing Then
            Return 0
        ElseIf TypeOf obj Is String Then
            Return valueOf(DirectCast(obj, String))
        ElseIf TypeOf obj Is DBNull Then
            Return valueOf(DirectCast(obj, DBNull))
        ElseIf TypeOf obj Is Double Then
            Return valueOf(DirectCast(obj, Double))
        ElseIf TypeOf obj Is Long Then
            ' With no Long overload, this resolves to the Double overload, so Long values outside
            ' the Integer range give 0.
            Return valueOf(DirectCast(obj, Long))
        ElseIf TypeOf obj Is Integer Then
            Return DirectCast(obj, Integer)
        ElseIf TypeOf obj Is Short Then
            Return CInt(obj)
        ElseIf TypeOf obj Is Boolean Then
            ' Boolean goes through EShort, where False gives 0.
            Return EShort.valueOf(DirectCast(obj, Boolean))
        End If
        ' Types not listed above, such as Decimal or Single, give 0.
        Return 0
    End Function
End Class
End Namespace
