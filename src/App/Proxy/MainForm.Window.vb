Imports System.IO
Imports System.Threading
Imports Dialogs
Imports TaskExecution

Namespace Proxy
Partial Public Class MainForm

#Region "Fields"
    Private isLeftButtonDown As Boolean
    Private isLoading As Boolean
    Private isStopped As Boolean
    Private selectedRowIndex As Integer
    Private recordCount As Integer
    Private processList As New ArrayList()
    Private processDictionary As New Dictionary(Of Process, String)()
    Private selectedTaskName As String = String.Empty
    Private selectedStartTime, selectedEndTime, selectedDuration, selectedResult, selectedFilePath, selectedDetails, selectedComments As String
    Private hasSelectedRecord, selectedSucceeded As Boolean
    Private canRunTask, canDeleteTask As Boolean
    Private progressView As ProgressDialog
    Private exportCancelled As Boolean
    Private exportTable As DataTable

    Private Delegate Sub ProcessExitedHandler(ByVal taskFile As String, ByVal process As Process)
    Private Delegate Sub AddRecordDelegate(ByVal record As RecordRow)
#End Region

    Public Sub New()
        InitializeComponent()
        Runner = New TaskRunner()
        AddHandler Application.ThreadException, AddressOf OnThreadException
    End Sub

    Partial Private Structure ListItemTag
        Public itemName As String
        Public itemValue As String
        Public statusText As String
    End Structure

