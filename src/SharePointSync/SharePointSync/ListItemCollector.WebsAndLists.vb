' Collects SharePoint webs, sub-areas, lists, views and list items through remote service proxies
' and reports each result to the request's OnCollect callback. Each method follows the same steps:
' build a proxy, point it at the management URL for the request, give it the collector's
' credentials and the context's forms cookie, make one call, then dispose the proxy in a Finally
' block. In the collect methods, a SOAP fault is logged and rethrown as AreaException, while a
' failing single entry is logged and skipped so the rest still arrive. GetWebMetadata instead
' returns its result directly, or Nothing on any failure. StartCollection wraps a run in a
' CacheEntry and disposes it only when _activeRuns no longer holds its RequestId.
#Region " Imports "

Imports System.Xml
Imports App.Embedded
Imports App.SharePointFiles

#End Region

Namespace SharePointSync

Partial Public Class ListItemCollector

#Region " Variables "

#End Region

#Region " Private Methods "

  ''' <summary>
  ''' GetWeb fills all seven ByRef arguments, but only Web is returned. Any exception makes the
  ''' result Nothing after webUrl is logged, so callers must check for Nothing.
  ''' </summary>
  Public Function GetWebMetadata(ByVal webUrl As String) As Pelvera.Office.SharePoint.Remoting.SiteDataManagement._sWebMetadata

    Dim siteDataServer As Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData = Nothing
    Dim Web As Pelvera.Office.SharePoint.Remoting.SiteDataManagement._sWebMetadata = Nothing

    ' These receive GetWeb's other outputs, because the call needs all of them as arguments.
    ' Nothing here reads them after the call.
    Dim arrWebs() As Pelvera.Office.SharePoint.Remoting.SiteDataManagement._sWebWithTime = Nothing
    Dim arrLists() As Pelvera.Office.SharePoint.Remoting.SiteDataManagement._sListWithTime = Nothing
    Dim arrFPUrls() As Pelvera.Office.SharePoint.Remoting.SiteDataManagement._sFPUrl = Nothing
    Dim strRoles As String = Nothing
    Dim arrRolesUsers() As String = Nothing
    Dim arrRolesGroups() As String = Nothing

    Try

      siteDataServer = New Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData
      ' BuildManagementUrl turns the web URL into the endpoint for the chosen ManagementType. The
      ' other methods below use the same pattern with Area, Web, List and View.
      siteDataServer.Url = SharePointRequestClient.BuildManagementUrl(webUrl, SharePointRequestClient.ManagementType.SiteData)
      siteDataServer.Credentials = Me.Credentials

      ' The cookie is applied after Credentials and before the remote call, so the call carries
      ' both.
      _context.ApplyFormsCookie(siteDataServer)
      siteDataServer.GetWeb(Web, arrWebs, arrLists, arrFPUrls, strRoles, arrRolesUsers, arrRolesGroups)

    Catch ex As Exception

      ' Forces Nothing as the failure result, even if GetWeb had already assigned Web before
      ' throwing.
      Web = Nothing
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogGetWebMetadata(), webUrl)
    Finally
      ' The proxy is disposed whether the call succeeded or failed.
      If Not siteDataServer Is Nothing Then
        siteDataServer.Dispose()
        siteDataServer = Nothing
      End If
    End Try
    Return Web
  End Function

  ''' <summary>
  ''' This method collects the sub areas within the specified area
  ''' </summary>
  ''' <param name="param"></param>
  ''' <remarks></remarks>
  Friend Sub CollectSubAreas(ByVal param As AreaCollectionRequest)

    Dim aService As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService = Nothing
    Dim subAreasList As System.Guid()
    Dim areaData As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaData
    Dim webUrl As String
    Dim baseUrl As String
    Dim tempSbAreaGuid As System.Guid

    Try
      aService = New Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService
      aService.Url = SharePointRequestClient.BuildManagementUrl(param.Url, SharePointRequestClient.ManagementType.Area)
      aService.Credentials = Me.Credentials
      _context.ApplyFormsCookie(aService)

      ' baseUrl is computed once. Each sub-area's WebUrl is joined to it with String.Concat and no
      ' separator, so any separator must already be part of the WebUrl value.
      baseUrl = AreaUrlHelper.GetWebBaseUrl(param.Url, _context)
      tempSbAreaGuid = param.AreaGuid
      ' An empty AreaGuid makes no remote call and collects nothing, and no error is raised.
      If Not tempSbAreaGuid.Equals(System.Guid.Empty) Then
        subAreasList = aService.GetSubAreas(param.AreaGuid)
        ' Each sub-area costs one more GetAreaData round trip before its ItemReference is passed
        ' on.
        For Each sbAreaGuid As System.Guid In subAreasList
          areaData = aService.GetAreaData(sbAreaGuid)
          webUrl = String.Concat(baseUrl, areaData.WebUrl)
          param.OnCollect(New ItemReference(sbAreaGuid, areaData.AreaName, webUrl))
        Next
      End If
    Catch soapEx As System.Web.Services.Protocols.SoapException
      ' Logs the message, the SOAP detail text, the URL and the area GUID, then rethrows as
      ' AreaException with SubAreasEventId, so callers get one exception type for service faults.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectSubAreas(), soapEx.Message, soapEx.Detail.InnerText, param.Url, param.AreaGuid)
      'throw managed exception in the case of soap 
      Throw New AreaException(StringTable.SubAreasEventId(), soapEx)
    Catch ex As Exception
      ' Other errors are only logged. Sub-areas already passed to OnCollect before the failure
      ' stay collected, and the caller sees no exception.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectSubAreas(), ex.Message, param.Url, param.AreaGuid)
    Finally
      If Not aService Is Nothing Then
        aService.Dispose()
        aService = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' This method collects the SubWebs within the global repository and within the specified web.
  ''' </summary>
  ''' <param name="param"></param>
  ''' <remarks></remarks>
  Friend Sub CollectWebs(ByVal param As WebCollectionRequest)

    Dim webs As Pelvera.Office.SharePoint.Remoting.WebManagement.Webs = Nothing
    Dim webXmlNode As XmlNode = Nothing

    Try
      webs = New Pelvera.Office.SharePoint.Remoting.WebManagement.Webs
      webs.Url = SharePointRequestClient.BuildManagementUrl(param.Url, SharePointRequestClient.ManagementType.Web)
      webs.Credentials = Me.Credentials
      _context.ApplyFormsCookie(webs)

      ' Enumerating the returned node walks its child nodes. Each child is expected to carry the
      ' title and URL attributes read below.
      webXmlNode = webs.GetWebCollection
      If Not webXmlNode Is Nothing Then
        For Each node As XmlNode In webXmlNode
          Try
            ' A missing attribute throws here. The inner Catch logs the entry's OuterXml and the
            ' loop moves on to the next web.
            param.OnCollect(New MovePair(node.Attributes(StringTable.TitleAttribute()).Value, node.Attributes(StringTable.UrlAttribute()).Value))
          Catch ex As Exception
            LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectWebEntry(), ex.Message, node.OuterXml)
          End Try
        Next
      End If
    Catch soapEx As System.Web.Services.Protocols.SoapException
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectWebs(), soapEx.Message, soapEx.Detail.InnerText, param.Url)
      'throw managed exception in the case of soap
      Throw New AreaException(StringTable.WebsEventId(), soapEx)
    Catch ex As Exception
      ' Unlike CollectSubAreas, a non-SOAP error here is rethrown as well, with the same
      ' WebsEventId.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectWebs(), ex.Message, param.Url)
      Throw New AreaException(StringTable.WebsEventId(), ex)
    Finally
      If Not webs Is Nothing Then
        webs.Dispose()
        webs = Nothing
      End If
    End Try
  End Sub
