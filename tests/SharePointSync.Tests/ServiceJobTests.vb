Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting
Imports Pelvera.Office.SharePoint.Remoting.PeopleManagement
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports Pelvera.Office.SharePoint.Remoting.Schema
Imports SharePointSync

''' <summary>
''' The site-wide jobs (security, search, portal areas, the definition service) run against the stand-in's
''' site.xml: users Alice, Bob and Carol, the groups Demo Owners and Demo Members, three roles, three portal
''' areas under Home and a search index of three documents.
''' </summary>
<Collection("StandIn")>
Public Class ServiceJobTests

    Private ReadOnly _site As StandInFixture
    Private ReadOnly _client As SharePointRequestClient

    Public Sub New(ByVal site As StandInFixture)
        _site = site
        _client = New SharePointRequestClient(site.SiteUrl, Nothing)
    End Sub

    ''' <summary>A principal search for the collector.</summary>
    Private Class PrincipalSearch
        Inherits Sink
        Implements IPrincipalSearchCriteria

        Private ReadOnly _url As String
        Private ReadOnly _text As String

        Public Sub New(ByVal url As String, ByVal text As String)
            _url = url
            _text = text
        End Sub

        Public ReadOnly Property Url() As String Implements ICrawlSink.Url
            Get
                Return _url
            End Get
        End Property

        Public ReadOnly Property SearchText() As String Implements IPrincipalSearchCriteria.SearchText
            Get
                Return _text
            End Get
        End Property

        Public ReadOnly Property PrincipalType() As SPPrincipalType Implements IPrincipalSearchCriteria.PrincipalType
            Get
                Return SPPrincipalType.All
            End Get
        End Property

        Public ReadOnly Property MaxSearchResult() As Integer Implements IPrincipalSearchCriteria.MaxSearchResult
            Get
                Return 10
            End Get
        End Property
    End Class

    Private Function Roles(ByVal family As SPVersionFamily) As List(Of RoleAssignment)
        Dim sink As New Sink()
        _client.ExecuteRequest(RequestType.CollectRoles, New SecurityQueryRequest(_site.SiteUrl, family, sink), False)
        Return sink.OfType(Of RoleAssignment)()
    End Function

    ''' <summary>
    ''' Job 11: a role is defined, renamed and removed, a group is created, given users and a role; the group's
    ''' users, a principal search and the roles with their permissions (2007 and 2003 forms) come back from the
    ''' site. Defining a role whose name is taken is refused.
    ''' </summary>
    <Fact>
    Public Sub AdministersRolesGroupsUsersAndPermissions()
        Dim collector As ListItemCollector = _client.RequestCollector
        collector.AddRoleDefinition(_site.SiteUrl, New XRoleDef With {.Name = "Review", .Description = "Reads and comments", .BasePermissions = SPBasePermissions.ViewListItems})
        Assert.Throws(Of AreaException)(Sub() collector.AddRoleDefinition(_site.SiteUrl, New XRoleDef With {.Name = "Review"}))
        collector.UpdateRoleDefinition(_site.SiteUrl, "Review", New XRoleDef With {.Name = "Reviewer", .Description = "Reads and comments", .BasePermissions = SPBasePermissions.ViewListItems})
        Dim reviewer As RoleAssignment = Roles(SPVersionFamily.SharePoint2007).Single(Function(r) r.Name = "Reviewer")
        Assert.Equal(SPBasePermissions.ViewListItems, reviewer.BasePermissions)

        collector.CreateGroup(_site.SiteUrl, New XGroupAdd With {.Name = "Demo Reviewers", .OwnerId = 1, .OwnerIsUser = True, .DefaultUserLoginName = "DEMO\alice", .Description = "Reviewers"})
        Dim users As New AddUserDescriptor()
        users.Users.Add(New UserSchema With {.LoginName = "DEMO\bob"})
        users.Users.Add(New UserSchema With {.LoginName = "DEMO\dave", .Name = "Dave Doe", .Email = "dave@demo.example"})
        collector.AddUsersToGroup(_site.SiteUrl, "Demo Reviewers", ListItemCollector.DefinitionType.SharePointGroup, users)
        collector.AssignGroupToRole(_site.SiteUrl, "Reviewer", "Demo Reviewers")

        Dim members As New Sink()
        _client.ExecuteRequest(RequestType.CollectGroupUsers, New GroupUsersRequest(_site.SiteUrl, "Demo Reviewers", ListItemCollector.DefinitionType.SharePointGroup, members), False)
        Assert.Equal(New Integer() {2, 8}, members.OfType(Of ErrorResult)().Select(Function(r) r.ErrorCode).ToArray())

        Dim search As New PrincipalSearch(_site.SiteUrl, "Dave")
        _client.ExecuteRequest(RequestType.CollectPrincipals, search, False)
        Assert.Equal("DEMO\dave", search.OfType(Of PrincipalResult)().Single().Principal.AccountName)

        Dim legacy As List(Of RoleAssignment) = Roles(SPVersionFamily.SharePoint2003)
        Assert.Equal(SPRights.FullMask, legacy.Single(Function(r) r.Name = "Full Control").Rights)

        collector.RemoveRoleFromGroup(_site.SiteUrl, "Reviewer")
        Assert.DoesNotContain("Reviewer", Roles(SPVersionFamily.SharePoint2007).Select(Function(r) r.Name))
    End Sub

    ''' <summary>A search of the site for the collector.</summary>
    Friend Class SiteSearch
        Inherits Sink
        Implements Global.Search.ISearchRequest

        Private ReadOnly _url As String
        Private ReadOnly _query As QueryExpression
        Public ServiceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType = Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.EnterpriseSearch

        Public Sub New(ByVal url As String, ByVal text As String)
            _url = url
            _query = New QueryExpression(text)
        End Sub

        Public ReadOnly Property Url() As String Implements ICrawlSink.Url
            Get
                Return _url
            End Get
        End Property

        Public ReadOnly Property SearchQuery() As QueryExpression Implements Global.Search.ISearchRequest.SearchQuery
            Get
                Return _query
            End Get
        End Property

        Public ReadOnly Property SearchServiceType() As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType Implements Global.Search.ISearchRequest.SearchServiceType
            Get
                Return ServiceType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Job 12: the search service is online, its managed properties and scopes are listed, and a query returns
    ''' the two documents of the index about reports; a query that matches nothing returns none. A hit lacking a
    ''' value has none, and a search of a site address without its scheme ends.
    ''' </summary>
    <Fact>
    Public Sub SearchesTheSite()
        Dim service As SearchServiceInfo = _client.GetSearchServiceInfo(_site.SiteUrl)
        Assert.True(service.IsOnline)
        Assert.Equal(Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.EnterpriseSearch, service.ServiceType)

        Dim properties As New Sink()
        _client.ExecuteRequest(RequestType.CollectSearchProperties, New MetadataRequest(_site.SiteUrl, properties), False)
        Assert.Equal(New String() {"Title", "Author", "Path", "Write"}, properties.Results.Cast(Of Global.Search.SearchMetadataRow)().Select(Function(p) p.Name).ToArray())
        Dim scopes As New Sink()
        _client.ExecuteRequest(RequestType.CollectSearchScopes, New ScopeRequest(_site.SiteUrl, scopes), False)
        Assert.Equal(New String() {"All Sites", "People"}, scopes.Results.Cast(Of Global.Search.SearchScopeRow)().Select(Function(s) s.Name).ToArray())

        Dim reports As New SiteSearch(_site.SiteUrl, "report")
        _client.ExecuteRequest(RequestType.Search, reports, False)
        Dim found As List(Of Global.Search.SearchResult) = reports.OfType(Of Global.Search.SearchResult)()
        Assert.Equal(New String() {_site.SiteUrl & "/Shared Documents/report.txt", _site.SiteUrl & "/Shared Documents/Archive/old-plan.txt"}, found.Select(Function(r) r.Value1).ToArray())
        Assert.Equal("1", found(0).Value3)

        Dim unmatched As New SiteSearch(_site.SiteUrl, "invoice")
        _client.ExecuteRequest(RequestType.Search, unmatched, False)
        Assert.Empty(unmatched.Results)

        ' minutes.txt of another site is no item here: it has no item ID, nor that of notes.txt before it.
        Dim meetings As New SiteSearch(_site.SiteUrl, "meeting")
        _client.ExecuteRequest(RequestType.Search, meetings, False)
        Assert.Equal(New String() {"2", ""}, meetings.OfType(Of Global.Search.SearchResult)().Select(Function(r) r.Value3).ToArray())
        ' Through the standard search service: agenda.txt has no author, nor that of minutes.txt before it.
        Dim sales As New SiteSearch(_site.SiteUrl, "sales") With {.ServiceType = Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.StandardSearch}
        _client.ExecuteRequest(RequestType.Search, sales, False)
        Assert.Equal(New String() {"Carol Clerk", ""}, sales.OfType(Of Global.Search.SearchResult)().Select(Function(r) r.Value3).ToArray())

        ' A site address without its scheme makes no service URL: the search ends, with nothing found.
        Dim schemeless As New SiteSearch(_site.SiteUrl.Substring("http://".Length), "report")
        Dim search As New Threading.Thread(Sub() _client.ExecuteRequest(RequestType.Search, schemeless, False)) With {.IsBackground = True}
        search.Start()
        Assert.True(search.Join(30000))
        Assert.Empty(schemeless.Results)
    End Sub

    Private Shared ReadOnly HomeArea As New Guid("B1C2D3E4-F506-4172-8394-A5B6C7D8E9F0")
    Private Shared ReadOnly ProjectsArea As New Guid("C2D3E4F5-0617-4283-94A5-B6C7D8E9F0A1")

    ''' <summary>
    ''' Job 13: the portal's home area, its sub-areas two levels down with their webs, and the area of a URL;
    ''' an area the portal does not hold is refused.
    ''' </summary>
    <Fact>
    Public Sub BrowsesPortalAreas()
        Dim collector As ListItemCollector = _client.RequestCollector
        Assert.Equal(HomeArea, collector.GetHomeAreaId(_site.SiteUrl))

        Dim home As New AreaInfo(_client, collector.GetWeb(_site.SiteUrl), HomeArea, "Home", _site.SiteUrl)
        Dim areas As AreaInfoCollection = home.SubAreas
        Assert.Equal(New String() {"Projects", "Archive"}, areas.Cast(Of AreaInfo)().Select(Function(a) a.Name).ToArray())
        Assert.Equal(_site.HostUrl & "/sites/demo/projects", areas(0).Url)
        Assert.Equal("Projects Web", areas(0).SiteContext.Title)
        Assert.Equal("Milestones", areas(0).SubAreas(0).Name)

        Assert.Equal(ProjectsArea, collector.ResolveAreaId(_site.SiteUrl & "/projects/Lists/Milestones"))

        Dim nowhere As New AreaInfo(_client, home.SiteContext, Guid.NewGuid(), "Nowhere", _site.SiteUrl)
        Assert.Throws(Of AreaException)(Function() nowhere.SubAreas)
    End Sub

    ''' <summary>
    ''' Job 14: the site and list definition service, pointed at the stand-in: verify, break a web's role
    ''' inheritance, create a web and read and update its definition, change a list's settings. Creating a web
    ''' where one stands gives False, and reading the definition of a web that does not exist is refused.
    ''' </summary>
    <Fact>
    Public Sub DefinesWebsAndLists()
        Dim service As New App.Embedded.SharePointDefinitionService() With {.ServiceUrl = _site.HostUrl & "/ServiceManagement/ROMDefinitionManagement.asmx"}
        Assert.True(service.Verify())

        Assert.Equal(ROMDefinitionManagement.AclType.Inherited, service.HasUniqueAcl(_site.SiteUrl & "/archive", ROMDefinitionManagement.SecurableObjectType.Web))
        service.ModifyRoleInheritance(_site.SiteUrl & "/archive", ROMDefinitionManagement.SecurableObjectType.Web, ROMDefinitionManagement.RoleInheritanceModifyType.Break)
        Assert.Equal(ROMDefinitionManagement.AclType.Unique, service.HasUniqueAcl(_site.SiteUrl & "/archive", ROMDefinitionManagement.SecurableObjectType.Web))

        Dim details As New ROMDefinitionManagement.WebDefintionDetails With {.Title = "Reports", .Description = "Monthly reports", .LocaleID = 1033, .Language = 1033, .Template = "STS#0"}
        Assert.True(service.CreateWeb(_site.SiteUrl & "/reports", details))
        Assert.False(service.CreateWeb(_site.SiteUrl & "/reports", details))
        Assert.Equal("Reports", _client.RequestCollector.GetWeb(_site.SiteUrl & "/reports").Title)
        details.Title = "Reports 2008"
        Assert.True(service.UpdateWeb(_site.SiteUrl & "/reports", details, ROMDefinitionManagement.WebUpdateType.Details))
        Assert.Equal("Reports 2008", service.GetWebDefinition(_site.SiteUrl & "/reports").Title)
        Assert.Throws(Of Web.Services.Protocols.SoapException)(Function() service.GetWebDefinition(_site.SiteUrl & "/missing"))

        Assert.True(service.UpdateList(_site.SiteUrl & "/Lists/Projects", New ROMDefinitionManagement.ListDefintionDetails With {.OnQuickLaunch = True, .MajorVersionLimit = 5}))
    End Sub

End Class
