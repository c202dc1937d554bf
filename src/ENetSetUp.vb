' Records an installed application in the current user's Uninstall registry area, creates its
' shortcuts, and provides a small logger that can be chained. Installer does all its work in its
' constructor: it stores the settings, sets the install folder, calls CreateRegistry, then
' rebuilds the Start Menu folder and saves the shortcuts. The read-only properties build the
' registry values from the stored fields and from the executable file and its version resource.
' Log1 sends messages to debug output, to a file, to both or nowhere, depending on Mode. Every
' Load overload ends in one method that checks the log folder can be written and falls back to
' debug output if it cannot.
Imports NetSetUp.Exceptions
Imports Microsoft.Win32
Imports System
Imports System.Windows.Forms
Imports NetSetUp.EIO

Public Class Installer
#Region "Filling MSI -- Windows Installer (MSI) Database Entries for Registry for Shortcut and Uninstall Information-"
    ''' <summary>
    ''' Writes the uninstall entry for the application, using the key name from AppName(False) and
    ''' the file at AppNameFullPath, so _ExecutorName and the install folder must be set before it
    ''' runs.
    ''' </summary>
    Private Sub CreateRegistry()
        ' You can set this to HKLM or CurrentUser. Sub keys created under HKLM are
        ' visible to all users on the system; sub keys created in the CurrentUser hive
        ' are visible only to the current user.
        Dim SubKey As RegistryKey
        Dim UninstallFolderKey As RegistryKey
        ' Opened writable because subkeys are created and values are set beneath it.
        UninstallFolderKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", True)
        Try
            ' If the Uninstall key is missing, it is created and closed, then opened again
            ' writable, so SubKey ends up holding an open key either way.
            SubKey = UninstallFolderKey.OpenSubKey("Uninstall", True)
            If IsNothing(SubKey) Then
                UninstallFolderKey.CreateSubKey("Uninstall").Close()
                SubKey = UninstallFolderKey.OpenSubKey("Uninstall", True)
            End If
            ' The parent key is closed, and the variable is reused for the Uninstall key so that
            ' the final Close releases that key.
            UninstallFolderKey.Close()
            UninstallFolderKey = SubKey

        Catch ex As Exception
            System.Diagnostics.Debug.Print(ex.Message)
        End Try

        SubKey = Nothing
        Try
            ' The entry's name is the executable name without its extension, so "Tool.exe" gives a
            ' key named "Tool".
            SubKey = UninstallFolderKey.OpenSubKey(AppName(False), True)
            If IsNothing(SubKey) Then
                UninstallFolderKey.CreateSubKey(AppName(False)).Close()
                SubKey = UninstallFolderKey.OpenSubKey(AppName(False), True)
            End If
        Catch ex As Exception   'Sometimes a brand new one to be created eventually since it is new
        End Try

        ' Values are written in this order. If any SetValue throws, the remaining values are
        ' skipped, but those already written stay in the registry.
        Try
            'Apply Settings
            SubKey.SetValue("DisplayVersion", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileVersion, RegistryValueKind.String)
            SubKey.SetValue("DisplayIcon", AppNameFullPath, RegistryValueKind.String)
            SubKey.SetValue("Contact", AppContact, RegistryValueKind.String)
            SubKey.SetValue("Comments", FileVersionInfo.GetVersionInfo(AppNameFullPath).Comments, RegistryValueKind.String)
            SubKey.SetValue("HelpTelephone", AppHelpTelephone, RegistryValueKind.String)
            SubKey.SetValue("InstallDate", AppInstallDate, RegistryValueKind.String)
            SubKey.SetValue("InstallLocation", ApplicationFolderLocationOnHardDisk, RegistryValueKind.String)
            SubKey.SetValue("InstallSource", Application.StartupPath, RegistryValueKind.String)
            SubKey.SetValue("Publisher", FileVersionInfo.GetVersionInfo(AppNameFullPath).CompanyName, RegistryValueKind.String)
            ' Bytes are divided by 1048576 and shown with two decimals, so 5242880 bytes give
            ' "5.00 MB ", trailing space included.
            SubKey.SetValue("Size", FormatNumber(My.Computer.FileSystem.GetFileInfo(AppNameFullPath).Length / 1048576, 2) & " MB ", RegistryValueKind.String)
            SubKey.SetValue("URLInfoAbout", AppURLInfoAbout, RegistryValueKind.String)
            SubKey.SetValue("DisplayName", FileVersionInfo.GetVersionInfo(AppNameFullPath).ProductName, RegistryValueKind.String)
            SubKey.SetValue("URLUpdateInfo", AppURLUpdateInfo, RegistryValueKind.String)
            SubKey.SetValue("HelpLink", AppHelpLink, RegistryValueKind.String)
            SubKey.SetValue("UninstallString", AppUninstallString, RegistryValueKind.String)
            SubKey.SetValue("ModifyPath", AppModifyPath, RegistryValueKind.String)
            SubKey.SetValue("Readme", AppReadme, RegistryValueKind.String)
            ' The Boolean settings reach the registry through the Byte properties: False becomes 0
            ' and True becomes a nonzero value (255).
            SubKey.SetValue("NoRepair", AppNoRepair, RegistryValueKind.DWord)
            SubKey.SetValue("NoModify", AppNoModify, RegistryValueKind.DWord)
            ' This has its own Try so that a failure here does not skip the version, installer and
            ' language values after it. For example, 1536000 bytes divided by 1024 and rounded
            ' give 1500 KB.
            Try
                'Get file length in KB
                SubKey.SetValue("EstimatedSize", Math.Round(FileIO.FileSystem.GetFileInfo(AppNameFullPath).Length / 1024, 0), RegistryValueKind.DWord)
            Catch ex As Exception
            End Try
            SubKey.SetValue("VersionMajor", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileMajorPart, RegistryValueKind.DWord)
            SubKey.SetValue("VersionMinor", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileMinorPart, RegistryValueKind.DWord)
            SubKey.SetValue("WindowsInstaller", AppWindowsInstaller, RegistryValueKind.DWord)
            SubKey.SetValue("Language", AppLanguage, RegistryValueKind.DWord)

        Catch ex As Exception
        End Try

        'Cleanup 

        SubKey.Close()
        UninstallFolderKey.Close()
    End Sub

    ''' <summary>
    ''' Pads StrWrap to ExpectedDigits characters with Wrapper. WrapFront set to True appends the
    ''' padding, so "7" becomes "70"; the default prepends it, so "7" becomes "07".
    ''' </summary>
    Private Function WrapString(ByVal StrWrap As String, Optional ByVal ExpectedDigits As Byte = 2, Optional ByVal WrapFront As Boolean = False, Optional ByVal Wrapper As Char = "0"c) As String
        If StrWrap.Length < ExpectedDigits Then
            If WrapFront Then
                Return StrWrap & StrDup(ExpectedDigits - StrWrap.Length, Wrapper)
            Else

                Return StrDup(ExpectedDigits - StrWrap.Length, Wrapper) & StrWrap
            End If
        Else
            Return StrWrap
        End If
    End Function 'An string with 12 should not be Wrapped with e.g '0012' since with this rule we will affect only string with len less than 2 as The above value
#End Region

    ''' <summary>
    ''' Declared for status messages. No code in this class raises it.
    ''' </summary>
    Public Event Status(ByVal _Message As String)

    ''' <summary>
    ''' All installation steps run here. Creating an Installer writes the registry entry and the
    ''' shortcuts at once.
    ''' </summary>
    Public Sub New(
                   ByVal _ApplicationLocation As String,
                   ByVal _ExecutorName As String,
                   ByVal AppSuggestedLocation As String,
                   ByVal ShortCutName As String,
                   ByVal _Contact As String, _URLInfoAbout As String, _URLUpdateInfo As String, _HelpLink As String, _UninstallString As String, _ModifyPath As String,
                   Optional ByVal _Readme As String = "",
                   Optional ByVal _HelpTelephone As String = "", Optional ByVal _NoRepair As Boolean = True, Optional ByVal _NoModify As Boolean = True, Optional ByVal _WindowsInstaller As Boolean = True, Optional ByVal _Language As Byte = 0,
                   Optional ByVal _IconRelativePath As String = Nothing)
        Me._ExecutorName = _ExecutorName
        Me._Contact = _Contact
        Me._URLInfoAbout = _URLInfoAbout
        Me._URLUpdateInfo = _URLUpdateInfo
        Me._HelpLink = _HelpLink
        Me._UninstallString = _UninstallString
        Me._ModifyPath = _ModifyPath
        Me._Readme = _Readme
        Me._HelpTelephone = _HelpTelephone
        Me._NoRepair = _NoRepair
        Me._NoModify = _NoModify
        Me._WindowsInstaller = _WindowsInstaller
        Me._Language = _Language
        ' The folder is set before CreateRegistry because AppNameFullPath, AppUninstallString and
        ' AppModifyPath all read it.
        ApplicationFolderLocationOnHardDisk = _ApplicationLocation
        CreateRegistry()
        ' The Start Menu folder for the current user is combined with the suggested subfolder
        ' name, which may contain nested folders.
        Dim suggestedLocation As String = Environment.GetFolderPath(
            Environment.SpecialFolder.StartMenu) & "\" & AppSuggestedLocation
        'Delete the Start menu folder of the application if it existed previously, then create it again
        EIO.DeleteAndRecreateDirectory(suggestedLocation)
        Try
            Dim WshShell As IWshRuntimeLibrary.WshShell = New IWshRuntimeLibrary.WshShell
            Dim StartMenuShortCut As IWshRuntimeLibrary.WshShortcut
            'Start menu link
            StartMenuShortCut = CType(WshShell.CreateShortcut(String.Format("{0}\{1}.lnk", suggestedLocation, ShortCutName)), IWshRuntimeLibrary.WshShortcut)
            ' The target is the install folder and the executable name joined with a backslash.
            StartMenuShortCut.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ExecutorName)
            ' The icon path is appended without a separator, so _IconRelativePath must begin with
            ' a backslash. In VB, comparing a string with Nothing treats Nothing as "", so an
            ' empty value also leaves the default icon.
            If _IconRelativePath <> Nothing Then StartMenuShortCut.IconLocation = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, _IconRelativePath)
            StartMenuShortCut.Save()
            'Create Uninstall Shortcuts
            If _UninstallString <> "" Then
                ' The shortcut file is named "Uninstall " plus ShortCutName.lnk and is saved only
                ' when an uninstall path was given.
                StartMenuShortCut = CType(WshShell.CreateShortcut(String.Format("{0}\{1}.lnk", suggestedLocation, "Uninstall " & ShortCutName)), IWshRuntimeLibrary.WshShortcut)
                ' Shortcuts, AppUninstallString and AppModifyPath join the folder and the
                ' relative path with a backslash.
                StartMenuShortCut.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _UninstallString)
                StartMenuShortCut.Save()
            End If
            'Create UpDate Shortcuts
            If _ModifyPath <> "" Then
                ' Works the same way as the uninstall shortcut, with the prefix "Update " and
                ' _ModifyPath as the target.
                StartMenuShortCut = CType(WshShell.CreateShortcut(String.Format("{0}\{1}.lnk", suggestedLocation, "Update " & ShortCutName)), IWshRuntimeLibrary.WshShortcut)
                StartMenuShortCut.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ModifyPath)
                StartMenuShortCut.Save()
            End If
            ''Now desktop shortcut for the less technical but friendly users
            StartMenuShortCut = CType(WshShell.CreateShortcut(String.Format("{0}\{1}.lnk", Environment.GetFolderPath(Environment.SpecialFolder.Desktop), ShortCutName)), IWshRuntimeLibrary.WshShortcut)
            StartMenuShortCut.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ExecutorName)
            If _IconRelativePath <> Nothing Then StartMenuShortCut.IconLocation = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, _IconRelativePath)
            ' Any exception here stops the rest of the shortcuts silently, while the registry
            ' entry already written stays in place.
            StartMenuShortCut.Save()
        Catch ex As Exception
            ' Something bad happen while shell'ing and shortcuting
        End Try
    End Sub
