Imports NetSetUp.Exceptions
Imports NetSetUp.Objects

''' <summary>
''' The rules that the jobs rest on: how settings strings are read, how backup entries are told
''' apart, and how failures are written to the log.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub CertificateListDropsBlankEntriesAndSettingsLoseControlCharacters()
        ' Pieces that are empty or only a space are dropped, yet a piece with text keeps its
        ' leading space: of the five pieces of this input, two remain, one still starting with a
        ' space.
        Assert.Equal({"\a.cer", " \b.cer"}, EStrings.splitWithoutNullElement("\a.cer,, \b.cer, ,", ","))
        ' An empty input yields no elements rather than one empty string.
        Assert.Empty(EStrings.splitWithoutNullElement("", ","))
        ' Tab, CR, LF and Chr(0) are stripped while the ordinary trailing space survives.
        Assert.Equal("C:\App ", EStrings.CLEAN_UP_STRING("C:\App " & vbTab & vbCrLf & Chr(0)))
    End Sub

    <Fact>
    Public Sub SettingFlagsReadOnlyTheirLeadingNumber()
        Assert.True(EBoolean.valueOf("1"))
        ' Only the leading digits count, so "12abc" reads as 12 and is true, while "True" has no
        ' leading number and is false.
        Assert.True(EBoolean.valueOf("12abc"))
        Assert.False(EBoolean.valueOf("0"))
        Assert.False(EBoolean.valueOf("True"))
        Assert.False(EBoolean.valueOf(CObj(Nothing)))
        ' isSilentMode is written as EInt.valueOf of a Boolean.
        Assert.Equal(1, EInt.valueOf(CObj(True)))
        Assert.Equal(0, EInt.valueOf(CObj(False)))
        ' A blank or non-numeric string gives 0 instead of failing.
        Assert.Equal(0, EInt.valueOf(" "))
        Assert.Equal(0, EInt.valueOf("abc"))
    End Sub

    <Fact>
    Public Sub BackupEntriesWithAnExtensionAreFilesAndPackageNamesLoseTheirExtension()
        Assert.True(NetSetUp.EIO.isThis_a_file("C:\Program Files\Co\App\app.config"))
        Assert.False(NetSetUp.EIO.isThis_a_file("C:\Program Files\Co\App\Data"))
        ' Only the last path segment is kept and "\..\" is not resolved; a name with two dots
        ' loses just its final extension.
        Assert.Equal("App", NetSetUp.EIO.getFileNameWithoutExtension("\App"))
        Assert.Equal("NewApp", NetSetUp.EIO.getFileNameWithoutExtension("\..\NewApp"))
        Assert.Equal("setup.tar", NetSetUp.EIO.getFileNameWithoutExtension("setup.tar.gz"))
    End Sub

    <Fact>
    Public Sub ExceptionMessageListsCausesAndSolutions()
        Dim message As String = New EException().Load("Copy failed", {"Run as Administrator."}, "Access denied", "Disk full").Message

        Assert.StartsWith("Copy failed" & vbNewLine & vbNewLine & "SOURCE: NetSetUp.Exceptions.EException", message)
        ' Causes are numbered from 1, each written as the number, a tab and the text, in the order
        ' they are passed after the solutions array.
        Assert.Contains("CAUSES: " & vbNewLine & "1.) " & vbTab & "Access denied" & vbNewLine & "2.) " & vbTab & "Disk full", message)
        Assert.Contains("SOLUTIONS: " & vbNewLine & "1.) " & vbTab & "Run as Administrator.", message)
        Assert.DoesNotContain("CAUSES", New EException("Backup failed", Nothing).Message)
    End Sub

    <Fact>
    Public Sub MissingCertificateFileFetchesNothing()
        Assert.Null(NetSetUp.OperatingSystem.fetchCertificateOn(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".cer")))
    End Sub
End Class
