Imports System.Configuration
Imports System.Threading
Imports Browsing.Events
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

' The search tests drive the main window's search through its controls.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Search.Tests")>

Namespace Proxy
    Partial Public Class MainForm

#Region "Search"
        Public Const SiteUrlSetting As String = "SiteUrl"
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
                Return ConfigurationManager.AppSettings(SiteUrlSetting)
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
        ''' Runs the query through the library's search on a worker thread, so the search service's
        ''' completion is not posted to this blocked window, then lists each hit by its file name.
        ''' </summary>
        Private Sub ListSearchResults(ByVal client As SharePointRequestClient, ByVal query As String)
            Dim service As SearchServiceInfo = client.GetSearchServiceInfo(client.SiteUrl)
            Dim request As New SearchResultRequest(client.SiteUrl, New QueryExpression(query), service.ServiceType)
            Dim worker As New Thread(Sub() client.ExecuteRequest(RequestType.Search, request, False))
            worker.Start()
            While Not worker.Join(20)
                Application.DoEvents()
            End While
            FileListView.Items.Clear()
            For Each hit As Search.SearchResult In request.Results
                Dim path As String = hit.Value1
                AddListItem(Uri.UnescapeDataString(path.Substring(path.LastIndexOf("/"c) + 1)), path)
            Next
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

    End Class
End Namespace
