' Stand-in for a SharePoint server (stubs/SharePoint): a small HttpListener program at 127.0.0.1 that serves
' one site collection from site.xml. Start: mono SharePointStub.exe <port> [data file].
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading

Namespace SharePointStub

    ''' <summary>
    ''' Entry point of the stand-in: listens on the loopback port given as first argument and hands each
    ''' request to the SOAP services, the RPC endpoint, the list-data page or the plain file reader.
    ''' </summary>
    Public Module Program

        Friend Store As SiteStore

        Public Function Main(ByVal args As String()) As Integer
            If args.Length < 1 Then
                Console.Error.WriteLine("usage: mono SharePointStub.exe <port> [site.xml]")
                Return 2
            End If
            Dim port As Integer = Integer.Parse(args(0))
            Dim dataFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml"))
            Store = New SiteStore(dataFile, "http://127.0.0.1:" & port)
            Dim listener As New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Console.WriteLine("SharePoint stand-in listening on " & Store.HostUrl & Store.SiteUrl)
            While listener.IsListening
                Dim context As HttpListenerContext = listener.GetContext()
                ThreadPool.QueueUserWorkItem(AddressOf Handle, context)
            End While
            Return 0
        End Function

        ''' <summary>Routes one request by its path.</summary>
        Private Sub Handle(ByVal state As Object)
            Dim context As HttpListenerContext = DirectCast(state, HttpListenerContext)
            Try
                Dim path As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
                Dim body As String = String.Empty
                If context.Request.HasEntityBody Then
                    Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                        body = reader.ReadToEnd()
                    End Using
                End If
                Dim lower As String = path.ToLowerInvariant()
                SyncLock Store
                    If lower.EndsWith(".asmx") Then
                        SoapServer.Handle(context, path, body)
                    ElseIf lower.Contains("/_vti_bin/") OrElse lower.EndsWith(".dll") OrElse lower.EndsWith(".aspx") Then
                        RpcServer.Handle(context, path, body)
                    Else
                        FileServer.Handle(context, path, body)
                    End If
                End SyncLock
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Try
                    Send(context, 500, "text/plain", ex.Message)
                Catch
                End Try
            End Try
        End Sub

        ''' <summary>Writes a reply and closes the request.</summary>
        Friend Sub Send(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal text As String)
            Send(context, status, contentType, Encoding.UTF8.GetBytes(text))
        End Sub

        Friend Sub Send(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal data As Byte())
            context.Response.StatusCode = status
            context.Response.ContentType = contentType
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.OutputStream.Close()
        End Sub

    End Module

End Namespace
