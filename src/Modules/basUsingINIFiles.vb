Imports System.IO

Namespace Modules
''' <summary>
''' Reads and writes INI files in managed code. Section and key names match ignoring case, as they
''' do for Windows' own INI functions.
''' </summary>
Module basUsingINIFiles

#Region "CLASS FUNCTIONS"

    ''' <summary>
    ''' A missing file, section or key gives defaultValue, and "" where that is Nothing. Like a
    ''' buffer of valueSize characters, the value is cut to valueSize - 1 characters.
    ''' </summary>
    Public Function IREAD_APP_CONFIG(ByVal sectionName As String,
                                     ByVal KeyName As String,
                                     ByVal iniFileName As String,
                                     ByVal defaultValue As String,
                                     ByVal valueSize As Integer) As String
        Dim KeyValue As String = If(defaultValue, String.Empty)
        Dim lines As List(Of String) = readLines(iniFileName)
        Dim keyLine As Integer = findKeyLine(lines, sectionName, KeyName)

        If keyLine >= 0 Then
            KeyValue = lines(keyLine).Substring(lines(keyLine).IndexOf("="c) + 1).Trim
        End If

        If KeyValue.Length >= valueSize Then
            KeyValue = KeyValue.Substring(0, Math.Max(valueSize - 1, 0))
        End If

        Return KeyValue
    End Function

    ''' <summary>
    ''' Creates the file, the section or the key as needed, or replaces the value in place. Every
    ''' other line of the file is kept. Returns False when the file can't be written.
    ''' </summary>
    Public Function IWRITE_APP_CONFIG(ByVal sectionName As String,
                                      ByVal KeyName As String,
                                      ByVal keyValue As String,
                                      ByVal iniFileName As String) As Boolean
        Try
            Dim lines As List(Of String) = readLines(iniFileName)
            Dim keyLine As Integer = findKeyLine(lines, sectionName, KeyName)

            If keyLine >= 0 Then
                ' The key keeps the spelling it has in the file.
                lines(keyLine) = lines(keyLine).Substring(0, lines(keyLine).IndexOf("="c) + 1) & keyValue
            Else
                Dim sectionLine As Integer = lines.FindIndex(Function(line) isSection(line, sectionName))

                If sectionLine < 0 Then
                    lines.Add(String.Format("[{0}]", sectionName))
                    sectionLine = lines.Count - 1
                End If

                ' The new key follows the last line of its section that is not blank.
                Dim insertAt As Integer = sectionLine + 1
                For ctr As Integer = sectionLine + 1 To lines.Count - 1
                    If lines(ctr).Trim.StartsWith("[") Then Exit For
                    If lines(ctr).Trim.Length > 0 Then insertAt = ctr + 1
                Next

                lines.Insert(insertAt, String.Format("{0}={1}", KeyName, keyValue))
            End If

            File.WriteAllLines(iniFileName, lines)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The file's lines, none where there is no file.
    ''' </summary>
    Private Function readLines(ByVal iniFileName As String) As List(Of String)
        If File.Exists(iniFileName) Then
            Return New List(Of String)(File.ReadAllLines(iniFileName))
        End If
        Return New List(Of String)
    End Function

    Private Function isSection(ByVal line As String, ByVal sectionName As String) As Boolean
        Return String.Equals(line.Trim, String.Format("[{0}]", sectionName), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The index of the line "KeyName=value" inside [sectionName], or -1.
    ''' </summary>
    Private Function findKeyLine(ByVal lines As List(Of String), ByVal sectionName As String, ByVal KeyName As String) As Integer
        Dim inSection As Boolean = False

        For ctr As Integer = 0 To lines.Count - 1
            Dim line As String = lines(ctr).Trim

            If line.StartsWith("[") Then
                inSection = isSection(line, sectionName)
            ElseIf inSection AndAlso line.IndexOf("="c) > 0 AndAlso
                   String.Equals(line.Substring(0, line.IndexOf("="c)).Trim, KeyName, StringComparison.OrdinalIgnoreCase) Then
                Return ctr
            End If
        Next

        Return -1
    End Function

#End Region

End Module
End Namespace
