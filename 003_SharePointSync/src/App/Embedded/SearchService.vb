Namespace App.Embedded

''' <summary>
''' Callback signature for a finished web service call.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub ItemEventHandler(ByVal sender As Object, ByVal e As FlagCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub StatusEventHandler(ByVal sender As Object, ByVal e As CheckResultCompletedEventArgs)

End Namespace

Namespace Search

    ''' <summary>
    ''' A crawl sink that also carries its query and which search service should run it.
    ''' </summary>
    Public Interface ISearchRequest
        Inherits SharePointSync.ICrawlSink

        ReadOnly Property SearchQuery As QueryExpression

        ReadOnly Property SearchServiceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType

    End Interface

End Namespace
