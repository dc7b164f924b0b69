Imports System.Configuration
Imports System.IO

Namespace Cleaner

#Region "Option settings"
''' <summary>
''' The choices of the options page, shared by the pages of one wizard.
''' </summary>
Public Class OptionSettings
    ''' <summary>Delete the scheduled tasks (with the folders and logs).</summary>
    Public Property flongDelFoldLog() As Boolean
    ''' <summary>Delete the scheduled tasks and the temporary folders.</summary>
    Public Property flongCleanUpActions() As Boolean
    ''' <summary>Delete the stored credentials of the scheduled tasks.</summary>
    Public Property fscheduleTaskList() As Boolean
    ''' <summary>Delete the log files too (with the temporary folders).</summary>
    Public Property fchkDeleteTemporaryFiles() As Boolean
End Class
#End Region

#Region "Process status"
''' <summary>
''' A process that reports its status.
''' </summary>
Public Interface IProcessStatus
    Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusEventArgs)
End Interface

''' <summary>
''' The status text and the percentage completed (0 to 100) of a process.
''' </summary>
Public Class ProcessStatusEventArgs
    Inherits EventArgs

    Public ReadOnly Property StatusText() As String
    Public ReadOnly Property PercentageCompleted() As Integer

    Public Sub New(ByVal statusText As String)
        Me.New(statusText, 0)
    End Sub

    Public Sub New(ByVal statusText As String, ByVal percentageCompleted As Integer)
        Me.StatusText = statusText
        Me.PercentageCompleted = percentageCompleted
    End Sub
End Class
#End Region

#Region "Cleaner"
''' <summary>
''' The steps of the cleanup, as the diagnostics log names them.
''' </summary>
Public Enum MBCleanerTaskLogDetails
    MBCleanerCommon
    MBCleanerDeleteTaskSchedule
    MBCleanerDeleteCredentialForScheduler
    MBCleanerDeleteTempFile
End Enum

''' <summary>
''' The names and folders the cleanup works on. The folders lie under the data folder of the
''' "DataFolder" setting (appSettings of the program's .config), by default XPlica in the common
''' application data: the task folders and temporary folders under ComputerTasks, the logs under Logs.
''' </summary>
Public NotInheritable Class XPlicaTaskCleaner
    Public Const PLEASE_RUN_THE_APPLICATION_AS_ADMINISTRATOR As String = "Please run the application as administrator."
    ''' <summary>The scheduler is reached as the current user (no user name and password).</summary>
    Public Const TASKSCHEDULER_USERNAME As String = ""
    Public Const TASKSCHEDULER_PASSWORD As String = ""
    Public Const DIAGNOSTIC_LOG_FILENAME As String = "XPlicaCleanerDiagnostics.log"
    Public Const TASK_LOG_FILENAME As String = "XPlicaTask.log"
    Public Const COMPUTER_TASK_DIRECTORY_NAME As String = "ComputerTasks"

    Private Shared m_dataFolder As String = ConfigurationManager.AppSettings("DataFolder")

    Private Sub New()
    End Sub

    Public Shared Property DataFolder() As String
        Get
            If String.IsNullOrEmpty(m_dataFolder) Then
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "XPlica")
            End If
            Return m_dataFolder
        End Get
        Set(ByVal value As String)
            m_dataFolder = value
        End Set
    End Property

    ''' <summary>The folder emptied and removed when nothing is left in it.</summary>
    Public Shared ReadOnly Property ComputerTaskPath() As String
        Get
            Return Path.Combine(DataFolder, COMPUTER_TASK_DIRECTORY_NAME)
        End Get
    End Property

    ''' <summary>One subfolder per task, named after the task.</summary>
    Public Shared ReadOnly Property RamDriveDriver() As String
        Get
            Return Path.Combine(ComputerTaskPath, "RamDrive")
        End Get
    End Property

    Public Shared ReadOnly Property BatchFilePath() As String
        Get
            Return Path.Combine(ComputerTaskPath, "Batch")
        End Get
    End Property

    Public Shared ReadOnly Property LogFileArchivePath() As String
        Get
            Return Path.Combine(ComputerTaskPath, "LogArchive")
        End Get
    End Property

    Public Shared ReadOnly Property ReportFilePath() As String
        Get
            Return Path.Combine(ComputerTaskPath, "Reports")
        End Get
    End Property

    Public Shared ReadOnly Property XPlicaCleanerTempFilesPath() As String
        Get
            Return Path.Combine(ComputerTaskPath, "Temp")
        End Get
    End Property

    ''' <summary>The folder of the diagnostics log and the task log.</summary>
    Public Shared ReadOnly Property LogFilePath() As String
        Get
            Return Path.Combine(DataFolder, "Logs")
        End Get
    End Property
End Class
#End Region

End Namespace
