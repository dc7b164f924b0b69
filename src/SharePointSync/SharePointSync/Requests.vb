Imports Pelvera.Office.SharePoint.Remoting

Namespace SharePointSync

#Region " Requests "

    ''' <summary>
    ''' A collection request: the site URL the collector reads and the sink each result goes to.
    ''' </summary>
    Public Class CrawlRequest
        Implements ICrawlSink

        Private ReadOnly _url As String
        Private ReadOnly _sink As IItemCollector

        Public Sub New(ByVal url As String, ByVal sink As IItemCollector)
            _url = url
            _sink = sink
        End Sub

        Public ReadOnly Property Url() As String Implements ICrawlSink.Url
            Get
                Return _url
            End Get
        End Property

        Public Overridable Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
            If _sink IsNot Nothing Then _sink.OnCollect(result)
        End Sub
    End Class

    ''' <summary>The sub-webs of a web, each as a MovePair(title, URL).</summary>
    Public Class WebCollectionRequest
        Inherits CrawlRequest
        Public Sub New(ByVal url As String, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
        End Sub
    End Class

    ''' <summary>The sub-areas of a portal area, each as an ItemReference.</summary>
    Public Class AreaCollectionRequest
        Inherits CrawlRequest
        Public ReadOnly AreaGuid As Guid
        Public Sub New(ByVal url As String, ByVal areaGuid As Guid, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
            Me.AreaGuid = areaGuid
        End Sub
    End Class

    ''' <summary>The lists of a web, as ItemXml, or as PrincipalEntry when only libraries are asked for.</summary>
    Public Class ListCollectionRequest
        Inherits CrawlRequest
        Public ReadOnly CollectLibrariesOnly As Boolean
        Public Sub New(ByVal url As String, ByVal collectLibrariesOnly As Boolean, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
            Me.CollectLibrariesOnly = collectLibrariesOnly
        End Sub
    End Class

    ''' <summary>One list of a web: its views (ViewCollectionRequest) or its fields (ListRequest).</summary>
    Public Class ListRequest
        Inherits CrawlRequest
        Public ReadOnly ListGuid As Guid
        Public Sub New(ByVal url As String, ByVal listGuid As Guid, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
            Me.ListGuid = listGuid
        End Sub
    End Class

    Public Class ViewCollectionRequest
        Inherits ListRequest
        Public Sub New(ByVal url As String, ByVal listGuid As Guid, ByVal sink As IItemCollector)
            MyBase.New(url, listGuid, sink)
        End Sub
    End Class

    ''' <summary>The users of a web, a role definition or a SharePoint group, each as an ErrorResult(user id).</summary>
    Public Class GroupUsersRequest
        Inherits CrawlRequest
        Public ReadOnly Name As String
        Public ReadOnly Type As ListItemCollector.DefinitionType
        Public Sub New(ByVal url As String, ByVal name As String, ByVal type As ListItemCollector.DefinitionType, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
            Me.Name = name
            Me.Type = type
        End Sub
    End Class

    ''' <summary>The role assignments of a web, read the way its server family needs.</summary>
    Public Class SecurityQueryRequest
        Inherits CrawlRequest
        Public ReadOnly Family As SPVersionFamily
        Public Sub New(ByVal url As String, ByVal family As SPVersionFamily, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
            Me.Family = family
        End Sub
    End Class

    ''' <summary>The search metadata properties of a site.</summary>
    Public Class MetadataRequest
        Inherits CrawlRequest
        Public Sub New(ByVal url As String, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
        End Sub
    End Class

    ''' <summary>The search scopes of a site.</summary>
    Public Class ScopeRequest
        Inherits CrawlRequest
        Public Sub New(ByVal url As String, ByVal sink As IItemCollector)
            MyBase.New(url, sink)
        End Sub
    End Class

    ''' <summary>Which search service a site offers.</summary>
    Public Class SearchRequest
        Inherits Search.SiteSearchTarget
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

    ''' <summary>The search service a site offers and whether it is online.</summary>
    Public Class SearchServiceInfo
        Public ReadOnly Url As String
        Public ReadOnly ServiceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType
        Public ReadOnly IsOnline As Boolean
        Public ReadOnly Message As String
        Public Sub New(ByVal url As String, ByVal serviceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType, ByVal isOnline As Boolean, ByVal message As String)
            Me.Url = url
            Me.ServiceType = serviceType
            Me.IsOnline = isOnline
            Me.Message = message
        End Sub
    End Class

    ''' <summary>
    ''' The versions of one document or item. The subclass supplies the item and receives each
    ''' version as a PropertyMapXml.
    ''' </summary>
    Public MustInherit Class CollectRequest
        Implements IItemCollector
        Public MustOverride ReadOnly Property Url() As String
        Public MustOverride ReadOnly Property RelativeUrl() As String
        Public MustOverride ReadOnly Property ServerRelativeUrl() As String
        Public MustOverride ReadOnly Property ListGuid() As Guid
        Public MustOverride ReadOnly Property ItemID() As Integer
        Public MustOverride ReadOnly Property FolderUrl() As String
        Public MustOverride ReadOnly Property ListTemplate() As Integer
        Public Property DoesItemHasVersions() As Boolean = True
        Public MustOverride Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
    End Class

    ''' <summary>
    ''' The attachments of one list item. The subclass supplies the item and receives each
    ''' attachment URL as a TextResult.
    ''' </summary>
    Public MustInherit Class ListAttachmentRequest
        Implements IItemCollector
        Public MustOverride ReadOnly Property Url() As String
        Public MustOverride ReadOnly Property ListGuid() As String
        Public MustOverride ReadOnly Property ListItemID() As Integer
        Public MustOverride Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
    End Class

#End Region

End Namespace
