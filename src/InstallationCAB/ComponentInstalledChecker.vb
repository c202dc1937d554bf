' Decides whether a component is already present on the machine using one of three rules fixed at
' construction: every listed file exists, every listed folder exists, or a registry lookup by a
' display-name fragment succeeds. The shorter constructors all chain into the four-argument one,
' which stores the rule and the fragment and copies the file and folder arrays into lists.
' IsInstalled evaluates the rule afresh on each read, so its answer follows the disk or registry
' at that moment.
Namespace InstallationCAB
  Public Class ComponentInstalledChecker

    Private FilesToCheck As List(Of String)
    Private FoldersToCheck As List(Of String)

    Public Sub New(pRegistryDiplayNamePart As String)
      ' A bare string selects the registry rule, and the file and folder lists stay empty.
      Me.New(ComponentInstalledCheckerRule.CHECK_WINDOWS_REGISTRY, pRegistryDiplayNamePart)
    End Sub

    Public Sub New(pInstalledCheckerRule As ComponentInstalledCheckerRule, pCheckForFiles As String(), pCheckForFolders As String())
      Me.New(pInstalledCheckerRule, "", pCheckForFiles, pCheckForFolders)
    End Sub

    Public Sub New(pCheckForFiles As String())
      ' A bare array selects the files rule, with no folders and an empty registry fragment.
      Me.New(ComponentInstalledCheckerRule.CHECK__FILES__AVAILABILITY, "", pCheckForFiles, Nothing)
    End Sub

    Public Sub New(pInstalledCheckerRule As ComponentInstalledCheckerRule,
                   Optional pRegistryDiplayNamePart As String = "",
                   Optional pCheckForFiles As String() = Nothing,
                   Optional pCheckForFolders As String() = Nothing
                   )

      Me.___InstalledCheckerRule = pInstalledCheckerRule
      Me.__RegistryDiplayNamePart = pRegistryDiplayNamePart

      Me.FilesToCheck = New List(Of String)
      ' Nothing becomes an empty list, so IsInstalled always has a list to iterate.
      If Not pCheckForFiles Is Nothing Then
        Me.FilesToCheck = pCheckForFiles.ToList
      End If

      Me.FoldersToCheck = New List(Of String)
      If Not pCheckForFolders Is Nothing Then
        Me.FoldersToCheck = pCheckForFolders.ToList
      End If

    End Sub

    Public ReadOnly Property RegistryDiplayNamePart As String
      Get
        Return Me.__RegistryDiplayNamePart
      End Get
    End Property

    Public ReadOnly Property InstalledCheckerRule As ComponentInstalledCheckerRule
      Get
        Return Me.___InstalledCheckerRule
      End Get
    End Property

    Public ReadOnly Property IsInstalled As Boolean
      Get
        Select Case Me.InstalledCheckerRule
          Case ComponentInstalledCheckerRule.CHECK__FILES__AVAILABILITY
            ' One missing entry is enough for False. An empty list passes the loop and falls
            ' through to True.
            For Each lFileName As String In Me.FilesToCheck
              If Not IO.File.Exists(lFileName) Then Return False
            Next
          Case ComponentInstalledCheckerRule.CHECK__FOLDERS__AVAILABILITY
            For Each lFileName As String In Me.FoldersToCheck
              If Not IO.Directory.Exists(lFileName) Then Return False
            Next
          Case ComponentInstalledCheckerRule.CHECK_WINDOWS_REGISTRY
            Return EPRO.Library.v4.Shell.OperatingSystem.IsApplicationInstalled(RegistryDiplayNamePart)
        End Select

        Return True
      End Get
    End Property

    Public Enum ComponentInstalledCheckerRule
      CHECK_WINDOWS_REGISTRY
      CHECK__FILES__AVAILABILITY
      CHECK__FOLDERS__AVAILABILITY
    End Enum

#Region "Needs Review ?"
#Disable Warning
    Private ___InstalledCheckerRule As ComponentInstalledCheckerRule
    Private __RegistryDiplayNamePart As String
#Enable Warning
#End Region

  End Class
End Namespace
