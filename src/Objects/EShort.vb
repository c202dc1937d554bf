' Converts loosely typed values to Short, which ranges from -32768 to 32767, and returns 0 on
' null, blank, unparsable or overflowing input.
Imports System

Namespace Objects
Public NotInheritable Class EShort
    Public Shared Function valueOf(ByVal obj As String) As Short
        Try
            If IsNothing(obj) Then
                Return CShort(0)
            End If
            If obj = "" Then
                Return CShort(0)
            End If
            If obj.Trim() = "" Then
                Return CShort(0)
            End If
            ' Rounds half to even, so "2.5" gives 2. A value such as "40000" overflows and gives
            ' 0.
            Return CShort(obj)
        Catch ex As Exception
            Return CShort(0)
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As DBNull) As Short
        Return CShort(0)
    End Function

    Public Shared Function valueOf(ByVal obj As Double) As Short
        Try
            Return CShort(obj)
        Catch ex As Exception
            Return CShort(0)
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As Boolean) As Short
        Try
            ' False gives 0. Math.Abs ensures that a negative Val result is returned as a positive
            ' value.
            Return CShort(Math.Abs(Val(obj)))
        Catch ex As Exception
            Return CShort(0)
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As Object) As Short
        If obj Is Nothing Then
            Return CShort(0)
        ElseIf TypeOf obj Is String Then
            Return valueOf(DirectCast(obj, String))
        ElseIf TypeOf obj Is DBNull Then
            Return valueOf(DirectCast(obj, DBNull))
        ElseIf TypeOf obj Is Double Then
            Return valueOf(DirectCast(obj, Double))
        ElseIf TypeOf obj Is Long Then
            ' Long and Integer have no overloads of their own and resolve to the Double overload,
            ' so 40000 overflows to 0.
            Return valueOf(DirectCast(obj, Long))
        ElseIf TypeOf obj Is Integer Then
            Return valueOf(DirectCast(obj, Integer))
        ElseIf TypeOf obj Is Short Then
            Return DirectCast(obj, Short)
        ElseIf TypeOf obj Is Boolean Then
            Return valueOf(DirectCast(obj, Boolean))
        End If
        ' Types not listed above, for example Decimal or Byte, return 0.
        Return 0
    End Function
End Class
End Namespace
