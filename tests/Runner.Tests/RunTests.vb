Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports App.Resources
Imports Pelvera.Office.Application.WindowsManagement
Imports Xunit

''' <summary>What a run does behind the licence check: credentials, history and the cancelled run.</summary>
Public Class RunTests

    <Fact>
    Public Sub StoredKeyAndUserSidesGiveTheirCredentials()
        ' Credentials are read from a fresh store file for each test; each tab-separated line
        ' holds the kind, key, domain-qualified user and secret, ending with vbLf.
        StoredCredential.StoreFile = Path.Combine(NewDataFolder(), "Credentials.txt")
        File.WriteAllText(StoredCredential.StoreFile, "Generic" & vbTab & "XPlica.ScheduleTask.Docs" & vbTab & "DOM\reader" & vbTab & "secret" & vbLf)
        Using dialog As New CredentialDialog()
            dialog.SetKey("XPlica.ScheduleTask.Docs")
            dialog.SetSecondaryUser("PROXY\agent")
            ' The primary side comes from the stored line whose key matches; its DOM\reader user
            ' is split into Domain and UserName.
            Dim primary As NetworkCredential = CType(dialog.PrimaryCredential(), NetworkCredential)
            ' The secondary side was given only a user name, so only Domain and UserName are
            ' compared.
            Dim secondary As NetworkCredential = CType(dialog.SecondaryCredential(), NetworkCredential)
            Assert.Equal({"DOM", "reader", "secret"}, {primary.Domain, primary.UserName, primary.Password})
            Assert.Equal({"PROXY", "agent"}, {secondary.Domain, secondary.UserName})
        End Using
        ' A key with no stored line gives Nothing, not an empty credential.
        Assert.Null(Support.CredentialFactory.FromKey("XPlica.ScheduleTask.Other"))
    End Sub

    <Fact>
    Public Sub RecordingAgainUpdatesTheRunRowWhoseFileIsTheRunLog()
        ' The returned folder is not needed; the call points TaskDatabase at a fresh store so the
        ' history starts empty.
        NewDataFolder()
        StartRun("Docs")
        ExportRunner.RecordTaskHistory(StringResources.RunningStatusText())
        ' This second call, for the same task and StartTime, overwrites the row the first call
        ' wrote instead of adding one, so a single row holds the last result.
        ExportRunner.RecordTaskHistory("failed", True)
        Dim rows As DataRow() = New TaskDatabase().GetHistory().Select("TaskName = 'Docs'")
        Assert.Single(rows)
        Assert.Equal("failed", rows(0)("Result"))
        Assert.False(CBool(rows(0)("Succeeded")))
        ' The main window opens a run's File under the records folder: it is the run's log.
        Directory.CreateDirectory(ExportRunner.OutputFolder)
        ' The log is written by plain concatenation of OutputFolder and the file name; the
        ' assertion below checks that the row's File, resolved under the records directory, names
        ' that same log.
        File.WriteAllText(ExportRunner.OutputFolder & StringResources.TaskLogFileName(), "log")
        Assert.True(File.Exists(Path.Combine(TaskDatabase.GetRecordsDirectory(), CStr(rows(0)("File")))))
    End Sub

    <Fact>
    Public Sub CancelledCredentialPromptRemovesOnlyItsRun()
        NewDataFolder()
        StartRun("Docs")
        ExportRunner.RecordTaskHistory(StringResources.RunningStatusText())
        ' Waiting over a second keeps the second run's StartTime apart from the first's, which the
        ' last assertion relies on to tell the two rows apart.
        Threading.Thread.Sleep(1100)
        ' A second run started with the task name alone goes on behind the licence check; its prompt is cancelled.
        WriteTask("Docs", "http://127.0.0.1:1/", "Shared Documents")
        StartRun("Docs")
        ' In interactive mode ExecuteTask prompts with a CredentialDialog, which the timer below
        ' answers.
        ExportRunner.Interactive = True
        ExportRunner.m_objLogger = Logging.LoggerFactory.CreateLogger(Pelvera.Office.Application.Logging.LogFileType.Application)
        Dim prompt As String = Nothing
        ' The forms timer ticks on this thread inside the dialog's modal loop; every 200 ms it
        ' records the title of each open CredentialDialog and cancels it.
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each dialog As CredentialDialog In Application.OpenForms.OfType(Of CredentialDialog)().ToArray()
                                            prompt = dialog.Text
                                            dialog.CancelDialogButton.PerformClick()
                                        Next
                                    End Sub
            closer.Start()
            ' This call returns only after the prompt has been cancelled.
            ExportRunner.ExecuteTask()
        End Using
        Assert.Equal("Docs" & StringResources.CredentialTitleSuffix(), prompt)
        ' The cancelled run leaves no output folder behind.
        Assert.False(Directory.Exists(ExportRunner.OutputFolder))
        Dim rows As DataRow() = New TaskDatabase().GetHistory().Select("TaskName = 'Docs'")
        Assert.Single(rows)
        ' The one remaining row has a StartTime other than the second run's, so it is the first
        ' run's row, kept while the cancelled run's row is removed.
        Assert.NotEqual(ExportRunner.StartTime, CDate(rows(0)("StartTime")))
    End Sub

End Class
