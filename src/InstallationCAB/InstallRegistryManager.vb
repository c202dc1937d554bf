' Registers an installed application under the current user's Uninstall registry key and creates
' its Start-menu and desktop shortcuts, all from the constructor. The constructor stores every
' argument in fields first, because CreateRegistry and the shortcut code read them through the
' App* properties. The registry is written before any shortcut is made. The key is named after the
' executable name minus its last four characters, and the version, publisher and size values are
' read from the executable's own file information, so they depend on the executable already being
' in the application folder.
Imports Microsoft.Win32
Imports NetSetUp.Forms

Namespace InstallationCAB
  Public Class InstallRegistryManager

    Public Delegate Sub StatusEventHandler(ByVal _Message As String)

    Public Event Status As StatusEventHandler

    ''' <summary>
    ''' Paths are joined as folder, backslash, relative name, so _ExecutorName, _UninstallString and
    ''' _ModifyPath are relative to _ApplicationLocation with no leading backslash.
    ''' AppSuggestedLocation names the Start-menu subfolder.
    ''' </summary>
    Public Sub New(ByVal _ApplicationLocation As String, ByVal _ExecutorName As String, ByVal AppSuggestedLocation As String, ByVal _Contact As String, ByVal _URLInfoAbout As String, ByVal _URLUpdateInfo As String, ByVal _HelpLink As String, ByVal _UninstallString As String, ByVal _ModifyPath As String, ByVal _AppTitle As String, Optional ByVal _Readme As String = "", Optional _HelpTelephone As String = "", Optional ByVal _NoRepair As Boolean = True, Optional ByVal _NoModify As Boolean = True, Optional ByVal _WindowsInstaller As Boolean = True, Optional ByVal _Language As Byte = 0, Optional _IconRelativePath As String = Nothing)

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
      AppTitle = _AppTitle

      Me.ApplicationFolderLocationOnHardDisk = _ApplicationLocation
      ' The icon path is appended to the folder with no separator, so it must begin with a
      ' backslash: folder C:\Apps\Tool and \res\app.ico give C:\Apps\Tool\res\app.ico. If that
      ' file is missing the path is dropped. VB treats an empty string as equal to Nothing, so an
      ' empty value also means no icon on the shortcuts.
      If _IconRelativePath <> Nothing AndAlso Not IO.File.Exists(String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, _IconRelativePath)) Then
        _IconRelativePath = Nothing
      End If

      ' Runs before any shortcut is created, so the registry entry does not depend on the shortcut
      ' step.
      Me.CreateRegistry()

      '===================================================================================================

      Dim linkFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\" & AppSuggestedLocation
      ' The program, uninstall and update shortcuts all go into this Start-menu subfolder.
      EIO.DeleteAndRecreateDirectory(linkFolder)

      Try
        Dim IWshShell As IWshRuntimeLibrary.WshShell = New IWshRuntimeLibrary.WshShellClass 'iWshShell3 functions are only available in version 4.0 of the run-time library
        Dim SC As IWshRuntimeLibrary.WshShortcut
        ' Any exception from here to the end silently stops the remaining shortcuts. The order
        ' (program, uninstall, update, desktop) therefore decides which shortcuts exist after a
        ' failure.
        SC = IWshShell.CreateShortcut(String.Format("{0}\{1}.lnk", linkFolder, AppTitle))
        SC.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ExecutorName)
        If _IconRelativePath <> Nothing Then
          SC.IconLocation = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, _IconRelativePath)
        End If

        SC.Save()
        'UninstallString
        If _UninstallString <> "" Then
          ' Skipped when _UninstallString is empty. Otherwise it targets the same
          ' folder-plus-relative path that AppUninstallString writes to the registry.
          SC = IWshShell.CreateShortcut(String.Format("{0}\{1}.lnk", linkFolder, "Uninstall " & AppTitle))
          SC.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _UninstallString)
          SC.Save()
        End If

        'ModifyPath
        If _ModifyPath <> "" OrElse Not _NoModify Then
          ' Created when a modify path exists or modifying is allowed (_NoModify False). With an
          ' empty _ModifyPath, the target is the application folder followed by a backslash.
          SC = IWshShell.CreateShortcut(String.Format("{0}\{1}.lnk", linkFolder, "Update " & AppTitle))
          SC.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ModifyPath)
          SC.Save()
        End If

        '===================================================================================================
        'Shortcut on the desktop

        SC = IWshShell.CreateShortcut(String.Format("{0}\{1}.lnk", Environment.GetFolderPath(Environment.SpecialFolder.Desktop), AppTitle))
        SC.TargetPath = String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ExecutorName)
        If _IconRelativePath <> Nothing Then
          SC.IconLocation = String.Format("{0}{1}", ApplicationFolderLocationOnHardDisk, _IconRelativePath)
        End If

        SC.Save()

      Catch ex As Exception
      End Try

    End Sub

    Public ReadOnly Property AppName(Optional ByVal WithExtension As Boolean = False) As String
      Get
        If WithExtension = True Then
          Return _ExecutorName
        Else
          ' Drops the last four characters to strip an extension, so Setup.exe gives Setup. Names
          ' shorter than four characters make Substring throw. This extension-free name is also
          ' the registry subkey name.
          Return _ExecutorName.Substring(0, _ExecutorName.Length - 4)
        End If
      End Get
    End Property

    Public Property ApplicationFolderLocationOnHardDisk As String
      Get
        Return _applicationFolderLocation
      End Get
      Set(value As String)
        _applicationFolderLocation = value
      End Set
    End Property

    Public ReadOnly Property AppContact As String
      Get
        Return _Contact
      End Get
    End Property

    Public ReadOnly Property AppHelpTelephone As String
      Get
        Return _HelpTelephone
      End Get
    End Property

    Public ReadOnly Property AppInstallDate As String
      Get

        ' Builds a yyyyMMdd-style string. The month and day pass through WrapString, which
        ' left-pads to two digits, so month 3 becomes 03. The year is used as is.
        Return Year(Now()) & WrapString(Month(Now), 2) & WrapString(DatePart(DateInterval.Day, Now), 2)
      End Get
    End Property

    Public ReadOnly Property AppURLInfoAbout As String
      Get
        Return _URLInfoAbout
      End Get
    End Property

    Public ReadOnly Property AppURLUpdateInfo As String
      Get
        Return _URLUpdateInfo
      End Get
    End Property

    Public ReadOnly Property AppHelpLink As String
      Get
        Return _HelpLink
      End Get
    End Property

    Public ReadOnly Property AppUninstallString As String
      Get
        ' Joined with a backslash, as the shortcuts join _UninstallString and _ModifyPath.
        Return String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _UninstallString)
      End Get
    End Property

    Public ReadOnly Property AppModifyPath As String
      Get
        Return String.Format("{0}\{1}", ApplicationFolderLocationOnHardDisk, _ModifyPath)
      End Get
    End Property

    Public ReadOnly Property AppReadme As String
      Get
        Return _Readme
      End Get
    End Property

    Public ReadOnly Property AppNoRepair As Byte
      Get
        ' VB converts True to 255 and False to 0 for Byte, and CreateRegistry stores the result as
        ' a DWord. AppNoModify and AppWindowsInstaller use the same conversion.
        Return CType(_NoRepair, Byte)
      End Get
    End Property

    Public ReadOnly Property AppNoModify As Byte
      Get
        Return CType(_NoModify, Byte)
      End Get
    End Property

    Public ReadOnly Property AppWindowsInstaller As Byte
      Get
        Return CType(_WindowsInstaller, Byte)
      End Get
    End Property

    Public ReadOnly Property AppLanguage As Byte
      Get
        Return _Language
      End Get
    End Property

    Public ReadOnly Property AppNameFullPath As String
      Get
        Return ApplicationFolderLocationOnHardDisk & "\" & AppName(True)
      End Get
    End Property

    ''' <summary>
    ''' Opens HKCU\SOFTWARE\Microsoft\Windows\CurrentVersion for writing and makes sure its
    ''' Uninstall subkey exists, along with a subkey named AppName() under it. It then writes the
    ''' uninstall values there and closes both keys.
    ''' </summary>
    Private Sub CreateRegistry()

      Dim sKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion"
      Dim oReg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(sKey, True)
      Try
        ' A missing Uninstall key is created, closed and reopened writable, because the key
        ' returned by CreateSubKey is closed at once. oReg is then swapped to the Uninstall key,
        ' so the code after this works one level down.
        Dim oRegUninst As RegistryKey = oReg.OpenSubKey("Uninstall", True)
        If IsNothing(oRegUninst) Then
          oReg.CreateSubKey("Uninstall").Close()
          oRegUninst = oReg.OpenSubKey("Uninstall", True)
        End If
        oReg.Close()
        oReg = oRegUninst
      Catch ex As Exception
        System.Diagnostics.Debug.Print(ex.Message)
      End Try

      Dim oRegAppNamePath As RegistryKey = Nothing

      Try
        ' Reuses an existing subkey for the same executable name, so a reinstall overwrites its
        ' values instead of adding a second entry.
        oRegAppNamePath = oReg.OpenSubKey(AppName(), True)
        If IsNothing(oRegAppNamePath) Then
          oReg.CreateSubKey(AppName()).Close()
          oRegAppNamePath = oReg.OpenSubKey(AppName(), True)
        End If

      Catch ex As Exception
      End Try

      ' All values share one Try. The first failure, such as a missing executable that
      ' GetVersionInfo and GetFileInfo need, skips every value after it.
      Try

        oRegAppNamePath.SetValue("DisplayVersion", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileVersion, RegistryValueKind.String)
        oRegAppNamePath.SetValue("DisplayIcon", AppNameFullPath, RegistryValueKind.String)
        oRegAppNamePath.SetValue("Contact", AppContact, RegistryValueKind.String)
        oRegAppNamePath.SetValue("Comments", FileVersionInfo.GetVersionInfo(AppNameFullPath).Comments, RegistryValueKind.String)
        oRegAppNamePath.SetValue("HelpTelephone", AppHelpTelephone, RegistryValueKind.String)
        oRegAppNamePath.SetValue("InstallDate", AppInstallDate, RegistryValueKind.String)
        oRegAppNamePath.SetValue("InstallLocation", ApplicationFolderLocationOnHardDisk, RegistryValueKind.String)
        oRegAppNamePath.SetValue("InstallSource", System.Windows.Forms.Application.StartupPath, RegistryValueKind.String)
        oRegAppNamePath.SetValue("Publisher", FileVersionInfo.GetVersionInfo(AppNameFullPath).CompanyName, RegistryValueKind.String)
        ' Size is text: bytes divided by 1024*1024, two decimals, then " MB ". For example,
        ' 5242880 bytes gives 5.00 MB, with separators following the current culture.
        oRegAppNamePath.SetValue("Size", FormatNumber(My.Computer.FileSystem.GetFileInfo(AppNameFullPath).Length / (1024 * 1024), 2) & " MB ", RegistryValueKind.String)
        oRegAppNamePath.SetValue("URLInfoAbout", AppURLInfoAbout, RegistryValueKind.String)
        oRegAppNamePath.SetValue("DisplayName", AppTitle, RegistryValueKind.String)
        oRegAppNamePath.SetValue("URLUpdateInfo", AppURLUpdateInfo, RegistryValueKind.String)
        oRegAppNamePath.SetValue("HelpLink", AppHelpLink, RegistryValueKind.String)
        oRegAppNamePath.SetValue("UninstallString", AppUninstallString, RegistryValueKind.String)
        oRegAppNamePath.SetValue("ModifyPath", AppModifyPath, RegistryValueKind.String)
        oRegAppNamePath.SetValue("Readme", AppReadme, RegistryValueKind.String)

        oRegAppNamePath.SetValue("NoRepair", AppNoRepair, RegistryValueKind.DWord)
        oRegAppNamePath.SetValue("NoModify", AppNoModify, RegistryValueKind.DWord)
        Try
          ' The size in kilobytes, rounded: 1536000 bytes gives 1500. Its own Try keeps a failure
          ' here from skipping the version and language values that follow.
          oRegAppNamePath.SetValue("EstimatedSize", Math.Round(FileIO.FileSystem.GetFileInfo(AppNameFullPath).Length / 1024, 0), RegistryValueKind.DWord)
        Catch ex As Exception
        End Try
        oRegAppNamePath.SetValue("VersionMajor", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileMajorPart, RegistryValueKind.DWord)
        oRegAppNamePath.SetValue("VersionMinor", FileVersionInfo.GetVersionInfo(AppNameFullPath).FileMinorPart, RegistryValueKind.DWord)

        oRegAppNamePath.SetValue("WindowsInstaller", AppWindowsInstaller, RegistryValueKind.DWord)
        oRegAppNamePath.SetValue("Language", AppLanguage, RegistryValueKind.DWord)

      Catch ex As Exception
      End Try

      oRegAppNamePath.Close()
      oReg.Close()

    End Sub

    ''' <summary>
    ''' Pads StrWrap with Wrapper up to ExpectedDigits characters. WrapFront False pads on the left
    ''' (3 becomes 03), and True pads on the right (3 becomes 30). Strings already long enough come
    ''' back unchanged.
    ''' </summary>
    Private Function WrapString(ByVal StrWrap As String, Optional ByVal ExpectedDigits As Byte = 2, Optional ByVal WrapFront As Boolean = False, Optional ByVal Wrapper As Char = "0"c) As String
      If StrWrap.Length < ExpectedDigits Then
        If WrapFront = True Then
          Return StrWrap & StrDup(ExpectedDigits - StrWrap.Length, Wrapper)
        Else
          Return StrDup(ExpectedDigits - StrWrap.Length, Wrapper) & StrWrap
        End If
      End If
      Return StrWrap
    End Function

    Private _ExecutorName, _Contact, _URLInfoAbout, _URLUpdateInfo, _HelpLink, _UninstallString, _ModifyPath As String
    Private _Readme As String = Nothing

    Private _HelpTelephone As String = Nothing
    Private _NoRepair As Boolean = True
    Private _NoModify As Boolean = True
    Private _WindowsInstaller As Boolean = True
    Private _Language As Byte = 0
    Private AppTitle As String
    Private _applicationFolderLocation As String

  End Class

End Namespace
