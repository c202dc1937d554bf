Imports NetSetUp.Objects

''' <summary>
''' The INI rules that every setting of FrmMain rests on, through Registry.READ_APP_CONFIG and
''' WRITE_APP_CONFIG, and the download label's byte values.
''' </summary>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temporary path, which
    ''' Dispose removes afterwards.
    ''' </summary>
    Private ReadOnly iniFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".ini")

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(iniFile)
    End Sub

    <Fact>
    Public Sub ReadMatchesNamesIgnoringCaseAndFallsBackToTheDefault()
        ' The spaces around the key and after the value check that reading trims both, while the
        ' section and key below are matched ignoring case.
        File.WriteAllText(iniFile, "[Installer]" & vbCrLf & "CompanyName = Acme " & vbCrLf & "[SQLServer]" & vbCrLf & "SQLServerName=SQLEXPRESS" & vbCrLf)

        Assert.Equal("Acme", NetSetUp.Registry.READ_APP_CONFIG("installer", "COMPANYNAME", iniFile))
        Assert.Equal("SQLEXPRESS", NetSetUp.Registry.READ_APP_CONFIG("SQLServer", "SQLServerName", iniFile))
        ' A key of another section, a missing section and a missing file give the default.
        Assert.Equal("0", NetSetUp.Registry.READ_APP_CONFIG("Installer", "SQLServerName", iniFile, 0))
        ' A numeric default comes back as its string, here "1".
        Assert.Equal("1", NetSetUp.Registry.READ_APP_CONFIG("Updater", "CompanyName", iniFile, 1))
        Assert.Equal("", NetSetUp.Registry.READ_APP_CONFIG("Installer", "CompanyName", iniFile & ".missing"))
    End Sub

    <Fact>
    Public Sub WriteCreatesTheFileAndSectionAndReplacesAValueInPlace()
        ' The file does not exist yet, so the first write creates it and returns True.
        Assert.True(NetSetUp.Registry.WRITE_APP_CONFIG("Installer", "isSilentMode", "1", iniFile))
        Assert.True(NetSetUp.Registry.WRITE_APP_CONFIG("Updater", "ApplicationName", "App", iniFile))
        Assert.True(NetSetUp.Registry.WRITE_APP_CONFIG("Installer", "CompanyName", "Acme", iniFile))
        ' Matching ignores case, so this replaces the first value where it stands and keeps the
        ' spelling first written.
        Assert.True(NetSetUp.Registry.WRITE_APP_CONFIG("INSTALLER", "IsSilentMode", "0", iniFile))

        ' New keys go at the end of their section and new sections at the end of the file, with no
        ' spaces around "=" and no blank line between sections.
        Assert.Equal({"[Installer]", "isSilentMode=0", "CompanyName=Acme", "[Updater]", "ApplicationName=App"}, File.ReadAllLines(iniFile))
    End Sub

    <Fact>
    Public Sub WriteKeepsTheRestOfAnExistingFile()
        File.WriteAllText(iniFile, "; settings" & vbCrLf & "[Installer]" & vbCrLf & "CompanyName=Acme" & vbCrLf & vbCrLf & "[SQLServer]" & vbCrLf & "SQLServerName=SQLEXPRESS" & vbCrLf)

        NetSetUp.Registry.WRITE_APP_CONFIG("Installer", "ApplicationName", "App", iniFile)

        ' The new key lands right after the section's last key, ahead of the blank line, and the
        ' leading comment line is kept.
        Assert.Equal({"; settings", "[Installer]", "CompanyName=Acme", "ApplicationName=App", "", "[SQLServer]", "SQLServerName=SQLEXPRESS"}, File.ReadAllLines(iniFile))
    End Sub

    <Fact>
    Public Sub ReadableByteValueUsesTheLargestUnitReached()
        ' The expected separator follows the current culture, so the test holds in any locale.
        Dim point As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        Assert.Equal("512b", EMaths.getReadableByteValue(512))
        Assert.Equal("50Kb", EMaths.getReadableByteValue(51200))
        ' 3198156 / 1048576 = 3.05, shown with two decimals, while 51200 / 1024 above is exactly
        ' 50 and shown with none.
        Assert.Equal("3" & point & "05Mb", EMaths.getReadableByteValue(3198156))
        ' The 2L makes the product a Long, since 2147483648 would overflow Integer.
        Assert.Equal("2Gb", EMaths.getReadableByteValue(2L * 1024 * 1024 * 1024))
    End Sub
End Class
