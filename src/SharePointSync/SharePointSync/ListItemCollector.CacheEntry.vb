' Adds two synchronous Lists web service calls and a credentials property to ListItemCollector,
' and defines the CacheEntry class that runs one collection of list items through the sink it is
' given. CollectItems takes the sink's view query, the view's fields and the list's metadata and
' turns them into query, view-fields and query-options XML. It also builds a schema table and a
' records table inside a DataSet, then registers HandleListItemsCompleted on the Lists proxy and
' starts the first GetListItemsAsync request. RequestItemsAsync starts each request and reports a
' cancel or a start failure to the sink. Callers block on an AutoResetEvent until the collection
' is signalled as ended. ExecuteAsync and Cancel use the proxy and elements that CollectItems
' created, so CollectItems must run first on the same entry.
Imports System.Net
Imports System.Threading
Imports System.Web.Services.Protocols
Imports System.Xml
Imports App.Embedded
Imports App.SharePointFiles
Imports LogHost
Imports SerializationHelpers
Imports Pelvera.Office.SharePoint.Remoting.ListManagement
Imports Pelvera.Office.SharePoint.Remoting.Schema
Imports Pelvera.Office.SharePoint.Remoting.SiteDataManagement
Imports Pelvera.Office.SharePoint.Remoting.ViewManagement

