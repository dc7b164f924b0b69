Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports App.Resources
Imports Xunit

''' <summary>A run behind the licence check: TaskRunner exports a list from the SharePoint stand-in.</summary>
Public Class TaskRunnerTests

    <Fact>
    Public Sub ListTaskWritesBothDocumentsWithMetadataAndRecordsTheRun()
        NewDataFolder()
        Dim port As Integer
        Using standIn As Process = StartStandIn("TwoDocuments.xml", port)
            Try
                WriteTask("Docs", "http://127.0.0.1:" & port & "/sites/demo", "Documents")
                StartRun("Docs")
                ExportRunner.Interactive = False
                ExportRunner.Credentials = CredentialCache.DefaultCredentials
                Logging.LoggerFactory.CreateLogger(Pelvera.Office.Application.Logging.LogFileType.Application)
                Application.Run(New TaskRunner())
            Finally
                standIn.Kill()
            End Try
        End Using
        Dim library As String = Path.Combine(ExportRunner.OutputFolder, "sites", "demo", "Documents")
        Assert.Equal("first document", File.ReadAllText(Path.Combine(library, "a.txt")))
        Assert.Equal("second document", File.ReadAllText(Path.Combine(library, "b.txt")))
        Assert.Contains("ows_Title=""Second""", File.ReadAllText(Path.Combine(library, "b.txt.xml")))
        Dim row As DataRow = New TaskDatabase().GetHistory().Rows.Find(New Object() {"Docs", ExportRunner.StartTime})
        Assert.True(CBool(row("Succeeded")))
        Assert.Equal("2 of 2 documents exported", row("Result"))
    End Sub

End Class
