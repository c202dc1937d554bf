''' <summary>
''' The install jobs, each running NetSetUp.exe as a user does on a package and a netsetup.ini
''' made here. The runs share drive C:'s stand-in, so they take turns.
''' </summary>
<Collection("Installs")>
Public Class InstallTests

    <Fact>
    Public Sub FreshInstallCopiesRegistersMakesShortcutsAndStartsTheProgram()
        Using install As New InstallRun
            ' InstallRun's defaults turn silent mode on, so Run returns once NetSetUp exits by
            ' itself.
            install.Run()

            ' Registry values and shortcuts hold the Windows path. The file checks use
            ' InstalledFolder's Unix form of the same place.
            Dim location As String = String.Format("C:\Program Files\{0}\{1}", install.Company, InstallRun.PACKAGE)
            Dim exe As String = location & "\TestApp.exe"
            Assert.True(File.Exists(Path.Combine(install.InstalledFolder, "TestApp.exe")))
            ' The package folder no longer exists, so the files were moved rather than copied.
            Assert.False(Directory.Exists(install.PackageFolder))

            Assert.Equal("1.2.3.4", install.UninstallValue("DisplayVersion"))
            Assert.Equal(location, install.UninstallValue("InstallLocation"))
            Assert.Equal("support@example.com", install.UninstallValue("Contact"))
            Assert.Equal(location & "\Uninstaller\Uninstall.exe", install.UninstallValue("UninstallString"))
            Assert.Equal(location & "\Updater\Updater.exe", install.UninstallValue("ModifyPath"))
            ' InstallDate is compared with today's date, taken when the assertion runs, in
            ' yyyyMMdd form.
            Assert.Equal(Now.ToString("yyyyMMdd"), install.UninstallValue("InstallDate"))

            ' The Start-menu shortcut is under /Company/TestApp and the desktop one under this
            ' run's HOME. Both are text files that hold TargetPath.
            For Each shortcut As String In {Path.Combine("/" & install.Company, "TestApp", "TestApp.lnk"), Path.Combine(install.Home, "Desktop", "TestApp.lnk")}
                Assert.Contains("TargetPath=" & exe, File.ReadAllText(shortcut))
            Next

            Dim mark As String = Path.Combine(install.Home, "ran.txt")
            ' The installed program starts after the installer exits, so its mark file is polled
            ' for up to 20 seconds.
            Assert.True(InstallRun.WaitFor(Function() File.Exists(mark), 20), "the installed program did not start")
            ' TestApp.exe writes the path it was started from, which must end with the installed
            ' exe.
            Assert.EndsWith(exe, File.ReadAllText(mark))
        End Using
    End Sub

    <Fact>
    Public Sub ReinstallKeepsTheBackedUpFileAndFolderAndReplacesTheRest()
        Using first As New InstallRun
            first.Run()
            Dim installed As String = first.InstalledFolder
            File.WriteAllText(Path.Combine(installed, "app.config"), "user settings")
            Directory.CreateDirectory(Path.Combine(installed, "Data"))
            File.WriteAllText(Path.Combine(installed, "Data", "db.txt"), "user data")
            Directory.CreateDirectory(Path.Combine(installed, "conf"))
            File.WriteAllText(Path.Combine(installed, "conf", "user.config"), "user conf")
            File.WriteAllText(Path.Combine(installed, "old.txt"), "old")

            ' Passing the first run's Company makes the second run install into the same folder,
            ' now holding user-changed files.
            Using second As New InstallRun(first.Company)
                File.WriteAllText(Path.Combine(second.PackageFolder, "app.config"), "package settings")
                Directory.CreateDirectory(Path.Combine(second.PackageFolder, "Data"))
                File.WriteAllText(Path.Combine(second.PackageFolder, "Data", "db.txt"), "package data")
                Directory.CreateDirectory(Path.Combine(second.PackageFolder, "conf"))
                File.WriteAllText(Path.Combine(second.PackageFolder, "conf", "user.config"), "package conf")
                File.WriteAllText(Path.Combine(second.PackageFolder, "new.txt"), "new")
                second.SetSetting("BackUpAppConfigFile", "1")
                ' The list mixes a root file written with and without a leading backslash, a
                ' folder and a nested file, so each kind of entry is exercised.
                second.SetSetting("AppConfigFileRelativePath", "app.config,\Data,\conf\user.config")
                Try
                    second.Run()

                    Assert.Equal("user settings", File.ReadAllText(Path.Combine(installed, "app.config")))
                    Assert.Equal("user data", File.ReadAllText(Path.Combine(installed, "Data", "db.txt")))
                    Assert.Equal("user conf", File.ReadAllText(Path.Combine(installed, "conf", "user.config")))
                    ' old.txt came only from the first install and new.txt only from the second,
                    ' so the items that were not backed up were replaced.
                    Assert.False(File.Exists(Path.Combine(installed, "old.txt")))
                    Assert.True(File.Exists(Path.Combine(installed, "new.txt")))
                Finally
                    ' Removes any copies left in /Windows/Temp, which lies outside Root and is not
                    ' deleted by Dispose.
                    File.Delete("/Windows/Temp/app.config")
                    For Each folder As String In {"/Windows/Temp/Data", "/Windows/Temp/conf"}
                        If Directory.Exists(folder) Then Directory.Delete(folder, True)
                    Next
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SilentIndicatorTurnsSilentModeOnAndIsDeleted()
        Using install As New InstallRun
            install.SetSetting("isSilentMode", "0")
            ' The indicator file must win over isSilentMode=0 in the ini, or Run would wait at
            ' Finish until it timed out.
            install.SetSetting("SilentInstallIndicatorRelativePath", "\silent.txt")
            File.WriteAllText(Path.Combine(install.SetupFolder, "silent.txt"), "")

            install.Run()

            Assert.False(File.Exists(Path.Combine(install.SetupFolder, "silent.txt")))
            ' The installer writes silent mode back into netsetup.ini as well as deleting the
            ' indicator.
            Assert.Equal("1", NetSetUp.Registry.READ_APP_CONFIG("Installer", "isSilentMode", install.IniFile))
            Assert.True(File.Exists(Path.Combine(install.InstalledFolder, "TestApp.exe")))
        End Using
    End Sub

    <Fact>
    Public Sub MissingPackageFolderStopsTheInstall()
        Using install As New InstallRun
            install.SetSetting("SetUpPacKageRelative", "\Missing")

            install.Run()

            Assert.Contains("Copying Application Files Failed!", install.Log)
            ' GetFileSystemEntries throws on a missing folder, so this assertion also requires
            ' that the target folder was created and left empty.
            Assert.Empty(Directory.GetFileSystemEntries(install.InstalledFolder("Missing")))
            ' No uninstall entry is written when the copy fails.
            Assert.Null(install.UninstallValue("DisplayVersion"))
            ' The Start-menu folder under /Company is not created either.
            Assert.False(Directory.Exists("/" & install.Company))
        End Using
    End Sub
End Class
