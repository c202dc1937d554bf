Imports System.Net
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' The certificate, SQL Server, service and update jobs, each running NetSetUp.exe as a user does.
''' </summary>
<Collection("Installs")>
Public Class ComponentTests

    ''' <summary>
    ''' Reads every file in the Mono trust store under this run's own HOME as a certificate and
    ''' returns the subjects sorted, so the comparison does not depend on the order of the directory
    ''' listing. A store that was never created gives an empty array, which is what a run that
    ''' trusted nothing must equal.
    ''' </summary>
    Private Shared Function TrustedSubjects(ByVal install As InstallRun) As String()
        Dim store As String = Path.Combine(install.Home, ".config/.mono/certs/Trust")
        If Not Directory.Exists(store) Then Return New String() {}
        Return Directory.GetFiles(store).Select(Function(file) New X509Certificate2(file).Subject).OrderBy(Function(subject) subject).ToArray
    End Function

    ''' <summary>
    ''' Outside silent mode the installer waits at Finish; the desktop shortcut is among its last
    ''' steps.
    ''' </summary>
    Private Shared Sub RunToFinish(ByVal install As InstallRun)
        ' With silent mode off, the installer stops at its Finish step instead of exiting, so this
        ' run has to be ended with Kill rather than by waiting for the process to exit.
        install.SetSetting("isSilentMode", "0")
        Using installer As Process = install.Start()
            ' The desktop TestApp.lnk shows that the install got near its end. WaitFor checks for
            ' it every 200 ms for up to its default 60 seconds, and a False result fails the test
            ' with this message.
            Assert.True(InstallRun.WaitFor(Function() File.Exists(Path.Combine(install.Home, "Desktop", "TestApp.lnk"))), "the install did not reach its end")
            ' The one-second pause lets the steps that follow the desktop shortcut finish before
            ' the process is ended.
            Threading.Thread.Sleep(1000)
            ' Kill ends processes whose command line contains this run's setup folder, so no other
            ' run's installer is touched. Dispose calls Kill again when the Using block ends.
            install.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub CertificatesGoIntoTheRootStoreOnlyWhenAllAreThere()
        ' The same install runs twice. First both listed certificate files exist and both subjects
        ' must be trusted. Then one listed file is absent, and nothing may be trusted, even though
        ' testOne.cer is there and valid.
        For Each missing As Boolean In {False, True}
            Using install As New InstallRun
                ' The test certificates come from the Data folder beside the test binary. The
                ' paths in CertificatesRelativePath are relative to the setup folder and use
                ' backslashes.
                Directory.CreateDirectory(Path.Combine(install.SetupFolder, "certs"))
                For Each name As String In {"testOne.cer", "testTwo.cer"}
                    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name), Path.Combine(install.SetupFolder, "certs", name))
                Next
                install.SetSetting("ForceCertificatesInstallation", "1")
                install.SetSetting("CertificatesRelativePath", If(missing, "\certs\testOne.cer,\certs\missing.cer", "\certs\testOne.cer,\certs\testTwo.cer"))

                RunToFinish(install)

                ' The package is installed in both cases, so a missing certificate file does not
                ' stop the copy of the application files.
                Assert.True(File.Exists(Path.Combine(install.InstalledFolder, "TestApp.exe")))
                ' The expected subjects are listed in sorted order to match the OrderBy in
                ' TrustedSubjects.
                Assert.Equal(If(missing, New String() {}, {"CN=NetSetUp Test One", "CN=NetSetUp Test Two"}), TrustedSubjects(install))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SqlServerSetupIsDownloadedAndItsBatchWritten()
        ' The payload carries a new GUID on each run, so the byte comparison further down can only
        ' pass with a file downloaded during this run.
        Dim setup As Byte() = Text.Encoding.ASCII.GetBytes("MZ stand-in for SQL Server's setup " & Guid.NewGuid.ToString)
        Dim port As Integer
        ' A listener bound to port 0 gets a free port from the system. It is stopped at once so
        ' that HttpListener can take that port for the test server.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim server As New HttpListener
        server.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        server.Start()
        ' Serves requests on a background task. The setup file's path returns the payload and any
        ' other path returns 404, which is how the Missing.exe run makes the download fail.
        Dim serving As Threading.Tasks.Task = Threading.Tasks.Task.Run(
            Sub()
                While server.IsListening
                    Try
                        Dim context As HttpListenerContext = server.GetContext()
                        If context.Request.Url.AbsolutePath = "/NetSetUpTestSetup.exe" Then
                            context.Response.OutputStream.Write(setup, 0, setup.Length)
                        Else
                            context.Response.StatusCode = 404
                        End If
                        context.Response.Close()
                    Catch ex As Exception
                        ' Stopping the listener makes a waiting GetContext throw, and this exit
                        ' ends the task. Checking IsListening alone would not wake a blocked
                        ' GetContext.
                        Exit While
                    End Try
                End While
            End Sub)
        ' The download lands in C:\Windows\Temp, which is /Windows/Temp here. That is outside the
        ' run's Root and not removed by Dispose, so the Finally block deletes it.
        Dim downloaded As String = "/Windows/Temp/NetSetUpTestSetup.exe"
        Try
            ' Two runs share the server: one asks for the served file, the other for a path the
            ' server answers with 404.
            For Each file As String In {"NetSetUpTestSetup.exe", "Missing.exe"}
                Using install As New InstallRun
                    install.SetSetting("installSQLServer", "1")
                    install.SetSetting("SQLServerName", "SQL Server Express", "SQLServer")
                    ' Both URL keys get the same address, so the test passes whichever of the
                    ' 32-bit or 64-bit URL the installer uses.
                    For Each key As String In {"downloadURL32", "downloadURL64"}
                        install.SetSetting(key, String.Format("http://127.0.0.1:{0}/{1}", port, file), "SQLServer")
                    Next

                    install.Run()

                    If file = "Missing.exe" Then
                        ' The failed download is seen only in the log file written beside
                        ' NetSetUp.exe.
                        Assert.Contains("Download Failed!!!", install.Log)
                    Else
                        Assert.Equal(setup, IO.File.ReadAllBytes(downloaded))
                        Dim batch As String = IO.File.ReadAllText("/Windows/System32/tmpBatFile.bat")
                        ' Only the start and end of the batch are fixed here, and the options
                        ' between them are not checked. The batch is read from /Windows/System32,
                        ' the mapped form of C:\Windows\System32.
                        Assert.StartsWith("C:\Windows\Temp\NetSetUpTestSetup.exe /QS /ACTION=install /FEATURES=SQL,RS ", batch)
                        Assert.EndsWith(" /INSTANCENAME=SQLEXPRESS /TCPENABLED=1 /X86=True", batch)
                    End If
                    ' In both runs the application files are not installed after the SQL Server
                    ' step.
                    Assert.False(IO.File.Exists(Path.Combine(install.InstalledFolder, "TestApp.exe")))
                End Using
            Next
        Finally
            ' Stopping the server also ends the serving task through the exception in GetContext.
            server.Stop()
            IO.File.Delete(downloaded)
            IO.File.Delete("/Windows/System32/tmpBatFile.bat")
        End Try
    End Sub

    <Fact>
    Public Sub ServiceInstallWritesTheInstallUtilBatch()
        Using install As New InstallRun
            install.SetSetting("ForceInstallService", "1")
            install.SetSetting("AppServiceExeName", "TestService.exe")
            install.SetSetting("AppServiceName", "TestService")

            install.Run()

            ' The expected batch runs InstallUtil from the uninstaller folder of the Windows-form
            ' install path, passes it the service exe, and redirects output into the setup folder.
            ' That folder appears in its Unix form because InstallRun gives it that way.
            Dim uninstaller As String = String.Format("C:\Program Files\{0}\TestApp\Uninstaller\", install.Company)
            Assert.Equal(String.Format("""{0}InstallUtil.exe"" ""{0}TestService.exe"" > ""{1}\svrInstall_result.dll""", uninstaller, install.SetupFolder),
                         File.ReadAllText(Path.Combine(install.SetupFolder, "InstallSvr.bat")))
            ' Installing the service does not prevent the normal install of the package.
            Assert.True(File.Exists(Path.Combine(install.InstalledFolder, "TestApp.exe")))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRunMovesThePackageAndConfiguresItsIniFiles()
        Using install As New InstallRun
            ' The package gets Updater and Uninstaller folders so the run has somewhere to write
            ' updater.ini and uninstaller.ini.
            For Each folder As String In {"Updater", "Uninstaller"}
                Directory.CreateDirectory(Path.Combine(install.PackageFolder, folder))
            Next
            ' The icon sits in Root, one level above the setup folder, so a path relative to the
            ' setup folder must climb out of it.
            Dim icon As String = Path.Combine(install.Root, "setup.ico")
            File.WriteAllText(icon, "icon")
            ' What the updater leaves with SaveSetting, as Mono keeps it under HOME.
            Const COMM_KEY As String = "75771f5f7463481597c6e667dedb787766c04f8daee745f49a017d3678a9d70d"
            ' Mono keeps SaveSetting values in this folder under HOME. The application and section
            ' names are both COMM_KEY.
            Dim settings As String = Path.Combine(install.Home, ".mono/registry/CurrentUser/software/vb and vba program settings", COMM_KEY, COMM_KEY)
            Directory.CreateDirectory(settings)
            ' RunningUpdate=1 makes the run an update. The CROSS_ values supply the new
            ' application name, a GUID and the icon's full path.
            File.WriteAllText(Path.Combine(settings, "values.xml"), String.Format(
                "<values><value name=""RunningUpdate"" type=""string"">1</value><value name=""CROSS_ApplicationName"" type=""string"">NewApp</value>" &
                "<value name=""CROSS_GUID"" type=""string"">5b0a2c6e-3f41-4d7a-9c1e-7d2f8a6b4e10</value><value name=""CROSS_SetupIconFullPath"" type=""string"">{0}</value></values>", icon))

            install.Run()

            ' The installer rewrites its own netsetup.ini for the new name. "\..\NewApp" climbs
            ' from the setup folder to Root and then into NewApp.
            Assert.Equal("\..\NewApp", NetSetUp.Registry.READ_APP_CONFIG("Installer", "SetUpPacKageRelative", install.IniFile))
            Assert.Equal("NewApp", NetSetUp.Registry.READ_APP_CONFIG("Installer", "ApplicationName", install.IniFile))
            Assert.Equal("\setup.ico", NetSetUp.Registry.READ_APP_CONFIG("Installer", "IconRelativeFilePath", install.IniFile))
            Dim installed As String = install.InstalledFolder("NewApp")
            Assert.True(File.Exists(Path.Combine(installed, "TestApp.exe")))
            Assert.True(File.Exists(Path.Combine(installed, "setup.ico")))
            ' The updater's ini lies one folder below the installed folder, so its icon path
            ' starts with "\..\" to reach the setup.ico copied next to TestApp.exe.
            Dim updaterIni As String = Path.Combine(installed, "Updater", "updater.ini")
            Assert.Equal("NewApp", NetSetUp.Registry.READ_APP_CONFIG("Updater", "ApplicationName", updaterIni))
            Assert.Equal("\..\setup.ico", NetSetUp.Registry.READ_APP_CONFIG("Updater", "IconRelativeFilePath", updaterIni))
            Dim uninstallerIni As String = Path.Combine(installed, "Uninstaller", "uninstaller.ini")
            Assert.Equal("\..\NewApp", NetSetUp.Registry.READ_APP_CONFIG("UnInstaller", "SetUpPacKageRelative", uninstallerIni))
            Assert.Equal("NewApp", NetSetUp.Registry.READ_APP_CONFIG("UnInstaller", "ApplicationName", uninstallerIni))
            ' Neither the package folder nor Root\NewApp is left after the run, so the package was
            ' moved into the installed folder rather than copied.
            Assert.False(Directory.Exists(install.PackageFolder))
            Assert.False(Directory.Exists(Path.Combine(install.Root, "NewApp")))
        End Using
    End Sub
End Class
