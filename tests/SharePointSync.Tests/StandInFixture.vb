Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SharePoint stand-in (stubs/SharePoint) as a child process "mono SharePointStub.exe &lt;port&gt; &lt;data file&gt;"
''' on a free loopback port, serving the site.xml beside it or another data file (its writes stay in memory), and
''' stops it when the tests of the collection are done.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Private ReadOnly _process As Process

    ''' <summary>Address of the stand-in's site collection, e.g. http://127.0.0.1:40123/sites/demo.</summary>
    Public ReadOnly SiteUrl As String
    Public ReadOnly HostUrl As String

    Public Sub New()
        Me.New(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml"))
    End Sub

    ''' <summary>The stand-in serving the given data file.</summary>
    Friend Sub New(ByVal dataFile As String)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        HostUrl = "http://127.0.0.1:" & port
        SiteUrl = HostUrl & "/sites/demo"
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SharePointStub.exe") & """ " & port & " """ & dataFile & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        _process = Process.Start(start)
        ' The stand-in prints one line once it listens.
        _process.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit(5000)
        _process.Dispose()
    End Sub

End Class

<CollectionDefinition("StandIn")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