#Region "Task list"
    ''' <summary>
    ''' Adds a task that holds a task file to the file list, unless it is listed already.
    ''' </summary>
    Private Sub UpdateWinServerFiles(ByVal taskDirectoryName As String)
        For Each item As ListViewItem In FileListView.Items
            If CType(item.Tag, ListItemTag).itemName = taskDirectoryName Then Return
        Next
        AddListItem(taskDirectoryName, Pelvera.XPlica.TaskBase.GetTaskFilePath(taskDirectoryName))
    End Sub

    Private Sub SetItemIndent(ByVal item As ListViewItem, ByVal indent As Integer)
        item.IndentCount = indent
    End Sub

    ''' <summary>
    ''' Shows the runs of the task selected in the file list: the task is the root record, and
    ''' selecting it loads its runs.
    ''' </summary>
    Private Sub OpenSelectedTask()
        If FileListView.SelectedItems.Count > 0 Then OpenTask(CType(FileListView.SelectedItems(0).Tag, ListItemTag).itemName)
    End Sub

    Private Sub OpenTask(ByVal taskName As String)
        selectedTaskName = taskName
        isLoading = True
        Try
            ClearGrid()
            Dim root As New RecordRow()
            root.CreateCells(RecordsGrid, String.Empty, String.Empty, String.Empty, selectedTaskName, False, String.Empty, String.Empty)
            root.Tag = Pelvera.XPlica.TaskBase.GetTaskDirectory(selectedTaskName)
            AddTopLevelRecord(root)
            RecordsGrid.CurrentCell = root.Cells(0)
        Finally
            isLoading = False
        End Try
        OnSelectionChanged(RecordsGrid, EventArgs.Empty)
        RefreshCommandState()
    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' Runs a command on the selected task: confirm runs it, open shows its runs (or, from the
    ''' history grid, the selected run's record file), and the default command deletes the task the
    ''' file list shows selected, with its record files.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal command As String, ByVal argument As String)
        Select Case command
            Case StringTable.ConfirmCommand()
                StartTask(selectedTaskName)
            Case StringTable.LoadString026()
                If RecordsGrid.ContainsFocus Then
                    ShowSelectedRecord()
                Else
                    OpenSelectedTask()
                End If
            Case StringTable.LoadString023()
                OpenSelectedTask()
                DeleteTask(selectedTaskName)
        End Select
        RefreshCommandState()
        UpdateToolbar()
    End Sub

    ''' <summary>Shows the record file of the selected run in the notes box.</summary>
    Private Sub ShowSelectedRecord()
        NotesTextBox.Clear()
        If RecordsGrid.GetSelectedRecord() IsNot Nothing Then LoadSelectedRecord(RecordsGrid.GetSelectedRecord())
        If hasSelectedRecord AndAlso File.Exists(selectedFilePath) Then NotesTextBox.Text = File.ReadAllText(selectedFilePath)
    End Sub

    ''' <summary>
    ''' Starts the runner program for the task and watches its exit. A task already running is not
    ''' started again.
    ''' </summary>
    Private Sub StartTask(ByVal taskName As String)
        If String.IsNullOrEmpty(taskName) OrElse IsTaskProcessing(taskName) Then Return
        Try
            Dim runnerPath As String = TaskDatabase.GetRunnerPath()
            If Not File.Exists(runnerPath) Then Throw New FileNotFoundException(runnerPath, runnerPath)
            Dim info As New ProcessStartInfo(runnerPath, """" & taskName & """")
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                info = New ProcessStartInfo("mono", """" & runnerPath & """ " & info.Arguments)
            End If
            info.UseShellExecute = False
            info.WorkingDirectory = Path.GetDirectoryName(runnerPath)
            Dim runner As New Process()
            runner.StartInfo = info
            runner.EnableRaisingEvents = True
            AddHandler runner.Exited, AddressOf OnProcessExited
            runner.Start()
            TrackProcess(taskName, runner)
        Catch ex As Exception
            Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.ProcessLogMethod(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the record files of the task's runs and the task folder, then drops it from the list.
    ''' </summary>
    Private Sub DeleteTask(ByVal taskName As String)
        If String.IsNullOrEmpty(taskName) OrElse IsTaskProcessing(taskName) Then Return
        DeleteRecordsFor(taskName, String.Empty)
        If DeleteDirectoryRecursive(Pelvera.XPlica.TaskBase.GetTaskDirectory(taskName)) Then
            For Each item As ListViewItem In FileListView.Items
                If CType(item.Tag, ListItemTag).itemName = taskName Then item.Remove() : Exit For
            Next
            selectedTaskName = String.Empty
            ClearGrid()
        End If
    End Sub

    ''' <summary>
    ''' A runner process ended: it is no longer tracked, the work folder is cleared once no runner
    ''' is left, and the task's runs are shown again.
    ''' </summary>
    Private Sub OnReportFinished(ByVal taskFile As String, ByVal process As Process)
        UntrackProcess(taskFile, process)
        If IsProcessListEmpty Then ClearWorkDirectory()
        If taskFile = selectedTaskName Then OpenTask(taskFile)
        RefreshCommandState()
        UpdateToolbar()
    End Sub

    ''' <summary>Works out which commands the selected task allows.</summary>
    Private Sub RefreshCommandState()
        Dim hasTask As Boolean = Not String.IsNullOrEmpty(selectedTaskName)
        canRunTask = hasTask AndAlso Not IsTaskProcessing(selectedTaskName)
        canDeleteTask = canRunTask AndAlso Not IsProcessRunning()
    End Sub

    ''' <summary>Applies the command state to the toolbar and shows the running tasks.</summary>
    Private Sub UpdateToolbar()
        ToolbarSaveButton.Enabled = canRunTask
        ToolbarHelpButton.Enabled = FileListView.Items.Count > 0
        ToolbarOpenButton.Enabled = ToolbarHelpButton.Enabled
        ToolbarDeleteButton.Enabled = canDeleteTask
        ToolbarExportButton.Enabled = Not String.IsNullOrEmpty(selectedTaskName)
        StatusLabel.Text = ProcessNamesText
    End Sub

    ''' <summary>Lists new tasks and refreshes the command state; runs on the refresh timer.</summary>
    Private Sub RefreshView()
        LoadTaskDirectories()
        RefreshCommandState()
        UpdateToolbar()
    End Sub
#End Region

#Region "ITaskHost"
    Private Function GetTaskName() As String Implements ITaskHost.GetTaskName
        Return selectedTaskName
    End Function

    Private Sub SetExportData(ByVal table As DataTable) Implements ITaskHost.SetExportData
        exportTable = table
    End Sub
#End Region

End Class
End Namespace
