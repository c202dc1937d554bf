' Joins a list of strings into one string. The shorter overloads fill in defaults of a newline
' delimiter, no front padding and no numbering before calling the full version.
Namespace Utilities
    Public NotInheritable Class ArraySolver

        Public Shared Function convert_to_string(ByVal lst As List(Of String)) As String
            Return convert_to_string(lst, vbNewLine)
        End Function

        Public Shared Function convert_to_string(ByVal lst As List(Of String),
                                             ByVal Delimiter As String) As String

            Return convert_to_string(lst, Delimiter, String.Empty)
        End Function

        Public Shared Function convert_to_string(ByVal lst As List(Of String),
                                             ByVal Delimiter As String,
                                             ByVal PadFront As String) As String


            Return convert_to_string(lst, Delimiter, PadFront, False)
        End Function

        ''' <summary>
        ''' Each item gets PadFront, and with Numbered a 1-based n.) prefix before the padding. The
        ''' delimiter goes only between items. For example, a and b with delimiter comma-space, pad
        ''' - and True give 1.) -a, 2.) -b. A Nothing or empty list returns an empty string.
        ''' </summary>
        Public Shared Function convert_to_string(ByVal lst As List(Of String),
                                             ByVal Delimiter As String,
                                             ByVal PadFront As String,
                                             ByVal Numbered As Boolean) As String

            Dim returnString As String = String.Empty
            Dim ctr As Short

            ' A Nothing delimiter falls back to a newline, matching the shorter overload's
            ' default.
            If Delimiter Is Nothing Then
                Delimiter = vbNewLine
            End If

            If lst Is Nothing Then
                Return returnString
            End If

            For ctr = 0 To lst.Count - 1
                If Numbered Then
                    returnString += String.Format("{0}.) {1}{2}", ctr + 1, PadFront, lst(ctr))
                Else
                    returnString += PadFront & lst(ctr)
                End If

                If ctr < lst.Count - 1 Then
                    returnString += Delimiter
                End If
            Next

            Return returnString

        End Function


    End Class
End Namespace
