Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

''' <summary>The items of one list as a collection hands them over, and how each run ended.</summary>
Public Class ItemSink
    Implements ICollectionLifecycle

    Public ReadOnly Items As New List(Of SchemaInfo)()
    ''' <summary>Each item's field values as they stood when it was handed over (the collector reuses its table).</summary>
    Public ReadOnly Values As New List(Of System.Data.DataRow)()
    Public ReadOnly Ends As New List(Of ListItemCollectState)()
    ''' <summary>Called after each item, e.g. to suspend the run.</summary>
    Public OnItem As Action(Of SchemaInfo)
    ''' <summary>The folder to read, relative to the web; empty for the list's root.</summary>
    Public Folder As String = String.Empty

    Private ReadOnly _url As String
    Private ReadOnly _list As Guid
    Private ReadOnly _view As Guid

    Public Sub New(ByVal url As String, ByVal list As Guid, ByVal view As Guid)
        _url = url
        _list = list
        _view = view
    End Sub

    Public Sub OnPrepareCollect() Implements ICollectionLifecycle.OnPrepareCollect
    End Sub

    Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements ICollectionLifecycle.OnEndCollect
        Ends.Add(state)
    End Sub

    Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
        Dim item As SchemaInfo = TryCast(result, SchemaInfo)
        If item Is Nothing Then Return
        Items.Add(item)
        Values.Add(item.FieldTable.Copy().Rows(0))
        If OnItem IsNot Nothing Then OnItem(item)
    End Sub

    Public ReadOnly Property Url() As String Implements ICrawlSink.Url
        Get
            Return _url
        End Get
    End Property

    Public ReadOnly Property RelativeUrl() As String Implements ICollectTarget.RelativeUrl
        Get
            Return Folder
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
