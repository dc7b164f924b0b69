Imports System.IO
Imports Xunit

' The runner's state is shared (module fields, the history store), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh data folder per test, task files in it, and the runner started as a process on it.
''' </summary>
Friend Module TestData

    Friend Function NewDataFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "runner-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        TaskDatabase.DataFolder = folder
        Return folder
    End Function

    ''' <summary>Sets the module's run fields as Main does behind the licence check.</summary>
    Friend Sub StartRun(ByVal taskName As String)
        App.Resources.ExportRunner.TaskName = taskName
        App.Resources.ExportRunner.TaskId = Guid.NewGuid().ToString()
        App.Resources.ExportRunner.StartTime = DateTime.Now
        App.Resources.ExportRunner.OutputFolder = String.Format(App.Resources.StringResources.TaskRunFolderFormat(), Support.AppSettings.TaskLogRoot(), taskName, App.Resources.ExportRunner.StartTime)
        App.Resources.ExportRunner.ReportSummary = String.Format(App.Resources.StringResources.TaskSummaryFormat(), taskName, App.Resources.ExportRunner.StartTime)
    End Sub

    Friend Sub WriteTask(ByVal name As String, ByVal siteUrl As String, ByVal listName As String, Optional ByVal taskType As String = "ListBulk", Optional ByVal folderUrl As String = Nothing)
        Dim task As New Pelvera.XPlica.Exporting.Model.TaskSettings With {.Name = name, .TaskType = taskType, .SiteUrl = siteUrl, .ListName = listName, .FolderUrl = folderUrl}
        task.Save()
    End Sub

    ''' <summary>Runs AppResources.exe on the data folder and returns its log.</summary>
    Friend Function RunRunner(ByVal dataFolder As String, ByVal arguments As String) As String
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        File.WriteAllText(Path.Combine(bin, "AppResources.exe.config"), "<configuration><appSettings><add key=""DataFolder"" value=""" & dataFolder & """ /></appSettings></configuration>")
        Dim start As New ProcessStartInfo("mono", "AppResources.exe " & arguments) With {.WorkingDirectory = bin, .UseShellExecute = False}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using runner As Process = Process.Start(start)
            Assert.True(runner.WaitForExit(60000))
        End Using
        Return File.ReadAllText(Path.Combine(dataFolder, "AppResources.log"))
    End Function

    ''' <summary>Starts the SharePoint stand-in on a free loopback port with the data file; returns the process and its port.</summary>
    Friend Function StartStandIn(ByVal dataFile As String, ByRef port As Integer) As Process
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim standIn As Process = Process.Start(New ProcessStartInfo("mono", "SharePointStub.exe " & port & " " & Path.Combine(bin, dataFile)) With {.WorkingDirectory = bin, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The stand-in writes one line once it listens.
        standIn.StandardOutput.ReadLine()
        Return standIn
    End Function

End Module
