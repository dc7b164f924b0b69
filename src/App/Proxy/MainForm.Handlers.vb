' Event handlers and helpers behind the main form. Mouse and keyboard handlers pass commands to
' ExecuteCommand only when the relevant toolbar button is enabled; the click handlers also require
' the left button to have been the last one pressed, which the isLeftButtonDown flag records.
' Selecting a record reads its cells into the selected* fields, then LoadRecords fills that record
' with child rows from the TaskDatabase history, filtered by task name and parent value. While
' this runs, the isLoading flag makes the selection handlers do nothing. TrackProcess and
' UntrackProcess keep processList and processDictionary in step, and OnProcessExited hands exits
' back to the UI thread. ClearGrid begins a grid update that the Finally blocks of LoadRecords and
' DeleteRecordsFor end.
Imports System.IO
Imports System.ServiceModel
Imports System.Threading
Imports Pelvera.Windows.Application.Schedule
Imports FormHostContracts
Imports Dialogs
Imports TaskExecution

Namespace Proxy

    ''' -----------------------------------------------------------------------------
    ''' <summary> 
    '''   The <c>MainForm</c> class is the main form of this application.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Partial Public Class MainForm
        Inherits System.Windows.Forms.Form
        Implements IFormHost, IDocumentView, IFormLayout, IBusyAware, ITaskHost

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on OnStatusChanged binds to its StatusChanged
        ''' event. It also drives the busy flag, the progress messages, and the export command.
        ''' </summary>
        Private WithEvents Runner As TaskRunner

        ''' <summary>
        ''' Both conditions use the non-short-circuit And, so both are always evaluated. A
        ''' right-button press before the click leaves isLeftButtonDown False, and then nothing
        ''' runs.
        ''' </summary>
        Private Sub OnConfirmClick(ByVal sender As Object, ByVal e As EventArgs)
            If isLeftButtonDown And ToolbarSaveButton.Enabled Then
                ExecuteCommand(StringTable.ConfirmCommand(), "")
            End If
        End Sub

        ''' <summary>
        ''' Overwritten on every press, so the flag only reflects the most recent button.
        ''' OnListMouseDown and OnRecordMouseDown set the same flag from other controls.
        ''' </summary>
        Private Sub TrackLeftButtonDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            isLeftButtonDown = (e.Button = MouseButtons.Left)
        End Sub

        ''' <summary>
        ''' Only a bare Enter qualifies; Alt, Ctrl or Shift with Enter is ignored. Unlike the other
        ''' Enter handlers, this one leaves e.Handled unset, so the control still receives the key.
        ''' </summary>
        Private Sub OnEnterKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Return And Not e.Alt And Not e.Control And Not e.Shift And ToolbarSaveButton.Enabled Then
                ExecuteCommand(StringTable.ConfirmCommand(), "")
            End If
        End Sub

        ''' <summary>
        ''' When isLoading is True the row index is not stored, but the Finally block still
        ''' refreshes the toolbar. That Finally also runs after a logged exception.
        ''' </summary>
        Private Sub OnCurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim currentRow As DataGridViewRow = Nothing
            Try
                If Not isLoading Then
                    currentRow = RecordsGrid.CurrentRow
                    If currentRow IsNot Nothing Then
                        selectedRowIndex = currentRow.Index
                        RefreshCommandState()
                    End If
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.LoadString025(), ex.Message)
            Finally
                UpdateToolbar()
            End Try
        End Sub

        ''' <summary>
        ''' Same gating as OnConfirmClick, but it is keyed to the help toolbar button and runs a
        ''' different command.
        ''' </summary>
        Private Sub OnOpenItemClick(ByVal sender As Object, ByVal e As EventArgs)
            If isLeftButtonDown And ToolbarHelpButton.Enabled Then
                ExecuteCommand(StringTable.LoadString026(), "")
            End If
        End Sub

        Private Sub OnOpenItemKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Return And Not e.Alt And Not e.Control And Not e.Shift And ToolbarHelpButton.Enabled Then
                ExecuteCommand(StringTable.LoadString026(), "")
                ' Marks the key as handled so the list does not also act on the Enter key.
                e.Handled = True
            End If
        End Sub

        Private Sub OnListMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            isLeftButtonDown = (e.Button = MouseButtons.Left)
        End Sub

        ''' <summary>
        ''' Adds an item to the file list.
        ''' </summary>
        Private Function AddListItem(ByVal text As String, ByVal path As String, Optional ByVal indent As Integer = 0) As ListViewItem
            ' The image index depends only on the path prefix: 1 when the path starts with
            ' FolderPrefix, and 0 otherwise. The path must not be Nothing, because StartsWith is
            ' called on it.
            Dim item As ListViewItem
            If path.StartsWith(StringTable.FolderPrefix()) Then
                item = New ListViewItem(text, 1)
            Else
                item = New ListViewItem(text, 0)
            End If
            ' The tag keeps both the display text and the path, so later code can recover the path
            ' from the item.
            item.Tag = New ListItemTag(text, path)
            ' An indent of zero or less leaves the item at the default level.
            If indent > 0 Then
                SetItemIndent(item, indent)
            End If
            FileListView.Items.Add(item)
            Return item
        End Function

        ''' <summary>
        ''' Loads the task directories that contain a task file.
        ''' </summary>
        Private Sub LoadTaskDirectories()
            ' Each subdirectory of the tasks directory whose task file exists is passed to
            ' UpdateWinServerFiles by name.
            Dim taskDirectoryName As String
            Dim taskDirectories As String()
            Dim taskDirectory As String
            Try
                ' If the tasks directory is missing, nothing happens and nothing is logged.
                If (Directory.Exists(TaskDatabase.GetTasksDirectory())) Then
                    taskDirectories = Directory.GetDirectories(TaskDatabase.GetTasksDirectory())
                    For Each taskDirectory In taskDirectories
                        ' The name is the text after the last PathSeparator. With a backslash as
                        ' the separator, "C:\Tasks\Nightly" gives "Nightly".
                        taskDirectoryName = taskDirectory.Substring(taskDirectory.LastIndexOf(StringTable.PathSeparator()) + 1)
                        If (File.Exists(Pelvera.XPlica.TaskBase.GetTaskFilePath(taskDirectoryName))) Then
                            UpdateWinServerFiles(taskDirectoryName)
                        End If
                    Next taskDirectory
                End If
            Catch ex As Exception
                ' One exception ends the loop, so the remaining directories are skipped. The
                ' failure is only logged.
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.LoadTasksLogMethod(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Shows the exception message to the user.
        ''' </summary>
        Private Sub OnThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
            Try
                ' Any error while showing the message box is swallowed, so this handler itself
                ' never throws.
                MessageBox.Show(e.Exception.Message, StringTable.ErrorTitle())
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Clears the work directory.
        ''' </summary>
        Private Sub ClearWorkDirectory()
            ' The busy flag is raised before the delete and cleared in Finally, so it resets even
            ' when the delete fails.
            Try
                Runner.SetBusy(True)
                Runner.ReportProgress(StringTable.CleanupStatus())
                If Directory.Exists(TaskDatabase.GetDeploymentPath()) Then
                    ' Recursive delete of the whole deployment path. Any failure, such as a
                    ' read-only file, is logged rather than raised.
                    Directory.Delete(TaskDatabase.GetDeploymentPath(), True)
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.CleanupLogSource(), StringTable.CleanupLogMethod(), ex.Message)
            Finally
                Runner.SetBusy(False)
            End Try
        End Sub

        ''' <summary>
        ''' Force delete directory
        ''' </summary>
        ''' <param name="FolderName">Folder name</param>
        Public Shared Function DeleteDirectoryRecursive(ByVal FolderName As String) As Boolean
            ' Files are handled first, then subdirectories depth-first, and the folder itself is
            ' deleted last. Any exception returns False and leaves the tree partly deleted. The
            ' method is Shared, so it needs no form instance.
            Dim returnValue As Boolean = False
            Dim fileList As String()
            Dim DirectoryList As String()
            Dim filename As String
            Dim directoryName As String
            Try
                ' Read existing files from folder
                fileList = Directory.GetFiles(FolderName)
                DirectoryList = Directory.GetDirectories(FolderName)
                ' deleting files
                For Each filename In fileList
                    ' Resetting the attributes to Normal clears read-only and hidden flags, which
                    ' would otherwise make File.Delete fail.
                    File.SetAttributes(filename, FileAttributes.Normal)
                    File.Delete(filename)
                Next filename
                ' deleting directories
                For Each directoryName In DirectoryList
                    ' The return value of the nested call is ignored. If a subdirectory survives,
                    ' this folder is not empty, the non-recursive delete below throws, and the
                    ' method returns False.
                    DeleteDirectoryRecursive(directoryName)
                Next directoryName
                ' deleting folder
                Directory.Delete(FolderName, False)
                returnValue = True
            Catch ex As Exception
                returnValue = False
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' [CheckFileExists]This method used to check given task folder exists or not.
        ''' </summary>
        ''' <param name="folder">Folder name.</param>
        ''' <returns>returns true if the task file exists,otherwise returns false.</returns>
        Private Function CheckFileExists(ByVal folder As String) As Boolean
            ' Returns False when the path cannot be built, because BuildFilePath then returns
            ' String.Empty and File.Exists gives False for that. It also returns False when the
            ' check itself throws.
            Dim returnValue As Boolean = False
            Try
                returnValue = File.Exists(BuildFilePath(folder))
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.FilePathLogMethod(), ex.Message)
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' [BuildFilePath]This method used to get taskFilePath.
        ''' </summary>
        ''' <param name="path">Task folder name.</param>
        ''' <returns>returns Task filepath.</returns>
        Private Function BuildFilePath(ByVal path As String) As String
            ' Produces tasks directory + folder + TaskFileName; folder "Nightly" gives
            ' "<tasks>\Nightly\<task file>". If folder is already an absolute path, Path.Combine
            ' drops the tasks directory.
            Dim returnValue As String = TaskDatabase.GetTasksDirectory()
            Try
                returnValue = IO.Path.Combine(returnValue, path)
                returnValue = IO.Path.Combine(returnValue, StringTable.TaskFileName())
            Catch ex As Exception
                ' The log entry carries the partially built path, which shows how far the combine
                ' got.
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.FilePathLogMethod(), returnValue, ex.Message)
                ' Callers see an empty string instead of an exception, so they must treat empty as
                ' failure.
                returnValue = String.Empty
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' [PingServiceChannel]This method used to open and close the service channel.
        ''' </summary>
        Private Sub PingServiceChannel()
            Try
                ' The named-pipe address is built by putting the machine address into
                ' PipeAddressFormat.
                Dim WebServiceManagerWCFUri As String = String.Format(StringTable.PipeAddressFormat(), TaskDatabase.GetMachineAddress())
                ' The binding uses no transport security. The Using block disposes the factory
                ' even when creating or closing the channel throws.
                Using WebServiceFactory As ChannelFactory(Of SharePointRemoteWCFClient.IPipeService) = New ChannelFactory(Of SharePointRemoteWCFClient.IPipeService)(New NetNamedPipeBinding(NetNamedPipeSecurityMode.None), New EndpointAddress(WebServiceManagerWCFUri))
                    Dim wsClient As SharePointRemoteWCFClient.IPipeService
                    ' The channel is created and closed straight away without any call on it.
                    ' Errors are only logged, and callers get no result back.
                    wsClient = WebServiceFactory.CreateChannel()
                    wsClient.Close()
                End Using
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.PipeLogSource(), StringTable.PipeLogMethod(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Updates the processList.
        ''' </summary>
        ''' <param name="taskFile"></param>
        ''' <param name="process"></param>
        ''' <remarks></remarks>
        Private Sub TrackProcess(ByVal taskFile As String, ByVal process As Process)
            ' A dictionary entry is added only when the task file is new to processList. A second
            ' process for a task file that is already tracked gets no entry, so its exit later
            ' reports an empty task file.
            If (processList.Contains(taskFile) = False) Then
                processList.Add(taskFile)
                If (processDictionary.ContainsKey(process) = False) Then
                    processDictionary.Add(process, taskFile)
                End If
            End If
            ' Shrinks the list capacity to its count after every call, even when nothing was
            ' added.
            processList.TrimToSize()
        End Sub

        ''' <summary>
        ''' Updates the processList and Dictionary.
        ''' </summary>
        ''' <param name="taskFile"></param>
        ''' <param name="process"></param>
        ''' <remarks></remarks>
        Private Sub UntrackProcess(ByVal taskFile As String, ByVal process As Process)
            ' Mirrors TrackProcess: the dictionary entry is removed only when the task file was in
            ' processList.
            If (processList.Contains(taskFile) = True) Then
                processList.Remove(taskFile)
                If (processDictionary.ContainsKey(process) = True) Then
                    processDictionary.Remove(process)
                End If
            End If
            processList.TrimToSize()
        End Sub

        ''' <summary>
        ''' Checks the taskfile, is processing.
        ''' </summary>
        ''' <param name="taskFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsTaskProcessing(ByVal taskFile As String) As Boolean
            ' An empty task file name always reports not processing.
            If (taskFile <> String.Empty) Then
                ' Once the schedule settings report the task in progress, the answer comes only
                ' from IsTaskRunning, and processList is not consulted. The logged value comes
                ' from a separate call.
                If ScheduleTaskSettings.IsTaskInProgress(taskFile, True) = True Then
                    Logging.LogManager.GetInstance().WriteToLog(StringTable.ScheduleLogSource(), StringTable.ScheduleLogMethod(), StringTable.ScheduleLogPrefix() & ScheduleTaskSettings.IsTaskRunning(taskFile))
                    Return ScheduleTaskSettings.IsTaskRunning(taskFile)
                End If
                ' Otherwise the answer depends only on what TrackProcess recorded in this form.
                Return processList.Contains(taskFile)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets a value indicating whether no task is tracked.
        ''' </summary>
        Private ReadOnly Property IsProcessListEmpty() As Boolean
            Get
                Return (processList.Count = 0)
            End Get
        End Property

        ''' <summary>
        ''' Gets the tracked task list as text.
        ''' </summary>
        Private ReadOnly Property ProcessNamesText() As String
            Get
                ' Joins the tracked names with ListSeparator, so ["a","b"] becomes "a", the
                ' separator, then "b".
                If processList.Count > 0 Then
                    Return String.Join(StringTable.ListSeparator(), processList.ToArray())
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' [IsProcessRunning] To check running task is exist or not.
        ''' </summary>
        ''' <returns>Returns True if task is in running, otherwise returns False.</returns>
        Private Function IsProcessRunning() As Boolean
            ' Looks for any running operating-system process named RunnerProcessName, not just the
            ' ones this form tracks.
            Dim anyTaskProcessing As Boolean = False
            Dim runnerProcesses As Process() = Nothing
            Try
                runnerProcesses = Process.GetProcessesByName(StringTable.RunnerProcessName())
                If runnerProcesses IsNot Nothing AndAlso runnerProcesses.Length >= 1 Then
                    ' This process is existing.
                    anyTaskProcessing = True
                End If
            Catch ex As InvalidOperationException
                ' An InvalidOperationException counts as a running task, so callers treat an
                ' unreadable process table as busy. Any other exception counts as not running.
                anyTaskProcessing = True
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.ProcessLogMethod(), ex.Message)
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.ProcessLogMethod(), ex.Message)
            Finally
                runnerProcesses = Nothing
            End Try
            Return anyTaskProcessing
        End Function

        ''' <summary>
        ''' Handles the exit of a task process.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnProcessExited(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The Exited event can arrive on a non-UI thread, so the result is marshalled to the
            ' UI thread through Invoke.
            Dim exitedProcess As Process
            Dim taskFile As String = String.Empty
            exitedProcess = Nothing
            Try
                If TypeOf (sender) Is Process Then
                    exitedProcess = CType(sender, Process)
                    ' An exited process that is not in processDictionary still reaches
                    ' OnReportFinished, with an empty taskFile.
                    If processDictionary.ContainsKey(exitedProcess) Then
                        taskFile = processDictionary(exitedProcess)
                    End If
                End If
                If Me.InvokeRequired Then
                    ' Invoke is synchronous, so OnReportFinished finishes before the Finally below
                    ' disposes the process. The handler must not keep the process object after it
                    ' returns.
                    Me.Invoke(New ProcessExitedHandler(AddressOf OnReportFinished), taskFile, exitedProcess)
                Else
                    OnReportFinished(taskFile, exitedProcess)
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.ProcessExitLogMethod(), ex.Message)
            Finally
                If (exitedProcess IsNot Nothing) Then
                    ' The process is disposed on every path, including after a logged exception.
                    ' The processDictionary entry is not removed here.
                    exitedProcess.Dispose()
                    exitedProcess = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Draws the 3D style rectangle around the left panel.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub PaintLeftPanelBorder(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
            ' With a 200 by 100 panel, the rectangle starts as (5,5,200,100), shrinks to
            ' (5,5,190,90), and Inflate(5,5) brings it to (0,0,200,100). The border covers the
            ' full panel area.
            Dim borderBounds As New Rectangle(New Point(5, 5), LeftPanel.Size)
            borderBounds.Width -= 10
            borderBounds.Height -= 10
            borderBounds.Inflate(5, 5)

            System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, borderBounds, Border3DStyle.Flat)
        End Sub

        ''' <summary>
        ''' Draws the 3D style rectangle around the right panel.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub PaintRightPanelBorder(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
            ' This uses the same arithmetic as PaintLeftPanelBorder: the border ends up at (0,0) with
            ' the full RightPanel size.
            Dim borderBounds As New Rectangle(New Point(5, 5), RightPanel.Size)
            borderBounds.Width -= 10
            borderBounds.Height -= 10
            borderBounds.Inflate(5, 5)

            System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, borderBounds, Border3DStyle.Flat)
        End Sub

        ''' <summary>
        ''' Only the stopped status has an effect: it sets isStopped and tells the progress view, if
        ''' one exists, that it stopped.
        ''' </summary>
        Private Sub OnStatusChanged(ByVal sender As Object, ByVal e As StatusChangedEventArgs) Handles Runner.StatusChanged
            Dim status As String = e.GetStatus()
            If status = StringTable.StoppedStatus() Then
                isStopped = True
                If progressView IsNot Nothing Then
                    progressView.SetStopped(True)
                End If
            End If
            ' Every status change, stopped or not, is marked as not cancelled.
            e.SetCancel(False)
        End Sub

        Private Sub OnRefreshTick(ByVal sender As Object, ByVal e As EventArgs)
            RefreshView()
        End Sub

        Private Sub OnExportClick(ByVal sender As Object, ByVal e As EventArgs)
            ' The flag is reset before each export so an earlier cancel does not carry over.
            exportCancelled = False
            ' The default button is No (Button2), so pressing Enter on the prompt does not start
            ' the export.
            If MessageBox.Show(StringTable.ExportPrompt(), StringTable.ExportTitle(), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' exportTable is read right after Execute returns, so the export must have set it
                ' by then.
                Runner.Execute(Me, StringTable.ExportCommand(), Nothing)
                ' Three outcomes: a table with rows opens the progress dialog, an empty table
                ' shows the no-records message, and Nothing shows the no-data message.
                If exportTable IsNot Nothing Then
                    Dim progress As ProgressDialog = New ProgressDialog("")
                    progress.SetData(exportTable)
                    If exportTable.Rows.Count > 0 Then
                        progress.ShowDialog()
                        progress.Dispose()
                        progress = Nothing
                    Else
                        MessageBox.Show(StringTable.NoRecordsMessage(), StringTable.InformationTitle(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                    ' Cleared so the next export cannot reuse a stale table.
                    exportTable = Nothing
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                Else
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    MessageBox.Show(StringTable.NoDataMessage(), StringTable.InformationTitle(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds a row at the top level of the grid, not under the selected record.
        ''' </summary>
        Private Sub AddTopLevelRecord(ByVal record As RecordRow)
            RecordsGrid.GetRows().Add(record)
        End Sub

        ''' <summary>
        ''' Marshalling target that LoadRecords calls through Invoke when it runs off the UI thread.
        ''' It adds the row as a child of the selected record.
        ''' </summary>
        Private Sub AddRecordInvoked(ByVal record As RecordRow)
            RecordsGrid.GetSelectedRecord().GetRows().Add(record)
        End Sub

        ''' <summary>
        ''' Loads the history records of the given task.
        ''' </summary>
        Private Sub LoadRecords(ByVal taskName As String)
            ' Replaces the children of the selected record with history rows whose task matches
            ' taskName and whose parent matches the selected record's first cell. Rows are sorted
            ' by HistorySortOrder. isLoading is True for the whole load so the selection handlers
            ' do not start a new load as rows arrive.
            Dim comments As String
            Dim endTime As DateTime
            Dim duration As TimeSpan
            Dim totalCount, processedCount As Integer
            Dim resultText, details As String
            Dim startTime As DateTime
            Dim historyTable As DataTable
            Dim database As TaskDatabase = Nothing
            historyTable = Nothing
            startTime = Nothing
            endTime = Nothing
            duration = Nothing
            resultText = ""
            details = ""
            comments = ""
            Try
                Dim record As RecordRow
                Dim rows As DataRow()
                Dim row As DataRow
                Dim recordId As String
                isLoading = True
                ' Old children are removed first, so reloading the same record does not duplicate
                ' rows. If no record is selected, this line throws and the error is only logged.
                If RecordsGrid.GetSelectedRecord().GetRows().Count > 0 Then
                    RecordsGrid.GetSelectedRecord().GetRows().Clear()
                End If
                Runner.ReportProgress(StringTable.LoadingStatus())
                database = New TaskDatabase()
                historyTable = database.GetHistory()
                ' Both filter values go through FilterHelper.EscapeValue, so quotes in a task name
                ' cannot break the Select expression.
                rows = historyTable.Select(StringTable.TaskFilterPrefix() & Helpers.FilterHelper.EscapeValue(taskName) & StringTable.ParentFilterPrefix() & Helpers.FilterHelper.EscapeValue(RecordsGrid.GetSelectedRecord().Cells(0).Value.ToString()), StringTable.HistorySortOrder())
                selectedRowIndex = 0
                recordCount = RecordsGrid.GetRows().Count
                processedCount = 0
                ' The loop only runs when totalCount is at least 1, so the percentage below never
                ' divides by zero.
                totalCount = rows.Length
                If rows.Length > 0 Then
                    For Each row In rows
                        record = New RecordRow()
                        startTime = CDate(row(StringTable.StartTimeColumn()))
                        endTime = CDate(row(StringTable.EndTimeColumn()))
                        ' A start of 10:00:00 and an end of 10:02:30 give a 2:30 TimeSpan, which
                        ' FormatDuration turns into display text.
                        duration = endTime.Subtract(startTime)
                        ' A failed run shows FailedText instead of its result. IIf evaluates both
                        ' branches, so the Result column is read even for failed rows.
                        resultText = CStr(IIf(CBool(row(StringTable.SucceededColumn())), row(StringTable.ResultColumn()), StringTable.FailedText()))
                        ' DBNull details and comments become empty strings, so the cells never
                        ' hold DBNull.
                        details = CStr(IIf(row(StringTable.DetailsColumn()) IsNot DBNull.Value, row(StringTable.DetailsColumn()), ""))
                        comments = CStr(IIf(row(StringTable.CommentsColumn()) IsNot DBNull.Value, row(StringTable.CommentsColumn()), ""))
                        recordId = row(StringTable.IdColumn()).ToString()
                        ' The cell order set here (start, end, duration, result, succeeded,
                        ' details, comments) is the order LoadSelectedRecord reads back by index.
                        record.CreateCells(RecordsGrid, startTime, endTime, TaskDatabase.FormatDuration(duration), resultText, row(StringTable.SucceededColumn()), details, comments)
                        ' The record file's full path is kept in Tag, not in a cell.
                        record.Tag = Path.Combine(TaskDatabase.GetRecordsDirectory(), row(StringTable.FileColumn()).ToString())
                        processedCount += 1
                        ' With 3 of 8 rows done, 3 / 8 * 100 = 37.5, and CInt rounds half to even,
                        ' so 38 is reported.
                        Runner.ReportProgress(StringTable.LoadingStatus(), CInt(processedCount / totalCount * 100))
                        If Me.InvokeRequired Then
                            RecordsGrid.Invoke(New AddRecordDelegate(AddressOf AddRecordInvoked), record)
                        Else
                            RecordsGrid.GetSelectedRecord().GetRows().Add(record)
                        End If
                    Next row
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.RecordsLogMethod(), ex.Message)
            Finally
                ' Cleanup runs even after an exception: the connection and table are disposed, the
                ' grid update is ended, and isLoading is reset. A failed load therefore does not
                ' leave the selection handlers switched off.
                If database IsNot Nothing Then
                    database.GetConnection().Dispose()
                    database = Nothing
                End If
                If historyTable IsNot Nothing Then
                    historyTable.Dispose()
                    historyTable = Nothing
                End If
                ' Automatic column sizing is switched off, so columns change width only through
                ' explicit calls such as the one in OnGridResize.
                RecordsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                GridNativeMethods.EndUpdate(RecordsGrid.Handle)
                isLoading = False
            End Try
        End Sub

        Private Sub ClearGrid()
            ' This starts a grid update that nothing here ends; LoadRecords and DeleteRecordsFor
            ' call EndUpdate in their Finally blocks.
            GridNativeMethods.BeginUpdate(RecordsGrid)
            RecordsGrid.GetRows().Clear()
            selectedRowIndex = 0
            recordCount = 0
        End Sub

        ''' <summary>
        ''' Same Enter handling as OnOpenItemKeyDown, for the records grid.
        ''' </summary>
        Private Sub OnRecordEnterKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Return And Not e.Alt And Not e.Control And Not e.Shift And ToolbarHelpButton.Enabled Then
                ExecuteCommand(StringTable.LoadString026(), "")
                e.Handled = True
            End If
        End Sub

        Private Sub OnRecordMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            isLeftButtonDown = (e.Button = MouseButtons.Left)
        End Sub

        ''' <summary>
        ''' Reads the values of the selected record.
        ''' </summary>
        Private Sub LoadSelectedRecord(ByVal record As RecordRow)
            ' Every selected* field is reset first, so no value from an earlier record survives.
            selectedStartTime = ""
            selectedEndTime = ""
            selectedDuration = ""
            selectedResult = ""
            selectedFilePath = ""
            selectedDetails = ""
            selectedComments = ""
            ' Set to True even when the grid has no rows, in which case all the fields stay empty.
            hasSelectedRecord = True
            selectedSucceeded = False
            ' The check counts top-level grid rows, not the record's own rows.
            If RecordsGrid.GetRows().Count >= 1 Then
                selectedStartTime = record.Cells(0).Value.ToString()
                selectedEndTime = record.Cells(1).Value.ToString()
                selectedDuration = record.Cells(2).Value.ToString()
                selectedResult = record.Cells(3).Value.ToString()
                ' The file path comes from Tag; cell 4 holds the success flag and is read last
                ' with CBool.
                selectedFilePath = record.Tag.ToString()
                selectedDetails = record.Cells(5).Value.ToString()
                selectedComments = record.Cells(6).Value.ToString()
                selectedSucceeded = CBool(record.Cells(4).Value)
            End If
        End Sub

        ''' <summary>
        ''' Deletes the record files of the given task and its dependent records.
        ''' </summary>
        Private Function DeleteRecordsFor(ByVal taskName As String, ByVal parentValue As String) As Boolean
            ' Passes the record file of each history row under taskName and parentValue to
            ' TaskDatabase.DeleteRecordFile. It then recurses into rows whose parent value is that
            ' row's start time as a string. The method returns True only when this level finishes
            ' without an exception; results from nested calls are ignored.
            Dim result As Boolean
            Dim startTime As DateTime
            Dim historyTable As DataTable
            Dim database As TaskDatabase = Nothing
            historyTable = Nothing
            startTime = Nothing
            Try
                Dim rows As DataRow()
                Dim recordFile As String
                Dim row As DataRow
                Dim childRows As DataRow()
                database = New TaskDatabase()
                historyTable = database.GetHistory()
                rows = historyTable.Select(StringTable.TaskFilterPrefix() & Helpers.FilterHelper.EscapeValue(taskName) & StringTable.ParentFilterPrefix() & Helpers.FilterHelper.EscapeValue(parentValue), StringTable.HistorySortOrder())
                If rows.Length > 0 Then
                    For Each row In rows
                        startTime = CDate(row(StringTable.StartTimeColumn()))
                        recordFile = Path.Combine(TaskDatabase.GetRecordsDirectory(), row(StringTable.FileColumn()).ToString())
                        TaskDatabase.DeleteRecordFile(recordFile, True)
                        ' The child key is startTime.ToString(), which follows the current
                        ' culture. Parent values must have been stored in that same text form to
                        ' match.
                        childRows = historyTable.Select(StringTable.TaskFilterPrefix() & Helpers.FilterHelper.EscapeValue(taskName) & StringTable.ParentFilterPrefix() & Helpers.FilterHelper.EscapeValue(startTime.ToString()), StringTable.HistorySortOrder())
                        If childRows.Length > 0 Then
                            ' Each nested call opens its own TaskDatabase and history table, and
                            ' it also ends the grid update in its own Finally block.
                            DeleteRecordsFor(taskName, startTime.ToString())
                        End If
                    Next row
                End If
                result = True
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.RecordsLogMethod(), ex.Message)
            Finally
                If database IsNot Nothing Then
                    database.GetConnection().Dispose()
                    database = Nothing
                End If
                If historyTable IsNot Nothing Then
                    historyTable.Dispose()
                    historyTable = Nothing
                End If
                RecordsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                GridNativeMethods.EndUpdate(RecordsGrid.Handle)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Reads the newly selected record's values, then reloads its child rows. isLoading stops
        ''' this from re-entering while LoadRecords adds rows.
        ''' </summary>
        Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim record As RecordRow = Nothing
            Try
                If Not isLoading Then
                    record = RecordsGrid.GetSelectedRecord()
                    If record IsNot Nothing Then
                        LoadSelectedRecord(record)
                        ' selectedTaskName is set elsewhere; this handler only reads it.
                        LoadRecords(selectedTaskName)
                    End If
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.LoadString025(), ex.Message)
            Finally
                UpdateToolbar()
            End Try
        End Sub

        ''' <summary>
        ''' Gated on the last mouse press and the help button, the same way as OnOpenItemClick.
        ''' </summary>
        Private Sub OnCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If isLeftButtonDown And ToolbarHelpButton.Enabled Then
                ExecuteCommand(StringTable.LoadString026(), "")
            End If
        End Sub

        Private Sub OnGridResize(ByVal sender As Object, ByVal e As GridResizedEventArgs)
            RecordsGrid.AutoResizeColumns()
        End Sub

        ''' <summary>
        ''' Does the same as OnSelectionChanged, for the grid's row-selected event.
        ''' </summary>
        Private Sub OnRowSelected(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
            Dim record As RecordRow = Nothing
            Try
                If Not isLoading Then
                    record = RecordsGrid.GetSelectedRecord()
                    If record IsNot Nothing Then
                        LoadSelectedRecord(record)
                        LoadRecords(selectedTaskName)
                    End If
                End If
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog(StringTable.LoadString024(), StringTable.LoadString025(), ex.Message)
            Finally
                UpdateToolbar()
            End Try
        End Sub

        Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As EventArgs)
            ExecuteCommand(StringTable.LoadString023(), "")
        End Sub

        Private Sub OnShowAboutClick(ByVal sender As Object, ByVal e As EventArgs)
            ' ResetState is called before each new dialog is created. The Using block disposes the
            ' modal dialog, owned by this form, after it closes.
            AboutDialog.ResetState()
            Using aboutForm As AboutDialog = New AboutDialog(String.Empty)
                aboutForm.ShowDialog(Me)
            End Using
        End Sub

    End Class

End Namespace