#Region "Collecting list"

  ''' <summary>
  ''' This method collects the lists from the site
  ''' </summary>
  ''' <param name="param">The list collection request</param>
  ''' <param name="includeSystemItems">When set, every list is passed on as raw xml</param>
  ''' <remarks></remarks>
  Friend Sub CollectLists(ByVal param As ListCollectionRequest, Optional ByVal includeSystemItems As Boolean = False)
    Dim lists As Pelvera.Office.SharePoint.Remoting.ListManagement.Lists = Nothing
    Dim listCollection As XmlNode = Nothing
    Dim baseTemplate As Integer
    Dim baseType As Integer
    Dim isHidden As Boolean

    Try
      lists = New Pelvera.Office.SharePoint.Remoting.ListManagement.Lists
      lists.Url = SharePointRequestClient.BuildManagementUrl(param.Url, SharePointRequestClient.ManagementType.List)
      lists.Credentials = Me.Credentials
      _context.ApplyFormsCookie(lists)
      ' One call returns the whole list collection. Each child node describes one list.
      listCollection = lists.GetListCollection()

      ' In this mode every list is passed on as ItemXml wrapping its raw element, with no
      ' filtering by type. The Return statements below mean the filtered loop never runs in this
      ' mode.
      If includeSystemItems Then
        Try
          For Each node As XmlNode In listCollection
            Try
              ' get the basetemplate value for the list
              baseTemplate = CInt(node.Attributes.ItemOf(StringTable.DecodeText35400x28()).Value)
              ' The base template value read just above must convert with CInt. If it does not,
              ' the entry is logged and skipped before it reaches OnCollect.
              param.OnCollect(New ItemXml(CType(node, XmlElement)))
            Catch ex As Exception
              LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectSystemLists(), StringTable.ListEntryLabel(), ex.Message)
            End Try
          Next
          Return
        Catch ex As Exception
          ' Catches failures of the loop itself, for example when listCollection cannot be
          ' enumerated. The method then returns after logging.
          LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogListCollection(), ex.Message)
          Return
        End Try
      End If

      ' The below part will be executed only if the includeSystem items are set as false
      For Each node As XmlNode In listCollection
        Try

          ' This is checked before each list, so once IsCancelled is True the remaining lists are
          ' skipped. Lists already passed on stay collected.
          If _context.IsCancelled Then
            ' The cancellation is logged once, and Exit For ends the loop.
            LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectLists(), StringTable.CollectionCancelled())
            Exit For
          End If
          ' All three attribute reads and conversions must succeed. Any failure falls to the Catch
          ' at the end of the loop body, which logs the node's XML and continues with the next
          ' list.
          baseTemplate = CInt(node.Attributes.ItemOf(StringTable.DecodeText35400x28()).Value)
          baseType = CInt(node.Attributes.ItemOf(StringTable.DecodeText29572x16()).Value)
          isHidden = CBool(node.Attributes.ItemOf(StringTable.HiddenAttribute()).Value)

          ' With CollectLibrariesOnly set, only document libraries pass. The same
          ' comparison fills the library flag of the entry.
          If Not param.CollectLibrariesOnly OrElse baseType = Pelvera.Office.SharePoint.Remoting.SPBaseType.DocumentLibrary Then
            Dim xmlListElement As XmlElement = Nothing

            Try
              ' This fetches the full list element, which costs one extra round trip per list that
              ' passes the filter. A failure logs the outer message and any inner message, and
              ' leaves the element Nothing, so that list is skipped.
              xmlListElement = Me.GetListElement(param.Url, New Guid(node.Attributes.ItemOf(StringTable.IdAttribute()).Value))
            Catch ex As Exception 'continue for other lists
              xmlListElement = Nothing
              LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogGetListElement(), ex.Message)
              If Not ex.InnerException Is Nothing Then
                LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogGetListElement(), ex.InnerException.Message)
              End If
            End Try

            If Not xmlListElement Is Nothing Then
              Dim listUrl As String = StringTable.DefaultListUrl()
              ' The list URL comes from this attribute when it is present. Otherwise it is the
              ' parent URL of the attribute that is also passed as the fourth constructor argument
              ' below.
              If xmlListElement.HasAttribute(StringTable.DecodeText28950x20()) Then
                listUrl = xmlListElement.Attributes.ItemOf(StringTable.DecodeText28950x20()).Value
              Else
                listUrl = SharePointRequestClient.GetParentUrl(xmlListElement.Attributes(StringTable.DecodeText7966x20()).Value)
              End If

              ' Title and ID come from the collection node, while the created value and the other
              ' URL come from the fetched element. The library flag uses the same baseType
              ' comparison as the filter above.
              param.OnCollect( _
                  New PrincipalEntry( _
                      node.Attributes.ItemOf(StringTable.TitleAttribute()).Value, _
                      node.Attributes.ItemOf(StringTable.IdAttribute()).Value, _
                      xmlListElement.Attributes.ItemOf(StringTable.CreatedAttribute()).Value, _
                      xmlListElement.Attributes.ItemOf(StringTable.DecodeText7966x20()).Value, _
                      listUrl, baseType = Pelvera.Office.SharePoint.Remoting.SPBaseType.DocumentLibrary, baseTemplate, baseType))
            End If
          End If

        Catch ex As Exception
          ' Logs the failing node's OuterXml, so a malformed list can be found without stopping
          ' the collection.
          LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectLists(), StringTable.EntryLabel(), ex.Message, node.OuterXml)
        End Try
      Next

    Catch soapEx As System.Web.Services.Protocols.SoapException
      ' A service fault is rethrown as AreaException with ListsEventId. Lists already passed on
      ' remain with the caller.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectLists(), soapEx.Message, soapEx.Detail.InnerText)
      'throw managed exception in the case of soap
      Throw New AreaException(StringTable.ListsEventId(), soapEx)
    Catch ex As Exception
      ' Other errors are only logged, and the method returns normally with whatever was collected
      ' so far.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectLists(), ex.Message)
    Finally
      If Not lists Is Nothing Then
        lists.Dispose()
        lists = Nothing
      End If
    End Try
  End Sub

