' Wraps a set of remote web service proxies used during synchronisation. Each method follows one
' pattern: create a proxy, point it at a URL built from the request or web address, attach the
' Credentials property and the shared context's forms cookie, make one remote call, then dispose
' the proxy in a Finally block. Query methods do not return lists; they push each result into the
' request's OnCollect callback, and most of them log failures and swallow them. The user and group
' mutators log SOAP faults and rethrow them as AreaException carrying the fault detail text. The
' SharePointRequestClient passed to the constructor supplies credentials, cookies, cancellation
' state and site resolution to every call.
Imports System.Globalization
Imports System.Net
Imports System.Web.Services.Protocols
Imports System.Xml
Imports Pelvera.Office.SharePoint.Remoting.Search
Imports App.Embedded
Imports App.SharePointFiles

Namespace SharePointSync
  Partial Public Class ListItemCollector

#Region " Variables "

    ''' <summary>
    ''' Copied from the context's credentials when the collector is constructed.
    ''' </summary>
    Private _credentials As ICredentials
    ''' <summary>
    ''' The shared request client that every proxy takes its forms cookie from; BeginSync also
    ''' checks its IsCancelled flag.
    ''' </summary>
    Private _context As SharePointRequestClient
    Private _activeEntry As CacheEntry
    ''' <summary>
    ''' Set by BeginSync to the most recently created FlushQueue. It keeps that reference after
    ''' BeginSync returns, even when Run was skipped or threw.
    ''' </summary>
    Private _activeJob As FlushQueue
    ''' <summary>
    ''' Created empty by the constructor and keyed by Guid.
    ''' </summary>
    Private _activeRuns As Dictionary(Of Guid, CacheEntry)

#End Region

