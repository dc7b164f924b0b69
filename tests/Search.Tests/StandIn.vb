Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SharePoint stand-in (stubs/SharePoint) on a free loopback port with a copy of its
''' site data, for the tests of one class, and stops it afterwards.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _dataFile As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N") & ".xml")
    Public ReadOnly SiteUrl As String

    Public Sub New()
        Dim folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "SharePoint", "bin", "Debug", "net48"))
        File.Copy(Path.Combine(folder, "site.xml"), _dataFile)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(folder, "SharePointStub.exe") & """ " & port & " """ & _dataFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim line As String = _process.StandardOutput.ReadLine()
        SiteUrl = line.Substring(line.IndexOf("http://", StringComparison.Ordinal))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit()
        File.Delete(_dataFile)
    End Sub

End Class