#End Region

#Region "Collecting Views"

  ''' <summary>
  ''' This method collects the views of a list from the site
  ''' </summary>
  ''' <param name="param">The view collection request</param>
  ''' <param name="includeSystemItems">When set, every view is passed on as raw xml</param>
  ''' <remarks></remarks>
  Friend Sub CollectViews(ByVal param As ViewCollectionRequest, Optional ByVal includeSystemItems As Boolean = False)

    Dim views As Pelvera.Office.SharePoint.Remoting.ViewManagement.Views = Nothing
    Dim viewXmlNode As XmlNode = Nothing
    Dim baseViewDefault As Boolean

    Try
      views = New Pelvera.Office.SharePoint.Remoting.ViewManagement.Views
      views.Url = SharePointRequestClient.BuildManagementUrl(param.Url, SharePointRequestClient.ManagementType.View)
      views.Credentials = Me.Credentials
      _context.ApplyFormsCookie(views)

      ' The list GUID is sent in its default string form to pick the list whose views are fetched.
      viewXmlNode = views.GetViewCollection(param.ListGuid.ToString)

      ' In this mode every view element is passed on as ListXml with no filtering, and then the
      ' method returns.
      If includeSystemItems Then
        For Each node As XmlElement In viewXmlNode
          Try
            param.OnCollect(New ListXml(node))
          Catch ex As Exception
            LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectViews(), StringTable.ViewEntryLabel(), ex.Message)
          End Try
        Next
        Return
      End If

      ' includeSystemItem is set as false
      For Each node As XmlElement In viewXmlNode
        Try
          ' A view passes when Hidden is absent or converts to False. For example, Hidden="TRUE"
          ' gives CBool True, and the view is skipped. A value CBool cannot convert throws, and
          ' the view is logged and skipped.
          If Not node.HasAttribute(StringTable.HiddenAttribute()) OrElse Not CBool(node.Attributes.ItemOf(StringTable.HiddenAttribute()).Value) Then
            ' The variable is declared outside the loop, so it is reset for each view. Otherwise a
            ' previous view's value would carry over.
            baseViewDefault = False
            If node.HasAttribute(StringTable.BaseViewIdAttribute()) Then
              ' A view is marked as based on a default view when its BaseViewId starts with the
              ' table prefix, compared without regard to case.
              baseViewDefault = node.Attributes.ItemOf(StringTable.BaseViewIdAttribute()).Value.StartsWith(StringTable.FlatBaseViewPrefix(), StringComparison.InvariantCultureIgnoreCase)
            End If
            ' The paging flag reflects only whether the Paged attribute is present, not its value.
            param.OnCollect( _
                New WebInfo( _
                    node.Attributes.ItemOf(StringTable.DisplayNameAttribute()).Value, _
                    node.Attributes.ItemOf(StringTable.ViewNameAttribute()).Value, _
                    node.HasAttribute(StringTable.PagedAttribute()), _
                    baseViewDefault))
          End If
        Catch ex As Exception
          LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectViews(), StringTable.EntryLabel(), ex.Message)
        End Try
      Next

    Catch soapEx As System.Web.Services.Protocols.SoapException
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectViews(), soapEx.Message, soapEx.Detail.InnerText)
      'throw managed exception in the case of soap
      Throw New AreaException(StringTable.ViewsEventId(), soapEx)
    Catch ex As Exception
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectViews(), ex.Message)
    Finally
      If Not views Is Nothing Then
        views.Dispose()
        views = Nothing
      End If
    End Try
  End Sub

