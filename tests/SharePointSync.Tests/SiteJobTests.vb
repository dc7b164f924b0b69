Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

''' <summary>
''' The library's jobs run from SharePointRequestClient against the SharePoint stand-in (stubs/SharePoint) and its
''' site.xml: the site collection /sites/demo with the sub-webs projects and archive, the lists Tasks, Projects and
''' Shared Documents (a folder Archive with one document).
''' </summary>
<Collection("StandIn")>
Public Class SiteJobTests

    Private ReadOnly _site As StandInFixture
    Private ReadOnly _client As SharePointRequestClient

    Public Sub New(ByVal site As StandInFixture)
        _site = site
        _client = New SharePointRequestClient(site.SiteUrl, Nothing)
    End Sub

    ''' <summary>Job 1: open the site and resolve URLs to a web, list, folder, file and item; an unknown URL gives nothing.</summary>
    <Fact>
    Public Sub ResolvesUrlsToTheirObjects()
        Dim web As ServerConnection = _client.RequestCollector.GetWeb(_site.SiteUrl)
        Assert.Equal("Demo", web.Title)
        Dim cases As New Dictionary(Of String, RemoteObjectType) From {
            {_site.SiteUrl & "/projects", RemoteObjectType.Web},
            {_site.SiteUrl & "/Lists/Tasks", RemoteObjectType.List},
            {_site.SiteUrl & "/Shared Documents/Archive", RemoteObjectType.Folder},
            {_site.SiteUrl & "/Shared Documents/report.txt", RemoteObjectType.File},
            {_site.SiteUrl & "/Lists/Tasks/2_.000", RemoteObjectType.ListItem},
            {_site.SiteUrl & "/Lists/Nothing", RemoteObjectType.Unknown}}
        For Each pair In cases
            Dim type As RemoteObjectType
            Dim found As IRemoteItem = _client.RequestCollector.ResolveObjectByUrl(pair.Key, type)
            Assert.True(pair.Value = type, pair.Key & " resolved as " & type.ToString())
            Assert.Equal(pair.Value = RemoteObjectType.Unknown, found Is Nothing)
        Next
    End Sub

    ''' <summary>Job 2: the webs, lists, views, list fields and site columns of the site; an unknown list is refused.</summary>
    <Fact>
    Public Sub EnumeratesWebsListsViewsFieldsAndColumns()
        Dim web As ServerConnection = _client.RequestCollector.GetWeb(_site.SiteUrl)
        Dim entries As New EntryCollection(web)
        _client.ExecuteRequest(RequestType.CollectWebs, entries, False)
        Dim webs As New List(Of String)
        For index As Integer = 0 To entries.Count - 1
            webs.Add(entries(index).Title)
        Next
        Assert.Equal(New String() {"Projects Web", "Archive Web"}, webs.ToArray())

        Dim lists As New Sink()
        _client.ExecuteRequest(RequestType.CollectLists, New ListCollectionRequest(_site.SiteUrl, False, lists), False)
        Dim titles As List(Of String) = lists.OfType(Of PrincipalEntry)().Select(Function(r) r.Name).ToList()
        Assert.Equal(New String() {"Tasks", "Projects", "Shared Documents", "Readings"}, titles.ToArray())

        Dim tasks As ListContext = web.Lists(New Guid("3C1E8F7A-2B6D-4E0C-9F15-7A2D4B8C6E01"))
        Dim views As New ViewInfoCollection(_site.SiteUrl, tasks)
        _client.ExecuteRequest(RequestType.CollectViews, views, False)
        Assert.Equal(2, views.Count)
        Assert.Equal("All Tasks", views.DefaultView.Name)
        Assert.False(views("High Priority").IsDefault)

        Dim fields As New Sink()
        _client.ExecuteRequest(RequestType.CollectListFields, New ListRequest(_site.SiteUrl, tasks.ListGuid, fields), False)
        Assert.Contains("Priority", fields.OfType(Of ElementPair)().Select(Function(r) r.First.GetAttribute("Name")))
        Assert.Equal(11, fields.Results.Count)

        Dim columns As New Sink()
        _client.ExecuteRequest(RequestType.CollectSiteColumns, New ListRequest(_site.SiteUrl, tasks.ListGuid, columns), False)
        Assert.Contains("Start Date", columns.OfType(Of ScopedValue)().Select(Function(r) r.Value))

        ' An unknown list comes back as a SOAP fault, which the collector turns into AreaException.
        Dim unknown As New ViewInfoCollection(_site.SiteUrl, Guid.NewGuid())
        Assert.Throws(Of AreaException)(Sub() _client.ExecuteRequest(RequestType.CollectViews, unknown, False))
    End Sub

    Private Shared ReadOnly Readings As New Guid("4D6E8FA0-1B2C-4D3E-8F40-5A6B7C8D9E07")
    Private Shared ReadOnly ReadingsView As New Guid("5F607182-93A4-4B5C-8D6E-7F8091A2B3C4")

    ''' <summary>
    ''' Job 3: the 120 items of Readings (its URL holds an '&amp;') come in pages of 50; the run suspends after its
    ''' first page, resumes and ends complete, and its kept entry is released; stopped while suspended, it ends
    ''' cancelled when resumed. A folder of another list ends the run in error.
    ''' </summary>
    <Fact>
    Public Sub CollectsItemsPagedWithSuspendResumeAndRelease()
        Dim sink As New ItemSink(_site.SiteUrl, Readings, ReadingsView)
        Dim kept As Guid = Guid.Empty
        sink.OnItem = Sub(item) If sink.Items.Count = 1 Then kept = _client.BeginTracking(RequestType.CollectFolderContent)
        _client.ExecuteRequest(RequestType.CollectFolderContent, sink, False)
        Assert.Equal(New ListItemCollectState() {ListItemCollectState.EndBySuspend}, sink.Ends.ToArray())
        Assert.Equal(50, sink.Items.Count)
        Assert.NotEqual(Guid.Empty, kept)

        _client.EndTracking(kept)
        Assert.Equal(ListItemCollectState.EndByComplete, sink.Ends.Last())
        Assert.Equal(Enumerable.Range(1, 120).Select(Function(n) "Reading " & n), sink.Values.Select(Function(row) CStr(row("Title"))))
        _client.RequestCollector.ReleaseEntry(kept)

        ' A run stopped while it is suspended ends cancelled when it is resumed.
        Dim stopped As New ItemSink(_site.SiteUrl, Readings, ReadingsView)
        stopped.OnItem = Sub(item) If stopped.Items.Count = 1 Then kept = _client.BeginTracking(RequestType.CollectFolderContent)
        _client.ExecuteRequest(RequestType.CollectFolderContent, stopped, False)
        _client.IsCancelled = True
        Dim resuming As New Threading.Thread(Sub() _client.EndTracking(kept)) With {.IsBackground = True}
        resuming.Start()
        Assert.True(resuming.Join(30000))
        Assert.Equal(New ListItemCollectState() {ListItemCollectState.EndBySuspend, ListItemCollectState.EndByCancel}, stopped.Ends.ToArray())
        _client.IsCancelled = False
        _client.RequestCollector.ReleaseEntry(kept)

        Dim elsewhere As New ItemSink(_site.SiteUrl, Readings, ReadingsView) With {.Folder = "Shared Documents/Archive"}
        _client.ExecuteRequest(RequestType.CollectFolderContent, elsewhere, False)
        Assert.Empty(elsewhere.Items)
        Assert.Equal(New ListItemCollectState() {ListItemCollectState.EndByError}, elsewhere.Ends.ToArray())
    End Sub

End Class
