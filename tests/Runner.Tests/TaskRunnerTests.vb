Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports App.Resources
Imports Xunit

''' <summary>A run behind the licence check: TaskRunner exports from the SharePoint stand-in.</summary>
Public Class TaskRunnerTests

    ''' <summary>Starts the stand-in on the data file, hands its site URL to the work and stops it after.</summary>
    Private Shared Sub WithStandIn(ByVal dataFile As String, ByVal work As Action(Of String))
        ' Each use starts from a fresh data folder, so the task files and the history come only
        ' from the work passed in.
        NewDataFolder()
        Dim port As Integer
        Using standIn As Process = StartStandIn(dataFile, port)
            Try
                work("http://127.0.0.1:" & port & "/sites/demo")
            Finally
                standIn.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Runs the task as Main does once the credentials are resolved; the window closes itself.</summary>
    Private Shared Function RunTask(ByVal taskName As String) As DataRow
        StartRun(taskName)
        ' Non-interactive mode with the process's default credentials means no credential prompt
        ' is shown during the run.
        ExportRunner.Interactive = False
        ExportRunner.Credentials = CredentialCache.DefaultCredentials
        Logging.LoggerFactory.CreateLogger(Pelvera.Office.Application.Logging.LogFileType.Application)
        ' Application.Run blocks until the TaskRunner window closes itself at the end of the run.
        Application.Run(New TaskRunner())
        ' Rows.Find with two values looks the run up by a two-column primary key of task name and
        ' start time; it gives Nothing if the run wrote no row.
        Return New TaskDatabase().GetHistory().Rows.Find(New Object() {taskName, ExportRunner.StartTime})
    End Function

    <Fact>
    Public Sub ListTaskWritesBothDocumentsWithMetadataAndRecordsTheRun()
        Dim row As DataRow = Nothing
        WithStandIn("TwoDocuments.xml", Sub(site)
                                            WriteTask("Docs", site, "Documents")
                                            row = RunTask("Docs")
                                        End Sub)
        ' Exported files mirror the site's URL path under the run's output folder: sites, then
        ' demo, then the library name.
        Dim library As String = Path.Combine(ExportRunner.OutputFolder, "sites", "demo", "Documents")
        Assert.Equal("first document", File.ReadAllText(Path.Combine(library, "a.txt")))
        Assert.Equal("second document", File.ReadAllText(Path.Combine(library, "b.txt")))
        ' Each document gets a metadata file beside it, named after the document with .xml added,
        ' holding the item's ows_ fields.
        Assert.Contains("ows_Title=""Second""", File.ReadAllText(Path.Combine(library, "b.txt.xml")))
        Assert.True(CBool(row("Succeeded")))
        ' The result counts exported documents against all the documents found, here 2 of 2.
        Assert.Equal("2 of 2 documents exported", row("Result"))
    End Sub

    <Fact>
    Public Sub SiteCollectionTaskTakesEveryLibraryAndFolderTaskOnlyItsFolder()
        Dim siteRun As DataRow = Nothing, folderRun As DataRow = Nothing
        Dim siteFolder As String = Nothing
        WithStandIn("site.xml", Sub(site)
                                    ' A SiteCollBulk task with no list name takes every library of
                                    ' the site, which gives 3 documents from site.xml.
                                    WriteTask("All", site, Nothing, "SiteCollBulk")
                                    siteRun = RunTask("All")
                                    ' The folder is kept because the next RunTask calls StartRun,
                                    ' which sets a new OutputFolder.
                                    siteFolder = ExportRunner.OutputFolder
                                    ' A FolderBulk task exports only the Archive folder of Shared
                                    ' Documents, which holds one document.
                                    WriteTask("Old", site, "Shared Documents", "FolderBulk", "Shared Documents/Archive")
                                    folderRun = RunTask("Old")
                                End Sub)
        Assert.Equal("3 of 3 documents exported", siteRun("Result"))
        ' The site-wide run also wrote the Archive document, nested under its library and folder
        ' as on the site.
        Assert.True(File.Exists(Path.Combine(siteFolder, "sites", "demo", "Shared Documents", "Archive", "old-plan.txt")))
        Assert.Equal("1 of 1 documents exported", folderRun("Result"))
        Assert.True(File.Exists(Path.Combine(ExportRunner.OutputFolder, "sites", "demo", "Shared Documents", "Archive", "old-plan.txt")))
    End Sub

    <Fact>
    Public Sub ServerFaultFailsTheRunWithItsMessage()
        Dim row As DataRow = Nothing
        WithStandIn("site.xml", Sub(site)
                                    WriteTask("Gone", site, "Removed Library")
                                    row = RunTask("Gone")
                                End Sub)
        Assert.False(CBool(row("Succeeded")))
        Assert.Contains("List does not exist", CStr(row("Result")))
    End Sub

End Class
