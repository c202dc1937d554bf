' Holds one installable component and picks its setup source once, at construction. The path
' constructors choose between a 64-bit and a 32-bit path or URL according to the operating system.
' They store the choice as LocalSetupFileFullPath and build a CommandLineInstallationSupport
' around it, and DownloadURL returns that same value. The name-only constructor describes the main
' application and leaves the path and command-line handler as Nothing. No constructor sets the
' installation checker; it is attached later through SetInstallationMonitor.
Imports EPRO.Library.v4.Shell.OperatingSystem
Namespace InstallationCAB
  Public Class InstallationComponent
    Implements IInstallationComponent

    Public Sub New(pDisplayName As String)
      ' Main-application form: mandatory, installed locally, with no setup path.
      Me.__DisplayName = pDisplayName
      Me.___IsMainApplication = True
      Me.___IsMandatory = True
      Me.___InstallMode = IInstallationComponent.InstallationMode.InstallLocal
    End Sub

    Public Sub New(pDisplayName As String,
                   pPathOrURL As String,
                   Optional pInstallMode As IInstallationComponent.InstallationMode = IInstallationComponent.InstallationMode.InstallLocal,
                   Optional pIsMandatory As Boolean = True
                   )
      ' One path serves both bitnesses, so the 32-bit choice below yields the same value.
      Me.New(pDisplayName, pPathOrURL, pPathOrURL, pInstallMode, pIsMandatory)
    End Sub

    Public Sub New(pDisplayName As String,
                   pPathOrURL As String,
                   ppPathOrURL32bit As String,
                   Optional pInstallMode As IInstallationComponent.InstallationMode = IInstallationComponent.InstallationMode.InstallLocal,
                   Optional pIsMandatory As Boolean = True
                   )

      Me.__DisplayName = pDisplayName
      Me.__PathOrURL64bit = pPathOrURL
      Me.___InstallMode = pInstallMode
      Me.__PathOrURL32bit = ppPathOrURL32bit
      ' IsMainApplication stays at its default of False for components built this way.
      Me.___IsMandatory = pIsMandatory

      ' The 64-bit path is the default. The 32-bit path replaces it only when isThis64BitOS()
      ' reports False and a non-empty 32-bit path exists. On a 32-bit system with an empty 32-bit
      ' path, the 64-bit path is kept.
      Me.___LocalSetupFileFullPath = Me.__PathOrURL64bit
      If Not isThis64BitOS() AndAlso Me.Supports32Bit Then
        Me.___LocalSetupFileFullPath = Me.__PathOrURL32bit
      End If
      ' Built from the path once it is settled. SetCommandLineHandler can replace it later.
      Me.__CommandLineHandler = New CommandLineInstallationSupport(Me.LocalSetupFileFullPath)

    End Sub

    Public ReadOnly Property DisplayName As String Implements IInstallationComponent.DisplayName
      Get
        Return Me.__DisplayName
      End Get
    End Property

    Public ReadOnly Property DownloadURL As String Implements IInstallationComponent.DownloadURL
      Get
        Return Me.LocalSetupFileFullPath
      End Get
    End Property

    Public ReadOnly Property InstallMode As IInstallationComponent.InstallationMode Implements IInstallationComponent.InstallMode
      Get
        Return Me.___InstallMode
      End Get
    End Property

    Public ReadOnly Property IsMainApplication As Boolean Implements IInstallationComponent.IsMainApplication
      Get
        Return Me.___IsMainApplication
      End Get
    End Property

    Public ReadOnly Property IsMandatory As Boolean Implements IInstallationComponent.IsMandatory
      Get
        Return Me.___IsMandatory
      End Get
    End Property

    Public ReadOnly Property LocalSetupFileFullPath As String Implements IInstallationComponent.LocalSetupFileFullPath
      Get
        Return Me.___LocalSetupFileFullPath
      End Get
    End Property

    Public ReadOnly Property Supports32Bit As Boolean Implements IInstallationComponent.Supports32Bit
      Get
        ' Both Nothing and the empty string count as no 32-bit support.
        Return Not (Me.__PathOrURL32bit Is Nothing OrElse Me.__PathOrURL32bit = String.Empty)
      End Get
    End Property

    Public Sub SetInstallationMonitor(pInstallationMonitor As ComponentInstalledChecker)
      Me.__InstallationMonitor = pInstallationMonitor
    End Sub

    Public ReadOnly Property InstallationMonitor As ComponentInstalledChecker Implements IInstallationComponent.InstallationMonitor
      Get
        Return Me.__InstallationMonitor
      End Get
    End Property

    Public Sub SetCommandLineHandler(pCommandLineHandler As CommandLineInstallationSupport)
      Me.__CommandLineHandler = pCommandLineHandler
    End Sub

    Public ReadOnly Property CommandLineHandler As CommandLineInstallationSupport Implements IInstallationComponent.CommandLineHandler
      Get
        Return Me.__CommandLineHandler
      End Get
    End Property

#Region "Needs Review ?"
#Disable Warning
    Private __PathOrURL32bit, __PathOrURL64bit, __DisplayName As String
    Private ___IsMainApplication As Boolean
    Private ___LocalSetupFileFullPath As String
    Private ___InstallMode As IInstallationComponent.InstallationMode
    Private ___IsMandatory As Boolean
    Private __InstallationMonitor As ComponentInstalledChecker
    Private __CommandLineHandler As CommandLineInstallationSupport

#Enable Warning
#End Region

  End Class
End Namespace
