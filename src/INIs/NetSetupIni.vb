' Wraps an INI configuration file so that each setting in its GENERAL section is exposed as a
' string property, and copies settings from one such file to another. Every NetSetupIni getter
' reads from a cached IniReader. Every setter writes its key through Settings.WRITE_APP_CONFIG and
' then rebuilds that reader, so the cache and the file stay in step only because each write is
' followed by a reload. IIniUpgrader.Upgrade works through the IIniUpgradable interface: it reads
' keys from one instance's reader, writes the missing ones into the other's file, then reloads the
' destination. NetSetupIni___AddOn is a smaller wrapper with the same write-then-reload cycle over
' two keys, and it returns raw values.
Imports EPRO.Library.v3._5.AppConfigurations
Imports EPRO.Library.v3._5.Objects

Namespace INIs
    ''' <summary>
    ''' Exposes what Upgrade needs from a settings file: a reader to list and fetch keys, the
    ''' section and file path to write into, and a way to refresh that reader after writing.
    ''' </summary>
    Public Interface IIniUpgradable
        ReadOnly Property Reader() As IniReader
        ReadOnly Property INISectionName() As String
        ReadOnly Property INIFileFullPath() As String
        Sub ReloadIniFile()

        ''' <summary>
        ''' Holds the shared Upgrade helper and keeps no state of its own; because it is nested in
        ''' the interface, callers reach it as IIniUpgradable.IIniUpgrader.Upgrade.
        ''' </summary>
        Structure IIniUpgrader
            ''' <summary>
            ''' Adds to dstINI every key of srcINI that dstINI lacks and keeps dstINI's existing
            ''' values. Example: src holds A=1 and B=2 and dst holds B=9; only A=1 is written and B
            ''' stays 9. Returns True once the copy and reload finish, and False on a null argument
            ''' or any exception.
            ''' </summary>
            Public Shared Function Upgrade(ByVal srcINI As IIniUpgradable, ByVal dstINI As IIniUpgradable) As Boolean
                Try

                    ' This check runs before anything touches Reader, so a missing side returns
                    ' False without an exception being logged.
                    If srcINI Is Nothing OrElse dstINI Is Nothing Then Return False

                    ' Keys and values come from the source reader's cached contents, not from a
                    ' fresh read of the file, so the source must already be loaded before Upgrade
                    ' is called.
                    For Each pk In srcINI.Reader.Keys

                        ' The destination reader is not reloaded inside the loop, so this check
                        ' sees dst's keys as they were before Upgrade began. A new
                        ' IEqualityComparerIgnoreCase is built for each key.
                        If dstINI.Reader.Keys.Contains(pk, New IEqualityComparerIgnoreCase) Then Continue For

                        ' Writes go to the destination's own section and file path; the source's
                        ' section name plays no part in where values land.
                        Settings.WRITE_APP_CONFIG(dstINI.INISectionName, pk, srcINI.Reader.getValue(pk), dstINI.INIFileFullPath)
                    Next

                    ' This reload is what makes dstINI.Reader show the copied keys; without it,
                    ' later reads on dst return the pre-upgrade contents. An exception thrown
                    ' inside the loop skips this reload.
                    dstINI.ReloadIniFile()

                    Return True

                Catch ex As Exception
                    ' The failure is logged and reported as False rather than rethrown, so callers
                    ' must check the result.
                    Program.Logger.Print("Error Occurred While Upgrading Ini", ex)
                    Return False
                End Try
            End Function
        End Structure
    End Interface

    ''' <summary>
    ''' Each settings property reads and writes the key of the same name in the GENERAL section.
    ''' Getters take an optional fallback that is returned when the stored value is blank, and
    ''' setters persist the value at once and reread the file.
    ''' </summary>
    Public NotInheritable Class NetSetupIni : Implements IIniUpgradable
        ''' <summary>
        ''' Every setter uses this section, and INISectionName returns it, so Upgrade writes into
        ''' this section when an instance of this class is the destination.
        ''' </summary>
        Public Const INI_SECTION As String = "GENERAL"

        ''' <summary>
        ''' Cached reader for the file. ReloadIniFile replaces it wholesale and nothing edits it in
        ''' place, so it reflects the file as of the last reload.
        ''' </summary>
        Private ___IniLoaded As IniReader
        Public Readonly Property INIFileFullPath As String Implements IIniUpgradable.INIFileFullPath
            Get
                Return Me.____INIFileFullPath
            End Get
        End Property
        ''' <summary>
        ''' Set once by the constructor, then read by every setter and by ReloadIniFile.
        ''' </summary>
        Private ____INIFileFullPath As String

        Public Readonly Property INISectionName As String Implements IIniUpgradable.INISectionName
            Get
                ' Returns the constant rather than a per-instance value, so every NetSetupIni
                ' instance reports the same section.
                Return NetSetUp.INIs.NetSetupIni.INI_SECTION
            End Get
        End Property


        ''' <summary>
        ''' Hands out the cached reader itself; Upgrade enumerates its Keys, so what it sees is only
        ''' as fresh as the last reload.
        ''' </summary>
        Public Readonly Property Reader As IniReader Implements IIniUpgradable.Reader
            Get
                Return ___IniLoaded
            End Get
        End Property

        ''' <summary>
        '''  Key: InstallFonts
        ''' </summary>
        Public Property InstallFonts(Optional ByVal pDefaultValue As String = "") As String
            Get
                ' Reads from the cached reader, not the file, so a change made to the file by
                ' other code shows up only after ReloadIniFile.
                Dim ___Value__ As String = ___IniLoaded.getValue("InstallFonts")
                ' Blank or whitespace-only values fall back to pDefaultValue, and any other value
                ' is returned untrimmed. Example: a stored "   " with default "No" gives "No",
                ' while a stored " Yes " gives " Yes ".
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                ' Writes straight to the file under GENERAL, and the reload below refreshes the
                ' cache; without that reload, the getter would keep returning the old value.
                Settings.WRITE_APP_CONFIG(INI_SECTION, "InstallFonts", value, INIFileFullPath)
                ' The whole file is reread on every set, so setting several properties in a row
                ' costs one full parse each.
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: FontsFolderRelativePath
        ''' </summary>
        Public Property FontsFolderRelativePath(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("FontsFolderRelativePath")
                ' Follows the same fallback rule: a non-blank stored value always wins over the
                ' default passed in.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                ' Persists and then reloads, so a read right after this set sees the new value.
                Settings.WRITE_APP_CONFIG(INI_SECTION, "FontsFolderRelativePath", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: InstallSQLServer
        ''' </summary>
        Public Property InstallSQLServer(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("InstallSQLServer")
                ' Comes back as plain text; nothing here parses the stored flag, so its
                ' interpretation is left to the caller.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "InstallSQLServer", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: SQLServerName
        ''' </summary>
        Public Property SQLServerName(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("SQLServerName")
                ' Example: a stored "" with pDefaultValue "." returns ".".
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "SQLServerName", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: SQLServerDisplayNameInRegistry
        ''' </summary>
        Public Property SQLServerDisplayNameInRegistry(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("SQLServerDisplayNameInRegistry")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "SQLServerDisplayNameInRegistry", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: SQLServerDownloadURL32
        ''' </summary>
        Public Property SQLServerDownloadURL32(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("SQLServerDownloadURL32")
                ' The 32 and 64 keys are stored separately, and nothing in this class chooses
                ' between them.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "SQLServerDownloadURL32", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: SQLServerDownloadURL64
        ''' </summary>
        Public Property SQLServerDownloadURL64(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("SQLServerDownloadURL64")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "SQLServerDownloadURL64", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ApplicationSetUpPacKageRelativeFolder
        ''' </summary>
        Public Property ApplicationSetUpPacKageRelativeFolder(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ApplicationSetUpPacKageRelativeFolder")
                ' The value is returned exactly as stored; no path is combined or checked here.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ApplicationSetUpPacKageRelativeFolder", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ApplicationExecutorNameWithExtension
        ''' </summary>
        Public Property ApplicationExecutorNameWithExtension(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ApplicationExecutorNameWithExtension")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ApplicationExecutorNameWithExtension", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ApplicationProductTitle
        ''' </summary>
        Public Property ApplicationProductTitle(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ApplicationProductTitle")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ApplicationProductTitle", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyName
        ''' </summary>
        Public Property CompanyName(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyName")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyName", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyWebsiteURL
        ''' </summary>
        Public Property CompanyWebsiteURL(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyWebsiteURL")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyWebsiteURL", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyContact
        ''' </summary>
        Public Property CompanyContact(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyContact")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyContact", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyURLAboutUS
        ''' </summary>
        Public Property CompanyURLAboutUS(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyURLAboutUS")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyURLAboutUS", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyUpdateSoftwareURL
        ''' </summary>
        Public Property CompanyUpdateSoftwareURL(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyUpdateSoftwareURL")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyUpdateSoftwareURL", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyHelpURL
        ''' </summary>
        Public Property CompanyHelpURL(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyHelpURL")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyHelpURL", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CompanyPhoneNumber
        ''' </summary>
        Public Property CompanyPhoneNumber(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CompanyPhoneNumber")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CompanyPhoneNumber", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: AppReadMeURL
        ''' </summary>
        Public Property AppReadMeURL(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("AppReadMeURL")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "AppReadMeURL", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ShouldUpdaterBeIncluded
        ''' </summary>
        Public Property ShouldUpdaterBeIncluded(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ShouldUpdaterBeIncluded")
                ' A yes/no style setting kept as text. A stored "0" is not blank, so "0" is
                ' returned and any default is ignored.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ShouldUpdaterBeIncluded", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: UpdaterRelativeFolder
        ''' </summary>
        Public Property UpdaterRelativeFolder(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("UpdaterRelativeFolder")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "UpdaterRelativeFolder", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property

        ''' <summary>
        ''' Key: UninstallerRelativeFolder
        ''' </summary>
        Public Property UninstallerRelativeFolder(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("UninstallerRelativeFolder")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "UninstallerRelativeFolder", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: IconRelativeFilePath
        ''' </summary>
        Public Property IconRelativeFilePath(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("IconRelativeFilePath")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "IconRelativeFilePath", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: BackUpAppConfigFiles
        ''' </summary>
        Public Property BackUpAppConfigFiles(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("BackUpAppConfigFiles")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "BackUpAppConfigFiles", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: AppFilesAndFoldersToBackUpReferencePath
        ''' </summary>
        Public Property AppFilesAndFoldersToBackUpReferencePath(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("AppFilesAndFoldersToBackUpReferencePath")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "AppFilesAndFoldersToBackUpReferencePath", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ForceCertificatesInstallation
        ''' </summary>
        Public Property ForceCertificatesInstallation(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ForceCertificatesInstallation")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ForceCertificatesInstallation", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: CertificatesRelativePath
        ''' </summary>
        Public Property CertificatesRelativePath(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("CertificatesRelativePath")
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "CertificatesRelativePath", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: isNetSetupInSilentMode
        ''' </summary>
        Public Property isNetSetupInSilentMode(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("isNetSetupInSilentMode")
                ' A stored value of only spaces counts as unset here and yields pDefaultValue.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "isNetSetupInSilentMode", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ApplicationGUID
        ''' </summary>
        Public Property ApplicationGUID(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ApplicationGUID")
                ' No format check is done on the stored value before it is returned.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ApplicationGUID", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Key: ForceRunAppAtStartUpForNetSetup
        ''' </summary>
        Public Property ForceRunAppAtStartUpForNetSetup(Optional ByVal pDefaultValue As String = "") As String
            Get
                Dim ___Value__ As String = ___IniLoaded.getValue("ForceRunAppAtStartUpForNetSetup")
                ' Same read path as the other settings: cached reader first, then the
                ' blank-to-default rule.
                Return If(___Value__.Trim = "", pDefaultValue, ___Value__)
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ForceRunAppAtStartUpForNetSetup", value, INIFileFullPath)
                ReloadIniFile()
            End Set
        End Property
        ''' <summary>
        ''' Builds a fresh IniReader over INIFileFullPath and swaps it in. The setters, the
        ''' constructor and Upgrade all rely on this call to bring the cache in line with the file.
        ''' </summary>
        Public Sub ReloadIniFile() Implements IIniUpgradable.ReloadIniFile
            ___IniLoaded = New IniReader(INIFileFullPath,
                                         "=",
                                         "\r\n",
                                         True,
                                         "REM",
                                         "[", ";")
        End Sub

        Public Sub New(ByVal pIniFileFullPath As String)
            ' The path must be stored before ReloadIniFile runs, because that call reads it
            ' through INIFileFullPath.
            ____INIFileFullPath = pIniFileFullPath

            ReloadIniFile()
        End Sub
    End Class

    ''' <summary>
    ''' A separate wrapper over the same GENERAL section for two keys. It does not implement
    ''' IIniUpgradable, so it cannot take part in Upgrade, and its getters return values as stored
    ''' with no default.
    ''' </summary>
    Public NotInheritable Class NetSetupIni___AddOn

        ''' <summary>
        ''' Replaced wholesale by LoadIniFile after each set, just as NetSetupIni replaces its own
        ''' reader.
        ''' </summary>
        Private ___IniLoaded As IniReader

        Public Readonly Property INIFileFullPath As String
            Get
                Return Me.____INIFileFullPath
            End Get
        End Property

        Private ____INIFileFullPath As String
        Public Const INI_SECTION As String = "GENERAL"

        ''' <summary>
        ''' 'RunNetSetupInSilentMode'
        ''' </summary>
        Public Property RunNetSetupInSilentMode() As String
            Get
                ' Returns whatever the reader yields, blank included; unlike NetSetupIni, there is
                ' no fallback value.
                Return ___IniLoaded.getValue("RunNetSetupInSilentMode")
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "RunNetSetupInSilentMode", value, INIFileFullPath)
                ' Reloading after the write is what lets the getter see the new value.
                LoadIniFile()
            End Set
        End Property

        ''' <summary>
        ''' 'ApplicationGUID'
        ''' </summary>
        Public Property ApplicationGUID() As String
            Get
                ' Reads the same key name as NetSetupIni.ApplicationGUID, so two wrappers pointed
                ' at one file report the same value once each has reloaded.
                Return ___IniLoaded.getValue("ApplicationGUID")
            End Get
            Set(ByVal value As String)
                Settings.WRITE_APP_CONFIG(INI_SECTION, "ApplicationGUID", value, INIFileFullPath)
                LoadIniFile()
            End Set
        End Property

        ''' <summary>
        ''' Uses the same reader arguments as NetSetupIni.ReloadIniFile, so both classes parse the
        ''' file alike.
        ''' </summary>
        Public Sub LoadIniFile()
            ___IniLoaded = New IniReader(INIFileFullPath,
                                         "=",
                                         "\r\n",
                                         True,
                                         "REM",
                                         "[", ";")
        End Sub

        Public Sub New(ByVal pIniFileFullPath As String)
            ' The path is assigned before loading because LoadIniFile reads it.
            ____INIFileFullPath = pIniFileFullPath

            LoadIniFile()
        End Sub
    End Class

End Namespace
