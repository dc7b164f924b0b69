' Wraps the SharePoint list, user-group, permission, view and site-data web services to fetch
' attachments, role assignments, view and list definitions, URL segments and version history, and
' it also keeps track of the cache entries this collector runs. Each remote call follows the same
' sequence: create a proxy, set its URL from BuildManagementUrl, assign Credentials, apply the
' forms cookie from _context, make the call, then dispose the proxy in Finally. Results either go
' to the request's OnCollect callback or are returned as XML. In most fetch methods a
' SoapException is logged and rethrown as AreaException, while other errors are logged and leave
' Nothing or False. The entry methods share _activeEntry, _activeJob and _activeRuns:
' RegisterActiveEntry stores the current entry under its RequestId, ActivateEntry makes a stored
' entry current and starts it, and ReleaseEntry and DisposeAllEntries remove and dispose entries.
Imports System.Web.Services.Protocols
Imports System.Xml
Imports App.Embedded
Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting

Namespace SharePointSync
    Partial Public Class ListItemCollector


        ''' <summary>
        ''' Fetches the attachment collection for one list item and passes the inner text of each
        ''' child node to request.OnCollect as a TextResult. The proxy is disposed in Finally before
        ''' the loop, so all remote work is done before any callback runs.
        ''' </summary>
        Friend Sub LoadAttachments(ByVal request As ListAttachmentRequest)

            Dim listItems As IEnumerator = Nothing
            Dim listCollection As XmlElement = Nothing
            Dim lists As Pelvera.Office.SharePoint.Remoting.ListManagement.Lists = Nothing
            Try
                lists = New Pelvera.Office.SharePoint.Remoting.ListManagement.Lists()

                ' ManagementType.List picks the list-service endpoint under the request's site
                ' URL; the other methods pass their own type in the same way.
                lists.Url = SharePointRequestClient.BuildManagementUrl(request.Url, SharePointRequestClient.ManagementType.List)
                lists.Credentials = Credentials

                ' Every proxy in this file gets its URL, credentials and forms cookie in this
                ' order before its first call.
                _context.ApplyFormsCookie(lists)
                'If it collects individual list item information
                If request.ListItemID > 0 Then
                    ' When ListItemID is 0 or negative, listCollection stays Nothing and the loop
                    ' below is skipped, so nothing is collected and no error is raised.
                    listCollection = lists.GetAttachmentCollection(request.ListGuid, request.ListItemID)
                End If
            Catch se As SoapException
                'Log the reason of the exception and throw it on
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadAttachmentsContext(), se.Message)
                ' Only the fault detail text is carried into AreaException. Exceptions of other
                ' types are not caught here and propagate unchanged after Finally disposes the
                ' proxy.
                Throw New AreaException(se.Detail.InnerText)
            Finally
                If Not lists Is Nothing Then
                    'Free the resources and
                    'the SoapHttpClientProtocol object
                    lists.Dispose()
                    lists = Nothing
                End If
            End Try

            If Not listCollection Is Nothing Then
                Try
                    ' The enumerator is taken by hand so that the Finally block can dispose it if
                    ' it implements IDisposable.
                    listItems = listCollection.ChildNodes.GetEnumerator()
                    Do While listItems.MoveNext()
                        Dim listItem As XmlNode = CType(listItems.Current, XmlNode)
                        Try
                            ' The Try around each item means that if OnCollect fails for one
                            ' attachment, the failure is logged and the loop continues with the
                            ' next node.
                            request.OnCollect(New TextResult(listItem.InnerText))
                        Catch ex As Exception
                            'If any exceptions occurs, then log the error and continue
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadAttachmentsContext(), StringTable.InvalidAttachmentText(), ex.Message)
                        End Try
                    Loop
                Finally
                    'Free Resources
                    If TypeOf listItems Is IDisposable Then
                        CType(listItems, IDisposable).Dispose()
                    End If
                End Try
            End If

        End Sub


        ''' <summary>
        ''' Reports role assignments through request.OnCollect, along one path per SharePoint
        ''' family; any other Family value reports nothing. For 2007, one call returns groups that
        ''' already carry base permissions. For 2003, role definitions are loaded first and then
        ''' merged with permission masks from a second service. Every exception is logged rather
        ''' than thrown, so callers see only fewer OnCollect calls.
        ''' </summary>
        Friend Sub LoadRolesAndPermissions(ByVal request As SecurityQueryRequest)

            Dim userGroupManagement As Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup = Nothing
            Try
                userGroupManagement = New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()

                userGroupManagement.Url = SharePointRequestClient.BuildManagementUrl(request.Url, SharePointRequestClient.ManagementType.UserGroup)
                userGroupManagement.Credentials = Credentials

                _context.ApplyFormsCookie(userGroupManagement)
                ' Collect user group collection based on Sharepoint version
                If request.Family = SPVersionFamily.SharePoint2007 Then
                    Dim groupCollection As XmlNode = Nothing
                    ' One call returns the groups together with their base permissions, so no
                    ' second lookup is needed on this path.
                    groupCollection = userGroupManagement.GetRolesAndPermissionsForSite()
                    For Each group As XmlElement In groupCollection
                        ' The ID attribute is converted to Long and the base-permissions attribute
                        ' is cast to SPBasePermissions. Role type is fixed to None and rights to
                        ' EmptyMask because this response does not supply them. A conversion
                        ' failure reaches the outer Catch and ends the whole loop.
                        request.OnCollect(New RoleAssignment(CType(group.GetAttribute(StringTable.IdAttributeName()), Long), group.GetAttribute(StringTable.NameAttributeName()), group.GetAttribute(StringTable.DescriptionAttributeName()), SPRoleType.None, CType(group.GetAttribute(StringTable.BasePermissionsAttributeName()), SPBasePermissions), SPRights.EmptyMask))
                    Next

                ElseIf request.Family = SPVersionFamily.SharePoint2003 Then
                    ' Keyed by the raw ID attribute string, so that the permission entries below
                    ' can find the role they belong to.
                    Dim userGroupContextCollection As New Dictionary(Of String, RoleAssignment)

                    'First add the role definitions
                    Try
                        Dim roleCollections As XmlNode = userGroupManagement.GetRoleCollectionFromWeb()
                        ' The role definitions are read from the first child of the returned node.
                        Dim roleDefinitions As XmlNode = roleCollections.FirstChild

                        For Each element As XmlElement In roleDefinitions.ChildNodes
                            ' Dictionary.Add throws on a duplicate ID. The Catch below logs it and
                            ' stops loading further definitions, but the roles already added are
                            ' kept and the permission step still runs.
                            userGroupContextCollection.Add(element.GetAttribute(StringTable.IdAttributeName()), New RoleAssignment(CType(element.GetAttribute(StringTable.IdAttributeName()), Long), element.GetAttribute(StringTable.NameAttributeName()), element.GetAttribute(StringTable.DescriptionAttributeName()), CType(element.GetAttribute(StringTable.TypeAttributeName()), SPRoleType), SPBasePermissions.EmptyMask, SPRights.EmptyMask))
                        Next

                    Catch ex As Exception
                        'If any exceptions occurs, then log the error and continue
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadRolesContext(), ex.Message)
                    End Try

                    ' The permission proxy has its own Try/Finally so it is disposed even when the
                    ' role step above failed.
                    Dim permission As Pelvera.Office.SharePoint.Remoting.PermissionManagement.Permissions = Nothing
                    Try
                        permission = New Pelvera.Office.SharePoint.Remoting.PermissionManagement.Permissions()
                        permission.Url = SharePointRequestClient.BuildManagementUrl(request.Url, SharePointRequestClient.ManagementType.Permission)
                        permission.Credentials = Credentials

                        _context.ApplyFormsCookie(permission)
                        ' Both arguments come from StringTable; the call returns the permission
                        ' list read through FirstChild below.
                        Dim permissionCollection As XmlNode = permission.GetPermissionCollection(StringTable.DecodeText190x2(), StringTable.PermissionObjectType())
                        Dim list As XmlNode = permissionCollection.FirstChild
                        For Each permissionElement As XmlElement In list.ChildNodes
                            Dim permissionID As Long
                            Dim permissionFlag As SPRights
                            Dim permissions As SPBasePermissions
                            Dim userGroupContext As RoleAssignment
                            Try
                                ' The RoleID is parsed to Long and turned back into a string for
                                ' the lookup, so "5" becomes 5 and then "5" again. If no role has
                                ' that key, KeyNotFoundException is logged and only this entry is
                                ' skipped.
                                permissionID = CType(permissionElement.GetAttribute(StringTable.RoleIdAttributeName()), Long)
                                permissionFlag = CType(permissionElement.GetAttribute(StringTable.PermissionMaskAttributeName()), SPRights)
                                ' RightsConverter derives the base-permission set from the raw
                                ' rights mask; both values are stored on the assignment.
                                permissions = RightsConverter.ToBasePermissions(permissionFlag)
                                userGroupContext = userGroupContextCollection(CStr(permissionID))
                                ' The RoleAssignment stored in the dictionary is updated in place
                                ' and then reported. Role definitions without a matching
                                ' permission entry are never passed to OnCollect.
                                userGroupContext.Rights = permissionFlag
                                userGroupContext.BasePermissions = permissions
                                request.OnCollect(userGroupContext)
                            Catch ex As Exception
                                'If any exceptions occurs, then log the error and continue
                                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadRolesContext(), "", ex.Message)
                            End Try
                        Next
                    Catch ex As Exception
                        ' A failed permission call is logged under the permissions context, and on
                        ' this path no roles have been reported yet.
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadPermissionsContext(), ex.Message)

                    Finally
                        If Not permission Is Nothing Then
                            permission.Dispose()
                            permission = Nothing
                        End If
                        ' The dictionary is cleared and released here. It is declared inside the
                        ' 2003 branch, so it never outlives one call.
                        If Not userGroupContextCollection Is Nothing Then
                            userGroupContextCollection.Clear()
                            userGroupContextCollection = Nothing
                        End If
                    End Try

                End If

            Catch ex As Exception
                'If any exceptions occurs, then log the error and continue
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.LoadRolesContext(), ex.Message)
            Finally
                ' The user-group proxy is disposed last, after the nested permission proxy has
                ' already been released.
                If Not userGroupManagement Is Nothing Then
                    userGroupManagement.Dispose()
                    userGroupManagement = Nothing
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Returns the view definition as an XmlElement typed as Object. A SoapException is logged
        ''' with the site, list and view IDs and rethrown as AreaException with the fault as inner
        ''' exception. Any other exception is logged and the method returns Nothing.
        ''' </summary>
        Friend Function GetView(ByVal sharepointSiteURL As String, ByVal listId As Guid, ByVal viewId As Guid) As Object

            Dim viewManagement As Pelvera.Office.SharePoint.Remoting.ViewManagement.Views = Nothing
            Dim viewElement As XmlElement = Nothing
            Try
                viewManagement = New Pelvera.Office.SharePoint.Remoting.ViewManagement.Views()

                viewManagement.Url = SharePointRequestClient.BuildManagementUrl(sharepointSiteURL, SharePointRequestClient.ManagementType.View)
                viewManagement.Credentials = Credentials
                _context.ApplyFormsCookie(viewManagement)

                ' Both GUIDs are sent in their default string form.
                viewElement = viewManagement.GetView(listId.ToString(), viewId.ToString())
            Catch soapExcp As SoapException

                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetViewContext(), soapExcp.Message, soapExcp.Detail.InnerText, sharepointSiteURL, listId, viewId)
                Throw New AreaException(StringTable.GetViewFailedText(), soapExcp)
            Catch ex As Exception
                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetViewContext(), ex.Message, sharepointSiteURL, listId, viewId)
            Finally
                'Free the resources and
                'the SoapHttpClientProtocol object
                If Not viewManagement Is Nothing Then
                    viewManagement.Dispose()
                    viewManagement = Nothing
                End If
            End Try

            Return viewElement

        End Function


        ''' <summary>
        ''' Fetches a list definition by GUID and, when its attribute named by
        ''' StringTable.DecodeText7966x20() is not rooted at the path separator, fetches the list
        ''' again by its URL attribute to work out the site URL. It then adds that URL as an
        ''' attribute and as a child element when they are missing. Each GetList call is retried
        ''' once after a ten-second pause, and a second failure reaches the outer handlers.
        ''' </summary>
        Public Function GetListElement(ByVal sharepointSiteURL As String, ByVal listId As Guid) As XmlElement
            Dim listElement As XmlElement = Nothing
            Dim listManagement As Pelvera.Office.SharePoint.Remoting.ListManagement.Lists = Nothing
            Dim listSiteUrl As String
            Try
                listManagement = New Pelvera.Office.SharePoint.Remoting.ListManagement.Lists()

                listManagement.Url = SharePointRequestClient.BuildManagementUrl(sharepointSiteURL, SharePointRequestClient.ManagementType.List)
                listManagement.Credentials = Credentials
                _context.ApplyFormsCookie(listManagement)

                Try
                    listElement = listManagement.GetList(listId.ToString())
                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), ex.Message, listId.ToString(), StringTable.GetListRetryText())
                    ' Waits ten seconds before the one retry; if the retry also fails, that
                    ' exception goes to the outer Catch blocks.
                    Threading.Thread.Sleep(10000)
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), StringTable.GetListPauseText())
                    listElement = listManagement.GetList(listId.ToString())
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), StringTable.GetListRetriedText())
                End Try
                ' A value that starts with the separator is treated as already rooted, and the
                ' element is returned unchanged.
                listSiteUrl = listElement.Attributes(StringTable.DecodeText7966x20()).Value
                If Not listSiteUrl.StartsWith(StringTable.PathSeparator()) Then
                    Dim listUrl As String
                    Dim listUrlFromListId As String = listElement.Attributes(StringTable.ListUrlAttributeName()).Value
                    Try
                        ' Looks the list up again by its URL attribute, using the same
                        ' one-retry-after-pause pattern as the GUID lookup.
                        listElement = listManagement.GetList(listUrlFromListId)
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), ex.Message, listUrlFromListId, StringTable.GetListByUrlRetryText())
                        Threading.Thread.Sleep(10000)
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), StringTable.GetListByUrlPauseText())
                        listElement = listManagement.GetList(listUrlFromListId)
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), StringTable.GetListByUrlRetriedText())
                    End Try
                    ' The same attribute read from the second response. The site part is derived
                    ' only when it ends with the first, relative value.
                    listUrl = listElement.Attributes(StringTable.DecodeText7966x20()).Value
                    If listUrl.EndsWith(listSiteUrl) Then
                        'Then remove last matched occurance
                        Dim myNewSiteUrl As String = listUrl.Remove(listUrl.LastIndexOf(listSiteUrl, StringComparison.InvariantCultureIgnoreCase))

                        ' An empty remainder means the list sits at the root, so the lone
                        ' separator is used. A remainder that is just the separator is kept as it
                        ' is.
                        If myNewSiteUrl = String.Empty Then
                            'Then set the root url back
                            myNewSiteUrl = StringTable.PathSeparator()
                        ElseIf myNewSiteUrl <> StringTable.PathSeparator() And myNewSiteUrl.EndsWith(StringTable.PathSeparator()) Then
                            'Remove the trailing separator from myNewSiteUrl
                            myNewSiteUrl = myNewSiteUrl.Remove(myNewSiteUrl.Length - 1)
                        End If
                        Dim doc As XmlDocument = listElement.OwnerDocument
                        ' An existing attribute is left untouched, so values the service already
                        ' returned take precedence.
                        If Not listElement.HasAttribute(StringTable.DecodeText28950x20()) Then
                            Dim attr As XmlAttribute = doc.CreateAttribute(StringTable.DecodeText28950x20())
                            attr.Value = myNewSiteUrl
                            listElement.Attributes.Append(attr)
                        End If
                        ' Item finds the first child element with this name. Only when none exists
                        ' is a parent element built, with one child element holding the derived
                        ' URL.
                        If listElement.Item(StringTable.DecodeText14520x28()) Is Nothing Then
                            Dim parentNode As XmlElement = doc.CreateElement(StringTable.DecodeText14520x28())
                            Dim idElement As XmlElement = doc.CreateElement(StringTable.DecodeText14082x34())
                            idElement.InnerText = myNewSiteUrl
                            parentNode.AppendChild(idElement)
                            listElement.AppendChild(parentNode)
                        End If
                    End If

                End If

            Catch soapExcp As SoapException

                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), soapExcp.Message, soapExcp.Detail.InnerText, sharepointSiteURL, listId)
                ' SOAP faults are logged, followed by a ten-second pause, and then rethrown as
                ' AreaException. Other exceptions are logged and paused on, and the method returns
                ' whatever listElement held, which may be Nothing or only partly augmented.
                Threading.Thread.Sleep(10000)
                Throw New AreaException(StringTable.GetListFailedText(), soapExcp)
            Catch ex As Exception
                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetListContext(), ex.Message, sharepointSiteURL, listId)
                Threading.Thread.Sleep(10000)
            Finally
                'Free the resources and
                'the SoapHttpClientProtocol object
                If Not listManagement Is Nothing Then
                    listManagement.Dispose()
                    listManagement = Nothing
                End If
            End Try

            Return listElement
        End Function


        ''' <summary>
        ''' Resolves an ID into list and item URL segments through the site-data service. It returns
        ''' True only when both segments come back non-null; the web and bucket outputs are
        ''' discarded. The ByRef segments may hold values even when the result is False. A
        ''' SoapException is rethrown as AreaException, while other errors are logged and leave
        ''' False.
        ''' </summary>
        Public Function TryGetUrlSegments(ByVal sharepointSiteURL As String, ByVal id As String, ByRef listSegment As String, ByRef itemSegment As String) As Boolean

            Dim bucketId As String = Nothing
            Dim webId As String = Nothing
            Dim result As Boolean
            Dim siteData As Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData = Nothing
            result = False

            Try
                siteData = New Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData()

                siteData.Url = SharePointRequestClient.BuildManagementUrl(sharepointSiteURL, SharePointRequestClient.ManagementType.SiteData)
                siteData.Credentials = Credentials
                _context.ApplyFormsCookie(siteData)

                ' webId and bucketId receive outputs here but are never read afterwards.
                siteData.GetURLSegments(id, webId, bucketId, listSegment, itemSegment)
                If itemSegment IsNot Nothing AndAlso listSegment IsNot Nothing Then
                    result = True
                End If
            Catch soapExcp As SoapException

                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetUrlSegmentsContext(), soapExcp.Message, soapExcp.Detail.InnerText, sharepointSiteURL, id, listSegment, itemSegment)
                Throw New AreaException(StringTable.GetUrlSegmentsFailedText(), soapExcp)
            Catch ex As Exception
                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetUrlSegmentsContext(), ex.Message, sharepointSiteURL, id, listSegment, itemSegment)
            Finally
                'Free the resources and
                'the SoapHttpClientProtocol object
                If Not siteData Is Nothing Then
                    siteData.Dispose()
                    siteData = Nothing
                End If
            End Try

            Return result
        End Function


        ''' <summary>
        ''' Returns the version collection for one field of one item. The item ID is sent as its
        ''' decimal string, and fieldName is passed through unchanged. A SoapException is logged,
        ''' followed by a ten-second pause, and rethrown as AreaException. Any other exception is
        ''' logged, paused on, and the method returns Nothing.
        ''' </summary>
        Public Function GetVersions(ByVal sharepointSiteURL As String, ByVal listId As Guid, ByVal itemId As Integer, ByVal fieldName As String) As XmlElement

            Dim listManagement As Pelvera.Office.SharePoint.Remoting.ListManagement.Lists = Nothing
            Dim result As XmlElement = Nothing

            Try
                listManagement = New Pelvera.Office.SharePoint.Remoting.ListManagement.Lists()

                listManagement.Url = SharePointRequestClient.BuildManagementUrl(sharepointSiteURL, SharePointRequestClient.ManagementType.List)
                listManagement.Credentials = Credentials
                _context.ApplyFormsCookie(listManagement)

                result = listManagement.GetVersionCollection(listId.ToString(), CStr(itemId), fieldName)
            Catch soapExcp As SoapException

                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetVersionsContext(), soapExcp.Message, soapExcp.Detail.InnerText, sharepointSiteURL, listId, itemId, fieldName)
                Threading.Thread.Sleep(10000)
                Throw New AreaException(StringTable.GetVersionsFailedText(), soapExcp)
            Catch ex As Exception
                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.GetVersionsContext(), ex.Message, sharepointSiteURL, listId, itemId, fieldName)
                Threading.Thread.Sleep(10000)
            Finally
                'Free the resources and
                'the SoapHttpClientProtocol object
                If Not listManagement Is Nothing Then
                    listManagement.Dispose()
                    listManagement = Nothing
                End If
            End Try

            Return result
        End Function


        ''' <summary>
        ''' Cancels the current entry and then the current job. If the entry's Cancel throws, the
        ''' exception is logged and the job is not cancelled in that call.
        ''' </summary>
        Friend Sub FlushPending()
            Try
                If Not _activeEntry Is Nothing Then
                    _activeEntry.Cancel()
                End If
                If Not _activeJob Is Nothing Then
                    _activeJob.Cancel()
                End If
            Catch ex As Exception
                'Log the Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.FlushPendingContext(), ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Stores the current entry in _activeRuns under its RequestId and returns that ID. If
        ''' either field is Nothing, it returns the default Guid without storing anything.
        ''' Registering an ID twice returns the same ID and keeps the first stored entry.
        ''' </summary>
        Friend Function RegisterActiveEntry() As Guid
            Dim entryId As Guid = Nothing
            Try
                If Not _activeEntry Is Nothing AndAlso Not _activeRuns Is Nothing Then
                    entryId = _activeEntry.RequestId
                    If Not _activeRuns.ContainsKey(_activeEntry.RequestId) Then
                        _activeRuns.Add(_activeEntry.RequestId, _activeEntry)
                    End If
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.RegisterEntryContext(), ex.Message)
            End Try
            Return entryId
        End Function

        ''' <summary>
        ''' Makes a stored entry current and starts it with ExecuteAsync; the entry stays in
        ''' _activeRuns. For an unknown ID the result is only logged, and _activeEntry keeps its
        ''' previous value. If _activeRuns is Nothing, the resulting exception is logged.
        ''' </summary>
        Friend Sub ActivateEntry(ByVal entryId As Guid)
            Try
                If _activeRuns.ContainsKey(entryId) Then
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.ActivateEntryContext(), entryId, StringTable.EntryFoundText())
                    _activeEntry = _activeRuns.Item(entryId)
                    _activeEntry.ExecuteAsync()
                Else
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.ActivateEntryContext(), entryId, StringTable.EntryNotFoundText())
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.ActivateEntryContext(), entryId, ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Removes the entry from _activeRuns before disposing it, so a failing Dispose still
        ''' leaves it removed. _activeEntry is not changed even when it refers to the released
        ''' entry.
        ''' </summary>
        Public Sub ReleaseEntry(ByVal entryId As Guid)
            Dim entry As CacheEntry
            Try
                If _activeRuns.ContainsKey(entryId) Then
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.DisposeEntryContext(), StringTable.DisposingEntryText(), entryId.ToString())
                    entry = _activeRuns.Item(entryId)
                    _activeRuns.Remove(entryId)
                    entry.Dispose()
                Else
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.ReleaseEntryContext(), entryId, StringTable.EntryNotFoundText())
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.ReleaseEntryContext(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Disposes every stored entry, each in its own Try so that one failure does not stop the
        ''' rest. The collection is cleared only after the loop, because removing items during For
        ''' Each over Values would throw.
        ''' </summary>
        Public Sub DisposeAllEntries()
            Dim entry As CacheEntry
            Try
                If Not _activeRuns Is Nothing Then
                    For Each entry In _activeRuns.Values
                        Try
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.DisposeEntryContext(), StringTable.DisposingEntryText(), entry.RequestId.ToString())
                            entry.Dispose()
                        Catch ex As Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.DisposeEntryContext(), StringTable.DisposeEntryFailedText(), ex.Message)
                        End Try
                    Next
                    _activeRuns.Clear()
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSource(), StringTable.DisposeEntryContext(), ex.Message)
            End Try
        End Sub

    End Class
End Namespace
