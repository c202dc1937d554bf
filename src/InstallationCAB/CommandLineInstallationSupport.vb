' Describes one external installer command: the file to run, its arguments, whether the path is
' quoted, and the process name to wait on. The chain of constructors fills in defaults one step at
' a time. The read-only properties turn the stored fields into a command string and a wait
' decision; nothing here starts a process.
Namespace InstallationCAB
    Public Class CommandLineInstallationSupport


        ''' <summary>
        ''' Only the full constructor sets these fields, and no member changes them afterwards.
        ''' </summary>
        Private __ComponentFileFullPath As String, __Arguments As String, __WaitForProcessName As String, __QuoteFileName As Boolean, __ShouldWaitTillCompletion As Boolean

        Public Sub New(ByVal pComponentFileFullPath As String)
            Me.New(pComponentFileFullPath, String.Empty)
        End Sub

        Public Sub New(ByVal pComponentFileFullPath As String, ByVal pArguments As String)
            ' The default wait name is the file name without its extension; for example,
            ' "tools\setup.exe" gives "setup".
            Me.New(pComponentFileFullPath, pArguments, System.IO.Path.GetFileNameWithoutExtension(pComponentFileFullPath))
        End Sub

        Public Sub New(ByVal pComponentFileFullPath As String, ByVal pArguments As String, ByVal pWaitForProcessName As String)
            ' Quoting defaults to True.
            Me.New(pComponentFileFullPath, pArguments, pWaitForProcessName, True)
        End Sub

        Public Sub New(ByVal pComponentFileFullPath As String, ByVal pArguments As String, ByVal pWaitForProcessName As String, ByVal pQuoteFileName As Boolean)
            ' Waiting for completion defaults to True.
            Me.New(pComponentFileFullPath, pArguments, pWaitForProcessName, pQuoteFileName, True)
        End Sub

        Public Sub New(ByVal pComponentFileFullPath As String, ByVal pArguments As String, ByVal pWaitForProcessName As String, ByVal pQuoteFileName As Boolean, ByVal pShouldWaitTillCompletion As Boolean)
            Me.__ComponentFileFullPath = pComponentFileFullPath
            Me.__Arguments = pArguments
            Me.__WaitForProcessName = pWaitForProcessName
            Me.__QuoteFileName = pQuoteFileName
            Me.__ShouldWaitTillCompletion = pShouldWaitTillCompletion
        End Sub

        Public ReadOnly Property ComponentFileFullPath As String
            Get
                Return __ComponentFileFullPath
            End Get
        End Property

        Public ReadOnly Property Arguments As String
            Get
                Return Me.__Arguments
            End Get
        End Property

        Public ReadOnly Property WaitForProcessName As String
            Get
                Return Me.__WaitForProcessName
            End Get
        End Property

        Public ReadOnly Property ExecutableString As String
            Get
                If IsQuoted Then
                    ' Example: the path "my tools\setup.exe" with arguments "/q" gives "\"my
                    ' tools\setup.exe\" /q", and the quotes keep a path with spaces as one token.
                    ' With empty arguments, a trailing space remains.
                    Return String.Format("""{0}"" {1}", ComponentFileFullPath, Arguments)
                Else
                    Return String.Format("{0} {1}", ComponentFileFullPath, Arguments)
                End If
            End Get
        End Property

        Public ReadOnly Property IsQuoted As Boolean
            Get
                Return __QuoteFileName
            End Get
        End Property

        Public Readonly Property ShouldWaitTillCompletion As Boolean
            Get
                ' Waiting needs both the flag and a non-empty process name, so passing Nothing or
                ' "" as the name turns waiting off even when the flag is True.
                Return (__ShouldWaitTillCompletion AndAlso Not WaitForProcessName Is Nothing AndAlso WaitForProcessName <> String.Empty)
            End Get
        End Property
    End Class
End Namespace
