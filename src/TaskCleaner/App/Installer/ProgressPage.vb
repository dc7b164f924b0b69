Imports Pelvera.Office.Application.WindowsManagement
Imports System.IO
Imports Wizard
Imports Cleaner
Imports Contracts

Imports Pelvera.Office.Application.Schedule
Imports System.Threading

Namespace App.Installer
''' <summary>
''' Page that runs the cleanup on a worker thread and shows its own status events, since InitState
''' is this same instance.
''' </summary>
Friend Class ProgressPage

#Region "Common Code For All Views"
    Inherits WizardPage
    Implements IWizardView
    Implements IProcessStatus

#Region "Declarations"
    ''' <summary>
    ''' Cancel is allowed until the process starts
    ''' </summary>
    Private m_supportsCancel As Boolean = True

    ''' <summary>
    ''' Finish is allowed until the process starts and again when it ends
    ''' </summary>
    Private m_supportsFinish As Boolean = True

    ''' <summary>
    ''' Back is allowed until the process starts
    ''' </summary>
    Private m_supportsBack As Boolean = True

    ''' <summary>
    ''' Process state whose status updates are shown on this view
    ''' </summary>
    Private WithEvents InitState As IProcessStatus = Me

    ''' <summary>
    ''' The option settings the work follows
    ''' </summary>
    Friend optionSettings As OptionSettings

    ''' <summary>
    ''' Wizard that is refreshed when the process ends
    ''' </summary>
    Private enclosingWizard As IRefreshable

    ''' <summary>
    ''' Raised when the status of the process changes
    ''' </summary>
    Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusEventArgs) Implements IProcessStatus.ProcessStatusUpdate

#End Region

#Region "Initiation"


    ''' <summary>
    ''' Creates the view
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal viewName As String, ByVal settings As OptionSettings, ByVal wizard As IRefreshable)
        ' The base constructor takes the view name; the settings and wizard are stored before the
        ' controls are built.
        MyBase.New(viewName)
        Me.optionSettings = settings
        Me.enclosingWizard = wizard
        InitializeComponent()
    End Sub

#End Region

#Region "Operation Process"

    ''' <summary>
    ''' TaskSchedule Description :
    ''' Support cancel while task schedule process 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardView.SupportsCancel
        Get
            ' Turned off by StartWork and never turned back on, so cancel is offered only before
            ' the work starts.
            Return m_supportsCancel
        End Get
    End Property

    ''' <summary>
    ''' TaskSchedule Description :
    ''' Support finish while task schedule process 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardView.SupportsFinish
        Get
            ' Turned off by StartWork and on again in the Finally block of RunWork, whether or not
            ' the steps failed.
            Return m_supportsFinish
        End Get
    End Property

    ''' <summary>
    ''' TaskSchedule Description :
    ''' Support back while task schedule process 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardView.SupportsBack
        Get
            Return m_supportsBack
        End Get
    End Property

    ''' <summary>
    ''' TaskSchedule Description :
    '''  not Support next while task schedule process 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardView.SupportsNext
        Get
            ' Next is never offered on this page.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' TaskSchedule Description :
    '''  not pre-validate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardView.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' ProgressPage Description :
    ''' Start the initial process which is progress on separate thread 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartWork()
        ' This Catch only sees failures while preparing and starting the thread; errors inside
        ' RunWork happen on the other thread and are not caught here.
        Try
            ' Added for Disabling Prev Button when process started
            StatusProgress.Visible = True
            ' All three flags drop before the invalidate request, so the navigator redraws its
            ' buttons with them already disabled.
            m_supportsCancel = False
            m_supportsFinish = False
            m_supportsBack = False
            Navigator.SendInvalidateRequest(Me)
            ' The repaint shows the marquee bar before the work begins.
            Me.Refresh()
            Dim t As System.Threading.Thread = New System.Threading.Thread(AddressOf RunWork)
            t.Start()
        Catch ex As Exception
            Dim strMsg As String = String.Empty
            If ex.InnerException IsNot Nothing Then
                ' The inner message is appended only when there is one.
                strMsg = "Source: " & ex.InnerException.Message
            End If
            MessageBox.Show(ex.Message & strMsg, "MBCleaner", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' ProgressPage Description :
    ''' RunWork deletes the scheduled tasks and their stored
    ''' credentials, then the temporary files when both succeeded.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RunWork()
        ' Runs on the worker thread started by StartWork.
        Try
            ' Task cleanup must come before DeleteTempFiles, because it reads the task names from
            ' the subfolders of RamDriveDriver, which DeleteTempFiles removes.
            Dim tasksCleaned As Boolean = CleanupScheduledTasks()
            Dim credentialsCleared As Boolean = ClearStoredCredentials()
            ' Both steps have already run by this point; temporary files are removed only when
            ' neither step reported a failure.
            If tasksCleaned = True And credentialsCleared = True Then
                DeleteTempFiles()
            End If
        Catch ex As Exception
            ' The original exception is kept as the inner exception of the rethrown one.
            Throw New ApplicationException(XPlicaTaskCleaner.PLEASE_RUN_THE_APPLICATION_AS_ADMINISTRATOR, ex)
        Finally
            ' Finish comes back even after a failure, while Cancel and Back stay off.
            m_supportsFinish = True
            enclosingWizard.Refresh()
        End Try
    End Sub


    ''' <summary>
    ''' ProgressPage Description :
    ''' Deletes the scheduled task corresponding to XPlica Task
    ''' clean up
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CleanupScheduledTasks() As Boolean
        ' Stays True when the options skip this step or the folder is missing.
        Dim bln As Boolean = True
        Dim strTaskName As String = String.Empty
        ' Runs when either the delete folders and logs option or the cleanup actions option is
        ' set.
        If ((optionSettings.flongDelFoldLog = True) Or (optionSettings.flongCleanUpActions = True)) Then
            Try
                ' Getting all Scheduled Tasks corresponding to XPlica
                OnProcessStatusUpdate("Deleting Scheduled Tasks...")
                ' The identity and path are set before any task query.
                ScheduleTaskSettings.SetTaskIdentity(XPlicaTaskCleaner.TASKSCHEDULER_USERNAME, XPlicaTaskCleaner.TASKSCHEDULER_PASSWORD)
                ScheduleTaskSettings.ServerName = Application.StartupPath & "\XPlicaCleaner.xml"
                ' Each sub folder is named after a task;
                ' delete the task if it exists and is not
                ' a weekly schedule
                If Directory.Exists(XPlicaTaskCleaner.RamDriveDriver) Then
                    ' Each subfolder name is a task name.
                    Dim taskFolders As String() = System.IO.Directory.GetDirectories(XPlicaTaskCleaner.RamDriveDriver)
                    For Each f As String In taskFolders
                        ' The folder's own name, so "C:\x\Nightly" gives "Nightly".
                        strTaskName = Path.GetFileName(f)
                        Try
                            ' Getting single task corresponding to XPlica
                            If ScheduleTaskSettings.CheckIfTaskExists(strTaskName, True) And Not ScheduleTaskSettings.IsWeeklySchedule(strTaskName) Then
                                OnProcessStatusUpdate(String.Format("Delete Scheduled Task {0}", strTaskName))
                                LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteTaskSchedule, String.Format("Delete Scheduled Task {0}", strTaskName))
                                ScheduleTaskSettings.DeleteScheduleTask(strTaskName)
                            End If
                        Catch ex As Exception
                            ' One failed task marks the result but the loop moves on to the next
                            ' folder.
                            bln = False
                            LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteTaskSchedule, strTaskName, ex.Message)
                        End Try
                    Next
                End If
            Catch ex As Exception
                ' A failure outside the loop ends the remaining work of this step.
                bln = False
                LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteTaskSchedule, ex.Message)
            End Try
        End If
        Return bln
    End Function

    ''' <summary>
    ''' ProgressPage Description :
    ''' Deletes the stored credentials of the scheduled tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ClearStoredCredentials() As Boolean

        ' Stays True when the option skips this step.
        Dim bln As Boolean = True
        Dim arrScheduleToDelete As String()
        Dim CredentialText As String
        If optionSettings.fscheduleTaskList = True Then
            Try
                OnProcessStatusUpdate("Delete Stored Credential...")
                ' If this returns Nothing, the For Each throws and the outer Catch reports
                ' failure.
                arrScheduleToDelete = StoredCredential.EnumScheduleTasksCredential()
                For Each CredentialText In arrScheduleToDelete
                    Try
                        OnProcessStatusUpdate(String.Format("Delete Stored Credential {0}", CredentialText))
                        LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteCredentialForScheduler, String.Format("Deleting Stored Credential {0}", CredentialText))
                        ' Every enumerated entry is deleted as a generic credential.
                        StoredCredential.Delete(CredentialText, StoredCredentialType.Generic)
                    Catch ex As Exception
                        ' One failed credential marks the result but the loop moves on.
                        bln = False
                        LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteCredentialForScheduler, CredentialText, ex.Message)
                    End Try
                Next
            Catch ex As Exception
                bln = False
                LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteCredentialForScheduler, ex.Message)
            Finally
                arrScheduleToDelete = Nothing
            End Try
        End If
        Return bln
    End Function

    ''' <summary>
    ''' Deletes the Temp File
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteTempFiles()

        ' Delete temporary files
        If optionSettings.flongCleanUpActions = True Then
            Dim previousDirectory As String = System.Environment.CurrentDirectory
            ' Failures here are only logged; no result is returned, and the first failure skips
            ' the deletions after it.
            Try
                OnProcessStatusUpdate("Deleting Temporary Files...")
                If Directory.Exists(XPlicaTaskCleaner.RamDriveDriver) = True Then
                    ' Recursive delete, which also removes the task folders read earlier.
                    Directory.Delete(XPlicaTaskCleaner.RamDriveDriver, True)
                End If

                If Directory.Exists(XPlicaTaskCleaner.BatchFilePath) = True Then
                    Directory.Delete(XPlicaTaskCleaner.BatchFilePath, True)
                End If

                If Directory.Exists(XPlicaTaskCleaner.LogFileArchivePath) = True Then
                    Directory.Delete(XPlicaTaskCleaner.LogFileArchivePath, True)
                End If

                If Directory.Exists(XPlicaTaskCleaner.ReportFilePath) = True Then
                    Directory.Delete(XPlicaTaskCleaner.ReportFilePath, True)
                End If

                If Directory.Exists(XPlicaTaskCleaner.XPlicaCleanerTempFilesPath) = True Then
                    Directory.Delete(XPlicaTaskCleaner.XPlicaCleanerTempFilesPath, True)
                End If

                ' The log files go only when the delete temporary files option is also set.
                If optionSettings.fchkDeleteTemporaryFiles = True Then
                    If System.IO.File.Exists(System.IO.Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.DIAGNOSTIC_LOG_FILENAME)) Then
                        System.IO.File.Delete(System.IO.Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.DIAGNOSTIC_LOG_FILENAME))
                    End If
                End If

                If optionSettings.fchkDeleteTemporaryFiles = True Then
                    If System.IO.File.Exists(System.IO.Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.TASK_LOG_FILENAME)) Then
                        System.IO.File.Delete(System.IO.Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.TASK_LOG_FILENAME))
                    End If
                End If


                ' The working directory moves to the user's profile folder, which every account has
                ' (unlike the desktop), so the process does not hold a folder that is about to be deleted.
                System.Environment.CurrentDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                If Directory.Exists(XPlicaTaskCleaner.ComputerTaskPath) = True Then

                    Try

                        Dim folderList As String() = Directory.GetDirectories(XPlicaTaskCleaner.ComputerTaskPath)
                        ' The folder is removed only when it has no subfolders and no files.
                        If folderList.Length() = 0 Then
                            Dim fileList As String() = Directory.GetFiles(XPlicaTaskCleaner.ComputerTaskPath)
                            If fileList.Length() = 0 Then
                                ' Non-recursive delete.
                                Directory.Delete(XPlicaTaskCleaner.ComputerTaskPath)
                            End If
                        End If

                    Catch ex As Exception
                        ' suppress the exception
                        LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteTempFile, XPlicaTaskCleaner.COMPUTER_TASK_DIRECTORY_NAME, ex.Message)
                    End Try

                End If

            Catch ex As Exception
                ' Not rethrown, so RunWork still reaches its Finally block.
                LoggerHost.XPlicaCleanerDiagnostics.Instance.WriteToLog(MBCleanerTaskLogDetails.MBCleanerCommon, MBCleanerTaskLogDetails.MBCleanerDeleteTempFile, ex.Message)
            Finally
                ' The working directory is restored even when a step failed.
                System.Environment.CurrentDirectory = previousDirectory
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Raises the status update with the status text
    ''' </summary>
    ''' <param name="statusText"></param>
    ''' <remarks></remarks>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String)
        ' Handled by OnViewStatusUpdate on this page through InitState, which shows it on the
        ' page's own thread.
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusEventArgs(statusText))
    End Sub

    ''' <summary>
    ''' Raises the status update with the status text and the percentage completed
    ''' </summary>
    ''' <param name="statusText"></param>
    ''' <param name="percentageCompleted"></param>
    ''' <remarks></remarks>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusEventArgs(statusText, percentageCompleted))
    End Sub

#End Region

#Region "Status Update"

    ''' <summary>
    ''' ProgressPage Description :
    ''' This will call when any activity change.
    ''' This will call when the progress change progress bar increment and status text,
    ''' increment based on total activity count and increment text show status of current activity.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnViewStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusEventArgs) Handles InitState.ProcessStatusUpdate
        ' Raised on the worker thread of StartWork: the controls are changed on the thread that made them.
        If InvokeRequired Then
            BeginInvoke(New EventHandler(Of ProcessStatusEventArgs)(AddressOf OnViewStatusUpdate), sender, e)
            Return
        End If
        StatusLabel.Text = e.StatusText
        StatusLabel.Refresh()
        ' The bar uses the Marquee style, so Value does not change what is drawn.
        StatusProgress.Value = e.PercentageCompleted
    End Sub

#End Region

#End Region

End Class
End Namespace
