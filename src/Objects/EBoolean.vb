' Converts loosely typed values to Boolean without throwing. Nothing, DBNull and unknown types
' give False; strings count as True when Val reads a nonzero number.
Imports System

Namespace Objects
Public Class EBoolean

    Public Shared Function valueOf(ByVal obj As Object) As Boolean
        Try

            If obj Is Nothing Then
                Return False
            End If
            ' Only Boolean, DBNull and String are checked, so a boxed Integer 1 still returns
            ' False.
            If TypeOf obj Is Boolean Then
                Return DirectCast(obj, Boolean)
            ElseIf TypeOf obj Is DBNull Then
                Return False
            ElseIf TypeOf obj Is String Then
                Return valueOf(DirectCast(obj, String))
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    Public Shared Function valueOf(ByVal obj As String) As Boolean
        Try
            ' Val reads leading digits and CInt rounds half to even, so "12abc" gives True, "0.4"
            ' and "0.5" give False, and "0.6" gives True.
            Return (Math.Abs(CInt(Val(obj))) <> 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function valueOf(ByVal obj As Boolean) As Boolean
        Try
            Return obj
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
