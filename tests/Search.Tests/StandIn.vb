Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SharePoint stand-in (stubs/SharePoint) on a free loopback port with a copy of its
''' site data (or of a test's own data file), for the tests of one class, and stops it afterwards.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private Shared ReadOnly Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "SharePoint", "bin", "Debug", "net48"))
    Private ReadOnly _process As Process
    Private ReadOnly _dataFile As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N") & ".xml")
    Public ReadOnly SiteUrl As String

    Public Sub New()
        Me.New(Path.Combine(Folder, "site.xml"))
    End Sub

    ''' <summary>Serves a copy of the given data file.</summary>
    Protected Sub New(ByVal dataFile As String)
        File.Copy(dataFile, _dataFile)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Folder, "SharePointStub.exe") & """ " & port & " """ & _dataFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim line As String = _process.StandardOutput.ReadLine()
        SiteUrl = line.Substring(line.IndexOf("http://", StringComparison.Ordinal))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit()
        File.Delete(_dataFile)
    End Sub

End Class

''' <summary>
''' Tests of the main window against a stand-in site: a fresh data folder for each test, and the
''' window's site pointed at the stand-in.
''' </summary>
Public MustInherit Class MainWindowOnSite(Of TSite As StandIn)
    Implements Xunit.IClassFixture(Of TSite), IDisposable

    Protected ReadOnly Site As TSite
    Protected ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "search-" & Guid.NewGuid().ToString("N"))

    Protected Sub New(ByVal site As TSite)
        Me.Site = site
        TaskDatabase.DataFolder = DataFolder
        App.Proxy.MainForm.SiteUrl = site.SiteUrl
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
    End Sub

    Protected Shared Function ListedNames(ByVal form As App.Proxy.MainForm) As String()
        Return form.FileListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

End Class
