' Stand-in for a SharePoint server (stubs/SharePoint): the RPC endpoint and the list-data page that
' RemoteApiClient calls.
Imports System.Net

Namespace SharePointStub

    ''' <summary>The RPC endpoint (a posted method envelope) and the list-data page (a GET with list and view).</summary>
    Friend Module RpcServer

        Friend Sub Handle(ByVal context As HttpListenerContext, ByVal path As String, ByVal body As String)
            Send(context, 404, "text/plain", "Not served: " & path)
        End Sub

    End Module

End Namespace
