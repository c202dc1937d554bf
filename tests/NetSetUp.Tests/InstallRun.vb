Imports System.Xml.Linq

''' <summary>
''' A setup folder made as a user makes it: NetSetUp.exe, a netsetup.ini and the package folder
''' TestApp, whose TestApp.exe writes ran.txt into HOME when it runs. Start runs it through
''' stubs/windows.sh with a HOME of its own; Dispose removes what the install left.
''' </summary>
Public Class InstallRun
    Implements IDisposable

    Public Const PACKAGE As String = "TestApp"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "netsetup-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Company As String
    Private Shared ReadOnly TestBin As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub New(Optional ByVal company As String = Nothing)
        Me.Company = If(company, "NetSetUpTests" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(Home, "Desktop"))
        Directory.CreateDirectory(PackageFolder)
        For Each file As String In Directory.GetFiles(TestBin, "NetSetUp.exe*").Concat(Directory.GetFiles(TestBin, "System.*.dll"))
            IO.File.Copy(file, Path.Combine(SetupFolder, Path.GetFileName(file)))
        Next
        IO.File.Copy(Path.Combine(TestBin, "PackageApp.exe"), Path.Combine(PackageFolder, PACKAGE & ".exe"))

        SetSetting("CompanyName", Me.Company)
        SetSetting("ApplicationName", PACKAGE)
        SetSetting("SetUpPacKageRelative", "\" & PACKAGE)
        SetSetting("ApplicationExecutorName", PACKAGE & ".exe")
        SetSetting("CompanyContact", "support@example.com")
        SetSetting("UninstallerRelativeFolder", "Uninstaller\Uninstall.exe")
        SetSetting("UpdaterRelativeFolder", "Updater\Updater.exe")
        SetSetting("isSilentMode", "1")
        SetSetting("ForceCertificatesInstallation", "0")
    End Sub

    Public ReadOnly Property SetupFolder As String
        Get
            Return Path.Combine(Root, "setup")
        End Get
    End Property

    Public ReadOnly Property PackageFolder As String
        Get
            Return Path.Combine(SetupFolder, PACKAGE)
        End Get
    End Property

    Public ReadOnly Property Home As String
        Get
            Return Path.Combine(Root, "home")
        End Get
    End Property

    Public ReadOnly Property IniFile As String
        Get
            Return Path.Combine(SetupFolder, "netsetup.ini")
        End Get
    End Property

    ''' <summary>
    ''' Where the package lands: C:\Program Files is /Program Files on the stand-in machine.
    ''' </summary>
    Public Function InstalledFolder(Optional ByVal packageName As String = PACKAGE) As String
        Return Path.Combine("/Program Files", Company, packageName)
    End Function

    Public ReadOnly Property Log As String
        Get
            Dim logFile As String = Path.Combine(SetupFolder, "NetSetUp.exe.log")
            Return If(IO.File.Exists(logFile), IO.File.ReadAllText(logFile), "")
        End Get
    End Property

    Public Sub SetSetting(ByVal key As String, ByVal value As String, Optional ByVal section As String = "Installer")
        NetSetUp.Registry.WRITE_APP_CONFIG(section, key, value, IniFile)
    End Sub

    ''' <summary>
    ''' Starts NetSetUp.exe as the README's start command does.
    ''' </summary>
    Public Function Start() As Process
        Dim startInfo As New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}""", FindUp("stubs/windows.sh"), Path.Combine(SetupFolder, "NetSetUp.exe")))
        startInfo.UseShellExecute = False
        startInfo.EnvironmentVariables("HOME") = Home
        startInfo.EnvironmentVariables.Remove("DISPLAY")
        Return Process.Start(startInfo)
    End Function

    ''' <summary>
    ''' Runs an install that ends by itself (silent mode, or a failure).
    ''' </summary>
    Public Sub Run()
        Using installer As Process = Start()
            Assert.True(installer.WaitForExit(120000), "NetSetUp did not end")
        End Using
    End Sub

    ''' <summary>
    ''' Waits until the condition holds or the time is up, and tells which.
    ''' </summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > until Then Return False
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Ends a NetSetUp that waits for its Finish button.
    ''' </summary>
    Public Sub Kill()
        Process.Start("pkill", String.Format("-f ""{0}""", SetupFolder)).WaitForExit()
    End Sub

    ''' <summary>
    ''' A value of the uninstall entry HKCU\...\CurrentVersion\Uninstall\&lt;name&gt;, as Mono keeps
    ''' it under HOME; Nothing when there is no entry.
    ''' </summary>
    Public Function UninstallValue(ByVal valueName As String, Optional ByVal entry As String = PACKAGE) As String
        Dim values As String = Path.Combine(Home, ".mono/registry/CurrentUser/software/microsoft/windows/currentversion/uninstall", entry.ToLower, "values.xml")
        If Not IO.File.Exists(values) Then Return Nothing
        Return XDocument.Load(values).Root.Elements("value").Where(Function(v) v.Attribute("name").Value = valueName).Select(Function(v) v.Value).FirstOrDefault
    End Function

    Public Shared Function FindUp(ByVal relativePath As String) As String
        Dim folder As String = TestBin
        While Not IO.File.Exists(Path.Combine(folder, relativePath))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        End While
        Return Path.Combine(folder, relativePath)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Kill()
        For Each folder As String In {Root, Path.Combine("/Program Files", Company), "/" & Company}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
    End Sub
End Class
