Imports System.IO
Imports Xunit

''' <summary>The runner started from the command line, up to the licence check.</summary>
Public Class CommandLineTests

    ''' <summary>
    ''' RunRunner points the runner at the fresh folder through its config file, runs it under mono
    ''' and returns the AppResources.log written in that folder.
    ''' </summary>
    <Fact>
    Public Sub SwitchesFillTheSideOfTheirModeAndNoTaskNameEndsTheRun()
        Dim folder As String = NewDataFolder()
        ' The /server switch sits between the two /u: switches, so each /u: fills the side of the
        ' mode in force when it is read; /noprompt makes the run non-interactive.
        Dim log As String = RunRunner(folder, "/u:alias /server /u:me /noprompt")
        Assert.Contains(vbTab & "StringAt2702Len76", log)
        ' With no task name on the line, the logged settings end with the run-ended text, after
        ' the user and the non-interactive label.
        Assert.Contains("NotSetText" & vbTab & "me" & vbTab & "InteractiveLabelFalse" & vbTab & "RunEndedText", log)
    End Sub

    <Fact>
    Public Sub MissingTaskIsLoggedAndNothingRuns()
        Dim folder As String = NewDataFolder()
        Dim log As String = RunRunner(folder, "Missing")
        Assert.Contains(vbTab & "StringAt1058Len122", log)
        Assert.Contains("Missing" & vbTab, log)
        ' The records directory is not there, which shows that the unknown task name stopped the
        ' runner before any run began.
        Assert.False(Directory.Exists(TaskDatabase.GetRecordsDirectory()))
    End Sub

    <Fact>
    Public Sub ExistingTaskStopsAtTheLicenceCheck()
        Dim folder As String = NewDataFolder()
        ' Nothing listens on loopback port 1, so the task's site could not be reached even if the
        ' run went past the licence check.
        WriteTask("Docs", "http://127.0.0.1:1/", "Shared Documents")
        Dim log As String = RunRunner(folder, "Docs /noprompt")
        Assert.Contains("No licence file", log)
        Assert.Contains(vbTab & "LicenseInvalidText", log)
        Assert.False(Directory.Exists(TaskDatabase.GetRecordsDirectory()))
        ' The history store stays empty, so no run was recorded before the licence check stopped
        ' it.
        Assert.Equal(0, New TaskDatabase().GetHistory().Rows.Count)
    End Sub

End Class