Namespace SharePointSync

    Partial Public Class ListItemCollector

        ''' <summary>
        ''' Turns the descriptor into an XmlElement named from the string table, sends it through
        ''' Lists.UpdateList and turns the reply back into a ListResultSchema. webServiceUrl and
        ''' relativeUrl are the first and last arguments, with three Nothing arguments between them.
        ''' A SoapException is logged with all three URLs and rethrown as AreaException carrying the
        ''' fault detail text. Other exceptions pass out unchanged. The proxy is disposed in Finally
        ''' on every path.
        ''' </summary>
        Public Function UpdateList(ByVal listUrl As String, ByVal webServiceUrl As String, ByVal relativeUrl As String, _
                                   ByVal listDescriptor As ListUpdateDescriptor) As ListResultSchema

            Dim listsWebService As Lists = Nothing
            Dim update As XmlElement = Nothing
            Dim objrow As ListResultSchema = Nothing
            Dim ret As XmlElement = Nothing

            Try
                listsWebService = New Lists()
                ' The proxy address comes from listUrl through BuildManagementUrl with the List
                ' type, not from webServiceUrl.
                listsWebService.Url = SharePointRequestClient.BuildManagementUrl(listUrl, SharePointRequestClient.ManagementType.List)
                listsWebService.Credentials = Credentials
                ' Credentials and ApplyFormsCookie are both applied to the proxy before any call
                ' is made.
                Me._context.ApplyFormsCookie(listsWebService)

                update = XmlConverter(Of ListUpdateDescriptor).ToXmlElement(listDescriptor, StringTable.UpdateListElementName())
                ret = listsWebService.UpdateList(webServiceUrl, update, Nothing, Nothing, Nothing, relativeUrl)
                ' If the conversion throws, the exception leaves the method and the proxy is still
                ' disposed by Finally.
                objrow = XmlConverter(Of ListResultSchema).ToObject(ret)

            Catch soapEx As SoapException
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryError(), StringTable.DecodedText014(), soapEx.Message, soapEx.Detail.InnerText, listUrl, webServiceUrl, relativeUrl)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally

                If Not listsWebService Is Nothing Then
                    listsWebService.Dispose()
                    listsWebService = Nothing
                End If
            End Try

            Return objrow
        End Function

        ''' <summary>
        ''' Deletes one attachment by passing the list GUID, item ID and file URL as strings to
        ''' Lists.DeleteAttachment. Nothing from the reply is read. Faults are logged and rethrown
        ''' in the same shape as UpdateList, and the proxy is disposed in Finally.
        ''' </summary>
        Public Function DeleteAttachment(ByVal strListUrl As String, ByVal listGuid As String, ByVal itemID As String, ByVal fileUrl As String) As String

            Dim returnString As String = String.Empty
            Dim listsWebService As Lists = Nothing

            Try
                listsWebService = New Lists()
                listsWebService.Url = SharePointRequestClient.BuildManagementUrl(strListUrl, SharePointRequestClient.ManagementType.List)
                listsWebService.Credentials = Credentials
                Me._context.ApplyFormsCookie(listsWebService)

                listsWebService.DeleteAttachment(listGuid, itemID, fileUrl)

            Catch soapEx As SoapException
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryError(), StringTable.DeleteAttachmentErrorMessage(), soapEx.Message, soapEx.Detail.InnerText, strListUrl, listGuid, itemID, fileUrl)
                Throw New AreaException(soapEx.Detail.InnerText, soapEx)
            Finally


                If Not listsWebService Is Nothing Then
                    listsWebService.Dispose()
                    listsWebService = Nothing
                End If
            End Try

            ' returnString is never reassigned after it is declared, so a successful call returns
            ' String.Empty.
            Return returnString
        End Function

        ''' <summary>
        ''' Read by UpdateList and DeleteAttachment for their proxies. CacheEntry takes its
        ''' credentials from its own client instead.
        ''' </summary>
        Public ReadOnly Property Credentials() As ICredentials
            Get
                Return Me._credentials
            End Get
        End Property

        Partial Private Class CacheEntry
            Implements IDisposable

            ''' <summary>
            ''' The sink supplies the URL, list and view GUIDs, relative URL and view query. It
            ''' receives the OnPrepareCollect and OnEndCollect notifications.
            ''' </summary>
            Private _collectSink As ICollectionLifecycle
            Private _includeHidden As Boolean
            Private _client As SharePointRequestClient
            ''' <summary>
            ''' The initializer yields Guid.Empty, but the constructor replaces it with
            ''' Guid.NewGuid, so every constructed entry has its own RequestId.
            ''' </summary>
            Private _requestId As Guid = New Guid
            ''' <summary>
            ''' Created in CollectItems and kept for the request and Cancel, unlike the Views proxy,
            ''' which is disposed as soon as GetView returns.
            ''' </summary>
            Private _listsService As Lists = Nothing
            Private _viewsService As Views = Nothing
            Private _siteDataService As SiteData = Nothing
            ''' <summary>
            ''' Owner document of the options and query elements, and of the view-fields element
            ''' when that element is built locally. A view-fields element that comes from GetView
            ''' belongs to the response instead.
            ''' </summary>
            Private _document As XmlDocument
            Private _responseXml As XmlDocument
            Private _commandXml As XmlDocument
            Private _optionsElement As XmlElement
            Private _extraElement As XmlElement
            Private _queryOptionsElement As XmlElement
            Private _queryElement As XmlElement
            Private _fieldsElement As XmlElement = Nothing
            Private _countsElement As XmlElement = Nothing
            Private _metaElement As XmlElement = Nothing
            ''' <summary>
            ''' Both counts are parsed from the list metadata's counts element with Convert.ToInt32.
            ''' </summary>
            Private _localeId As Integer
            Private _lastRow As Integer
            Private _dataSet As DataSet
            ''' <summary>
            ''' Holds one row per matched field, with its name, ID and ordinal. The hashtable maps
            ''' the same names to ordinals, and _columnTable gets one column per row.
            ''' </summary>
            Private metadataSchemaTable As DataTable
            Private _columnTable As DataTable
            Private metadataSchemaRow As DataRow
            Private _resultRow As DataRow
            Private metadataSchemaHashTable As Hashtable
            Private _listTitle As String
            Private _listRootUrl As String
            Private _listUrlSuffix As String
            Private _cachedValue As String
            ''' <summary>
            ''' Both counters are reset to zero in CollectItems before the first request is sent.
            ''' </summary>
            Private _batchRowCount As Integer
            Private _rowsRead As Integer
            Private _baseTemplate As Integer
            Private _baseType As Integer
            Private _listUrl As String
            Private _isRetrying As Boolean = False
            Private _queryFilter As String = String.Empty
            Private _hasPaging As Boolean
            Private _startTime As DateTime
            Private _isCollecting As Boolean = True
            ''' <summary>
            ''' Created unsignalled. Because it is an AutoResetEvent, each Set releases one WaitOne
            ''' and then resets.
            ''' </summary>
            Private _completionEvent As AutoResetEvent
            Private _disposed As Boolean = False

            ''' <summary>
            ''' Only stores its arguments and creates the event. No service is contacted until
            ''' ExecuteAndWait runs.
            ''' </summary>
            Public Sub New(ByVal client As SharePointRequestClient, ByVal collectSink As ICollectionLifecycle, Optional ByVal includeHidden As Boolean = True)
                Me._requestId = Guid.NewGuid()
                Me._client = client
                Me._collectSink = collectSink
                Me._includeHidden = includeHidden
                Me._completionEvent = New AutoResetEvent(False)
            End Sub

            Public ReadOnly Property RequestId() As Guid
                Get
                    Return Me._requestId
                End Get
            End Property

            ''' <summary>
            ''' CollectItems builds the state and starts the first request, then the thread blocks
            ''' with no timeout until the event is set. If CollectItems throws, WaitOne is never
            ''' reached and the AreaException reaches the caller.
            ''' </summary>
            Public Sub ExecuteAndWait()
                CollectItems(Me._collectSink, Me._includeHidden)
                Me._completionEvent.WaitOne()
            End Sub

            ''' <summary>
            ''' CancelAsync(Nothing) uses the same Nothing user state that GetListItemsAsync passes,
            ''' so it targets that pending call on this proxy.
            ''' </summary>
            Public Sub Cancel()
                Me._listsService.CancelAsync(Nothing)
            End Sub

            ''' <summary>
            ''' Sends a new request with the elements and proxy built earlier by CollectItems, after
            ''' setting _isCollecting.
            ''' </summary>
            Public Sub ExecuteAsync()
                Me._isCollecting = True
                RequestItemsAsync()
                Me._completionEvent.WaitOne()
            End Sub

            ''' <summary>
            ''' Builds every request input in a fixed order: default query, view-query overrides,
            ''' view fields from the view or a default set, list metadata, then matching of fields
            ''' to view fields. It then rewrites the view fields, reads the counts, trims the title,
            ''' builds the options, derives _listUrl, assembles the DataSet and starts the first
            ''' request. Any exception not handled by an inner block is logged with the URL,
            ''' relative URL, title and query, followed by a ten-second pause and an AreaException.
            ''' </summary>
            Private Sub CollectItems(ByVal sink As ICollectionLifecycle, Optional ByVal includeHidden As Boolean = True)

                Me._document = New XmlDocument
                ' Created empty here and filled only once the list title has been trimmed.
                Me._optionsElement = Me._document.CreateElement(StringTable.DecodeText682x24())
                Me._responseXml = New XmlDocument
                Me._commandXml = New XmlDocument
                ' The query-options element is created in the command document rather than in
                ' _document.
                Me._commandXml.LoadXml(StringTable.CommandDocumentXml())

                Me._queryOptionsElement = Me._commandXml.CreateElement(StringTable.QueryOptionsElementName())
                Me._startTime = DateTime.Now
                ' The title starts as the sink's relative URL. It is replaced by the list's URL
                ' suffix when that is empty, and later loses its root-URL prefix.
                Me._listTitle = sink.RelativeUrl
                ' RequestItemsAsync calls OnPrepareCollect again, so one CollectItems run notifies
                ' the sink twice before the first request goes out.
                sink.OnPrepareCollect()

                Try
                    Me._queryElement = Me._document.CreateElement(StringTable.QueryElementName())
                    ' This default means a query element exists even when there is no view query
                    ' or building the view query fails partway.
                    Me._queryElement.InnerXml = StringTable.EmptyTagXml()

                    ' Both values are reset so that a second CollectItems run does not carry over
                    ' the previous filter or fields.
                    Me._queryFilter = String.Empty
                    Me._fieldsElement = Nothing

                    If Not sink.ViewQuery Is Nothing Then
                        'there is a viewQuery
                        Try

                            ' Errors in the view query only log a warning. The filter keeps the
                            ' fragments appended before the failure, and the query keeps its
                            ' empty default.
                            If sink.ViewQuery.Query Is Nothing OrElse sink.ViewQuery.Query.Trim() = String.Empty Then
                                Me._queryElement.InnerXml = StringTable.EmptyTagXml()
                            Else
                                Me._queryElement.InnerXml = sink.ViewQuery.Query
                            End If

                            ' View fields from the view query are used only when they are not
                            ' blank, and a non-empty ViewGuid later replaces them.
                            If Not sink.ViewQuery.ViewFields Is Nothing AndAlso Not sink.ViewQuery.ViewFields.Trim() = String.Empty Then
                                Me._fieldsElement = Me._document.CreateElement(StringTable.ViewFieldsElementName())
                                Me._fieldsElement.InnerXml = sink.ViewQuery.ViewFields
                            End If

                            ' Fragments are appended in a fixed order: the optional USO text, one
                            ' of two folder texts, then one of two content-type texts. For
                            ' example, USO true, ReturnOnlyChildItemsWithinFolder false and
                            ' IncludeContentTypeID true give the where-start, recursive-all and
                            ' content-type-ID texts.
                            If sink.ViewQuery.USO Then
                                Me._queryFilter = Me._queryFilter + StringTable.QueryWhereStartText()
                            End If

                            If sink.ViewQuery.ReturnOnlyChildItemsWithinFolder Then
                                Me._queryFilter = Me._queryFilter + StringTable.DecodeText30796x72()
                            Else
                                Me._queryFilter = Me._queryFilter + StringTable.RecursiveAllAttributeText()
                            End If

                            If sink.ViewQuery.IncludeContentTypeID Then
                                Me._queryFilter = Me._queryFilter + StringTable.IncludeContentTypeIdText()
                            Else
                                Me._queryFilter = Me._queryFilter + StringTable.DecodeText16934x112()
                            End If

                        Catch ex As Exception
                            LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryWarning(), StringTable.OtherInformationMessage(), StringTable.QueryConstructionIssueText(), ex.Message)
                        End Try
                    End If

                    ' Fields from the named view take priority. A SOAP fault resets them to
                    ' Nothing, logs a warning and pauses ten seconds, after which the default
                    ' fields apply. Any other exception goes to the outer handler.
                    If Not sink.ViewGuid.Equals(Guid.Empty) Then
                        Try
                            Me._viewsService = New Views
                            Me._viewsService.Url = SharePointRequestClient.BuildManagementUrl(sink.Url, SharePointRequestClient.ManagementType.View)
                            Me._viewsService.Credentials = Me._client.Credentials
                            Me._client.ApplyFormsCookie(Me._viewsService)
                            ' Item returns the first child element with that name, or Nothing when
                            ' the view has none, which also leads to the default fields.
                            Me._fieldsElement = Me._viewsService.GetView(sink.ListGuid.ToString(), sink.ViewGuid.ToString()).Item(StringTable.ViewFieldsElementName())
                        Catch ex As SoapException
                            Me._fieldsElement = Nothing
                            LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryWarning(), StringTable.OtherInformationMessage(), StringTable.ViewFieldsIssueText(), ex.Detail.InnerText)
                            System.Threading.Thread.Sleep(10000)
                        Finally
                            If Not Me._viewsService Is Nothing Then
                                Me._viewsService.Dispose()
                                Me._viewsService = Nothing
                            End If
                        End Try
                    End If


                    ' Reached when neither the view query nor the view supplied fields.
                    If Me._fieldsElement Is Nothing Then
                        Me._fieldsElement = Me._document.CreateElement(StringTable.ViewFieldsElementName())
                        Me._fieldsElement.InnerXml = StringTable.DefaultViewFieldsXml()
                    End If
                    'construct ViewFields

                    Try
                        ' Kept in a field and not disposed here, because the request and Cancel
                        ' use this proxy later.
                        Me._listsService = New Lists
                        Me._listsService.Url = SharePointRequestClient.BuildManagementUrl(sink.Url, SharePointRequestClient.ManagementType.List)
                        Me._listsService.Credentials = Me._client.Credentials
                        Me._client.ApplyFormsCookie(Me._listsService)

                        ' The list element supplies the URL suffix, base template and base type.
                        ' The two numeric attributes are assigned to Integer fields by implicit
                        ' conversion, so a non-numeric value throws into the outer handler.
                        Dim listElement As XmlElement = Me._client.RequestCollector.GetListElement(sink.Url, sink.ListGuid)
                        Me._listUrlSuffix = listElement.Attributes(StringTable.DecodeText7966x20()).Value

                        Me._baseTemplate = listElement.Attributes(StringTable.DecodeText35400x28()).Value
                        Me._baseType = listElement.Attributes(StringTable.DecodeText29572x16()).Value

                        If sink.RelativeUrl = String.Empty Then
                            Me._listTitle = Me._listUrlSuffix
                        End If


                        'Construct Metadata SChema and List Items schema from XML which is got using GetList WebService Method
                        Me.metadataSchemaHashTable = New Hashtable()
                        Me.metadataSchemaTable = New DataTable(StringTable.SchemaTableName())
                        Me.metadataSchemaTable.Columns.Add(StringTable.SchemaNameColumn())
                        Me.metadataSchemaTable.Columns.Add(StringTable.IdAttributeName())
                        Me.metadataSchemaTable.Columns.Add(StringTable.OrdinalAttributeName())
                        Me._columnTable = New DataTable(StringTable.RecordsTableName())

                        Dim fields As XmlElement = listElement.Item(StringTable.DecodeText4136x12())

                        ' Each list field is compared with every view field by trimmed Name,
                        ' ignoring case. Each match adds a schema row, a hashtable entry and a
                        ' records column, in list-field order. For example, list fields Title, ID,
                        ' Modified and view fields ID, Title produce Title then ID. A duplicate
                        ' name makes Hashtable.Add throw, and the outer handler catches it.
                        For Each field As XmlElement In fields.ChildNodes

                            For Each viewfield As XmlElement In Me._fieldsElement

                                If String.Equals(viewfield.Attributes(StringTable.NameAttributeName()).Value.Trim(), field.Attributes(StringTable.NameAttributeName()).Value.Trim(), StringComparison.InvariantCultureIgnoreCase) Then

                                    Me.metadataSchemaRow = Me.metadataSchemaTable.NewRow

                                    Me.metadataSchemaRow(StringTable.SchemaNameColumn()) = field.Attributes(StringTable.NameAttributeName()).Value
                                    Me.metadataSchemaRow(StringTable.IdAttributeName()) = field.Attributes(StringTable.IdAttributeName()).Value
                                    Me.metadataSchemaRow(StringTable.OrdinalAttributeName()) = field.Attributes(StringTable.OrdinalAttributeName()).Value

                                    Me.metadataSchemaTable.Rows.Add(Me.metadataSchemaRow)
                                    Me.metadataSchemaHashTable.Add(Me.metadataSchemaRow(StringTable.SchemaNameColumn()), Me.metadataSchemaRow(StringTable.OrdinalAttributeName()))
                                    Me._columnTable.Columns.Add(field.Attributes(StringTable.NameAttributeName()).Value)

                                End If
                            Next

                        Next

                        ' On equal counts, the view fields are rebuilt as FieldRef tags from the
                        ' schema rows. Names not found on the list drop out and the list's order
                        ' is kept: view fields ID, Other, Title become Title, ID.
                        If Me._columnTable.Columns.Count <> Me.metadataSchemaTable.Rows.Count Then
                            LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryWarning(), StringTable.OtherInformationMessage(), StringTable.ViewFieldsMismatchText())
                        Else
                            Dim contructtagbuilder As New System.Text.StringBuilder
                            Dim row As DataRow

                            For Each row In Me.metadataSchemaTable.Rows
                                contructtagbuilder.Append(StringTable.FieldRefStartTag() & row(StringTable.SchemaNameColumn()).ToString() & StringTable.TagCloseText())
                            Next

                            Me._fieldsElement.InnerXml = contructtagbuilder.ToString()
                        End If

                        ' Each count is taken from the first matching descendant tag. A missing
                        ' tag leaves the indexer with Nothing, and the resulting exception reaches
                        ' the outer handler.
                        Me._countsElement = listElement.Item(StringTable.DecodeText35232x32())

                        Me._localeId = Convert.ToInt32(Me._countsElement.GetElementsByTagName(StringTable.DecodeText7064x12())(0).InnerXml)
                        Me._lastRow = Convert.ToInt32(Me._countsElement.GetElementsByTagName(StringTable.DecodeText6940x16())(0).InnerXml)

                        ' With a meta element, the root URL is that element's child text. Without
                        ' one, it is the parent of the list's URL suffix as computed by
                        ' GetParentUrl.
                        Me._metaElement = listElement(StringTable.DecodeText14520x28())

                        If Not Me._metaElement Is Nothing Then
                            Dim urlElement As XmlElement = Me._metaElement.Item(StringTable.DecodeText14082x34())
                            If Not urlElement Is Nothing Then
                                Me._listRootUrl = urlElement.InnerText
                            End If
                        Else
                            Me._listRootUrl = SharePointRequestClient.GetParentUrl(listElement.Attributes(StringTable.DecodeText7966x20()).Value)
                        End If

                        ' Ignoring case, title s/a/Docs with root s/a becomes /Docs and then Docs
                        ' once the leading slash is removed.
                        If Me._listTitle.StartsWith(Me._listRootUrl, StringComparison.InvariantCultureIgnoreCase) Then
                            Me._listTitle = Me._listTitle.Substring(Me._listRootUrl.Length)
                            If (Me._listTitle.StartsWith(StringTable.ForwardSlashText())) Then
                                Me._listTitle = Me._listTitle.Substring(1)
                            End If
                        End If

                        ' The options element is created empty at the start of CollectItems, so this
                        ' builds it from the prefix, the trimmed title (escaped for the markup), a
                        ' second table string and the filter, in that order.
                        Me._optionsElement.InnerXml = Me._optionsElement.InnerXml & StringTable.QueryPrefixText() & System.Web.HttpUtility.HtmlEncode(Me._listTitle) & StringTable.DecodeText6686x18() & Me._queryFilter

                        Try

                            ' EndsWith here compares case-sensitively, but LastIndexOf matches the
                            ' root ignoring case. Sink URL host/s/a with root /s/a and suffix
                            ' /s/a/L gives host/s/a/L. Without that ending, the suffix is simply
                            ' appended to the sink URL.
                            If sink.Url.EndsWith(Me._listRootUrl, StringComparison.InvariantCulture) Then
                                Me._listUrl = String.Concat(sink.Url.Remove(sink.Url.LastIndexOf(Me._listRootUrl, StringComparison.InvariantCultureIgnoreCase)), Me._listUrlSuffix)
                            Else
                                Me._listUrl = String.Concat(sink.Url, Me._listUrlSuffix)
                            End If

                        Catch ex As Exception
                            ' A failure here is only logged, and _listUrl keeps whatever value
                            ' it had before.
                            LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryFailure(), StringTable.OtherInformationMessage(), StringTable.UrlConstructionIssueText(), ex.Message)
                        End Try

                    Catch ex As SoapException
                        ' The AreaException thrown here is still inside the outer Try. It is
                        ' caught there again, logged, followed by a second ten-second pause and
                        ' wrapped in another AreaException with the invalid-URL prefix.
                        LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryFailure(), StringTable.OtherInformationMessage(), StringTable.ListMetadataIssueText(), ex.Detail.InnerText)
                        System.Threading.Thread.Sleep(10000)
                        Throw New AreaException(ex.Detail.InnerText, ex)
                    End Try

                    ' Both tables join the DataSet only after the metadata steps succeed, and each
                    ' run creates fresh tables for it.
                    Me._dataSet = New DataSet(StringTable.DataSetName())
                    Me._dataSet.Tables.Add(Me.metadataSchemaTable)
                    Me._dataSet.Tables.Add(Me._columnTable)

                    Me._batchRowCount = 0
                    Me._rowsRead = 0

                    'COMMENT:Asynchronous call begins here
                    AddHandler Me._listsService.GetListItemsCompleted, AddressOf HandleListItemsCompleted

                    ' The completion handler is attached before the first request so that its
                    ' completion event is not missed. Failures while starting the request are
                    ' handled inside RequestItemsAsync and do not reach the handler below.
                    RequestItemsAsync()
                Catch ex As Exception
                    ' The query markup is included because _queryElement is assigned before any
                    ' step that can fail here.
                    Dim msg As String = sink.Url & StringTable.MessageSeparator() & sink.RelativeUrl & StringTable.MessageSeparator() & Me._listTitle & StringTable.MessageSeparator() & Me._queryElement.OuterXml
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryFailure(), StringTable.OtherInformationMessage(), msg)
                    System.Threading.Thread.Sleep(10000)
                    Throw New AreaException(StringTable.InvalidInputUrlText() & msg, ex)
                End Try

            End Sub


            ' Asynchronous Retrieval of Sharepoint list data
            Private Sub RequestItemsAsync()

                ' Runs before every attempt to start a request, including one that then ends as
                ' cancelled.
                Me._collectSink.OnPrepareCollect()
                ' Only failures raised while starting the request reach these Catch blocks. No
                ' completion event follows them, so they end the collection in error and set the
                ' completion event before they are logged.
                Try

                    ' While the client reports IsCancelled, the pending call on this proxy is
                    ' cancelled and no new request is sent. No page follows, so the collection
                    ' ends here as cancelled.
                    If Me._client.IsCancelled Then
                        Cancel()
                        Me._collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByCancel)
                        Me._completionEvent.Set()
                        Return
                    End If

                    ' The view GUID is passed only when one is set. Each request asks for a row
                    ' limit of 50 and passes Nothing as the user state, which Cancel relies on.
                    If Me._collectSink.ViewGuid.Equals(Guid.Empty) Then
                        Me._listsService.GetListItemsAsync(Me._collectSink.ListGuid.ToString(), Nothing, Me._queryElement, Me._fieldsElement, 50, Me._optionsElement, Nothing)
                    Else
                        Me._listsService.GetListItemsAsync(Me._collectSink.ListGuid.ToString(), Me._collectSink.ViewGuid.ToString(), Me._queryElement, Me._fieldsElement, 50, Me._optionsElement, Nothing)
                    End If

                Catch webex As System.Net.WebException
                    Me._hasPaging = False
                    Me._collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                    Me._completionEvent.Set()
                    ' Besides the message and the WebException status, the rows read so far and
                    ' the options markup are logged to place the failure.
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.GetListItemsErrorMessage(), webex.Message)
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.GetListItemsErrorMessage(), webex.Status.ToString())
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.GetListItemsErrorMessage(), StringTable.GetListItemsPrefix() & Me._rowsRead & StringTable.ItemCountSuffix())
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.GetListItemsErrorMessage(), StringTable.GetListItemsPrefix() & Me._optionsElement.InnerXml & StringTable.InputSuffix())
                Catch ex As Exception
                    Me._hasPaging = False
                    Me._collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                    Me._completionEvent.Set()
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.OtherInformationMessage(), ex.Message)
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.OtherInformationMessage(), StringTable.GetListItemsPrefix() & Me._rowsRead & StringTable.ItemCountSuffix())
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategoryRequest(), StringTable.OtherInformationMessage(), StringTable.GetListItemsPrefix() & Me._optionsElement.InnerXml & StringTable.InputSuffix())
                End Try

            End Sub

        End Class

    End Class

End Namespace
