Imports System.IO
Imports System.Windows.Forms
Imports App.Installer
Imports Cleaner
Imports Pelvera.Office.Application.WindowsManagement
Imports Xunit

''' <summary>
''' The cleanup wizard driven through its window, on a data folder, task file and credential store made for each test.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp folder, named with a hyphenless Guid; Dispose deletes it.
    ''' </summary>
    Private ReadOnly dataFolder As String = Path.Combine(Path.GetTempPath(), "cleaner-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Beside the test program, not in the data folder, so Dispose leaves it; each constructor
    ''' rewrites it.
    ''' </summary>
    Private ReadOnly taskFile As String = Path.Combine(Application.StartupPath, "XPlicaCleaner.xml")
    Private ReadOnly wizard As CleanerWizard

    Public Sub New()
        ' A control touched from another thread than its own throws, so the cleanup's status updates must not.
        Control.CheckForIllegalCrossThreadCalls = True
        ' An account with no desktop folder (Mono reads its path from XDG_DESKTOP_DIR): the cleanup still ends.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.Combine(dataFolder, "Desktop"))
        ' Set before the folders below are made and the wizard is built.
        XPlicaTaskCleaner.DataFolder = dataFolder
        StoredCredential.StoreFile = Path.Combine(dataFolder, "credentials.txt")
        For Each folder As String In {Path.Combine(XPlicaTaskCleaner.RamDriveDriver, "Nightly"), Path.Combine(XPlicaTaskCleaner.RamDriveDriver, "Weekly1"), XPlicaTaskCleaner.XPlicaCleanerTempFilesPath, XPlicaTaskCleaner.LogFilePath}
            Directory.CreateDirectory(folder)
        Next
        ' Gives the full cleanup a task log to remove.
        File.WriteAllText(Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.TASK_LOG_FILENAME), "x")
        ' Both cleanup tests expect Weekly1 to be the only task left.
        File.WriteAllText(taskFile, "<ScheduledTasks><Task Name=""Nightly"" Schedule=""Daily"" /><Task Name=""Weekly1"" Schedule=""Weekly"" /></ScheduledTasks>")
        ' Tab-separated, CRLF-ended records: a schedule-task credential for Nightly and one for
        ' Other; the task-only run keeps the first, while the full cleanup removes it but keeps
        ' Other.
        File.WriteAllText(StoredCredential.StoreFile, "Generic" & vbTab & StoredCredential.ScheduleTaskTargetPrefix & "Nightly" & vbTab & "u" & vbTab & "p" & vbCrLf & "Generic" & vbTab & "Other" & vbTab & "u" & vbTab & "p" & vbCrLf)
        wizard = New CleanerWizard()
        ' Button.PerformClick raises Click only when the button can be selected, which needs the
        ' form shown.
        wizard.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        wizard.Dispose()
        Directory.Delete(dataFolder, True)
    End Sub

    Private Function Options() As OptionsPage
        ' DirectCast throws if one Next click does not reach the options page.
        wizard.NextButton.PerformClick()
        Return DirectCast(wizard.Navigator.Current, OptionsPage)
    End Function

    ''' <summary>Checks the boxes, moves to the progress page and runs the cleanup to its end.</summary>
    Private Sub RunCleanup(ParamArray boxes() As CheckBox)
        For Each box As CheckBox In boxes
            box.Checked = True
        Next
        ' Next reaches the progress page and Finish starts the cleanup.
        wizard.NextButton.PerformClick()
        wizard.FinishButton.PerformClick()
        Dim deadline As Date = Date.Now.AddSeconds(20)
        ' DoEvents lets the UI thread handle the cleanup's status updates; at 20 seconds the loop
        ' just stops, so callers assert that Finish is enabled.
        Do Until wizard.FinishButton.Enabled OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Function TaskNames() As String
        ' The .@Name axis reads each task's Name attribute, e.g. "Nightly,Weekly1" with both tasks
        ' left and "Weekly1" with one.
        Return String.Join(",", From task In XDocument.Load(taskFile).Root.Elements() Select task.@Name)
    End Function

    <Fact>
    Public Sub NextIsRefusedWithNoOptionChecked()
        Dim page As OptionsPage = Options()
        ' The refusal's message box is closed as soon as it shows.
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                            If form IsNot wizard Then form.Close()
                                        Next
                                    End Sub
            closer.Start()
            wizard.NextButton.PerformClick()
        End Using
        Assert.Same(page, wizard.Navigator.Current)
    End Sub

    <Fact>
    Public Sub FirstBoxLocksSecondOn()
        Dim page As OptionsPage = Options()
        ' Checking the first box checks and disables the second; unchecking it re-enables the
        ' second but leaves it checked.
        page.FirstOptionBox.Checked = True
        Assert.True(page.SecondOptionBox.Checked)
        Assert.False(page.SecondOptionBox.Enabled)
        page.FirstOptionBox.Checked = False
        Assert.True(page.SecondOptionBox.Checked)
        Assert.True(page.SecondOptionBox.Enabled)
    End Sub

    <Fact>
    Public Sub CleanupDeletesTasksCredentialsFoldersAndLogsButKeepsWeeklyTask()
        Dim page As OptionsPage = Options()
        RunCleanup(page.FirstOptionBox, page.FourthOptionBox)
        ' Fails if RunCleanup stopped at its time limit rather than at the cleanup's end.
        Assert.True(wizard.FinishButton.Enabled)
        Assert.Equal("Weekly1", TaskNames())
        Assert.Empty(StoredCredential.EnumScheduleTasksCredential())
        Assert.NotNull(StoredCredential.Load("Other"))
        Assert.False(Directory.Exists(XPlicaTaskCleaner.ComputerTaskPath))
        Assert.False(File.Exists(Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.TASK_LOG_FILENAME)))
        Assert.False(File.Exists(Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.DIAGNOSTIC_LOG_FILENAME)))
        Assert.Equal("Deleting Temporary Files...", wizard.Progress.StatusLabel.Text)
        wizard.FinishButton.PerformClick()
        Assert.False(wizard.Visible)
    End Sub

    <Fact>
    Public Sub TaskOptionAloneKeepsFoldersLogsAndCredentials()
        Dim page As OptionsPage = Options()
        ' The third box alone removes Nightly but keeps its credential, the temporary-files folder
        ' and the diagnostic log.
        RunCleanup(page.ThirdOptionBox)
        Assert.Equal("Weekly1", TaskNames())
        Assert.Single(StoredCredential.EnumScheduleTasksCredential())
        Assert.True(Directory.Exists(XPlicaTaskCleaner.XPlicaCleanerTempFilesPath))
        Assert.True(File.Exists(Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.DIAGNOSTIC_LOG_FILENAME)))
    End Sub

End Class
