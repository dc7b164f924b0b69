Imports System.Configuration
Imports System.Threading
Imports App.SharePointFiles
Imports Browsing.Events
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

' The search tests drive the main window's search through its controls.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Search.Tests")>

Namespace Proxy
    Partial Public Class MainForm

#Region "Search"
        Private Shared _siteUrl As String

        ''' <summary>
        ''' The search settings of this window; the search dialog and its options and field-mapping
        ''' dialogs edit them in place, so the next search starts from them.
        ''' </summary>
        Private ReadOnly searchCriteria As New SearchSettings()

        ''' <summary>
        ''' The current site: set here (tests), else the app setting SiteUrl.
        ''' </summary>
        Friend Shared Property SiteUrl As String
            Get
                If Not String.IsNullOrEmpty(_siteUrl) Then Return _siteUrl
                Return ConfigurationManager.AppSettings("SiteUrl")
            End Get
            Set(value As String)
                _siteUrl = value
            End Set
        End Property

        ''' <summary>
        ''' Opens the advanced search for the current site and lists the documents its query finds
        ''' in the file list.
        ''' </summary>
        Private Sub ToolbarSearchButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolbarSearchButton.Click
            Try
                Dim context As New SearchContext(SiteUrl, Nothing)
                Using dialog As New AdvancedSearchForm(context, searchCriteria)
                    If dialog.ShowDialog(Me) = DialogResult.OK Then
                        ListSearchResults(context.Client, dialog.ResultFilter)
                    End If
                End Using
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog("MainForm", "ToolbarSearchButton_Click", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the query through the library's search, with the options of searchCriteria, then lists
        ''' each hit by its file name. The dialog's query is a full-text SQL condition unless KeywordQuery
        ''' is set; the scope of the current site and its subsites keeps the search to client.SiteUrl.
        ''' </summary>
        Private Sub ListSearchResults(ByVal client As SharePointRequestClient, ByVal query As String)
            Dim service As SearchServiceInfo = client.GetSearchServiceInfo(client.SiteUrl)
            Dim expression As New QueryExpression(query) With {
                .KeywordQuery = searchCriteria.KeywordQuery,
                .ResultSource = searchCriteria.Flags And Not (ResultType.RelevantResults Or ResultType.HighConfidenceResults Or ResultType.SpecialTermResults),
                .SiteScope = If(searchCriteria.Scope = SearchScope.CurrentSiteAndItsSubsite, client.SiteUrl, String.Empty),
                .ImplicitAndBehavior = searchCriteria.ResultsMode = ResultsMode.ItemsMatchingAllKeywords,
                .EnableStemming = searchCriteria.IncludeStemming,
                .TrimDuplicates = searchCriteria.TrimDuplicates,
                .IncludeRelevantResults = searchCriteria.IncludeRelevance,
                .IncludeHighConfidenceResults = (searchCriteria.Flags And ResultType.HighConfidenceResults) <> 0,
                .IncludeSpecialTermResults = (searchCriteria.Flags And ResultType.SpecialTermResults) <> 0}
            Dim request As New SearchResultRequest(client.SiteUrl, expression, service.ServiceType)
            ExecuteOffWindow(client, RequestType.Search, request)
            FileListView.Items.Clear()
            For Each hit As Search.SearchResult In request.Results
                Dim path As String = hit.Value1
                AddListItem(Uri.UnescapeDataString(path.Substring(path.LastIndexOf("/"c) + 1)), path)
            Next
        End Sub

        ''' <summary>
        ''' Runs one request of the library on a worker thread, so the completion of its service call
        ''' is not posted to this blocked window, and keeps the window painted until it ends.
        ''' </summary>
        Private Sub ExecuteOffWindow(ByVal client As SharePointRequestClient, ByVal type As RequestType, ByVal target As Object)
            Dim worker As New Thread(Sub() client.ExecuteRequest(type, target, False))
            worker.Start()
            While Not worker.Join(20)
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' A search of the library: the site, the query and the service that runs it; the hits are
        ''' kept in the order they come.
        ''' </summary>
        Private Class SearchResultRequest
            Implements Search.ISearchRequest

            Private ReadOnly _url As String
            Private ReadOnly _query As QueryExpression
            Private ReadOnly _serviceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType
            Public ReadOnly Results As New List(Of Search.SearchResult)

            Public Sub New(ByVal url As String, ByVal query As QueryExpression, ByVal serviceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType)
                _url = url
                _query = query
                _serviceType = serviceType
            End Sub

            Public ReadOnly Property Url As String Implements ICrawlSink.Url
                Get
                    Return _url
                End Get
            End Property

            Public ReadOnly Property SearchQuery As QueryExpression Implements Search.ISearchRequest.SearchQuery
                Get
                    Return _query
                End Get
            End Property

            Public ReadOnly Property SearchServiceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType Implements Search.ISearchRequest.SearchServiceType
                Get
                    Return _serviceType
                End Get
            End Property

            Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
                If TypeOf result Is Search.SearchResult Then
                    SyncLock Results
                        Results.Add(CType(result, Search.SearchResult))
                    End SyncLock
                End If
            End Sub
        End Class
