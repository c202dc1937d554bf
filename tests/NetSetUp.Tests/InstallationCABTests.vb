Imports NetSetUp.InstallationCAB

''' <summary>
''' InstallationCAB's classes through their public calls, in this process: its registry and
''' desktop are the test user's, so the test removes what it made.
''' </summary>
Public Class InstallationCABTests

    <Fact>
    Public Sub InstallRegistryManagerRegistersAndMakesShortcutsUnderItsTitle()
        ' A unique name keeps the registry entry, the temp folder and the Start-menu folder apart
        ' from other runs and other users of this account.
        Dim name As String = "NetSetUpTool" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim folder As String = Path.Combine(Path.GetTempPath(), name)
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' The Start-menu path is joined with a backslash to match the path the shortcuts are
        ' written to.
        Dim startMenu As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\" & name
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(desktop)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PackageApp.exe"), Path.Combine(folder, name & ".exe"))
        ' Windows always has this key; a new Mono registry has not.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion").Close()
        Try
            ' The constructor does all the work: it registers the uninstall entry and writes the
            ' shortcuts. The last argument, the title, names the display entry and the shortcuts,
            ' while the name keys the registry entry.
            Dim manager As New InstallRegistryManager(folder, name & ".exe", name, "support@example.com", "", "", "", "Uninstall.exe", "", "Tool Title")

            Using entry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & name)
                Assert.Equal("Tool Title", entry.GetValue("DisplayName"))
                ' UninstallString joins the install folder and the uninstaller's file name with a
                ' backslash.
                Assert.Equal(folder & "\Uninstall.exe", entry.GetValue("UninstallString"))
            End Using
            Assert.Contains("TargetPath=" & folder & "\" & name & ".exe", File.ReadAllText(startMenu & "\Tool Title.lnk"))
            Assert.Contains("TargetPath=" & folder & "\Uninstall.exe", File.ReadAllText(startMenu & "\Uninstall Tool Title.lnk"))
            Assert.Contains("TargetPath=" & folder & "\" & name & ".exe", File.ReadAllText(Path.Combine(desktop, "Tool Title.lnk")))
        Finally
            ' With False, DeleteSubKeyTree does not throw when the key is absent, so cleanup also
            ' works after a failed constructor.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & name, False)
            File.Delete(Path.Combine(desktop, "Tool Title.lnk"))
            Directory.Delete(folder, True)
            If Directory.Exists(startMenu) Then Directory.Delete(startMenu, True)
        End Try
    End Sub

    <Fact>
    Public Sub CommandLineQuotesTheFileAndWaitsOnlyWithAProcessName()
        ' By default the file path is quoted, the process to wait for is the file name without its
        ' extension, and completion is awaited.
        Dim quoted As New CommandLineInstallationSupport("/setup/SQLEXPR.exe", "/QS")
        Assert.Equal("""/setup/SQLEXPR.exe"" /QS", quoted.ExecutableString)
        Assert.Equal("SQLEXPR", quoted.WaitForProcessName)
        Assert.True(quoted.ShouldWaitTillCompletion)

        ' With an empty process name the path stays unquoted and no wait is set up.
        Dim plain As New CommandLineInstallationSupport("/setup/SQLEXPR.exe", "/QS", "", False, True)
        Assert.Equal("/setup/SQLEXPR.exe /QS", plain.ExecutableString)
        Assert.False(plain.ShouldWaitTillCompletion)
    End Sub
End Class
