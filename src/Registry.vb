''' <summary>
''' Thin wrappers over the INI routines in Modules.basUsingINIFiles. Reads can strip characters 0 to
''' 31 from the value through EStrings.CLEAN_UP_STRING. Writes return that module's result
''' unchanged.
''' </summary>
Class Registry

#Region "VARIABLES"

#End Region

#Region "CONSTRUCTOR / DESTRUCTOR"

#End Region

#Region "CLASS METHODS"

#End Region

#Region "CLASS FUNCTIONS"

    Public Shared Function READ_APP_CONFIG(ByVal sectionName As String,
                                           ByVal KeyName As String,
                                           ByVal iniFileName As String,
                                           Optional ByVal defaultValue As String = Nothing,
                                           Optional valueSize As Integer = 0,
                                           Optional ByVal DO_CLEAN_UP As Boolean = False) As String

        Dim KeyValue As String

        ' A valueSize of 0, the default, is passed on as 528.
        If valueSize = 0 Then
            valueSize = 528
        End If

        KeyValue = Modules.basUsingINIFiles.IREAD_APP_CONFIG(sectionName, KeyName, iniFileName, defaultValue, valueSize)

        ' Cleanup is off by default. When on, a value such as abc followed by a tab and a carriage
        ' return comes back as abc.
        If DO_CLEAN_UP Then
            KeyValue = Objects.EStrings.CLEAN_UP_STRING(KeyValue)
        End If

        READ_APP_CONFIG = KeyValue
    End Function

    Public Shared Function WRITE_APP_CONFIG(ByVal sectionName As String,
                                            ByVal KeyName As String,
                                            ByVal keyValue As String,
                                            ByVal iniFileName As String) As Boolean

        WRITE_APP_CONFIG = Modules.basUsingINIFiles.IWRITE_APP_CONFIG(sectionName, KeyName, keyValue, iniFileName)
    End Function

#End Region

End Class
