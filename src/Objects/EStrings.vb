Namespace Objects
''' <summary>
''' String helpers that return empty results for missing input instead of throwing.
''' </summary>
Class EStrings

#Region "CONSTRUCTOR / DESTRUCTOR"

#End Region

#Region "CLASS METHODS"

    ''' <summary>
    ''' DBNull arguments bind to this overload at compile time, and DBNull's text is an empty
    ''' string.
    ''' </summary>
    Public Shared Function valueOf(ByVal obj As DBNull) As String
        Return obj.ToString
    End Function

    Public Shared Function valueOf(ByVal obj As Object) As String
        If obj Is Nothing Then
            Return String.Empty
        Else
            Return obj.ToString
        End If
    End Function
#End Region

#Region "CLASS FUNCTIONS"

    ''' <summary>
    ''' Removes every character with code 0 to 31, such as tabs, CR, LF and NUL, so "a" &amp; vbTab
    ''' &amp; "b" &amp; vbCrLf becomes "ab". Spaces and higher characters are kept.
    ''' </summary>
    Public Shared Function CLEAN_UP_STRING(ByVal ORIGINAL_STRING As String) As String
        Dim ASCII_CTR As Byte

        For ASCII_CTR = 0 To 31
            ORIGINAL_STRING = Replace(ORIGINAL_STRING, Chr(ASCII_CTR), "")
        Next ASCII_CTR

        CLEAN_UP_STRING = Replace(ORIGINAL_STRING, Chr(0), "")
    End Function

    ''' <summary>
    ''' Splits the string, get rid of the blank items in the array
    ''' </summary>
    ''' <param name="expression">String</param>
    ''' <param name="delimiter">The delimeter to use defaults to , </param>
    ''' <returns>String()</returns>
    Public Shared Function splitWithoutNullElement(ByVal expression As String, Optional ByVal delimiter As String = ",") As String()
        Dim list As List(Of String)
        Dim arry As String() = Split(expression, delimiter)
        ' In VB, comparing a String to Nothing is also true for "", so both null and empty input
        ' give an empty array.
        If expression = Nothing Then
            Return New String() {}
        End If

        If arry Is Nothing Then
            Return New String() {}
        End If

        'check if there are no items
        If arry.Length = 0 Then
            Return New String() {}
        End If

        list = New List(Of String)(arry.Length)

        For Each item As String In arry

            'if the item is blank
            If item.Trim = Nothing Then
                Continue For
            End If

            list.Add(item)

        Next

        Return list.ToArray

    End Function

#End Region

End Class
End Namespace
