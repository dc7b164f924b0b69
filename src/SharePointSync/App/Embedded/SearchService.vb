' Declares handler delegates for the CreateWeb and Verify completion events of a generated web
' service client, plus a search request contract that adds a query and service type to a crawl
' sink.
Namespace App.Embedded

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub CreateWebCompletedEventHandler(ByVal sender As Object, ByVal e As CreateWebCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub VerifyCompletedEventHandler(ByVal sender As Object, ByVal e As VerifyCompletedEventArgs)

End Namespace

Namespace Search

    ''' <summary>
    ''' Implementers must also provide every ICrawlSink member, since this interface inherits it.
    ''' </summary>
    Public Interface ISearchRequest
        Inherits SharePointSync.ICrawlSink

        ReadOnly Property SearchQuery As QueryExpression

        ReadOnly Property SearchServiceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType

    End Interface

End Namespace
