Imports System.IO
Imports NetSetUp.Modules
Imports NetSetUp.Exceptions
Imports NetSetUp.Objects
Imports System.Security.Cryptography.X509Certificates
Namespace Forms
''' <summary>
''' Installer window that copies a setup package into Program Files and registers it. Work starts
''' from a one-shot timer after Load. The timer handles certificates, then BeginComponentsChecking
''' optionally ensures SQL Server is reachable (downloading and running its setup if needed), then
''' StartAppInstallation copies the files. Every ending path goes through cmdFinish.Enabled, and in
''' silent mode through cmdFinish_Click directly.
''' </summary>
Public Class FrmMain

#Region "REGISTRY"
    ''' <summary>
    ''' Used as both the application name and the section for GetSetting/SaveSetting, so every
    ''' CROSS_ value lives in one per-user section of the VB settings registry area.
    ''' </summary>
    Private Const COMM_KEY As String = "75771f5f7463481597c6e667dedb787766c04f8daee745f49a017d3678a9d70d"
    ''' <summary>
    ''' Stored as text "0" or "1"; a missing value reads as "0", which converts to False.
    ''' </summary>
    Private Property CROSS_RunningUpdate() As Boolean
        Get
            Return GetSetting(COMM_KEY, COMM_KEY, "RunningUpdate", "0")
        End Get
        Set(ByVal value As Boolean)
            ' VB treats True as -1, so -True is 1 and Math.Abs keeps it at 1; False gives 0. The
            ' saved text is therefore "1" or "0", matching the getter's default.
            SaveSetting(COMM_KEY, COMM_KEY, "RunningUpdate", Math.Abs(-value).ToString)
        End Set
    End Property
    Private Property CROSS_ApplicationName() As String
        Get
            Return GetSetting(COMM_KEY, COMM_KEY, "CROSS_ApplicationName", "")
        End Get
        Set(ByVal value As String)
            SaveSetting(COMM_KEY, COMM_KEY, "CROSS_ApplicationName", value)
        End Set
    End Property
    Private Property CROSS_SetupIconFullPath() As String
        Get
            Return GetSetting(COMM_KEY, COMM_KEY, "CROSS_SetupIconFullPath", "")
        End Get
        Set(ByVal value As String)
            SaveSetting(COMM_KEY, COMM_KEY, "CROSS_SetupIconFullPath", value)
        End Set
    End Property
    Private Property CROSS_GUID() As String
        Get
            Return GetSetting(COMM_KEY, COMM_KEY, "CROSS_GUID", "")
        End Get
        Set(ByVal value As String)
            SaveSetting(COMM_KEY, COMM_KEY, "CROSS_GUID", value)
        End Set
    End Property
    ''' <summary>
    ''' Relative to ApplicationPath this names a sibling folder of the setup package. For example,
    ''' with CROSS_ApplicationName "App" it gives "\..\App".
    ''' </summary>
    Private ReadOnly Property CROSS_SetUpPackageRelative() As String
        Get
            Return "\..\" & CROSS_ApplicationName
        End Get
    End Property
    ''' <summary>
    ''' WithEvents wires DownloadDataCompleted and DownloadProgressChanged to the handlers further
    ''' down; only SQL Server downloads go through it.
    ''' </summary>
    Private WithEvents _Downloader As New System.Net.WebClient
    Private CurrentComponent As String
    ''' <summary>
    ''' Read by the download-completed handler to decide which continuation runs after the file is
    ''' saved.
    ''' </summary>
    Private CurrentInstallingComponent As WaitingInstallationComponents
    Private _applicationToRunAfterInstall As String
    ''' <summary>
    ''' Assigning a new Installer to this field hooks its Status event to _Installer_Status.
    ''' </summary>
    Private WithEvents _Installer As Installer
#End Region

#Region "INSTALLATION NECESSARY OBJECTS"
    ''' <summary>
    ''' Set before each download or SQL check. It is shown by DownloadFailed and used to name the
    ''' saved file in the temp folder.
    ''' </summary>
    Dim LastDownloadedURL As String

    ''' <summary>
    ''' Computed on each access from the config values below, so a change to the company name or
    ''' package path in the config file moves the target folder.
    ''' </summary>
    Private ReadOnly Property ApplicationFolderLocationOnHardDisk() As String
        Get
            Return EIO.getProgramFileFolder() & "\" & AppSuggestedLocation
        End Get
    End Property

    Private ReadOnly Property AppSuggestedLocation As String
        Get
            Return String.Format("{0}\{1}", CompanyFolderName, EIO.getFileNameWithoutExtension(SetUpFolderInInstaller))
        End Get
    End Property
    Private ReadOnly Property CompanyWebsiteURL As String
        Get
            ' This and the following config properties call READ_APP_CONFIG on every access;
            ' nothing is cached in fields here.
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyWebsiteURL", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property CompanyContact As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyContact", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property CompanyURLAboutUS As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyURLAboutUS", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property CompanyUpdateSoftwareURL As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyUpdateSoftwareURL", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property CompanyHelpURL As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyHelpURL", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property CompanyPhoneNumber As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyPhoneNumber", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property AppReadMeURL As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "AppReadMeURL", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property SetUpFolderInInstaller() As String
        Get
            ' The config key is spelled "SetUpPacKageRelative". StartAppInstallation rewrites this
            ' same key during an update, so later reads return the new value.
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "SetUpPacKageRelative", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property ShortCutName() As String
        Get
            Return EIO.getFileNameWithoutExtension(SetUpFolderInInstaller)
        End Get
    End Property
    Private ReadOnly Property CompanyName() As String
        Get
            ' Returns the same config value as CompanyFolderName; the two names are
            ' interchangeable.
            Return CompanyFolderName
        End Get
    End Property
    Private ReadOnly Property CompanyFolderName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CompanyName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property UninstallerRelativeFolder() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "UninstallerRelativeFolder", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property IconRelativeFilePath() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "IconRelativeFilePath", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property UpdaterRelativeFolder() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "UpdaterRelativeFolder", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property

    Private ReadOnly Property AppServiceExeName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "AppServiceExeName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property

    Private ReadOnly Property AppServiceName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "AppServiceName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property ForceInstallService() As Boolean
        Get
            ' Unlike the string settings, this passes 0 in the fourth argument and converts the
            ' result through EBoolean.valueOf.
            Return EBoolean.valueOf(Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "ForceInstallService", APPLICATION_CONFIG_FILE_PATH, 0, 0, False))
        End Get
    End Property

    Private ReadOnly Property getBackUpAppConfigFile As Boolean
        Get
            Return EBoolean.valueOf(Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "BackUpAppConfigFile", APPLICATION_CONFIG_FILE_PATH, 0, 0, False))
        End Get
    End Property

    Private ReadOnly Property getSilentInstallIndicatorRelativePath() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "SilentInstallIndicatorRelativePath", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property getAppConfigFileRelativePath() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "AppConfigFileRelativePath", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property ApplicationExecutorName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "ApplicationExecutorName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property getApplicationName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "ApplicationName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private Property isSilentMode() As Boolean
        Get
            ' Any value whose Val is nonzero counts as silent. For example, "1" or "2" gives True,
            ' while "0" or non-numeric text gives False.
            Return Not Val(Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "isSilentMode", APPLICATION_CONFIG_FILE_PATH, 0, 0, False)) = 0
        End Get
        Set(ByVal value As Boolean)
            ' Persisted back into the config file, so a value set at Load survives for later reads
            ' and runs.
            Registry.WRITE_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "isSilentMode", EInt.valueOf(value), APPLICATION_CONFIG_FILE_PATH)
        End Set
    End Property
    Private ReadOnly Property installSQLServer() As Boolean
        Get
            Return Not Val(Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "installSQLServer", APPLICATION_CONFIG_FILE_PATH, 0, 0, False)) = 0
        End Get
    End Property
    Private ReadOnly Property ForceCertificatesInstallation() As Boolean
        Get
            ' Passes 1 where the sibling flags pass 0 in the same argument position.
            Return Not Val(Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "ForceCertificatesInstallation", APPLICATION_CONFIG_FILE_PATH, 1, 0, False)) = 0
        End Get
    End Property
    Private ReadOnly Property getCertificatesRelativePath() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "CertificatesRelativePath", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Public Property ApplicationToRunAfterInstall() As String
        Get
            Return _applicationToRunAfterInstall
        End Get
        Set(ByVal value As String)
            _applicationToRunAfterInstall = value
        End Set
    End Property
#End Region

#Region "INSTALLERS JOBS AND SQLSERVER"
    Private ReadOnly Property getSQLServerName() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_SQL_SERVER_SECTION, "SQLServerName", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property getSQLServer32bitURL() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_SQL_SERVER_SECTION, "downloadURL32", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    Private ReadOnly Property getSQLServer64bitURL() As String
        Get
            Return Registry.READ_APP_CONFIG(INI_FILE_SQL_SERVER_SECTION, "downloadURL64", APPLICATION_CONFIG_FILE_PATH, Nothing, 0, False)
        End Get
    End Property
    ''' <summary>
    ''' Must yield the same file name as getSQLServerURL. The downloaded file is saved under the
    ''' name from LastDownloadedURL and then looked up under this Uri's name.
    ''' </summary>
    Private ReadOnly Property getSQLServerURi() As Uri
        Get
            If OperatingSystem.isThis64BitOS = False Then
                Return New Uri(getSQLServer32bitURL)
            Else
                Return New Uri(getSQLServer64bitURL)
            End If
        End Get
    End Property
    Private ReadOnly Property getSQLServerURL() As String
        Get
            If OperatingSystem.isThis64BitOS = False Then
                Return getSQLServer32bitURL
            Else
                Return getSQLServer64bitURL
            End If
        End Get
    End Property
    ''' <summary>
    ''' The two command lines are identical except for the trailing /X86=True, which is added only
    ''' on a 32-bit OS.
    ''' </summary>
    Private ReadOnly Property getSQLInstallParameters() As String
        Get
            If OperatingSystem.isThis64BitOS() Then
                Return "/QS /ACTION=install /FEATURES=SQL,RS /SQLSVCACCOUNT=""NT AUTHORITY\Network Service"" /AGTSVCACCOUNT=""NT AUTHORITY\Network Service"" " & _
                       "/ASSVCACCOUNT=""NT AUTHORITY\Network Service"" /RSSVCACCOUNT=""NT AUTHORITY\Network Service"" " & _
                        "/SQLSYSADMINACCOUNTS=BUILTIN\ADMINISTRATORS /INSTANCENAME=SQLEXPRESS /TCPENABLED=1"
            Else
                Return "/QS /ACTION=install /FEATURES=SQL,RS /SQLSVCACCOUNT=""NT AUTHORITY\Network Service"" /AGTSVCACCOUNT=""NT AUTHORITY\Network Service"" " & _
                       "/ASSVCACCOUNT=""NT AUTHORITY\Network Service"" /RSSVCACCOUNT=""NT AUTHORITY\Network Service"" " & _
                        "/SQLSYSADMINACCOUNTS=BUILTIN\ADMINISTRATORS /INSTANCENAME=SQLEXPRESS /TCPENABLED=1 /X86=True"
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Overrides CurrentComponent so the caption reads "Installer: Completing Installation" while
    ''' the Installer reports progress.
    ''' </summary>
    Private Sub _Installer_Status(ByVal _Message As String) Handles _Installer.Status
        Me.CurrentComponent = "Installer"
        setCaption("Completing Installation")
        setCaptionDetails(_Message)
    End Sub

    Private Sub setCaption(ByVal sCaption As String)
        ' Prefixes the current component. For example, component "SQL Express" and caption
        ' "Checking ..." show as "SQL Express: Checking ...".
        lblCurrentAction.Text = String.Format("{0}: {1}", CurrentComponent, sCaption)
    End Sub
    Private Sub setCaptionDetails(ByVal sCaption As String)
        lblCurrentActionDetail.Text = sCaption
    End Sub
    ''' <summary>
    ''' Checked by cmdFinish_Click to decide whether to launch the installed program and start the
    ''' service.
    ''' </summary>
    Private isInstallationSuccessful As Boolean
    ''' <summary>
    ''' Set after the SQL setup process exits. In silent mode it stops a second automatic download
    ''' when SQL Server is still unreachable.
    ''' </summary>
    Private isSQLServerSetupRun As Boolean
    Private Sub InstallationFailed(Optional ByVal sCaption As String = Nothing, Optional ByVal sCaptionDetails As String = Nothing)
        ' VB string comparison treats Nothing and "" as equal, so an empty caption also leaves the
        ' label unchanged.
        If Not sCaption = Nothing Then
            setCaption(sCaption)
        End If

        If Not sCaptionDetails = Nothing Then
            setCaptionDetails(sCaptionDetails)
        End If

        MyLogFile.Log(String.Format("Installation Failed: {0} {1}", sCaption, sCaptionDetails))
        Me.isInstallationSuccessful = False
        cmdFinish.Enabled = True

        ' In silent mode nobody will press Finish, so it is triggered here. With the success flag
        ' False it only clears the update flag and closes.
        If Me.isSilentMode = True Then
            cmdFinish_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub DownloadFailed()
        With LinkLblURL
            .Text = LastDownloadedURL

            ' The link area covers the whole URL. Clicking it opens CompanyWebsiteURL, not this
            ' text.
            .LinkArea = New System.Windows.Forms.LinkArea(0, .Text.Length)
            .Visible = True
        End With

    End Sub
    Public Sub BeginComponentsChecking()

        ' Re-enters itself on the UI thread so the label updates and MsgBox below run there.
        If InvokeRequired Then 'Synchronise Call on The Main Thread
            Invoke(New MethodInvoker(AddressOf BeginComponentsChecking))
        Else

            ' When SQL Server is required and unreachable, this method exits early. Installation
            ' then resumes only when ContinueSQLServerInstallation calls back in after the setup
            ' finishes, which repeats the connection check.
            If installSQLServer() Then
                '---SQLSERVER------------------'
                Me.CurrentComponent = getSQLServerName()
                LastDownloadedURL = getSQLServerURL()
                setCaption("Checking ...")
                setCaptionDetails("Checking if you have " & CurrentComponent & " Installed?")
                ' Lets the label repaint before the possibly slow connection attempt.
                Application.DoEvents()

                Dim SQLServer As New Server
                If Not SQLServer.CanConnect Then

                    ' Silent mode gets one automatic setup attempt. In interactive mode
                    ' isSQLServerSetupRun is not consulted, so the user is asked again after a
                    ' setup that did not help.
                    If Me.isSilentMode AndAlso isSQLServerSetupRun Then
                        InstallationFailed(Nothing, "Could not connect to " & CurrentComponent & " after its setup")
                    ElseIf Me.isSilentMode Then
                        StartDownloadingSQLServer()

                    Else
                        If MsgBox("Would you like to Download and Install " & CurrentComponent, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Download?") = MsgBoxResult.Yes Then
                            StartDownloadingSQLServer()
                        Else
                            InstallationFailed(Nothing, "User Cancelled Installation")
                        End If
                    End If
                    Exit Sub

                Else
                    setCaption("Installed")
                    setCaptionDetails(getSQLServerName() & " has been Installed")
                    Application.DoEvents()

                End If
                '---------------'
            End If

            ' Reached when SQL Server is not required or a connection succeeded.
            StartAppInstallation()

        End If

    End Sub
    Private Sub ContinueSQLServerInstallation()

        ' Same location and name that the download handler writes to and that
        ' StartDownloadingSQLServer checks.
        Dim SQLServerExeFilePath As String = String.Format("{0}\{1}", WINDOWS_TEMP_FOLDER, EIO.getFileName(getSQLServerURi))

        If File.Exists(SQLServerExeFilePath) Then

            ' The batch file is written to the current directory and holds one line: the setup
            ' path followed by getSQLInstallParameters.
            Dim tmpBatFile As String = String.Format("{0}\tmpBatFile.bat", CurDir)
            File.WriteAllText(tmpBatFile, String.Format("{0} {1}", SQLServerExeFilePath, getSQLInstallParameters))
            Try
                setCaption("Installing ...")
                setCaptionDetails("Waiting for " & getSQLServerName)
                Application.DoEvents()
                ' Blocks until the batch process exits; the DoEvents calls around it keep the form
                ' responsive just before and after.
                ShellWait.WaitProcessToExit(tmpBatFile, AppWinStyle.NormalFocus)
                isSQLServerSetupRun = True
                Application.DoEvents()

                ' Loops back to the connection check, which either proceeds to
                ' StartAppInstallation or fails or asks again.
                BeginComponentsChecking()

            Catch ex As Exception

                InstallationFailed()
            End Try

        Else
            ' The installer file vanished between download and use, so there is nothing to run.
            InstallationFailed()
        End If


    End Sub

    ''' <summary>
    ''' Runs on the UI thread in a fixed order. It stops and removes the old service, relocates the
    ''' package on an update, backs up the listed files, wipes and recreates the target, copies the
    ''' package, deletes the setup folder, registers the program, restores the backups, then
    ''' installs the service.
    ''' </summary>
    Public Sub StartAppInstallation()
        MyLogFile.Log("Installation Started.")
        If Me.ForceInstallService Then
            If OperatingSystem.isServiceAvailable(Me.AppServiceName) Then
                OperatingSystem.stopService(Me.AppServiceName)
                ' Must run before the target folder is wiped, because UninstallService uses
                ' InstallUtil and the service exe from the existing install's Uninstaller folder.
                UninstallService()
            End If
        End If
        ' The update path runs only when the registry update flag is set and the GUID read from
        ' the package's executable matches the GUID saved in the registry.
        If Me.CROSS_RunningUpdate AndAlso EIO.get_GUID_From_File(String.Format("{0}{1}\{2}", ApplicationPath, SetUpFolderInInstaller, ApplicationExecutorName)) = CROSS_GUID Then
            MyLogFile.Log(String.Format("Tring to Move {0} to {1}", String.Format("{0}{1}", ApplicationPath, SetUpFolderInInstaller), String.Format("{0}{1}", ApplicationPath, CROSS_SetUpPackageRelative)))
            Try
                ' Moves the package to its sibling folder named CROSS_ApplicationName. A failed
                ' move is only logged, and the steps below still run.
                FileIO.FileSystem.MoveDirectory(String.Format("{0}{1}", ApplicationPath, SetUpFolderInInstaller), String.Format("{0}{1}", ApplicationPath, CROSS_SetUpPackageRelative))
            Catch ex As Exception
                MyLogFile.Log(New EException(ex))
            End Try

            Dim IconPath As String = String.Empty

            If CROSS_SetupIconFullPath <> String.Empty Then
                If File.Exists(CROSS_SetupIconFullPath) Then
                    MyLogFile.Log(String.Format("Tring to copy {0} to {1}", CROSS_SetupIconFullPath, Application.StartupPath & CROSS_SetUpPackageRelative & "\" & EIO.getFileName(CROSS_SetupIconFullPath)))
                    File.Copy(CROSS_SetupIconFullPath, Application.StartupPath & CROSS_SetUpPackageRelative & "\" & EIO.getFileName(CROSS_SetupIconFullPath), True)
                    ' Kept relative, for example "\app.ico", so it can be written into the config
                    ' files below.
                    IconPath = "\" & EIO.getFileName(CROSS_SetupIconFullPath)
                End If
            End If
            MyLogFile.Log("Configuring Ini Files")

            Dim IniFilePath As String = APPLICATION_CONFIG_FILE_PATH
            ' After these writes, SetUpFolderInInstaller and getApplicationName return the updated
            ' values. The copy at the "Copying Application Files" step then reads from the moved
            ' folder.
            Registry.WRITE_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "SetUpPacKageRelative", "\..\" & CROSS_ApplicationName, IniFilePath)
            Registry.WRITE_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "ApplicationName", CROSS_ApplicationName, IniFilePath)
            Registry.WRITE_APP_CONFIG(INI_FILE_INSTALLER_SECTION, "IconRelativeFilePath", IconPath, IniFilePath)

            ' Because of the write just above, getApplicationName already equals
            ' CROSS_ApplicationName here.
            Dim ApplicationPackagePath As String = String.Format("{0}\..\{1}", ApplicationPath, getApplicationName)
            IniFilePath = String.Format("{0}\Updater\updater.ini", ApplicationPackagePath)
            Registry.WRITE_APP_CONFIG("Updater", "ApplicationName", getApplicationName, IniFilePath)
            ' The Updater folder sits inside the package, so the icon path gains "\..". For
            ' example, "\app.ico" becomes "\..\app.ico".
            If IconPath <> String.Empty Then Registry.WRITE_APP_CONFIG("Updater", "IconRelativeFilePath", "\.." & IconPath, IniFilePath)

            IniFilePath = String.Format("{0}\Uninstaller\uninstaller.ini", ApplicationPackagePath)
            Registry.WRITE_APP_CONFIG("UnInstaller", "SetUpPacKageRelative", "\..\" & getApplicationName, IniFilePath)
            Registry.WRITE_APP_CONFIG("UnInstaller", "ApplicationName", getApplicationName, IniFilePath)
        End If
        CurrentComponent = getApplicationName
        setCaption("Installing...")
        setCaptionDetails("Creating Aplication Path")
        Application.DoEvents()

        ' An existing folder means an earlier install. Its listed config files are copied out
        ' before the folder is deleted and recreated.
        If Not FileIO.FileSystem.DirectoryExists(ApplicationFolderLocationOnHardDisk) Then
            MyLogFile.Log("It is fresh installation")
            'No Application Found In The Location Initialize New Item
            FileIO.FileSystem.CreateDirectory(ApplicationFolderLocationOnHardDisk)
        Else
            '---ALREADY EXIST----------------------
            Try
                MyLogFile.Log("Me.getBackUpAppConfigFile: " & Me.getBackUpAppConfigFile)
                If Me.getBackUpAppConfigFile Then
                    MyLogFile.Log("Doing BackUps")
                    '------CREATE BACK UP-------------------------
                    Dim fileorFolderEntrys() As String = Split(getAppConfigFileRelativePath, ",")

                    For Each fileorFolderEntry In fileorFolderEntrys
                        If fileorFolderEntry Is Nothing OrElse fileorFolderEntry = String.Empty OrElse fileorFolderEntry.Trim.Length = 0 Then
                            Continue For
                        Else
                            ' Forces a leading separator. For example, "settings.xml" becomes
                            ' "\settings.xml", so it is backed up from "<install
                            ' folder>\settings.xml" to "<temp folder>\settings.xml".
                            If fileorFolderEntry(0) <> "/"c AndAlso fileorFolderEntry(0) <> "\"c Then
                                fileorFolderEntry = "\" & fileorFolderEntry
                            End If

                            MyLogFile.Log("FileorFolderEntry: " & fileorFolderEntry)
                            Dim fileorFolderEntryDestination As String = String.Format("{0}{1}", WINDOWS_TEMP_FOLDER, fileorFolderEntry)
                            MyLogFile.Log("FileorFolderEntryDestination: " & fileorFolderEntryDestination)

                            fileorFolderEntry = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, fileorFolderEntry)
                            MyLogFile.Log("FileorFolderEntry: " & fileorFolderEntry)
                            If EIO.isThis_a_file(fileorFolderEntry) Then
                                If File.Exists(fileorFolderEntry) Then
                                    ' Recreates any subfolder path in the temp folder before
                                    ' copying, since File.Copy does not create directories.
                                    Directory.CreateDirectory(Path.GetDirectoryName(fileorFolderEntryDestination))
                                    File.Copy(fileorFolderEntry, fileorFolderEntryDestination, True)
                                    MyLogFile.Log("File Copied!!!")
                                End If
                            Else
                                If Directory.Exists(fileorFolderEntry) Then
                                    FileIO.FileSystem.CopyDirectory(fileorFolderEntry, fileorFolderEntryDestination, True)
                                    MyLogFile.Log("Folder Copied!!!")
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                MyLogFile.Log(New EException("Error Occurred During Backup", ex))
                ' Aborting here leaves the existing install untouched, because the folder is only
                ' deleted after the backup succeeds.
                InstallationFailed("Installation Failed", "Backing Up Config Files Failed!")
                Exit Sub
            End Try

            ' Deleting the folder clears files that the new package no longer ships before the
            ' copy.
            EIO.DeleteAndRecreateDirectory(ApplicationFolderLocationOnHardDisk)
            '-----------------------------------------
        End If

        setCaptionDetails("Copying Application Files ...")
        Application.DoEvents()

        Try
            ' Copies from Application.StartupPath plus the package path, overwriting existing
            ' files.
            FileIO.FileSystem.CopyDirectory(Application.StartupPath & SetUpFolderInInstaller, ApplicationFolderLocationOnHardDisk, True)
        Catch ex As Exception
            MyLogFile.Log(New EException(ex))
            InstallationFailed("Installation Failed", "Copying Application Files Failed!")
            Exit Sub
        End Try
        '-----------------------------------------

        Try
            ' Removing the package is best effort; if it fails, the error is only logged and the
            ' install continues.
            FileIO.FileSystem.DeleteDirectory(ApplicationPath & SetUpFolderInInstaller, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

        Catch ex As Exception
            MyLogFile.Log(New EException("Could not delete the setup folder: " & ex.GetType.FullName, ex))

        End Try

        ' Stored for cmdFinish_Click, which launches it after a successful install.
        Me.ApplicationToRunAfterInstall = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, ApplicationExecutorName)

        setCaptionDetails("Creating Registry Information")
        Application.DoEvents()
        ' Status events raised inside the constructor arrive before this field is assigned, so
        ' only later events reach _Installer_Status.
        Me._Installer = New Installer(ApplicationFolderLocationOnHardDisk, ApplicationExecutorName, AppSuggestedLocation, ShortCutName,
                                          CompanyContact, CompanyURLAboutUS, CompanyUpdateSoftwareURL, CompanyHelpURL, UninstallerRelativeFolder,
                                          UpdaterRelativeFolder, AppReadMeURL, CompanyPhoneNumber, True, False, True, 0, IconRelativeFilePath)

        ' The reverse of the backup: each entry is copied from the temp folder back into the
        ' freshly copied install folder, overwriting the packaged version. Failures here are
        ' logged and do not fail the install.
        Try
            If Me.getBackUpAppConfigFile Then
                '------RESTORE BACK UPS-------------------------
                Dim fileorFolderEntrys() As String = Split(getAppConfigFileRelativePath, ",")
                MyLogFile.Log("Restoring Back Ups")
                For Each fileorFolderEntry In fileorFolderEntrys
                    If fileorFolderEntry Is Nothing OrElse fileorFolderEntry = String.Empty OrElse fileorFolderEntry.Trim.Length = 0 Then
                        Continue For
                    Else
                        If fileorFolderEntry(0) <> "/"c AndAlso fileorFolderEntry(0) <> "\"c Then
                            fileorFolderEntry = "\" & fileorFolderEntry
                        End If

                        MyLogFile.Log("FileorFolderEntry: " & fileorFolderEntry)
                        Dim fileorFolderEntryDestination As String = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, fileorFolderEntry)
                        MyLogFile.Log("FileorFolderEntryDestination: " & fileorFolderEntryDestination)

                        fileorFolderEntry = String.Format("{0}{1}", WINDOWS_TEMP_FOLDER, fileorFolderEntry)
                        MyLogFile.Log("FileorFolderEntry: " & fileorFolderEntry)
                        If EIO.isThis_a_file(fileorFolderEntry) Then
                            If File.Exists(fileorFolderEntry) Then
                                Directory.CreateDirectory(Path.GetDirectoryName(fileorFolderEntryDestination))
                                File.Copy(fileorFolderEntry, fileorFolderEntryDestination, True)
                                MyLogFile.Log("File Copied!!!")
                            End If
                        Else
                            If Directory.Exists(fileorFolderEntry) Then
                                FileIO.FileSystem.CopyDirectory(fileorFolderEntry, fileorFolderEntryDestination, True)
                                MyLogFile.Log("Folder Copied!!!")
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MyLogFile.Log(New EException("Error Occurred During Restoration of Files", ex))
        End Try

        setCaptionDetails("Registering Components ...")
        Application.DoEvents()
        ' Runs after restoration so the service exe under the Uninstaller folder is the newly
        ' copied one.
        If ForceInstallService Then
            InstallService()
        End If
        '------------------------------'


        setCaption("Installed")
        setCaptionDetails("Your Program has been successfully installed!!!")
        Application.DoEvents()

        ' Marks success so Finish launches the program. Silent mode presses Finish automatically
        ' below.
        isInstallationSuccessful = True
        Me.cmdFinish.Enabled = True

        If Me.isSilentMode Then
            Me.cmdFinish_Click(Nothing, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Sets the component and URL state that the completion handler relies on, then either reuses a
    ''' file already in the temp folder or starts an asynchronous download whose handler continues
    ''' the install.
    ''' </summary>
    Private Sub StartDownloadingSQLServer()
        '----SQLSERVER---------------
        CurrentInstallingComponent = WaitingInstallationComponents.SQLServer
        Dim sqlServerURL As String = getSQLServerURL()
        LastDownloadedURL = sqlServerURL

        ' A file saved by an earlier run under the same name skips the download entirely.
        If File.Exists(String.Format("{0}\{1}", WINDOWS_TEMP_FOLDER, EIO.getFileName(New Uri(sqlServerURL)))) Then
            ContinueSQLServerInstallation()
            Exit Sub
        End If
        Try

            ' Returns at once. The progress and completion handlers drive the rest, so the
            ' captions below are set after the download has started.
            _Downloader.DownloadDataAsync(New Uri(sqlServerURL))

            setCaption("Downloading")
            setCaptionDetails(String.Format("Downloading {0} FROM {1}URL:{1}{2}", CurrentComponent, vbCrLf, sqlServerURL))
            Me.cmdCancel.Visible = True

        Catch ex As Exception
            DownloadFailed()
            InstallationFailed(Nothing, "Download Failed")
        End Try
    End Sub


    ''' <summary>
    ''' Writes a one-line batch that runs InstallUtil on the service exe and redirects its output to
    ''' a result file, for example "&lt;install&gt;\Uninstaller\InstallUtil.exe"
    ''' "&lt;install&gt;\Uninstaller\Svc.exe" &gt; "&lt;ApplicationPath&gt;\svrInstall_result.dll".
    ''' Success is judged only by searching that output.
    ''' </summary>
    Private Function InstallService() As Boolean
        Dim FilePath As String = String.Format("{0}\InstallSvr.bat", ApplicationPath)
        Dim result As String = String.Format("{0}\svrInstall_result.dll", ApplicationPath)
        Try
            ' Deletes the previous output first so text left from an earlier run cannot be read as
            ' success.
            If File.Exists(result) Then File.Delete(result)
            File.WriteAllText(FilePath, String.Format("{3}{0}{3} {3}{1}{3} > {3}{2}{3}", String.Format("{0}\Uninstaller\InstallUtil.exe", ApplicationFolderLocationOnHardDisk), String.Format("{0}\Uninstaller\{1}", ApplicationFolderLocationOnHardDisk, AppServiceExeName), result, Chr(34)))

            Debug.Print(ShellWait.WaitProcessToExit(FilePath, AppWinStyle.Hide))
        Catch ex As Exception
            MyLogFile.Log(New EException("Services: ", ex))
        End Try

        '------------------------------------------

        Try
            If File.Exists(result) Then
                ' Returns True only if InstallUtil's output contains its commit success message; a
                ' missing or unreadable file gives False.
                If File.ReadAllText(result).IndexOf("Commit phase completed successfully") >= 0 Then
                    Return True

                End If
            End If
        Catch ex As Exception
            MyLogFile.Log(New EException(ex))
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same batch and result file names as InstallService, with InstallUtil's /u switch. Success
    ''' means the output contains the removal message; any error is silently ignored and yields
    ''' False.
    ''' </summary>
    Private Function UninstallService() As Boolean
        Dim FilePath As String = String.Format("{0}\InstallSvr.bat", ApplicationPath)
        Dim result As String = String.Format("{0}\svrInstall_result.dll", ApplicationPath)
        Try
            If File.Exists(result) Then File.Delete(result)
            File.WriteAllText(FilePath, String.Format("{3}{0}{3} /u {3}{1}{3} > {3}{2}{3}", String.Format("{0}\Uninstaller\InstallUtil.exe", ApplicationFolderLocationOnHardDisk), String.Format("{0}\Uninstaller\{1}", ApplicationFolderLocationOnHardDisk, AppServiceExeName), result, Chr(34)))
            Debug.Print(ShellWait.WaitProcessToExit(FilePath, AppWinStyle.Hide))
        Catch ex As Exception
        End Try

        '------------------------------------------

        Try
            If File.Exists(result) Then
                If File.ReadAllText(result).IndexOf("was successfully removed from the system") >= 0 Then
                    'The service was removed from the system

                    Return True

                End If
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    '----------------------------------'


    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The indicator file's presence switches on silent mode. The flag is written to the
            ' config file and the indicator is deleted.
            If File.Exists(String.Format("{0}{1}", ApplicationPath, getSilentInstallIndicatorRelativePath)) Then
                isSilentMode = True
                File.Delete(String.Format("{0}{1}", ApplicationPath, getSilentInstallIndicatorRelativePath))
            End If
        Catch ex As Exception
            MyLogFile.Log(ex)
            'allow exception for now
        End Try

        ' Shown before the timer fires so the window is visible while the slow checks run.
        Me.Show()

        With tmrBeginCheckComponentOrUseAThread
            ' The work starts one second later from the timer tick rather than inside Load.
            .Interval = 1000
            .Enabled = True
        End With

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.cmdCancel.Visible = False
            ' Ends the asynchronous download; the completed handler then runs and hides the
            ' progress controls.
            _Downloader.CancelAsync()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFinish.Click
        ' Only a successful install launches the program and starts the service; launch errors are
        ' logged but do not stop the close.
        If Me.isInstallationSuccessful Then

            Try
                MyLogFile.Log("ApplicationToRunAfterInstall: " & Me.ApplicationToRunAfterInstall)
                Shell(Me.ApplicationToRunAfterInstall, AppWinStyle.NormalFocus)

                If Me.ForceInstallService Then
                    OperatingSystem.startService(Me.AppServiceName)
                End If

            Catch ex As Exception
                MyLogFile.Log(New EException(ex))
            End Try
        End If

        ' Always clears the update flag so the next run of the installer does not take the update
        ' path.
        CROSS_RunningUpdate = False
        Close()
    End Sub

    Private Sub _Downloader_DownloadDataCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadDataCompletedEventArgs) Handles _Downloader.DownloadDataCompleted

        DownloadProgressBar.Visible = False
        lblStatusDownload.Visible = False

        Me.cmdCancel.Visible = False
        ' On success the bytes are written to the temp folder under the URL's file name, which is
        ' where ContinueSQLServerInstallation and StartDownloadingSQLServer look.
        If IsNothing(e.Error) Then


            'Save the downloaded installation file
            Dim _FileStream As New FileStream(WINDOWS_TEMP_FOLDER & "\" & EIO.getFileName(New Uri(LastDownloadedURL)), FileMode.Create, FileAccess.Write)
            Try
                With _FileStream
                    _FileStream.Write(e.Result, 0, e.Result.Length)

                    .Flush()
                    .Close()
                End With
            Catch ex As Exception
                _FileStream.Close()
                ' A partial file is removed so a later run does not take it for a finished
                ' download and skip downloading.
                File.Delete(_FileStream.Name)
                InstallationFailed("Download Failed!!!", "Details: " & ex.Message)
                Exit Sub
            End Try

            ' SQL Server is the only waiting component that has a continuation here.
            If CurrentInstallingComponent = WaitingInstallationComponents.SQLServer Then
                ContinueSQLServerInstallation()
            End If

        Else
            DownloadFailed()
            InstallationFailed("Download Failed!!!", "You can try updating your software later." & vbCrLf & "Perhaps, your software is up-to-date or this program can't connect to update server" & vbCrLf & vbCrLf & "Details: " & e.Error.Message)
        End If

    End Sub

    Private Sub _Downloader_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles _Downloader.DownloadProgressChanged

        Try
            With DownloadProgressBar
                .Maximum = 100
                ' Percentage of bytes received. For example, 512000 of 2048000 gives 25. An
                ' unknown total gives an out-of-range value, which the empty Catch swallows,
                ' leaving the bar hidden.
                .Value = e.BytesReceived / e.TotalBytesToReceive * 100
                lblStatusDownload.Text = String.Format("{0} of {1} downloaded", EMaths.getReadableByteValue(e.BytesReceived), EMaths.getReadableByteValue(e.TotalBytesToReceive))

                .Visible = True
                lblStatusDownload.Visible = True
            End With

        Catch ex As Exception

        End Try


    End Sub

    Private Sub tmrBeginCheckComponentOrUseAThread_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrBeginCheckComponentOrUseAThread.Tick
        ' Disabled first so the tick runs only once.
        tmrBeginCheckComponentOrUseAThread.Enabled = False
        'CertificatesInstallation
        setCaptionDetails("Checking certificates ...")
        Application.DoEvents()
        ' Certificates are handled only when forced and not in silent mode; otherwise checking
        ' goes straight to the components.
        If ForceCertificatesInstallation And isSilentMode = False Then
            Dim certPaths As String() = EStrings.splitWithoutNullElement(getCertificatesRelativePath.Trim, ",")

            If certPaths IsNot Nothing AndAlso certPaths.Length > 0 Then
                ' If fetchCertificateOn returns Nothing for any listed path, certificate
                ' installation is skipped entirely. Installation is attempted only when every path
                ' yields a certificate.
                For Each certPath In certPaths
                    If OperatingSystem.fetchCertificateOn(String.Format("{0}{1}", ApplicationPath, certPath)) Is Nothing Then
                        GoTo BeginChecking
                    End If
                Next
InstallCertificates:
                For Each certPath2 In certPaths

                    ' Each certificate is added to the current user's Root store.
                    If Not OperatingSystem.addCertificateOn(String.Format("{0}{1}", ApplicationPath, certPath2), StoreLocation.CurrentUser, StoreName.Root) Then

                        If MsgBox("Installation of Certificates is important!" & vbCrLf & "Do you want to install it now?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "Install Certificates?") <> MsgBoxResult.Yes Then
                            InstallationFailed("User Cancelled", "User refuses certificate installation")
                            Exit Sub
                        End If
                        ' After the user agrees, the loop restarts from the first certificate.
                        ' This repeats until every add succeeds or the user declines.
                        GoTo InstallCertificates

                    End If
                Next
            End If
        End If

BeginChecking:
        ' Reached after the certificate step or when it is skipped; continues with the SQL check
        ' and then installation.
        BeginComponentsChecking()
    End Sub

    Private Sub LinkLblURL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLblURL.LinkClicked
        MsgBox(String.Format("Please visit [ {0} ] to download the standalone version. {1} Your web browser will open the website now.", CompanyWebsiteURL, vbCrLf))
        Try

            ' Opens CompanyWebsiteURL in the default handler. A failure to launch is ignored after
            ' the message has already been shown.
            Process.Start(CompanyWebsiteURL)
        Catch ex As Exception

        End Try
    End Sub


End Class
End Namespace
