' Program entry point: it sets the config file path to sit beside the executable, then passes a
' new main form to ApplicationFramework. The module also exposes the executable's folder and a
' shared file logger.
Imports NetSetUp.Modules
Imports System.IO
Imports System.Windows.Forms

Namespace Modules
Module basMain

    Public Const INI_FILE_INSTALLER_SECTION As String = "Installer"
    Public Const INI_FILE_SQL_SERVER_SECTION As String = "SQLServer"
    ''' <summary>
    ''' Nothing until Main assigns it, so code reading it must run after Main starts.
    ''' </summary>
    Public APPLICATION_CONFIG_FILE_PATH As String
    Public Const WINDOWS_TEMP_FOLDER As String = "C:\Windows\Temp"
    Public Const APPLICATION_COMMAND_DELIMITER As String = "-"
    
    Enum WaitingInstallationComponents As Integer

        SQLServer
    End Enum
    
    Private Logger As Log1 = New Log1(GetType(basMain)).Load(Log1.Modes.FILE, True)
    
    <STAThread>
    Sub Main()
        ' An executable in C:\App gives C:\App\netsetup.ini.
        APPLICATION_CONFIG_FILE_PATH = String.Format("{0}\netsetup.ini", ApplicationPath)
        
        Dim applicationFw As New ApplicationFramework(New NetSetUp.Forms.FrmMain, ApplicationFramework.ShutdownModes.CLOSE_WHEN_LAST_FORM_CLOSES, True, True)
        
    End Sub
    
    Public ReadOnly Property ApplicationPath As String

        Get
            Return FileIO.FileSystem.GetParentPath(Application.ExecutablePath)
        End Get
    End Property
    
    Public ReadOnly Property MyLogFile As Log1

        Get
            Return Logger
        End Get
    End Property
End Module
End Namespace
