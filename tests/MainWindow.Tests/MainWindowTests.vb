Imports System.Reflection
Imports App.Proxy
Imports Pelvera.XPlica
Imports Pelvera.XPlica.Exporting.Model

''' <summary>
''' The main window's jobs, run through MainForm on a data folder made for each test: tasks Alpha
''' and Beta with a task file, a folder NoFile without one, and runs written the way the runner does.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "mainwindow-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _start As New DateTime(2026, 12, 14, 10, 0, 0)
    Private _form As MainForm

    Public Sub New()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        TaskDatabase.DataFolder = _folder
        For Each name As String In {"Alpha", "Beta"}
            Call New TaskSettings() With {.Name = name, .TaskType = "SiteBulk"}.Save()
        Next
        Directory.CreateDirectory(Path.Combine(TaskDatabase.GetTasksDirectory(), "NoFile"))
        Directory.CreateDirectory(TaskDatabase.GetRecordsDirectory())
        AddRun("Alpha", _start, False, "Finished", "a1.log")
        AddRun("Alpha", _start.AddHours(1), True, "Stopped", "a2.log")
        AddRun("Alpha", _start.AddMinutes(30), False, "Relaunched", "a3.log", _start.ToString())
        AddRun("Beta", _start, False, "Finished", "b1.log")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _form IsNot Nothing Then _form.Dispose()
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub

#Region "Helpers"
    ''' <summary>A run as the runner records it (ten values), with its parent run and record file.</summary>
    Private Sub AddRun(ByVal task As String, ByVal start As DateTime, ByVal failed As Boolean, ByVal result As String, ByVal file As String, Optional ByVal parent As String = "")
        Using history As New TaskHistoryBase(task, "id", "")
            Dim row As DataRow = history.GetHistory().Rows.Add(New Object() {task, "id", start, start.AddMinutes(2), result, "user", "", failed, True, file})
            row("ParentStart") = parent
            history.Save()
        End Using
        IO.File.WriteAllText(Path.Combine(TaskDatabase.GetRecordsDirectory(), file), result)
    End Sub

    Private Function OpenWindow() As MainForm
        _form = New MainForm()
        _form.Show()
        Application.DoEvents()
        Return _form
    End Function

    Private Function CallPrivate(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, args)
    End Function

    Private Function FieldOf(ByVal name As String) As Object
        Return GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form)
    End Function

    ''' <summary>Selects the task in the file list, as a click on it does.</summary>
    Private Sub SelectTask(ByVal name As String)
        For Each item As ListViewItem In _form.FileListView.Items
            item.Selected = (item.Text = name)
        Next
    End Sub

    ''' <summary>Selects the task in the file list and runs the open command on it.</summary>
    Private Sub OpenTask(ByVal name As String)
        SelectTask(name)
        _form.FileListView.Focus()
        CallPrivate("ExecuteCommand", StringTable.LoadString026(), "")
    End Sub

    Private Function ResultsShown() As String()
        Return _form.RecordsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(3).Value)).ToArray()
    End Function

    ''' <summary>Lets the window handle events until no runner is shown in the status bar (at most a minute).</summary>
    Private Sub WaitForRunnersToEnd()
        Dim deadline As DateTime = DateTime.Now.AddSeconds(60)
        While _form.StatusLabel.Text <> String.Empty AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
#End Region

    <Fact>
    Public Sub TaskList_ListsTheFoldersThatHoldATaskFile()
        OpenWindow()
        Dim names = _form.FileListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray()
        Assert.Equal({"Alpha", "Beta"}, names)
    End Sub

    <Fact>
    Public Sub History_ShowsTheTasksRunsThenTheChildRunsOfTheSelectedRun()
        OpenWindow()
        OpenTask("Alpha")
        Assert.Equal("Alpha", FieldOf("selectedTaskName"))
        ' The task row, then its two top-level runs by start time; the failed run shows the failed text.
        Assert.Equal({"Alpha", "Finished", StringTable.FailedText()}, ResultsShown())
        Assert.Equal(False, _form.RecordsGrid.Rows(2).Cells(4).Value)
        _form.RecordsGrid.CurrentCell = _form.RecordsGrid.Rows(1).Cells(0)
        Application.DoEvents()
        Assert.Equal({"Alpha", "Finished", "Relaunched", StringTable.FailedText()}, ResultsShown())
        ' Opening from the grid shows the selected run's record file.
        _form.RecordsGrid.Focus()
        CallPrivate("ExecuteCommand", StringTable.LoadString026(), "")
        Assert.Equal("Finished", _form.NotesTextBox.Text)
    End Sub

    <Fact>
    Public Sub RunTask_WithoutTheRunnerProgramLogsAndTracksNothing()
        Dim log As String = Path.Combine(_folder, "app.log")
        Logging.LogManager.GetInstance().ErrorLogPath = log
        ' A working folder with no runner in it.
        Environment.CurrentDirectory = _folder
        OpenWindow()
        OpenTask("Alpha")
        CallPrivate("ExecuteCommand", StringTable.ConfirmCommand(), "")
        Assert.Contains(TaskDatabase.GetRunnerPath(), File.ReadAllText(log))
        Assert.Equal(String.Empty, _form.StatusLabel.Text)
    End Sub

    <Fact>
    Public Sub RunnerExit_UntracksTheTaskAndClearsTheWorkFolder()
        Directory.CreateDirectory(TaskDatabase.GetDeploymentPath())
        OpenWindow()
        OpenTask("Alpha")
        Dim runner As New Process()
        runner.StartInfo = New ProcessStartInfo("sleep", "0.3") With {.UseShellExecute = False}
        runner.EnableRaisingEvents = True
        Dim onExit As MethodInfo = GetType(MainForm).GetMethod("OnProcessExited", BindingFlags.NonPublic Or BindingFlags.Instance)
        AddHandler runner.Exited, CType([Delegate].CreateDelegate(GetType(EventHandler), _form, onExit), EventHandler)
        runner.Start()
        CallPrivate("TrackProcess", "Alpha", runner)
        CallPrivate("RefreshCommandState")
        CallPrivate("UpdateToolbar")
        ' A running task shows in the status bar and cannot be started again.
        Assert.Equal("Alpha", _form.StatusLabel.Text)
        Assert.False(_form.ToolbarSaveButton.Enabled)
        WaitForRunnersToEnd()
        Assert.Equal(String.Empty, _form.StatusLabel.Text)
        Assert.False(Directory.Exists(TaskDatabase.GetDeploymentPath()))
    End Sub

    <Fact>
    Public Sub RunTask_StartsTheRunnerBesideAppExeOnTheSameDataFolderAndShowsTheRunsAgainWhenItEnds()
        ' The runner as the build lays it beside App.exe, with its configuration; neither program
        ' has a data folder set, and the local application data is the test's own.
        Assert.True(File.Exists(TaskDatabase.GetRunnerPath() & ".config"))
        Dim localData As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _folder)
        TaskDatabase.DataFolder = Nothing
        Call New TaskSettings() With {.Name = "Gamma", .TaskType = "SiteBulk"}.Save()
        Directory.CreateDirectory(TaskDatabase.GetRecordsDirectory())
        Try
            OpenWindow()
            OpenTask("Gamma")
            ' A run recorded after the task was opened shows once the runner has ended.
            AddRun("Gamma", _start, False, "Finished", "g1.log")
            CallPrivate("ExecuteCommand", StringTable.ConfirmCommand(), "")
            Assert.Equal("Gamma", _form.StatusLabel.Text)
            WaitForRunnersToEnd()
            Assert.Equal({"Gamma", "Finished"}, ResultsShown())
            Dim log As String = File.ReadAllText(Path.Combine(TaskDatabase.DataFolder, "AppResources.log"))
            Assert.Contains(vbTab & "Gamma" & vbTab, log)
            Assert.Contains(vbTab & "LicenseInvalidText", log)
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", localData)
        End Try
    End Sub

    <Fact>
    Public Sub Export_HandsBackTheSelectedTasksRowsAndNothingWithoutATask()
        OpenWindow()
        Dim runner As TaskExecution.TaskRunner = CType(FieldOf("_Runner"), TaskExecution.TaskRunner)
        runner.Execute(_form, StringTable.ExportCommand(), Nothing)
        Assert.Null(FieldOf("exportTable"))
        OpenTask("Alpha")
        runner.Execute(_form, StringTable.ExportCommand(), Nothing)
        Dim table As DataTable = CType(FieldOf("exportTable"), DataTable)
        Assert.Equal(3, table.Rows.Count)
        Assert.All(table.Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal("Alpha", r("TaskName")))
    End Sub

    <Fact>
    Public Sub DefaultCommand_DeletesTheTaskTheListShowsSelectedWithItsFolderAndRecordFiles()
        OpenWindow()
        OpenTask("Beta")
        ' A right-click on Alpha selects it in the list without opening it; Delete from the list's menu.
        SelectTask("Alpha")
        File.SetAttributes(Path.Combine(TaskBase.GetTaskDirectory("Alpha"), TaskBase.TaskFileName), FileAttributes.ReadOnly)
        _form.ContextDeleteMenuItem.PerformClick()
        Assert.False(Directory.Exists(TaskBase.GetTaskDirectory("Alpha")))
        Assert.Equal({"b1.log"}, Directory.GetFiles(TaskDatabase.GetRecordsDirectory()).Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.Equal({"Beta"}, _form.FileListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.False(MainForm.DeleteDirectoryRecursive(TaskBase.GetTaskDirectory("Alpha")))
    End Sub

End Class
