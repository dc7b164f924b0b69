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

    Friend Sub WriteTask(ByVal name As String, ByVal siteUrl As String, ByVal listName As String)
        Dim task As New Pelvera.XPlica.Exporting.Model.TaskSettings With {.Name = name, .TaskType = "ListBulk", .SiteUrl = siteUrl, .ListName = listName}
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

End Module