#Region " Internal Methods "

    ''' <summary>
    ''' Probes enterprise search first and standard search second, and records which one answered.
    ''' The result's availability flag comes from the status text returned by whichever probe
    ''' succeeded.
    ''' </summary>
    Friend Function GetSearchServiceInfo(ByVal request As SearchRequest) As SearchServiceInfo
      Dim message As String
      Dim service As Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService = Nothing
      Dim serviceStatus As String = String.Empty
      Dim serviceType As SearchServiceType = SearchServiceType.None

      Try
        service = New Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService()
        service.Url = request.Url + StringTable.buv()
        service.Credentials = Credentials
        _context.ApplyFormsCookie(service)
        ' The Status call is the probe itself. If it throws, serviceType is still None and the
        ' Catch branch tries the standard endpoint.
        serviceStatus = service.Status()
        serviceType = SearchServiceType.EnterpriseSearch
      Catch exp As Exception
        'During migration there may be Enterprise Search service not running,
        'so don't throw exp, check for standard search
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbr(), StringTable.cbs(), exp.Message)
        ' The fallback reuses the same proxy and changes only the URL suffix, so the credentials
        ' and forms cookie set above still apply.
        Try
          service.Url = request.Url + StringTable.buw()
          serviceStatus = service.Status()
          ' serviceType is set only when this second Status call succeeds. If both probes fail,
          ' serviceType stays None and serviceStatus stays empty.
          serviceType = SearchServiceType.StandardSearch
        Catch ex As Exception
          ' message is assigned only when both probes fail. It holds the fault text with one fixed
          ' substring replaced and is passed into the result object.
          message = ex.Message
          If ex.Message.Contains(StringTable.cbt()) Then
            message = ex.Message.Replace(StringTable.cbt(), StringTable.cbu())
          End If
          LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbr(), StringTable.cbv(), ex.Message)
        End Try
      Finally
        If service IsNot Nothing Then
          service.Dispose()
          service = Nothing
        End If
      End Try

      ' Availability is a case-insensitive match of the returned status against a fixed string.
      ' The result also carries the context, the request URL, the detected service type and any
      ' failure message.
      Return New Search.SearchServiceResult(_context, request.Url, serviceType, String.Compare(serviceStatus, StringTable.cbw(), True) = 0, message)
    End Function

    ''' <summary>
    ''' Fetches the search metadata DataSet and reads its first table. The first five columns of
    ''' each row (three strings, then two booleans) become a SearchMetadataRow, which is handed to
    ''' OnCollect. Errors are logged and not rethrown, so rows delivered before a failure remain
    ''' delivered.
    ''' </summary>
    Friend Sub CollectSearchProperties(ByVal request As MetadataRequest)
      Dim searchService As Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService = Nothing
      Try
        'Build Search URL
        searchService = New Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService()
        ' Uses the same URL suffix as the enterprise search probe in GetSearchServiceInfo.
        searchService.Url = request.Url + StringTable.buv()
        searchService.Credentials = Credentials
        _context.ApplyFormsCookie(searchService)

        Dim dtResult As DataTable = searchService.GetSearchMetadata().Tables(0)
        If Not dtResult Is Nothing And dtResult.Rows.Count > 0 Then
          For Each dr As DataRow In dtResult.Rows
            ' CType on a DBNull or non-convertible cell throws InvalidCastException. The Catch
            ' below handles it, and collection stops at that row.
            request.OnCollect(New Search.SearchMetadataRow(CType(dr(0), String), CType(dr(1), String), CType(dr(2), String), CType(dr(3), Boolean), CType(dr(4), Boolean)))
          Next
        End If
      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbq(), ex.Message)
      Finally
        If searchService IsNot Nothing Then
          searchService.Dispose()
          searchService = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Makes its own GetSearchMetadata call, separate from CollectSearchProperties, and reads the
    ''' second table. Each row contributes two string columns to a SearchScopeRow.
    ''' </summary>
    Friend Sub CollectSearchScopes(ByVal request As ScopeRequest)
      Dim dtManagedProperties As DataTable
      Dim searchService As Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService = Nothing
      Try
        searchService = New Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService()
        searchService.Url = request.Url + StringTable.buv()
        searchService.Credentials = Credentials
        _context.ApplyFormsCookie(searchService)
        ' If the returned DataSet has fewer than two tables, this indexing throws; the exception
        ' is logged and nothing is collected.
        dtManagedProperties = searchService.GetSearchMetadata().Tables(1)

        If Not dtManagedProperties Is Nothing And dtManagedProperties.Rows.Count > 0 Then
          For Each dr As DataRow In dtManagedProperties.Rows
            request.OnCollect(New Search.SearchScopeRow(CType(dr(0), String), CType(dr(1), String)))
          Next
        End If
      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbp(), ex.Message)
      Finally
        If searchService IsNot Nothing Then
          searchService.Dispose()
          searchService = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Wraps the request in a FlushQueue bound to the shared context and records it as the active
    ''' job. It then runs the job unless the context is already cancelled. How executeAsync changes
    ''' behaviour is decided inside FlushQueue. Exceptions are logged and not rethrown.
    ''' </summary>
    Friend Sub BeginSync(ByVal request As Search.ISearchRequest, Optional ByVal executeAsync As Boolean = False)
      Dim remoteSearchRequest As FlushQueue = Nothing
      Try
        remoteSearchRequest = New FlushQueue(Me._context, request, executeAsync)
        Me._activeJob = remoteSearchRequest
        ' Cancellation is checked only once, before Run. A cancelled context still leaves the new
        ' job stored in _activeJob, but the job never runs.
        If Not _context.IsCancelled Then
          remoteSearchRequest.Run()
        End If
      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.bux(), ex.Message)
      Finally
        If remoteSearchRequest IsNot Nothing Then
          ' Clears only the local variable; _activeJob still refers to the same FlushQueue.
          remoteSearchRequest = Nothing
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Sends the role definition's name, description and permission mask, converted to UInt64, to
    ''' the web's user-group endpoint. Only SoapException is caught here; any other exception
    ''' propagates without logging.
    ''' </summary>
    Public Sub AddRoleDefinition(ByVal web As String, ByVal roleDef As Pelvera.Office.SharePoint.Remoting.Schema.XRoleDef)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        userGroupManagement.AddRoleDef(roleDef.Name, roleDef.Description, CType(roleDef.BasePermissions, UInt64))
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbo(), ex.Detail.InnerText)
        ' Callers receive an AreaException carrying the fault detail text, not the original
        ' SoapException. The other mutators below follow the same rule.
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Only the role definition name is sent to RemoveRole; no group value takes part in the call.
    ''' </summary>
    Public Sub RemoveRoleFromGroup(ByVal web As String, ByVal roleDefinitionName As String)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        userGroupManagement.RemoveRole(roleDefinitionName)
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbn(), ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' roleDef, the existing definition name, is passed first. It is followed by the name,
    ''' description and UInt64 permission mask taken from roleDefinition.
    ''' </summary>
    Public Sub UpdateRoleDefinition(ByVal web As String, ByVal roleDef As String, ByVal roleDefinition As Pelvera.Office.SharePoint.Remoting.Schema.XRoleDef)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        userGroupManagement.UpdateRoleDefInfo(roleDef, roleDefinition.Name, roleDefinition.Description, CType(roleDefinition.BasePermissions, UInt64))
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbm(), ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Serializes the user descriptor into an XmlElement, then sends it to either a group or a
    ''' role, depending on objectType.
    ''' </summary>
    Public Sub AddUsersToGroup(ByVal web As String, ByVal roleDef As String, ByVal objectType As DefinitionType, ByVal users As Pelvera.Office.SharePoint.Remoting.Schema.AddUserDescriptor)
      Dim userElement As XmlElement = Nothing
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        ' Serialization happens inside the Try, but only SoapException is caught, so a
        ' serialization failure propagates unchanged and unlogged.
        userElement = SerializationHelpers.XmlConverter(Of Pelvera.Office.SharePoint.Remoting.Schema.AddUserDescriptor).ToXmlElement(users, StringTable.cbk())
        ' The user collection is serialized before this branch. For any other objectType nothing
        ' is sent and no error is raised.
        If objectType = DefinitionType.SharePointGroup Then
          userGroupManagement.AddUserCollectionToGroup(roleDef, userElement)
        ElseIf objectType = DefinitionType.RoleDefinition Then
          userGroupManagement.AddUserCollectionToRole(roleDef, userElement)
        End If
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbl(), ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The owner id is sent as text. The owner kind is one of two fixed strings, chosen by
    ''' OwnerIsUser.
    ''' </summary>
    Public Sub CreateGroup(ByVal web As String, ByVal group As Pelvera.Office.SharePoint.Remoting.Schema.XGroupAdd)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing

      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        ' IIf returns Object, which is why CStr is needed; IIf also evaluates both StringTable
        ' calls whatever the flag is.
        userGroupManagement.AddGroup(group.Name, CStr(group.OwnerId), CStr(IIf(group.OwnerIsUser, StringTable.cbi(), StringTable.cbj())), group.DefaultUserLoginName, group.Description)
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbh(), ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The remote call takes the group first and the role second, the reverse of this method's
    ''' parameter order.
    ''' </summary>
    Public Sub AssignGroupToRole(ByVal web As String, ByVal roleDef As String, ByVal group As String)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(web, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        userGroupManagement.AddGroupToRole(group, roleDef)
      Catch ex As SoapException
        ' Unlike the other mutators, the log entry also records the role and group names.
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbh(), roleDef, group, ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Picks the web, role or group user query according to request.Type; any other type leaves the
    ''' element Nothing, and nothing is collected. SOAP faults are rethrown as AreaException. The
    ''' reply is parsed after the proxy is disposed, and each user yields one integer, read from an
    ''' attribute and passed to OnCollect wrapped in an ErrorResult.
    ''' </summary>
    Friend Sub CollectGroupUsers(ByVal request As GroupUsersRequest)
      Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
      Dim userCollectionElement As XmlElement = Nothing
      Dim firstChildUsers As XmlElement = Nothing

      Try
        userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
        userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(request.Url, SharePointRequestClient.ManagementType.UserGroup)
        userGroupManagement.Credentials = Credentials
        _context.ApplyFormsCookie(userGroupManagement)
        Select Case request.Type
          Case DefinitionType.Web
            userCollectionElement = CType(userGroupManagement.GetUserCollectionFromWeb(), XmlElement)
          Case DefinitionType.RoleDefinition
            userCollectionElement = CType(userGroupManagement.GetUserCollectionFromRole(request.Name), XmlElement)
          Case DefinitionType.SharePointGroup
            userCollectionElement = CType(userGroupManagement.GetUserCollectionFromGroup(request.Name), XmlElement)
        End Select
      Catch ex As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbf(), request.Name, request.Type, ex.Detail.InnerText)
        Throw New AreaException(ex.Detail.InnerText)
      Finally
        If userGroupManagement IsNot Nothing Then
          userGroupManagement.Dispose()
          userGroupManagement = Nothing
        End If
      End Try

      ' Parsing sits outside the first Try, so parse errors are logged and swallowed instead of
      ' being rethrown.
      If userCollectionElement IsNot Nothing Then
        Try
          ' The reply is expected to be an element whose first child holds one element per user.
          ' If that first child is not an element, or contains a non-element node such as
          ' whitespace or a comment, a cast fails and the Catch below ends collection.
          firstChildUsers = CType(userCollectionElement.FirstChild, XmlElement)
          For Each child As XmlElement In firstChildUsers.ChildNodes
            ' A missing attribute gives a NullReferenceException and non-numeric text gives an
            ' InvalidCastException. Either one stops the loop, and items already delivered stay
            ' delivered.
            request.OnCollect(New ErrorResult(CInt(child.Attributes(StringTable.Ϋ()).Value)))
          Next
        Catch exp As Exception
          LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbf(), StringTable.cbg(), request.Name, request.Type, exp.Message)
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Runs a principal search with the request's text, result limit and principal type. Each match
    ''' is wrapped in a PrincipalResult and passed to OnCollect. Any failure, including a Nothing
    ''' result array, is logged and swallowed.
    ''' </summary>
    Friend Sub CollectPrincipals(ByVal request As IPrincipalSearchCriteria)
      Dim userCollection As Pelvera.Office.SharePoint.Remoting.PeopleManagement.PrincipalInfo() = Nothing
      Dim service As Pelvera.Office.SharePoint.Remoting.PeopleManagement.People = Nothing

      Try
        service = New Pelvera.Office.SharePoint.Remoting.PeopleManagement.People()
        service.Url = SharePointRequestClient.BuildManagementUrl(request.Url, SharePointRequestClient.ManagementType.People)
        service.Credentials = Credentials
        _context.ApplyFormsCookie(service)
        userCollection = service.SearchPrincipals(request.SearchText, request.MaxSearchResult, request.PrincipalType)
        Dim userCount As Integer = userCollection.Length
        For Each user As Pelvera.Office.SharePoint.Remoting.PeopleManagement.PrincipalInfo In userCollection
          Dim principal As PrincipalResult = New PrincipalResult(user)
          ' Every principal receives the same value, the total number of matches. For example,
          ' with three matches each result gets 3.
          principal._kind = userCount
          request.OnCollect(principal)
        Next
      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbe(), ex.Message)
      Finally
        If service IsNot Nothing Then
          service.Dispose()
          service = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' All proxies created later rely on this context for cookies, and _credentials is read from it
    ''' once, here.
    ''' </summary>
    Friend Sub New(ByVal context As SharePointRequestClient)
      Me._activeRuns = New Dictionary(Of Guid, CacheEntry)
      Me._context = context
      _credentials = Me._context.Credentials
    End Sub

#Region " Retrieval of Webs and Objects "

    ''' <summary>
    ''' Reads the web description from the web management endpoint and wraps it in a
    ''' ServerConnection, passing the optional settings through when given. A SOAP fault becomes an
    ''' ApplicationException with the detail text; any other error becomes an AreaException with a
    ''' fixed message and the original as inner exception.
    ''' </summary>
    Public Function GetWeb(ByVal location As String, Optional ByVal settings As SiteInfo = Nothing) As ServerConnection
      Dim webService As Pelvera.Office.SharePoint.Remoting.WebManagement.Webs = Nothing
      Dim webElement As XmlNode
      Try
        webService = New Pelvera.Office.SharePoint.Remoting.WebManagement.Webs()
        webService.Url = SharePointRequestClient.BuildManagementUrl(location, SharePointRequestClient.ManagementType.Web)
        webService.Credentials = Credentials
        _context.ApplyFormsCookie(webService)
        webElement = webService.GetWeb(StringTable.DecodeText190x2())
      Catch soapEx As SoapException
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbc(), soapEx.Detail.InnerText)
        Throw New ApplicationException(soapEx.Detail.InnerText)
      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbc(), ex.Message)
        Throw New AreaException(StringTable.cbd(), ex)
      Finally
        If webService IsNot Nothing Then
          webService.Dispose()
          webService = Nothing
        End If
      End Try
      ' Execution reaches here only when GetWeb succeeded, because both Catch branches throw.
      If Not settings Is Nothing Then
        ' CType throws if the returned node is not an XmlElement.
        Return New ServerConnection(CType(webElement, XmlElement), settings, _context)
      Else
        Return New ServerConnection(CType(webElement, XmlElement), _context)
      End If

    End Function

    ''' <summary>
    ''' Resolves the site through the context, then decides whether the location is the web itself
    ''' or an object inside it. type is an output parameter. It is preset to Unknown so the caller
    ''' sees Unknown after any failure, and the Finally uses it to decide whether to release the
    ''' connection.
    ''' </summary>
    Public Function ResolveObjectByUrl(ByVal location As String, ByRef type As Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType) As IRemoteItem
      Dim searcher As ServerConnection.ObjectSearcher = Nothing
      Dim connection As ServerConnection = Nothing

      Dim objectLoc As String = ""

      type = Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Unknown
      Try
        '1.Must be accessible
        connection = _context.ResolveSiteUrl(location, objectLoc)

        ' A location that matches the connection's web URL ignoring case, or an objectLoc that is
        ' still "" after resolution, is treated as the web itself, and no object search is made.
        If String.Compare(location, connection.WebUrl, True, CultureInfo.InvariantCulture) = 0 OrElse objectLoc = "" Then ' Check for the Web location
          type = Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Web
        Else
          'Check the Type of Objects
          searcher = New ServerConnection.ObjectSearcher(connection, location)
          ' SearchType.Any lets the searcher report whichever kind of object the location points
          ' to; ObjectType then selects the matching property below.
          searcher.Search(Pelvera.Office.SharePoint.Remoting.RequestManagement.SearchType.Any)
          type = searcher.ObjectType
        End If

        Select Case type
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Unknown
            ' Because type is still Unknown, the Finally closes and disposes the connection before
            ' Nothing reaches the caller.
            Return Nothing
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Web
            Return connection
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.File
            Return searcher.File
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Folder
            Return searcher.Folder
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.List
            Return searcher.List
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.ListItem
            Return searcher.ListItem
          Case Else
            Return Nothing
        End Select

      Catch exp As Exception
        ' Errors are logged with the location and swallowed; execution then continues to the final
        ' Return Nothing.
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.п(), location, exp.Message)
      Finally
        ' The web is released only when nothing is returned; a returned object keeps using it.
        If Not connection Is Nothing AndAlso type = Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Unknown Then
          connection.CloseConnection()
          connection.Dispose()
          connection = Nothing
        End If
        searcher = Nothing
      End Try

      ' Reached only after a logged exception, since every Select branch returns.
      Return Nothing

    End Function


    ''' <summary>
    ''' No site resolution happens here; the search runs against the given context. A Web match
    ''' returns listContext.Connection rather than a new connection. Errors are logged and Nothing is
    ''' returned.
    ''' </summary>
    Public Function ResolveObjectByReference(ByVal listContext As ListContext, ByVal location As String, ByRef type As Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType) As IRemoteItem

      Dim searcher As ServerConnection.ObjectSearcher = Nothing

      ' Preset so the caller sees Unknown if the searcher throws before setting it.
      type = Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Unknown
      Try
        'Check the Type of Objects
        searcher = New ServerConnection.ObjectSearcher(listContext, location)
        ' The searcher is built from the existing list context, so no site resolution or new
        ' connection happens here.
        searcher.Search(Pelvera.Office.SharePoint.Remoting.RequestManagement.SearchType.Any)
        type = searcher.ObjectType

        Select Case type
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Unknown
            Return Nothing
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Web
            Return listContext.Connection
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.File
            Return searcher.File
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.Folder
            Return searcher.Folder
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.List
            Return searcher.List
          Case Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectType.ListItem
            Return searcher.ListItem
          Case Else
            Return Nothing
        End Select

      Catch exp As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.cbb(), location, exp.Message)
      Finally
        searcher = Nothing
      End Try
      ' Reached only after a logged exception; the Select above always returns.
      Return Nothing
    End Function

    ''' <summary>
    ''' Returns the home area id of the web, or Guid.Empty on any failure, which is logged. The
    ''' Return inside Try still runs the Finally, so the proxy is always disposed.
    ''' </summary>
    Public Function GetHomeAreaId(ByVal webUrl As String) As Guid
      Dim areaService As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService = Nothing
      Dim areaGuid As Guid = Guid.Empty

      Try

        areaService = New Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService()
        areaService.Url = SharePointRequestClient.BuildManagementUrl(webUrl, SharePointRequestClient.ManagementType.Area)
        areaService.Credentials = Credentials
        _context.ApplyFormsCookie(areaService)
        areaGuid = areaService.GetHomeAreaID()
        Return areaGuid
      Catch ex As Exception
        areaGuid = Guid.Empty
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.Φ(), webUrl, ex.Message)
      Finally
        If areaService IsNot Nothing Then
          areaService.Dispose()
          areaService = Nothing
        End If
      End Try
      Return areaGuid
    End Function

    ''' <summary>
    ''' Splits the location into a web base URL and a web URL. The area path is the part of the web
    ''' URL beyond the base, and the lookup starts from the web's home area.
    ''' </summary>
    Public Function ResolveAreaId(ByVal location As String) As Guid
      Dim areaService As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService = Nothing
      Dim areaID As Guid = Guid.Empty
      Dim areaGuid As Guid = Guid.Empty
      Dim webRelativeUrl As String = String.Empty
      Dim webUrl As String = String.Empty
      Dim areaPath As String = String.Empty

      Try
        webRelativeUrl = AreaUrlHelper.GetWebBaseUrl(location, _context)
        webUrl = AreaUrlHelper.GetWebUrl(location, _context)
        ' Example: if the base is 20 characters and the web URL is 31, areaPath holds the last 11
        ' characters. If the web URL is not longer than the base, areaPath stays empty.
        If webUrl.Length > webRelativeUrl.Length Then
          areaPath = webUrl.Substring(webRelativeUrl.Length)
        End If
        'get the area id of the location
        areaID = GetHomeAreaId(webUrl)
        ' GetHomeAreaId returns Guid.Empty instead of throwing, so a failure there skips the
        ' lookup and leaves areaGuid as Guid.Empty.
        If Not areaID.Equals(Guid.Empty) Then
          ' A second proxy is needed because GetHomeAreaId disposes its own before returning.
          areaService = New Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService()
          areaService.Url = SharePointRequestClient.BuildManagementUrl(webUrl, SharePointRequestClient.ManagementType.Area)
          areaService.Credentials = Credentials
          _context.ApplyFormsCookie(areaService)
          ' Receives the open proxy, the home area id and the relative path; its result is the
          ' value this method returns.
          areaGuid = FindAreaGuidByUrl(areaService, areaID, areaPath)
        End If
      Catch exp As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.bvb(), StringTable.Φ(), webUrl, exp.Message)
      Finally
        If areaService IsNot Nothing Then
          areaService.Dispose()
          areaService = Nothing
        End If
      End Try

      ' Guid.Empty when there is no home area or when any step failed.
      Return areaGuid
    End Function

#End Region

#End Region

  End Class

End Namespace