#End Region

#Region "Browse"
        ''' <summary>
        ''' Lists in the file list the items of the current site's list titled listTitle, read with its
        ''' view named viewName: each by its name, with its URL. An unknown list or view is logged and
        ''' leaves the list empty.
        ''' </summary>
        Private Sub BrowseListItems(ByVal listTitle As String, ByVal viewName As String)
            FileListView.Items.Clear()
            Try
                Dim client As New SharePointRequestClient(SiteUrl, Nothing)
                Dim browse As New ListItemsRequest(client.SiteUrl, listTitle)
                client.ExecuteRequest(RequestType.CollectLists, New ListCollectionRequest(client.SiteUrl, False, browse), False)
                If browse.ListGuid = Guid.Empty Then Throw New ArgumentException(listTitle)
                Dim views As New ViewInfoCollection(client.SiteUrl, browse.ListGuid)
                client.ExecuteRequest(RequestType.CollectViews, views, False)
                If views(viewName) Is Nothing Then Throw New ArgumentException(viewName)
                browse.ViewGuid = views(viewName).Id
                ExecuteOffWindow(client, RequestType.CollectFolderContent, browse)
                ' The collector hands each item's server-relative link as its Description.
                For Each item As SchemaInfo In browse.Items
                    AddListItem(item.Name, New Uri(New Uri(client.SiteUrl), item.Description).AbsoluteUri)
                Next
            Catch ex As Exception
                Logging.LogManager.GetInstance().WriteToLog("MainForm", "BrowseListItems", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The items of one list of the site: its id is taken from the site's lists by its title, then
        ''' its items are kept in the order they come.
        ''' </summary>
        Private Class ListItemsRequest
            Implements ICollectionLifecycle

            Private ReadOnly _title As String
            Public ReadOnly Property Url As String Implements ICrawlSink.Url
            Public ReadOnly Property RelativeUrl As String = String.Empty Implements ICollectTarget.RelativeUrl
            Public Property ListGuid As Guid Implements ICollectTarget.ListGuid
            Public Property ViewGuid As Guid Implements ICollectTarget.ViewGuid
            Public ReadOnly Property ViewQuery As CamlQuery Implements ICollectTarget.ViewQuery
            Public ReadOnly Property CollectFolderOnly As Boolean Implements ICollectTarget.CollectFolderOnly
            Public ReadOnly Items As New List(Of SchemaInfo)

            Public Sub New(ByVal url As String, ByVal title As String)
                Me.Url = url
                _title = title
            End Sub

            Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
                If TypeOf result Is SchemaInfo Then
                    Items.Add(CType(result, SchemaInfo))
                ElseIf TypeOf result Is PrincipalEntry AndAlso CType(result, PrincipalEntry).Name = _title Then
                    ListGuid = CType(result, PrincipalEntry).ListId
                End If
            End Sub

            Public Sub OnPrepareCollect() Implements ICollectionLifecycle.OnPrepareCollect
            End Sub

            Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements ICollectionLifecycle.OnEndCollect
            End Sub
        End Class
#End Region

    End Class
End Namespace
