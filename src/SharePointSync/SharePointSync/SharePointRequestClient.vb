Imports System.Globalization
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Services.Protocols
Imports App.Embedded
Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace SharePointSync

    ''' <summary>
    ''' The entry to one SharePoint site: its credentials and forms cookie, the RPC client
    ''' (Authenticator), the web-service collector (RequestCollector) and the dispatch of collection
    ''' requests to the collector.
    ''' </summary>
    Public Class SharePointRequestClient

#Region " Types "

        ''' <summary>The web services under /_vti_bin; each one's path comes from its URL setting.</summary>
        Public Enum ManagementType
            Area
            List
            People
            Permission
            SiteData
            UserGroup
            Version
            View
            Web
        End Enum

#End Region

#Region " Fields "

        Private ReadOnly _siteUrl As String
        Private ReadOnly _credentials As ICredentials
        Private ReadOnly _authenticator As RemoteApiClient
        Private ReadOnly _requestCollector As ListItemCollector
        Private _isTracking As Boolean

#End Region

#Region " Constructor "

        ''' <summary>
        ''' A client for the site at siteUrl, sending credentials (Nothing sends none) with every request.
        ''' </summary>
        Public Sub New(ByVal siteUrl As String, ByVal credentials As ICredentials)
            _siteUrl = siteUrl.TrimEnd("/"c)
            _credentials = credentials
            _authenticator = New RemoteApiClient(Me)
            _requestCollector = New ListItemCollector(Me)
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property SiteUrl() As String
            Get
                Return _siteUrl
            End Get
        End Property

        Public ReadOnly Property Credentials() As ICredentials
            Get
                Return _credentials
            End Get
        End Property

        ''' <summary>The forms-authentication cookies sent with every request; Nothing sends none.</summary>
        Public Property FormsCookies() As CookieContainer

        ''' <summary>The RPC client of this site.</summary>
        Public ReadOnly Property Authenticator() As RemoteApiClient
            Get
                Return _authenticator
            End Get
        End Property

        ''' <summary>The web-service collector of this site.</summary>
        Public ReadOnly Property RequestCollector() As ListItemCollector
            Get
                Return _requestCollector
            End Get
        End Property

        ''' <summary>
        ''' Set to stop: running collections end after the current page and searches after the
        ''' current row, and no new collection or search starts while it is set.
        ''' </summary>
        Public Property IsCancelled() As Boolean

        ''' <summary>True between BeginTracking and EndTracking: the running folder crawl suspends.</summary>
        Public ReadOnly Property IsTracking() As Boolean
            Get
                Return _isTracking
            End Get
        End Property

#End Region

#Region " Requests "

        ''' <summary>
        ''' Runs one collection request; the collector hands each result to target.OnCollect. With
        ''' executeAsync the request runs on a worker thread and this returns at once.
        ''' </summary>
        Public Sub ExecuteRequest(ByVal type As RequestType, ByVal target As Object, ByVal executeAsync As Boolean)
            If executeAsync Then
                ThreadPool.QueueUserWorkItem(Sub(state) ExecuteRequest(type, target, False))
                Return
            End If
            Select Case type
                Case RequestType.CollectFolderContent
                    _requestCollector.StartCollection(CType(target, ICollectionLifecycle))
                Case RequestType.CollectListItem
                    _requestCollector.CollectListItems(CType(target, ICollectionLifecycle))
                Case RequestType.CollectFileVersions
                    _requestCollector.CollectItemVersionsWithMetadata(CType(target, CollectRequest))
                Case RequestType.Collect2010FileVersions
                    _requestCollector.CollectVersionXml(CType(target, CollectRequest))
                Case RequestType.CollectAttachments
                    _requestCollector.LoadAttachments(CType(target, ListAttachmentRequest))
                Case RequestType.CollectSubArea
                    Dim areas As ICollect = CType(target, ICollect)
                    _requestCollector.CollectSubAreas(New AreaCollectionRequest(areas.Url, areas.AreaGuid, areas))
                Case RequestType.CollectWebs
                    Dim webs As ICrawlSink = CType(target, ICrawlSink)
                    _requestCollector.CollectWebs(New WebCollectionRequest(webs.Url, webs))
                Case RequestType.CollectLists
                    _requestCollector.CollectLists(CType(target, ListCollectionRequest))
                Case RequestType.CollectViews
                    Dim views As ViewInfoCollection = CType(target, ViewInfoCollection)
                    _requestCollector.CollectViews(New ViewCollectionRequest(views.Url, views.ListGuid, views))
                Case RequestType.CollectListFields
                    _requestCollector.CollectListItems(CType(target, ListRequest))
                Case RequestType.CollectSiteColumns
                    _requestCollector.CollectSiteListItems(CType(target, ListRequest))
                Case RequestType.CollectGroupUsers
                    _requestCollector.CollectGroupUsers(CType(target, GroupUsersRequest))
                Case RequestType.CollectPrincipals
                    _requestCollector.CollectPrincipals(CType(target, IPrincipalSearchCriteria))
                Case RequestType.CollectRoles
                    _requestCollector.LoadRolesAndPermissions(CType(target, SecurityQueryRequest))
                Case RequestType.CollectSearchProperties
                    _requestCollector.CollectSearchProperties(CType(target, MetadataRequest))
                Case RequestType.CollectSearchScopes
                    _requestCollector.CollectSearchScopes(CType(target, ScopeRequest))
                Case RequestType.Search
                    _requestCollector.BeginSync(CType(target, Search.ISearchRequest))
            End Select
        End Sub

        ''' <summary>Which search service the site at url offers, and whether it is online.</summary>
        Public Function GetSearchServiceInfo(ByVal url As String) As SearchServiceInfo
            Return _requestCollector.GetSearchServiceInfo(New SearchRequest(url))
        End Function

        ''' <summary>
        ''' Suspends the running folder crawl after its current page and keeps it for EndTracking.
        ''' Returns the id of the kept crawl.
        ''' </summary>
        Public Function BeginTracking(ByVal type As RequestType) As Guid
            _isTracking = True
            Return _requestCollector.RegisterActiveEntry()
        End Function

        ''' <summary>Resumes the crawl kept under id by BeginTracking.</summary>
        Public Sub EndTracking(ByVal id As Guid)
            _isTracking = False
            _requestCollector.ActivateEntry(id)
        End Sub

        ''' <summary>
        ''' The web that holds location, with its server version read; objectLocation is the rest of
        ''' location below that web ("" for the web itself).
        ''' </summary>
        Public Function ResolveSiteUrl(ByVal location As String, ByRef objectLocation As String) As ServerConnection
            Dim webUrl As String = String.Empty
            Dim webId As String = String.Empty
            _authenticator.ResolveBaseUrl(_siteUrl, location, webUrl, webId)
            Dim version As SiteInfo = _authenticator.ReadClientVersion(webUrl)
            objectLocation = location.Substring(Math.Min(webUrl.Length, location.Length)).Trim("/"c)
            Return _requestCollector.GetWeb(webUrl, version)
        End Function

#End Region

#Region " Forms cookie "

        Public Sub ApplyFormsCookie(ByVal request As HttpWebRequest)
            If FormsCookies IsNot Nothing Then request.CookieContainer = FormsCookies
        End Sub

        Public Sub ApplyFormsCookie(ByVal proxy As HttpWebClientProtocol)
            If FormsCookies IsNot Nothing Then proxy.CookieContainer = FormsCookies
        End Sub

#End Region

#Region " Shared helpers "

        ''' <summary>The URL of a web service of the web at siteUrl; the path is that of the service's URL setting.</summary>
        Public Shared Function BuildManagementUrl(ByVal siteUrl As String, ByVal type As ManagementType) As String
            Dim settings As Global.My.MySettings = Global.My.MySettings.Default
            Dim serviceUrl As String
            Select Case type
                Case ManagementType.Area : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_AreaManagement_AreaService
                Case ManagementType.List : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_ListManagement_Lists
                Case ManagementType.People : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_PeopleManagement_People
                Case ManagementType.Permission : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_PermissionManagement_Permissions
                Case ManagementType.SiteData : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_SiteDataManagement_SiteData
                Case ManagementType.UserGroup : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_UserGroupManagement_UserGroup
                Case ManagementType.Version : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_VersionManagement_Versions
                Case ManagementType.View : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_ViewManagement_Views
                Case Else : serviceUrl = settings.Pelvera_Office_SharePoint_Remoting_WebManagement_Webs
            End Select
            Return siteUrl.TrimEnd("/"c) & New Uri(serviceUrl).AbsolutePath
        End Function

        ''' <summary>The URL or path without its last segment ("" when it has only one).</summary>
        Public Shared Function GetParentUrl(ByVal url As String) As String
            Dim path As String = If(url, String.Empty).TrimEnd("/"c)
            Dim index As Integer = path.LastIndexOf("/"c)
            Return If(index < 0, String.Empty, path.Substring(0, index))
        End Function

        ''' <summary>A time in the ISO 8601 form that list item updates take.</summary>
        Public Shared Function FormatDateValue(ByVal value As DateTime) As String
            Return value.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Escapes a value for the form-encoded RPC body.</summary>
        Public Shared Function EncodeForSharePoint(ByVal value As String) As String
            Return Uri.EscapeDataString(If(value, String.Empty))
        End Function

        ''' <summary>Decodes the HTML entities of an RPC reply (both server families encode the same way).</summary>
        Public Shared Function DecodeHtmlEntities(ByVal text As String, ByVal legacy As Boolean) As String
            Return HttpUtility.HtmlDecode(text)
        End Function

#End Region

    End Class

End Namespace
