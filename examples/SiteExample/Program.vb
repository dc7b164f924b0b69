''' <summary>
''' Opens the site given as first argument (for instance the SharePoint stand-in,
''' http://127.0.0.1:8080/sites/demo), prints its sub-webs and lists, then the items of the list named by the
''' second argument (default Tasks).
''' </summary>
Module Program

    ''' <summary>Prints each item of a list as the collector hands it over.</summary>
    Private Class ItemPrinter
        Implements ICollectionLifecycle

        ''' <summary>
        ''' The site address, list GUID and view GUID are fixed here and handed back unchanged
        ''' through Url, ListGuid and ViewGuid, so this one object tells the collector what to read
        ''' and also receives the items.
        ''' </summary>
        Private ReadOnly _url As String
        Private ReadOnly _list As Guid
        Private ReadOnly _view As Guid

        Public Sub New(ByVal url As String, ByVal list As Guid, ByVal view As Guid)
            _url = url
            _list = list
            _view = view
        End Sub

        ''' <summary>
        ''' Only SchemaInfo results are printed, each as its title beside the Title value of the
        ''' first row of its field table; any other result type is skipped without a message.
        ''' </summary>
        Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
            Dim item As SchemaInfo = TryCast(result, SchemaInfo)
            If item IsNot Nothing Then Console.WriteLine("    {0}  {1}", item.Title, item.FieldTable.Rows(0)("Title"))
        End Sub

        Public Sub OnPrepareCollect() Implements ICollectionLifecycle.OnPrepareCollect
        End Sub

        ''' <summary>
        ''' The end state is printed in parentheses after the last item.
        ''' </summary>
        Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements ICollectionLifecycle.OnEndCollect
            Console.WriteLine("  ({0})", state)
        End Sub

        Public ReadOnly Property Url() As String Implements ICrawlSink.Url
            Get
                Return _url
            End Get
        End Property

        ''' <summary>
        ''' The target gives an empty relative address, no view query and CollectFolderOnly False,
        ''' so the list and the view are chosen only through the two GUIDs.
        ''' </summary>
        Public ReadOnly Property RelativeUrl() As String Implements ICollectTarget.RelativeUrl
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property ListGuid() As Guid Implements ICollectTarget.ListGuid
            Get
                Return _list
            End Get
        End Property

        Public ReadOnly Property ViewGuid() As Guid Implements ICollectTarget.ViewGuid
            Get
                Return _view
            End Get
        End Property

        Public ReadOnly Property ViewQuery() As CamlQuery Implements ICollectTarget.ViewQuery
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CollectFolderOnly() As Boolean Implements ICollectTarget.CollectFolderOnly
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>Keeps the lists of the site.</summary>
    Private Class ListSink
        Implements IItemCollector
        ''' <summary>
        ''' Lists are kept in the order the collector hands them over, and Main later searches them
        ''' by name.
        ''' </summary>
        Public ReadOnly Lists As New List(Of PrincipalEntry)()
        Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
            ' DirectCast throws InvalidCastException for any result that is not a PrincipalEntry,
            ' so only list requests should be sent to this sink.
            Lists.Add(DirectCast(result, PrincipalEntry))
        End Sub
    End Class

    Function Main(ByVal args As String()) As Integer
        ' The exit code is 2 for a missing site argument, 1 when the chosen list is absent and 0
        ' otherwise.
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: mono SiteExample.exe <site url> [list title]")
            Return 2
        End If
        Dim siteUrl As String = args(0)
        ' With only the site given, the list named Tasks is read.
        Dim listTitle As String = If(args.Length > 1, args(1), "Tasks")
        Dim client As New SharePointRequestClient(siteUrl, Nothing)

        Dim web As ServerConnection = client.RequestCollector.GetWeb(siteUrl)
        Console.WriteLine("Site: {0} ({1}), server {2}", web.Title, web.WebUrl, web.VersionInfo)

        Dim webs As New EntryCollection(web)
        ' ExecuteRequest fills the collection, so it is read only after this call returns.
        client.ExecuteRequest(RequestType.CollectWebs, webs, False)
        Console.WriteLine("Webs:")
        For index As Integer = 0 To webs.Count - 1
            Console.WriteLine("  {0}  {1}", webs(index).Title, webs(index).WebUrl)
        Next

        Dim lists As New ListSink()
        client.ExecuteRequest(RequestType.CollectLists, New ListCollectionRequest(siteUrl, False, lists), False)
        Console.WriteLine("Lists:")
        For Each list As PrincipalEntry In lists.Lists
            Console.WriteLine("  {0}  {1}", list.Name, list.ListId)
        Next

        ' Find returns the first list whose Name equals listTitle, or Nothing when no list
        ' matches.
        Dim chosen As PrincipalEntry = lists.Lists.Find(Function(l) l.Name = listTitle)
        If chosen Is Nothing Then
            Console.Error.WriteLine("The site has no list named {0}.", listTitle)
            Return 1
        End If
        ' The items are read with the fields of the list's default view.
        Dim views As New ViewInfoCollection(siteUrl, chosen.ListId)
        ' The views have to be collected before DefaultView is read, because both the header line
        ' and the item request use it.
        client.ExecuteRequest(RequestType.CollectViews, views, False)
        Console.WriteLine("Items of {0} (view {1}):", listTitle, views.DefaultView.Name)
        ' The ItemPrinter is both the target and the sink, so the items are printed while the
        ' request runs and the state line follows them.
        client.ExecuteRequest(RequestType.CollectFolderContent, New ItemPrinter(siteUrl, chosen.ListId, views.DefaultView.Id), False)
        Return 0
    End Function

End Module