#End Region

#Region "Collecting Items"

  ''' <summary>
  ''' The entry is stored in _activeEntry before running, so it is reachable while ExecuteAndWait
  ''' blocks.
  ''' </summary>
  Friend Sub StartCollection(ByVal param As ICollectionLifecycle, Optional ByVal isDirectCall As Boolean = True, Optional ByVal fastCollection As Boolean = False)

    Dim entry As CacheEntry = Nothing

    Try
      entry = New CacheEntry(_context, param, isDirectCall)
      _activeEntry = entry
      ' The run executes only while IsCancelled is False. Otherwise the entry is built and
      ' recorded in _activeEntry, and then disposed below unless it is registered.
      If Not _context.IsCancelled Then
        ' ExecuteAndWait blocks until the run completes. It is skipped entirely when the context
        ' is already cancelled.
        entry.ExecuteAndWait()
      End If
    Catch ex As Exception
      ' Logs the outer message, plus the inner exception's message and stack trace when there is
      ' one. Empty strings fill those slots otherwise.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogStartCollection(), ex.Message, _
          If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.Message), _
          If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.StackTrace))
    Finally
      If Not entry Is Nothing Then
        ' If _activeRuns still holds the RequestId, the entry is kept alive and only logged.
        ' Otherwise it is disposed here, whether or not the run succeeded.
        If _activeRuns.ContainsKey(entry.RequestId) Then
          LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogStartCollection(), entry.RequestId, StringTable.EntryStillActive())
        Else
          entry.Dispose()
          entry = Nothing
        End If
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Collects the items of a list page by page and passes on the first item with the total count.
  ''' </summary>
  ''' <param name="param"></param>
  ''' <remarks></remarks>
  Friend Sub CollectListItems(ByVal param As ICollectionLifecycle)

    Dim listUrl As String = Nothing
    Dim query As XmlElement = Nothing
    Dim itemCount As Integer
    Dim lists As Pelvera.Office.SharePoint.Remoting.ListManagement.Lists = Nothing
    Dim queryDoc As XmlDocument
    Dim queryOptions As XmlElement
    Dim responseDoc As XmlDocument
    Dim listItemCollection As XmlElement
    Dim resultDoc As XmlDocument
    Dim resultRoot As XmlElement
    Dim viewFields As XmlElement = Nothing

    ' The one queryOptions element is reused for every page. Its InnerXml is appended to on the
    ' first page and replaced with the paging tag on later pages.
    queryDoc = New XmlDocument
    queryOptions = queryDoc.CreateElement(StringTable.DecodeText682x24())
    responseDoc = New XmlDocument
    ' With no XmlResolver, LoadXml resolves no external resources referenced by the response text.
    responseDoc.XmlResolver = Nothing
    resultDoc = New XmlDocument
    resultDoc.LoadXml(StringTable.ResultDocumentXml())
    ' resultRoot is never attached to resultDoc. It only gathers a copy of each page's data
    ' element, so rows survive when responseDoc is reloaded.
    resultRoot = resultDoc.CreateElement(StringTable.ResultRootName())

    Try
      lists = New Pelvera.Office.SharePoint.Remoting.ListManagement.Lists
      lists.Url = SharePointRequestClient.BuildManagementUrl(param.Url, SharePointRequestClient.ManagementType.List)
      lists.Credentials = Me.Credentials
      _context.ApplyFormsCookie(lists)

      ' An empty RelativeUrl makes the folder come from the list element fetched through
      ' RequestCollector.
      If param.RelativeUrl = String.Empty Then
        Dim listNode As XmlNode = _context.RequestCollector.GetListElement(param.Url, param.ListGuid)
        listUrl = listNode.Attributes.ItemOf(StringTable.DecodeText7966x20()).Value
      Else
        listUrl = param.RelativeUrl
      End If

      ' Without a ViewQuery, query and viewFields stay Nothing and GetListItems receives Nothing
      ' for both.
      If Not param.ViewQuery Is Nothing Then
        query = queryDoc.CreateElement(StringTable.QueryElementName())
        ' A blank or whitespace-only query is replaced by DefaultQueryXml. ViewFields and
        ' QueryOptions are added only when non-blank.
        If param.ViewQuery.Query.Trim() = String.Empty Then
          query.InnerXml = StringTable.DefaultQueryXml()
        Else
          query.InnerXml = param.ViewQuery.Query
        End If
        If param.ViewQuery.ViewFields.Trim() <> String.Empty Then
          viewFields = queryDoc.CreateElement(StringTable.ViewFieldsElementName())
          viewFields.InnerXml = param.ViewQuery.ViewFields
        End If
        If param.ViewQuery.QueryOptions.Trim() <> String.Empty Then
          queryOptions.InnerXml &= StringTable.QueryOptionsPrefix() & param.ViewQuery.QueryOptions.Trim() & StringTable.QueryOptionsSuffix()
        End If
      Else
        query = Nothing
      End If

      Dim hasMore As Boolean = True
      itemCount = 0

      Do While hasMore
        ' Worked trace of the options: page 1 sends the view's options followed by the folder tag.
        ' Page 2 onward sends the paging tag from the previous page followed by the folder tag
        ' again, because the paging step replaces the whole InnerXml. The view's options therefore
        ' go only with the first request.
        queryOptions.InnerXml &= StringTable.FolderTagStart() & listUrl & StringTable.FolderTagEnd()
        listItemCollection = CType(lists.GetListItems(param.ListGuid.ToString(), Nothing, query, viewFields, Nothing, queryOptions, Nothing), XmlElement)
        ' A fixed prefix from StringTable is placed before the returned XML, and the whole string
        ' is parsed into responseDoc, replacing the previous page.
        responseDoc.LoadXml(String.Concat(StringTable.DecodeText9760x78(), listItemCollection.OuterXml))

        ' The count attribute on the data element is read as a Double and added to the running
        ' total. For example, pages reporting 100 and 37 give itemCount 137.
        Dim dataNode As XmlElement = responseDoc.DocumentElement.Item(StringTable.DecodeText35630x14())
        itemCount = CInt(itemCount + CDbl(dataNode.Attributes.ItemOf(StringTable.DecodeText7158x18()).Value))

        ' The rows are copied by InnerXml into a new element owned by resultDoc, because the next
        ' LoadXml replaces responseDoc's content.
        Dim dataCopy As XmlElement = resultDoc.CreateElement(StringTable.DecodeText35630x14())
        dataCopy.InnerXml = dataNode.InnerXml
        resultRoot.AppendChild(dataCopy)

        ' When the response carries a next-page attribute, its value is HTML-encoded, passed
        ' through Hashing.Encode and wrapped in paging tags to form the next request's options. A
        ' response without it ends the loop.
        If dataNode.HasAttribute(StringTable.NextPageAttribute()) Then
          Dim itemPath As String = dataNode.Attributes.ItemOf(StringTable.NextPageAttribute()).Value
          itemPath = System.Web.HttpUtility.HtmlEncode(itemPath)
          itemPath = Hashing.Encode(String.Concat("", itemPath, ""))
          itemPath = String.Concat(StringTable.PagingTagStart(), itemPath, StringTable.PagingTagEnd())
          queryOptions.InnerXml = itemPath
          hasMore = True
        Else
          hasMore = False
        End If
      Loop

      ' Only the first row of the first page is passed on, with the total itemCount stored in
      ' _kind. Both Exit For statements stop after that single entry. An empty result passes
      ' nothing.
      For Each dataElement As XmlElement In resultRoot.ChildNodes
        For Each row As XmlElement In dataElement.ChildNodes
          Dim entry As New RoleXml(row)
          entry._kind = itemCount
          param.OnCollect(entry)
          Exit For
        Next
        Exit For
      Next

    Catch soapEx As System.Web.Services.Protocols.SoapException
      ' Logs the URL, relative URL, resolved list URL and query XML, joined by LogSeparator,
      ' before rethrowing as AreaException with ListItemsEventId.
      Dim details As String = param.Url & StringTable.LogSeparator() & param.RelativeUrl & StringTable.LogSeparator() & listUrl & StringTable.LogSeparator() & If(query Is Nothing, String.Empty, query.OuterXml)
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectListItems(), details, soapEx.Message, soapEx.Detail.InnerText)
      'throw managed exception in the case of soap
      Throw New AreaException(StringTable.ListItemsEventId(), soapEx)
    Catch ex As Exception
      Dim details As String = param.Url & StringTable.LogSeparator() & param.RelativeUrl & StringTable.LogSeparator() & listUrl & StringTable.LogSeparator() & If(query Is Nothing, String.Empty, query.OuterXml)
      ' Other errors are only logged with the same details. Nothing is passed on if the failure
      ' came before the final loop.
      LogHost.LoggerProvider.Instance.WriteToLog(StringTable.LogClassName(), StringTable.LogCollectListItems(), details, ex.Message)
    Finally
      If Not lists Is Nothing Then
        lists.Dispose()
        lists = Nothing
      End If
      ' The documents and elements are released here, after the proxy has been disposed.
      queryDoc = Nothing
      responseDoc = Nothing
      resultDoc = Nothing
      queryOptions = Nothing
      listItemCollection = Nothing
      resultRoot = Nothing
    End Try
  End Sub

#End Region

#End Region

End Class

End Namespace
