' Sends write operations to SharePoint's list, web and view services: it checks in files, reads
' and updates site columns, changes list schema and fields, runs list-item batches, creates
' content types, adds or updates views, and creates lists. Every method follows one pattern. It
' builds a new proxy for the single call and points it at the endpoint from BuildManagementUrl. It
' copies this instance's Credentials and the forms cookie held by _context, serializes any schema
' descriptor to an XmlElement through XmlConverter, makes one remote call, and disposes the proxy
' in Finally. SOAP faults are logged with the call's arguments and rethrown as AreaException built
' from the fault detail text.
Imports System.Xml
Imports App.Embedded
Imports App.SharePointFiles
Imports SerializationHelpers
Imports Pelvera.Office.SharePoint.Remoting.ListManagement
Imports Pelvera.Office.SharePoint.Remoting.WebManagement
Imports Pelvera.Office.SharePoint.Remoting.ViewManagement
Imports Schema = Pelvera.Office.SharePoint.Remoting.Schema
Imports RequestManagement = Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace SharePointSync

    Partial Public Class ListItemCollector

        ''' <summary>
        ''' Checks in a file and returns the service's Boolean result. A SOAP fault is rethrown as
        ''' AreaException. Any other exception is only logged, so the caller then gets False instead
        ''' of an exception.
        ''' </summary>
        Friend Function CheckInFile(ByVal SiteUrl As String, ByVal folderUrl As String, ByVal comment As String, ByVal enumCheckInType As RequestManagement.CheckInType) As Boolean

            Dim listService As Lists = Nothing

            ' Stays False unless the remote call returns, so every swallowed failure reports
            ' False.
            Dim isCheckIned As Boolean = False
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(SiteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                ' The full file path is SiteUrl, the separator from StringTable, then folderUrl;
                ' for example "sites/team" and "Docs/a.docx" are joined around that separator. The
                ' check-in type is passed as its numeric enum value through CheckInCommentFormat,
                ' so an enum value of 1 is formatted from the integer 1, not from the member name.
                isCheckIned = listService.CheckInFile(SiteUrl & StringTable.PathSeparator() & folderUrl, comment, String.Format(StringTable.CheckInCommentFormat(), CInt(enumCheckInType)))

            Catch soapEx As System.Web.Services.Protocols.SoapException

                ' The log entry holds the fault message, the fault detail text and all four
                ' inputs, so a failed check-in can be matched to its file and comment.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage1(), soapEx.Message, soapEx.Detail.InnerText, SiteUrl, folderUrl, comment, enumCheckInType)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Catch ex As Exception

                ' Non-SOAP errors such as network or URL failures end here and are not rethrown,
                ' so execution reaches the Return below with isCheckIned still False.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage1(), ex.Message, SiteUrl, folderUrl, comment, enumCheckInType)
            Finally

                ' Runs on success and on failure alike, so each call releases its own proxy; no
                ' proxy is shared between calls or methods.
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try

            Return isCheckIned
        End Function

        ''' <summary>
        ''' Fetches the site's column definitions from the web service as raw XML. Like CheckInFile,
        ''' it rethrows only SOAP faults; any other exception is logged and Nothing is returned.
        ''' </summary>
        Public Function GetColumns(ByVal siteUrl As String) As Xml.XmlElement

            Dim webService As Webs = Nothing

            Dim columnsElement As XmlElement = Nothing
            Try
                webService = New Webs()
                webService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.Web)
                webService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(webService)
                ' The call takes no arguments, so the site is chosen only by the proxy Url built
                ' from siteUrl.
                columnsElement = webService.GetColumns()

            Catch soapEx As System.Web.Services.Protocols.SoapException

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage1(), soapEx.Message, soapEx.Detail.InnerText, siteUrl)

                ' This AreaException carries only the detail text and does not wrap soapEx, so the
                ' original fault stack is available only through the log entry written just above.
                Throw New AreaException(soapEx.Detail.InnerText)
            Catch ex As Exception

                ' Swallowing the exception here means callers must treat a Nothing result as a
                ' possible failure, not as an empty column set.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage1(), ex.Message, siteUrl)

            Finally

                If Not webService Is Nothing Then
                    webService.Dispose()
                    webService = Nothing
                End If
            End Try

            Return columnsElement
        End Function

        ''' <summary>
        ''' Applies a column update described by a MethodDescriptor and returns the service's
        ''' response XML. Only SoapException is caught here; any other exception, including a
        ''' serialization error, propagates to the caller after the proxy is disposed.
        ''' </summary>
        Public Function UpdateColumns(ByVal siteUrl As String, ByVal element As Schema.MethodDescriptor) As Xml.XmlElement

            Dim webService As Webs = Nothing
            Dim xElement As XmlElement = Nothing
            Dim updatedColumnsElement As XmlElement = Nothing
            Try
                webService = New Webs()
                webService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.Web)
                webService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(webService)
                ' The descriptor is serialized under the root name from MethodElementName, which
                ' gives the update element the service receives.
                xElement = XmlConverter(Of Schema.MethodDescriptor).ToXmlElement(element, StringTable.MethodElementName())
                ' The descriptor goes in the first slot of the web service's UpdateColumns; the
                ' other two slots are passed as Nothing.
                updatedColumnsElement = webService.UpdateColumns(xElement, Nothing, Nothing)
                ' On success the whole response is logged, giving a record of which columns the
                ' server changed.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage2(), updatedColumnsElement.OuterXml)
            Catch soapEx As System.Web.Services.Protocols.SoapException

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage2(), soapEx.Message, soapEx.Detail.InnerText, siteUrl)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)

            Finally
                If Not webService Is Nothing Then
                    webService.Dispose()
                    webService = Nothing
                End If
            End Try

            Return updatedColumnsElement
        End Function

        ''' <summary>
        ''' Changes list schema through the Lists service's UpdateList and converts the response
        ''' into a ListResultSchema for the caller. listId names the target list and rootFolder is
        ''' passed through unchanged.
        ''' </summary>
        Public Function UpdateListFromMethod(ByVal siteUrl As String, ByVal listId As String, ByVal rootFolder As String, ByVal element As Schema.MethodDescriptor) As Schema.ListResultSchema

            Dim listService As Lists = Nothing
            Dim rowElement As XmlElement = Nothing
            Dim updateListsElement As XmlElement = Nothing
            Dim updateListSchema As Schema.ListResultSchema = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                rowElement = XmlConverter(Of Schema.MethodDescriptor).ToXmlElement(element, StringTable.MethodElementName())
                ' The serialized descriptor goes in UpdateList's third argument; UpdateListFields
                ' below places its element in the fourth instead. The rest stay Nothing, so only
                ' one kind of change is sent per call.
                updateListsElement = listService.UpdateList(listId, Nothing, rowElement, Nothing, Nothing, rootFolder)
                ' Turns the raw response back into the typed result. A response that does not fit
                ' ListResultSchema fails here, outside the SOAP catch.
                updateListSchema = XmlConverter(Of Schema.ListResultSchema).ToObject(updateListsElement)
            Catch soapEx As System.Web.Services.Protocols.SoapException

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage3(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listId, rootFolder)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally

                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try

            Return updateListSchema
        End Function

        ''' <summary>
        ''' Works like UpdateListFromMethod but sends a FieldUpdateMethodDescriptor. It is
        ''' serialized under FieldMethodElementName and placed in a different UpdateList slot, so
        ''' field changes and method-based changes reach the service through separate parameters.
        ''' </summary>
        Public Function UpdateListFields(ByVal siteUrl As String, ByVal listId As String, ByVal rootFolder As String, ByVal element As Schema.FieldUpdateMethodDescriptor) As Schema.ListResultSchema
            Dim listService As Lists = Nothing
            Dim rowElement As XmlElement = Nothing
            Dim updateListsElement As XmlElement = Nothing
            Dim updateListSchema As Schema.ListResultSchema = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                rowElement = XmlConverter(Of Schema.FieldUpdateMethodDescriptor).ToXmlElement(element, StringTable.FieldMethodElementName())
                ' The element sits in the fourth position, one slot later than in
                ' UpdateListFromMethod. Swapping the two methods' slots would send the XML to the
                ' wrong UpdateList parameter.
                updateListsElement = listService.UpdateList(listId, Nothing, Nothing, rowElement, Nothing, rootFolder)
                updateListSchema = XmlConverter(Of Schema.ListResultSchema).ToObject(updateListsElement)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage4(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listId, rootFolder)
                Throw New AreaException(soapEx.Detail.InnerText)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return updateListSchema
        End Function

        ''' <summary>
        ''' Sends one list-item method as a batch to UpdateListItems and returns the service's raw
        ''' result XML. The overload below takes a list of methods for multi-item batches.
        ''' </summary>
        Friend Function ExecuteListBatch(ByVal siteUrl As String, ByVal webUrl As String, ByVal listId As String, ByVal version As String, ByVal element As Schema.XMethodListItem) As Xml.XmlElement
            Dim listService As Lists = Nothing
            Dim batchSchema As Schema.XBatchListItem = Nothing
            Dim updateListElement As XmlElement = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                batchSchema = New Schema.XBatchListItem()
                ' The list version goes into the batch, so the request carries the version the
                ' caller last read.
                batchSchema.ListVersion = version
                batchSchema.Method = element
                ' RootFolder is set only for a non-empty webUrl. Nothing and "" leave it at its
                ' default, so a batch without a folder stays at the list's top level.
                If (Not String.IsNullOrEmpty(webUrl)) Then
                    batchSchema.RootFolder = webUrl
                End If
                ' The whole batch is serialized with an empty root name and sent as one element to
                ' UpdateListItems.
                Dim batchElement As XmlElement = XmlConverter(Of Schema.XBatchListItem).ToXmlElement(batchSchema, "")
                updateListElement = listService.UpdateListItems(listId, batchElement)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage5(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, webUrl, listId, version)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return updateListElement
        End Function

        ''' <summary>
        ''' Does the same as the single-item overload, but wraps a List of methods in
        ''' XBatchListItemEx, so many item commands go to the server in one UpdateListItems request.
        ''' </summary>
        Friend Function ExecuteListBatch(ByVal siteUrl As String, ByVal webUrl As String, ByVal listId As String, ByVal version As String, ByVal element As List(Of Schema.XMethodListItem)) As Xml.XmlElement
            Dim listService As Lists = Nothing
            Dim batchSchema As Schema.XBatchListItemEx = Nothing
            Dim updateListElement As XmlElement = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                batchSchema = New Schema.XBatchListItemEx
                batchSchema.ListVersion = version
                ' The whole list is assigned as the batch's methods. What the service does with an
                ' empty list is not checked here.
                batchSchema.Method = element
                If (Not String.IsNullOrEmpty(webUrl)) Then
                    batchSchema.RootFolder = webUrl
                End If
                Dim batchElement As XmlElement = XmlConverter(Of Schema.XBatchListItemEx).ToXmlElement(batchSchema, "")
                updateListElement = listService.UpdateListItems(listId, batchElement)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage6(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, webUrl, listId, version)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return updateListElement
        End Function

        ''' <summary>
        ''' Sends one list-item method with its Cmd replaced by a fixed command from StringTable,
        ''' then returns the UpdateListItems result. The return type is Object, although the value
        ''' is always the XmlElement from the service or Nothing.
        ''' </summary>
        Public Function ExecuteListItemCommand(ByVal siteUrl As String, ByVal listId As String, ByVal version As String, ByVal element As Schema.XMethodListItem) As Object
            Dim listService As Lists = Nothing
            Dim deletedRowElement As XmlElement = Nothing
            Dim batchElement As Schema.XBatchListItem = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                batchElement = New Schema.XBatchListItem()
                batchElement.ListVersion = version
                batchElement.Method = element
                ' Cmd is overwritten after element is attached, so any command the caller set on
                ' element is ignored. Because this goes through batchElement.Method, it changes
                ' the object the caller passed in if that type is a reference type.
                batchElement.Method.Cmd = StringTable.DecodedText422()
                Dim XbatchElement As XmlElement = XmlConverter(Of Schema.XBatchListItem).ToXmlElement(batchElement, "")
                deletedRowElement = listService.UpdateListItems(listId, XbatchElement)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                ' Unlike the other methods, this log entry omits soapEx.Message and records only
                ' the fault detail and the inputs.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage7(), soapEx.Detail.InnerText, siteUrl, listId, version)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return deletedRowElement
        End Function

        ''' <summary>
        ''' Creates a content type on a list and returns the new content type ID that the service
        ''' reports. typeId is passed as the display name argument, and the parent type always comes
        ''' from StringTable.ParentTypeName.
        ''' </summary>
        Friend Function CreateListContentType(ByVal siteUrl As String, ByVal listId As String, ByVal typeId As String, ByVal isDefault As Boolean, ByVal element As Schema.ContentTypeMethodDescriptor) As String
            Dim listService As Lists = Nothing
            Dim xfields As Xml.XmlElement = Nothing
            Dim xdefaults As Xml.XmlElement = Nothing
            Dim contentTypeId As String = String.Empty
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                ' The same descriptor is serialized twice, once under FieldsElementName and once
                ' under DefaultsElementName, so the fields and the default values come from one
                ' object under two root names.
                xfields = XmlConverter(Of Schema.ContentTypeMethodDescriptor).ToXmlElement(element, StringTable.FieldsElementName())
                xdefaults = XmlConverter(Of Schema.ContentTypeMethodDescriptor).ToXmlElement(element, StringTable.DefaultsElementName())
                ' isDefault is sent as text through Boolean.ToString, giving "True" or "False";
                ' the service receives a string, not a Boolean.
                contentTypeId = listService.CreateContentType(listId, typeId, StringTable.ParentTypeName(), xfields, xdefaults, isDefault.ToString)
                ' Logs the returned ID so that later work on this content type can be traced.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage8(), contentTypeId)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage7(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listId, typeId, isDefault)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return contentTypeId
        End Function

        ''' <summary>
        ''' Creates a site-level content type through the Webs service, using typeName and the same
        ''' fixed parent as the list version. Unlike CreateListContentType, it has no list ID and no
        ''' is-default flag.
        ''' </summary>
        Friend Function CreateWebContentType(ByVal siteUrl As String, ByVal typeName As String, ByVal element As Schema.ContentTypeMethodDescriptor) As String
            Dim webService As Webs = Nothing
            Dim xfields As Xml.XmlElement = Nothing
            Dim xdefaults As Xml.XmlElement = Nothing
            Dim contentTypeId As String = String.Empty
            Try
                webService = New Webs()
                webService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.Web)
                webService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(webService)
                xfields = XmlConverter(Of Schema.ContentTypeMethodDescriptor).ToXmlElement(element, StringTable.FieldsElementName())
                xdefaults = XmlConverter(Of Schema.ContentTypeMethodDescriptor).ToXmlElement(element, StringTable.DefaultsElementName())
                ' The fields and defaults elements are built the same way as for the list content
                ' type; the returned ID is passed back to the caller unchanged.
                contentTypeId = webService.CreateContentType(typeName, StringTable.ParentTypeName(), xfields, xdefaults)
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage9(), contentTypeId)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage9(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, typeName)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not webService Is Nothing Then
                    webService.Dispose()
                    webService = Nothing
                End If
            End Try
            Return contentTypeId
        End Function

        ''' <summary>
        ''' Adds a named view to a list, identified by ID or title, and returns the new view's XML.
        ''' The view fields and row limit come from serializing the ViewDescriptor, and the query
        ''' comes from the descriptor's Query string.
        ''' </summary>
        Friend Function AddView(ByVal siteUrl As String, ByVal listIdOrTitle As String, ByVal viewName As String, ByVal element As Schema.ViewDescriptor) As Xml.XmlElement
            Dim viewService As Views = Nothing
            Dim xviewFields As Xml.XmlElement = Nothing
            Dim xrowLimit As Xml.XmlElement = Nothing
            Dim xrowElement As XmlElement = Nothing
            Dim newView As XmlElement = Nothing
            Dim node As XmlNode = Nothing
            Dim xdoc As XmlDocument = Nothing
            Try
                viewService = New Views()
                viewService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.View)
                viewService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(viewService)
                xdoc = New XmlDocument()
                ' A standalone element is created here because the query is supplied as raw markup
                ' and not through XmlConverter.
                node = xdoc.CreateNode(XmlNodeType.Element, StringTable.QueryNodeName(), "")
                xrowElement = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, "")
                xviewFields = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, StringTable.ViewFieldsElementName())
                xrowLimit = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, StringTable.RowLimitElementName())
                ' element.Query must be a well-formed XML fragment. Otherwise setting InnerXml
                ' throws an XmlException, which is not the SOAP fault caught below and so
                ' propagates to the caller.
                node.InnerXml = element.Query
                ' The view type and the make-default flag are read directly from the descriptor
                ' and passed through unchanged.
                newView = viewService.AddView(listIdOrTitle, viewName, xviewFields, node, xrowLimit, element.Type, element.MakeViewDefault)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage10(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listIdOrTitle, viewName)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not viewService Is Nothing Then
                    viewService.Dispose()
                    viewService = Nothing
                End If
            End Try
            Return newView
        End Function

        ''' <summary>
        ''' Updates an existing view's query, view fields and row limit by list and view name, and
        ''' returns the updated view XML. Unlike AddView, it builds the query from the descriptor
        ''' through XmlConverter instead of from a raw string.
        ''' </summary>
        Friend Function UpdateView(ByVal siteUrl As String, ByVal listIdOrTitle As String, ByVal viewName As String, ByVal element As Schema.ViewDescriptor) As Xml.XmlElement
            Dim viewService As Views = Nothing
            Dim xviewFields As Xml.XmlElement = Nothing
            Dim xquery As Xml.XmlElement = Nothing
            Dim xrowLimit As Xml.XmlElement = Nothing
            Dim xrowElement As XmlElement = Nothing
            Dim updatedView As XmlElement = Nothing
            Try
                viewService = New Views()
                viewService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.View)
                viewService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(viewService)
                xrowElement = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, "")
                xviewFields = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, StringTable.ViewFieldsElementName())
                ' The query is serialized under QueryElementName, so this method and AddView can
                ' produce different query XML from the same descriptor.
                xquery = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, StringTable.QueryElementName())
                xrowLimit = XmlConverter(Of Schema.ViewDescriptor).ToXmlElement(element, StringTable.RowLimitElementName())
                ' The slots passed as Nothing leave those view settings unsent; only the query,
                ' view fields and row limit are supplied.
                updatedView = viewService.UpdateView(listIdOrTitle, viewName, Nothing, xquery, xviewFields, Nothing, Nothing, xrowLimit)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage11(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listIdOrTitle, viewName)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not viewService Is Nothing Then
                    viewService.Dispose()
                    viewService = Nothing
                End If
            End Try
            Return updatedView
        End Function

        ''' <summary>
        ''' Creates a list with the given name, description and template ID and returns the
        ''' service's XML for the new list. Only SOAP faults are converted to AreaException; any
        ''' other exception propagates after the proxy is disposed.
        ''' </summary>
        Public Function AddList(ByVal siteUrl As String, ByVal listName As String, ByVal description As String, ByVal templateId As Integer) As XmlElement
            Dim listService As Lists = Nothing
            Dim newList As XmlElement = Nothing
            Try
                listService = New Lists()
                listService.Url = SharePointRequestClient.BuildManagementUrl(siteUrl, SharePointRequestClient.ManagementType.List)
                listService.Credentials = Me.Credentials
                _context.ApplyFormsCookie(listService)
                ' templateId is passed straight through without validation, so an unknown template
                ' is reported by the server as a SOAP fault, which is then logged and rethrown.
                newList = listService.AddList(listName, description, templateId)
            Catch soapEx As System.Web.Services.Protocols.SoapException
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LogMessage12(), soapEx.Message, soapEx.Detail.InnerText, siteUrl, listName, description)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally
                If Not listService Is Nothing Then
                    listService.Dispose()
                    listService = Nothing
                End If
            End Try
            Return newList
        End Function

    End Class

End Namespace
