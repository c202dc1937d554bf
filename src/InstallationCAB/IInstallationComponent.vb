' Describes one installable component: its name, its setup file path or download location, how it
' is installed, whether it is the main application or mandatory, and the checker and command-line
' support attached to it.
Namespace InstallationCAB
  Public Interface IInstallationComponent

    Enum InstallationMode
      InstallLocal
      DownloadAndInstall
      PromptDownloadAndQuit
    End Enum

    Enum InstallationStatus
      PENDING
      INSTALLING
      FAILED
      INSTALLED
    End Enum

    ReadOnly Property DisplayName As String
    ReadOnly Property LocalSetupFileFullPath As String
    ReadOnly Property IsMainApplication As Boolean
    ReadOnly Property DownloadURL As String
    ReadOnly Property InstallMode As InstallationMode
    ReadOnly Property Supports32Bit As Boolean
    ReadOnly Property IsMandatory As Boolean
    ReadOnly Property InstallationMonitor As ComponentInstalledChecker
    ReadOnly Property CommandLineHandler As CommandLineInstallationSupport

  End Interface
End Namespace