#Region "GetVars"
    ''' <summary>
    ''' Removes the last four characters, assuming an extension such as ".exe". A name shorter than
    ''' four characters makes Substring throw.
    ''' </summary>
    Public ReadOnly Property AppName(Optional WithExtension As Boolean = False) As String
        Get
            If WithExtension Then Return _ExecutorName Else Return _ExecutorName.Substring(0, _ExecutorName.Length - 4)
        End Get
    End Property
    Private _ExecutorName As String
    Public ReadOnly Property AppContact() As String
        Get
            Return _Contact
        End Get
    End Property
    Private _Contact As String
    Private _URLInfoAbout As String
    Private _URLUpdateInfo As String
    Private _HelpLink As String
    Private _UninstallString As String
    Private _ModifyPath As String
    Public Property ApplicationFolderLocationOnHardDisk() As String
        Get
            Return _applicationLocation
        End Get
        Set(ByVal value As String)
            _applicationLocation = value
        End Set
    End Property
    Private _applicationLocation As String
    Public ReadOnly Property AppHelpTelephone() As String
        Get
            Return _HelpTelephone
        End Get
    End Property
    Public ReadOnly Property AppInstallDate() As String
        Get
            ' Builds the year followed by a two-digit month and a two-digit day, so month 3 and
            ' day 9 add "0309" after the year.
            Return Year(Now) & WrapString(Month(Now)) & WrapString(DatePart(DateInterval.Day, Now))
        End Get
    End Property
    Public ReadOnly Property AppURLInfoAbout() As String
        Get
            Return _URLInfoAbout
        End Get
    End Property
    Public ReadOnly Property AppURLUpdateInfo() As String
        Get
            Return _URLUpdateInfo
        End Get
    End Property
    Public ReadOnly Property AppHelpLink() As String
        Get
            Return _HelpLink
        End Get
    End Property
    Public ReadOnly Property AppUninstallString() As String
        Get
            ' Built even when _UninstallString is empty, which gives the folder plus a trailing
            ' backslash. CreateRegistry writes that value as it is.
            Return String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _UninstallString)
        End Get
    End Property
    Public ReadOnly Property AppModifyPath() As String
        Get
            Return String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ModifyPath)
        End Get
    End Property
    Public ReadOnly Property AppReadme() As String
        Get
            Return _Readme
        End Get
    End Property
    ''' <summary>
    ''' Converts the Boolean field to Byte so that it can be stored as a DWord.
    ''' </summary>
    Public ReadOnly Property AppNoRepair() As Byte
        Get
            Return _NoRepair
        End Get
    End Property
    Public ReadOnly Property AppNoModify() As Byte
        Get
            Return _NoModify
        End Get
    End Property
    Public ReadOnly Property AppWindowsInstaller() As Byte
        Get
            Return _WindowsInstaller
        End Get
    End Property
    Public ReadOnly Property AppLanguage() As Byte
        Get
            Return _Language
        End Get
    End Property
    Public ReadOnly Property AppNameFullPath() As String
        Get
            ' The full path of the executable, including the extension, which CreateRegistry reads
            ' for version data and file size.
            Return ApplicationFolderLocationOnHardDisk & "\" & AppName(True)
        End Get
    End Property

    Private _Readme As String = Nothing
    Private _HelpTelephone As String = Nothing
    Private _NoRepair As Boolean = True
    Private _NoModify As Boolean = True
    Private _WindowsInstaller As Boolean = True
    Private _Language As Byte = 0
#End Region
End Class

''' <summary>
''' Chains configuration by returning itself from every Load overload, for example New
''' Log1(t).Load(Modes.FILE, True).Log("x").
''' </summary>
Public Class Log1
    ''' <summary>
    ''' The name of a file that is briefly written and then deleted to test whether a folder accepts
    ''' writes.
    ''' </summary>
    Const TEST_FILE As String = "__test___123__.file"
    Private Property LogFileFullPath As String = Nothing

    Public Enum Modes
        CONSOLE
        FILE
        CONSOLE_AND_FILE
        NONE
    End Enum
    Public Property Mode As Modes = Modes.CONSOLE
    ''' <summary>
    ''' Always replaced in the constructor. It affects the default path only when the constructor
    ''' runs, and it is also passed to the exception messages.
    ''' </summary>
    Public Property DefaultSource As Type = Me.GetType
    Public Sub New(source As Type)
        Me.DefaultSource = source
        Mode = Modes.CONSOLE
        ' The default path is computed once, here, so changing DefaultSource later leaves
        ' LogFileFullPath unchanged.
        LogFileFullPath = Me.getDEFAULT_FILE_PATH
        display("By default: Writing Logs to: " & LogFileFullPath)
    End Sub
    ' This is a Fluent Api Like method , it returns the same as it gets at the end
    Public Function Load(mode As Modes) As Log1
        ' Keeps an existing log file.
        Return Load(mode, False)
    End Function
    ''' <summary>
    ''' All other overloads end here. A file mode is kept only if the parent folder passes the write
    ''' test, and otherwise Mode drops back to CONSOLE and the reason is shown.
    ''' </summary>
    Public Function Load(mode As Modes, Overwrite_Previous As Boolean) As Log1
        Me.Mode = mode
        If Me.Mode = Modes.FILE OrElse Me.Mode = Modes.CONSOLE_AND_FILE Then
            If Not isFolderWritable(FileIO.FileSystem.GetParentPath(LogFileFullPath)) Then
                Me.Mode = Modes.CONSOLE
                display(New NetSetUp.Exceptions.FolderAccessException().Load(LogFileFullPath, DefaultSource).Message)
            ElseIf Overwrite_Previous Then
                ' When overwriting, the old file is deleted now, and later display calls recreate
                ' it by appending. If the delete fails, the logger switches to console output.
                Try
                    If IO.File.Exists(LogFileFullPath) Then
                        IO.File.Delete(LogFileFullPath)
                    End If
                Catch ex As Exception
                    Me.Mode = Modes.CONSOLE
                    display(New NetSetUp.Exceptions.FileDeletionException().Load(LogFileFullPath, DefaultSource).Message)
                End Try
            End If
        End If
        Return Me
    End Function
    Public Function Load(mode As Modes, FileFullPath As String) As Log1
        ' A null or empty path keeps the current path instead of clearing it.
        If Not FileFullPath Is Nothing AndAlso FileFullPath <> String.Empty Then LogFileFullPath = FileFullPath
        Return Load(mode)
    End Function
    Public Function Load(mode As Modes, FileFullPath As String, Overwrite_Previous As Boolean) As Log1
        If Not FileFullPath Is Nothing AndAlso FileFullPath <> String.Empty Then LogFileFullPath = FileFullPath
        Return Load(mode, Overwrite_Previous)
    End Function
    ''' <summary>
    ''' Unlike the path overloads, this one assigns source even when it is Nothing.
    ''' </summary>
    Public Function Load(mode As Modes, Overwrite_Previous As Boolean, source As Type) As Log1
        Me.DefaultSource = source
        Return Load(mode, Overwrite_Previous)
    End Function
    Public Function Load(mode As Modes, FileFullPath As String, source As Type) As Log1
        If Not source Is Nothing Then DefaultSource = source
        Return Me.Load(mode, FileFullPath)
    End Function
    Public Function Load(mode As Modes, FileFullPath As String, source As Type, Overwrite_Previous As Boolean) As Log1
        If Not source Is Nothing Then DefaultSource = source
        Return Me.Load(mode, FileFullPath, Overwrite_Previous)
    End Function

    Public ReadOnly Property getDEFAULT_FILE_PATH As String
        Get
            ' Appends ".log" to the assembly's file path, so "Tool.exe" gives "Tool.exe.log" in
            ' the same folder.
            Return String.Format("{0}.log", get_Code_File_StartUp_File_FullPathName(DefaultSource))
        End Get
    End Property

    ' Main Methods
    Public Sub Log(LogMsg As String)
        ' Writes the message, a line with the long date and time, a separator line, then four more
        ' line breaks.
        display(String.Format("{0}{1}LOG TIME: {2} {3}{1}{4}{1}{1}{1}{1}", LogMsg, vbCrLf, Now.ToLongDateString, Now.ToLongTimeString,
                 "-------------------------------------------------------------------------------------------------------------->"))
    End Sub
    Public Sub Log(LogMsg As Exception)
        Log(LogMsg.Message)
    End Sub

    'File Operation
    Public Shared Function isFolderWritable(folderFullPath As String) As Boolean
        ' Any exception while writing or deleting the test file counts as not writable. A file
        ' with the same name already in the folder is overwritten and then removed.
        Try
            Dim FileToBeWritten As String = String.Format("{0}\{1}", folderFullPath, TEST_FILE)
            IO.File.WriteAllText(FileToBeWritten, TEST_FILE)
            IO.File.Delete(FileToBeWritten)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function get_Code_File_StartUp_Path(objType As Type) As String
        Dim codeAssembly As System.Reflection.Assembly = objType.Assembly
        ' Returns the folder that contains the assembly of the given type.
        Return IO.Directory.GetParent(codeAssembly.Location).ToString
    End Function
    Public Shared Function get_Code_File_StartUp_File_FullPathName(objType As Type) As String
        Dim codeAssembly As System.Reflection.Assembly = objType.Assembly
        Return codeAssembly.Location
    End Function

    ''' <summary>
    ''' Returns False only when output throws. In that case the message is lost and the logger stays
    ''' in CONSOLE mode from then on. Modes.NONE matches no case and still returns True.
    ''' </summary>
    Private Function display(MSG As String) As Boolean
        Try
            Select Case Mode
                Case Modes.CONSOLE
                    ' Debug.Print produces output only in builds where DEBUG is defined. Console
                    ' mode adds an extra line break that the combined mode does not add.
                    Debug.Print(MSG & vbCrLf)
                Case Modes.FILE
                    IO.File.AppendAllText(LogFileFullPath, MSG & vbCrLf)
                Case Modes.CONSOLE_AND_FILE
                    Debug.Print(MSG)
                    IO.File.AppendAllText(LogFileFullPath, MSG & vbCrLf)
            End Select
            Return True
        Catch ex As Exception
            Me.Mode = Modes.CONSOLE
        End Try
        Return False
    End Function
End Class
