' Processes each page returned by the asynchronous list-items call and turns it into collected
' items. On cancellation or error, HandleListItemsCompleted clears _isCollecting, reports an end
' state to _collectSink and sets _completionEvent; a network failure may instead be retried once.
' On success it loads the page XML, builds the next page's query options from the paging
' attribute, and maps each row element to a SchemaInfo passed to _collectSink.OnCollect. It then
' requests another page, suspends, or releases its services and XML before reporting the final
' state. Dispose releases the cache entry's services and data. FlushQueue holds search query
' state; Run starts a query and blocks until it finishes, and Cancel stops whichever search
' service is in use.
Imports System.Xml
Imports System.Web
Imports System.Net
Imports System.Web.Services.Protocols
Imports System.Globalization
Imports System.Threading
Imports Search
Imports LogHost
Imports App.Embedded

Namespace SharePointSync

    Partial Public Class ListItemCollector

        Partial Private Class CacheEntry
            Implements IDisposable

            ''' <summary>
            ''' Handles the GetListItemsCompleted event of the _listsService control.
            ''' </summary>
            ''' <param name="sender">The source of the event.</param>
            ''' <param name="e">The <see cref="Pelvera.Office.SharePoint.Remoting.ListManagement.GetListItemsCompletedEventArgs"/> instance containing the event data.</param>
            Private Sub HandleListItemsCompleted(ByVal sender As Object, ByVal e As Pelvera.Office.SharePoint.Remoting.ListManagement.GetListItemsCompletedEventArgs)
                ' A cancelled call is not retried. Both flags are cleared so that a later
                ' collection does not start out looking like a retry or a run already in progress.
                If e.Cancelled = True Then
                    _isRetrying = False
                    _isCollecting = False
                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.CollectCancelledText())
                    _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByCancel)
                    ' The sink is told the end state before the event is set, so a thread waiting
                    ' on _completionEvent wakes only after OnEndCollect has returned. Each end
                    ' path below keeps this order.
                    _completionEvent.Set()
                Else
                    ' Errors are sorted by type. Every WebException and SoapException branch
                    ' returns early, so the inner-exception logging after the type checks runs
                    ' only for other error types.
                    If e.Error IsNot Nothing Then
                        Try
                            If TypeOf (e.Error) Is WebException Then
                                Dim webEx As WebException = CType(e.Error, WebException)
                                ' A request cancelled at the web level ends the collection with
                                ' EndByError rather than EndByCancel, and it is not retried.
                                If webEx.Status = WebExceptionStatus.RequestCanceled Then
                                    _isRetrying = False
                                    _isCollecting = False
                                    _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                                    _completionEvent.Set()
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.RequestCancelledText())
                                    Return
                                Else
                                    ' _isRetrying is the retry marker. False means
                                    ' this is the first network failure since the last good page,
                                    ' so the request is sent once more. A second failure in a row
                                    ' ends the collection with EndByError. A good page resets the
                                    ' marker, so every page gets one retry.
                                    If Not _isRetrying Then
                                        ' The retry waits 10000 ms, ten seconds, on the thread
                                        ' running this handler before the request is sent again.
                                        System.Threading.Thread.Sleep(10000)
                                        _isRetrying = True
                                        LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.RetryRequestText(), webEx.Message, _collectSink.Url, _collectSink.RelativeUrl)
                                        ' The resent request is built from the current query
                                        ' options. These still hold the paging values from the
                                        ' last good page, so the same page is asked for again.
                                        RequestItemsAsync()
                                    Else
                                        ' This is the second network failure in a row. Only
                                        ' _isCollecting is cleared here, so _isRetrying stays True
                                        ' until a later successful page or a cancellation resets
                                        ' it.
                                        _isCollecting = False
                                        _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                                        _completionEvent.Set()
                                        LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.RetryFailedText(), webEx.Message, _collectSink.Url, _collectSink.RelativeUrl)
                                    End If

                                    Return
                                End If
                            ElseIf TypeOf (e.Error) Is SoapException Then
                                ' SOAP faults are never retried. The collection ends at once and
                                ' the marker is reset.
                                _isRetrying = False
                                Dim soapEx As SoapException = CType(e.Error, SoapException)
                                _isCollecting = False
                                _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                                _completionEvent.Set()
                                ' If the fault has no Detail element, reading InnerText throws
                                ' here, after the end state has already been reported. The outer
                                ' catch then logs that message and the inner exception instead.
                                LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.SoapFaultText(), soapEx.Detail.InnerText, _collectSink.Url, _collectSink.RelativeUrl)
                                LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.SoapStackTraceText(), soapEx.StackTrace)
                                Return
                            Else
                                ' Any other error type also ends the collection without a retry.
                                ' The inner-exception logging that follows is reached only from
                                ' this branch.
                                _isRetrying = False
                                _isCollecting = False
                                _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                                _completionEvent.Set()
                                LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.CollectErrorText(), e.Error.Message, _collectSink.Url, _collectSink.RelativeUrl)
                            End If
                            ' Logs the inner exception's SOAP detail when the inner exception is a
                            ' fault, its message when it is any other type, or a no-inner-error
                            ' line when there is none.
                            If e.Error.InnerException IsNot Nothing Then
                                If TypeOf (e.Error.InnerException) Is SoapException Then
                                    Dim soapEx As SoapException = CType(e.Error.InnerException, SoapException)
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.InnerSoapFaultText(), soapEx.Detail.InnerText)
                                Else
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.InnerErrorText(), e.Error.InnerException.Message)
                                End If
                            Else
                                LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.NoInnerErrorText())
                            End If
                        Catch ex As Exception
                            LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), ex.Message)
                            Try
                                If e.Error.InnerException IsNot Nothing Then
                                    If TypeOf (e.Error.InnerException) Is SoapException Then
                                        Dim soapEx As SoapException = CType(e.Error.InnerException, SoapException)
                                        LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.LoggedInnerSoapFaultText(), soapEx.Detail.InnerText)
                                    Else
                                        LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.LoggedInnerErrorText(), e.Error.InnerException.Message)
                                    End If
                                Else
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.LoggedNoInnerErrorText())
                                End If
                            Catch exp1 As Exception
                                ' If logging the inner exception fails as well, only that
                                ' failure's message is written, and the handler returns without
                                ' throwing.
                                LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.LogFailureText(), exp1.Message)
                            End Try
                        End Try
                    Else
                        Try
                            If e.Result IsNot Nothing Then
                                ' A good page clears the retry marker, so the next page gets its
                                ' own single retry.
                                _isRetrying = False
                                Dim rootNode As XmlElement = Nothing
                                Try
                                    ' A fixed prefix from StringTable is put in front of the
                                    ' returned XML before loading. _responseXml is reused across
                                    ' pages, and LoadXml replaces its previous content.
                                    _responseXml.LoadXml(StringTable.DecodeText9760x78() & e.Result.OuterXml)
                                    _extraElement = Nothing
                                    rootNode = _responseXml.DocumentElement(StringTable.DecodeText35630x14())
                                    ' The page's row count comes from a root attribute. If that
                                    ' attribute is missing or not an integer, CInt or the lookup
                                    ' throws, the general catch below turns paging off, and the
                                    ' page's rows are still read.
                                    _batchRowCount = CInt(rootNode.Attributes(StringTable.DecodeText7158x18()).Value)
                                    ' _rowsRead is a running total over all pages of this
                                    ' collection. It appears only in the paging error logs below.
                                    _rowsRead += _batchRowCount

                                    LoggerProvider.GetLogger().WriteToLog(StringTable.CollectorCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.BatchCountText(), _batchRowCount)

                                    'Check More Result Data exists ot not
                                    If rootNode.HasAttribute(StringTable.PagingAttributeText()) Then
                                        ' The paging value is HTML-encoded and then passed through
                                        ' Hashing.Encode before it is wrapped in the paging prefix
                                        ' and suffix. The result becomes the options XML for the
                                        ' next request.
                                        Dim [next] As String = rootNode.Attributes(StringTable.PagingAttributeText()).Value
                                        [next] = System.Web.HttpUtility.HtmlEncode([next])
                                        [next] = Hashing.Encode("" & [next] & "")

                                        [next] = StringTable.PagingPrefixText() & [next] & StringTable.PagingSuffixText()
                                        ' Assigning InnerXml parses the text. If the wrapped value
                                        ' is not well-formed XML, it throws, and the catch below
                                        ' disables paging so that no half-built request is sent.
                                        _optionsElement.InnerXml = [next]
                                        ' The list title is HTML-encoded before it is inserted,
                                        ' and _queryFilter is appended as it stands. Because the
                                        ' whole fragment is parsed again, the filter must already
                                        ' be valid XML.
                                        _optionsElement.InnerXml &= StringTable.QueryJoinText() & System.Web.HttpUtility.HtmlEncode(_listTitle) & StringTable.DecodeText6686x18() & _queryFilter

                                        ' _hasPaging decides in the Finally block whether another
                                        ' page is requested. It is also copied onto each item
                                        ' collected from this page.
                                        _hasPaging = True

                                    Else
                                        ' Without a paging attribute this page is the last one, so
                                        ' the Finally block ends the collection after the rows are
                                        ' read.
                                        _hasPaging = False
                                    End If
                                Catch ex As WebException
                                    ' A failure while reading the page header or building options
                                    ' turns paging off. The rows are still read, and the
                                    ' collection then ends instead of requesting another page.
                                    _hasPaging = False
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingWebErrorMethodText(), ex.Message)
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingWebErrorMethodText(), ex.Status.ToString)
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingWebErrorMethodText(), StringTable.MessagePrefixText() & _rowsRead & StringTable.CountSuffixText())
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingWebErrorMethodText(), StringTable.MessagePrefixText() & _optionsElement.InnerXml & StringTable.QuerySuffixText())
                                Catch exp As Exception
                                    _hasPaging = False
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingErrorMethodText(), exp.Message)
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingErrorMethodText(), StringTable.MessagePrefixText() & _rowsRead & StringTable.CountSuffixText())
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.PagingErrorMethodText(), StringTable.MessagePrefixText() & _optionsElement.InnerXml & StringTable.QuerySuffixText())
                                End Try

                                ' These values are rebuilt for every row element. i counts the
                                ' rows skipped on this page and starts again at zero on each call.
                                Dim nodeLinkValue As String = String.Empty
                                Dim sourceUrlValue As String = String.Empty
                                Dim linkUrl As String
                                Dim i As Integer = 0
                                Dim indexStr As String = 0
                                Try
                                    ' Each child of the root is cast to XmlElement. A child node
                                    ' of any other kind throws the cast error, which the catch
                                    ' below logs, and the Finally block still runs.
                                    For Each childElement As XmlElement In rootNode.ChildNodes
                                        ' The per-row values are reset at the top of each pass so
                                        ' that a row without link attributes does not inherit the
                                        ' previous row's values.
                                        sourceUrlValue = String.Empty
                                        nodeLinkValue = String.Empty
                                        linkUrl = String.Empty
                                        indexStr = 0
                                        Dim isFile As Boolean
                                        ' A row counts as a file only when its object-type
                                        ' attribute ends with the file suffix. In every other case
                                        ' it is treated as not a file.
                                        If childElement.HasAttribute(StringTable.ObjectTypeAttributeText()) Then
                                            Dim objectType As String = childElement.Attributes(StringTable.ObjectTypeAttributeText()).Value
                                            isFile = objectType.EndsWith(StringTable.FileTypeSuffixText())
                                        ElseIf childElement.HasAttribute(StringTable.FolderAttributeText()) Then
                                            isFile = Not childElement.HasAttribute(StringTable.FolderAttributeText())
                                        Else
                                            isFile = False
                                        End If

                                        ' When the row has no index attribute, indexStr keeps its
                                        ' reset value of 0.
                                        If childElement.HasAttribute(StringTable.DecodedText402()) Then
                                            indexStr = childElement.Attributes(StringTable.DecodedText402()).Value
                                        End If

                                        ' Rows that are not files are always processed. Files are
                                        ' processed only when _includeHidden is True, and every
                                        ' other row is counted in i and skipped.
                                        If _includeHidden OrElse Not isFile Then
                                            If childElement.HasAttribute(StringTable.DecodedText393()) Then
                                                linkUrl = childElement.Attributes(StringTable.DecodedText393()).Value
                                                ' Everything up to and including the first '#' is
                                                ' dropped before the link prefix is added. With no
                                                ' '#', IndexOf gives -1 and the whole value is kept;
                                                ' for example, "abc#def" yields the prefix followed
                                                ' by "def". The node name is then the text after the
                                                ' last '/'.
                                                linkUrl = StringTable.LinkPrefixText() & linkUrl.Substring(linkUrl.IndexOf("#"c) + 1)
                                                nodeLinkValue = linkUrl.Substring(linkUrl.LastIndexOf("/"c) + 1)
                                            End If
                                            If childElement.HasAttribute(StringTable.DecodedText395()) Then
                                                nodeLinkValue = childElement.Attributes(StringTable.DecodedText395()).Value
                                                ' The same '#' stripping applies here. For "abc#def"
                                                ' the node value becomes "def", and this replaces
                                                ' any name taken from the link above.
                                                nodeLinkValue = nodeLinkValue.Substring(nodeLinkValue.IndexOf("#"c) + 1)
                                                ' For names with the link extension, the source URL
                                                ' is taken from the first of four attributes
                                                ' present, checked in a fixed order. Only if none
                                                ' exists does the fallback attribute replace the
                                                ' node name with its text after the first comma.
                                                If nodeLinkValue.EndsWith(StringTable.LinkExtensionText(), StringComparison.InvariantCultureIgnoreCase) Then
                                                    If childElement.HasAttribute(StringTable.DecodedText398()) Then
                                                        sourceUrlValue = childElement.Attributes(StringTable.DecodedText398()).Value
                                                    Else
                                                        If childElement.HasAttribute(StringTable.DecodedText394()) Then
                                                            sourceUrlValue = childElement.Attributes(StringTable.DecodedText394()).Value
                                                        Else
                                                            If childElement.HasAttribute(StringTable.DecodeText29812x32()) Then
                                                                sourceUrlValue = childElement.Attributes(StringTable.DecodeText29812x32()).Value
                                                            Else
                                                                If childElement.HasAttribute(StringTable.DecodedText397()) Then
                                                                    sourceUrlValue = childElement.Attributes(StringTable.DecodedText397()).Value
                                                                Else
                                                                    If childElement.HasAttribute(StringTable.LinkFallbackAttributeText()) Then
                                                                        nodeLinkValue = childElement.Attributes(StringTable.LinkFallbackAttributeText()).Value
                                                                        nodeLinkValue = nodeLinkValue.Substring(nodeLinkValue.IndexOf(","c) + 1)
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Without the name attribute, the first present
                                                ' attribute in this chain supplies the node name.
                                                ' Some steps also set the source URL, and the ref
                                                ' and url steps keep only the text after the first
                                                ' '#' or ',' respectively.
                                                If childElement.HasAttribute(StringTable.DecodedText394()) Then
                                                    sourceUrlValue = childElement.Attributes(StringTable.DecodedText394()).Value
                                                    nodeLinkValue = sourceUrlValue
                                                Else
                                                    If childElement.HasAttribute(StringTable.DecodeText29812x32()) Then
                                                        nodeLinkValue = childElement.Attributes(StringTable.DecodeText29812x32()).Value
                                                    Else
                                                        If childElement.HasAttribute(StringTable.DecodedText397()) Then
                                                            nodeLinkValue = childElement.Attributes(StringTable.DecodedText397()).Value
                                                            sourceUrlValue = nodeLinkValue
                                                        Else
                                                            If childElement.HasAttribute(StringTable.DecodedText398()) Then
                                                                nodeLinkValue = childElement.Attributes(StringTable.DecodedText398()).Value
                                                                sourceUrlValue = nodeLinkValue
                                                            Else
                                                                If childElement.HasAttribute(StringTable.DisplayAttributeText()) Then
                                                                    nodeLinkValue = childElement.Attributes(StringTable.DisplayAttributeText()).Value
                                                                Else
                                                                    If childElement.HasAttribute(StringTable.LeafAttributeText()) Then
                                                                        nodeLinkValue = childElement.Attributes(StringTable.LeafAttributeText()).Value
                                                                    Else
                                                                        If childElement.HasAttribute(StringTable.RefAttributeText()) Then
                                                                            nodeLinkValue = childElement.Attributes(StringTable.RefAttributeText()).Value
                                                                            nodeLinkValue = nodeLinkValue.Substring(nodeLinkValue.IndexOf("#"c) + 1)
                                                                        Else
                                                                            If childElement.HasAttribute(StringTable.UrlAttributeText()) Then
                                                                                nodeLinkValue = childElement.Attributes(StringTable.UrlAttributeText()).Value
                                                                                nodeLinkValue = nodeLinkValue.Substring(nodeLinkValue.IndexOf(","c) + 1)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' When no step supplied a source URL, the node name is
                                            ' used for it, so the two are empty only when both
                                            ' are.
                                            If String.IsNullOrEmpty(sourceUrlValue) Then
                                                sourceUrlValue = nodeLinkValue
                                            End If
                                            ' The column table holds only the current row.
                                            ' Clearing it before NewRow means every collected item
                                            ' sees a single row.
                                            If _columnTable.Rows.Count = 1 Then
                                                _columnTable.Rows.RemoveAt(0)
                                            Else
                                                _columnTable.Rows.Clear()
                                            End If

                                            _resultRow = _columnTable.NewRow()
                                            Try
                                                For Each child As XmlElement In _fieldsElement
                                                    ' The attribute name looked up on the row is a fixed
                                                    ' prefix plus the field's trimmed name,
                                                    ' HTML-decoded. Field names with encoded characters
                                                    ' therefore match the decoded attribute names the
                                                    ' row element carries.
                                                    Dim tempValue As String = System.Web.HttpUtility.HtmlDecode(StringTable.DecodedText403() & child.Attributes(StringTable.FieldNameAttributeText()).Value.Trim)
                                                    Try
                                                        If childElement.HasAttribute(tempValue) Then
                                                            Dim attributeValue As String = child.Attributes(StringTable.FieldNameAttributeText()).Value
                                                            ' The field type is looked up by the raw field name.
                                                            ' A name missing from metadataSchemaHashTable gives
                                                            ' Nothing, which matches none of the listed types,
                                                            ' so the value is copied as it stands.
                                                            Dim attributeType As String = CType(metadataSchemaHashTable.Item(attributeValue), String)

                                                            ' For the listed types, the text from the
                                                            ' separator's position plus two characters is kept.
                                                            ' For example, with the separator found at index 4,
                                                            ' the text from index 6 onward is stored, and a
                                                            ' value without the separator is stored whole.
                                                            If attributeType = StringTable.DecodedText344() OrElse attributeType = StringTable.DecodedText409() OrElse attributeType = StringTable.DecodedText343() OrElse attributeType = StringTable.DecodedText345() OrElse attributeType = StringTable.LookupTypeText() Then
                                                                Dim parsingValue As String = childElement.Attributes(tempValue).Value
                                                                If parsingValue.IndexOf(StringTable.ValueSeparatorText()) >= 0 Then
                                                                    parsingValue = parsingValue.Substring(parsingValue.IndexOf(StringTable.ValueSeparatorText()) + 2)
                                                                    _resultRow(attributeValue) = parsingValue
                                                                Else
                                                                    _resultRow(attributeValue) = parsingValue
                                                                End If

                                                                ' Date fields are reformatted from the
                                                                ' already-stripped value. If ParseTimestamp throws,
                                                                ' the field catch logs it and the stripped text
                                                                ' stays in the row.
                                                                If attributeType = StringTable.DecodedText344() Then
                                                                    ' _localeId is the culture identifier for the
                                                                    ' output. useUserOverride False keeps the culture's
                                                                    ' default patterns whatever the machine user's
                                                                    ' settings, and ToString with a DateTimeFormat gives
                                                                    ' the general short date and long time pattern. An
                                                                    ' unknown identifier makes the constructor throw;
                                                                    ' the field catch logs it, and the field keeps the
                                                                    ' raw value stored above.
                                                                    Dim targetDate As DateTime = RemoteApiClient.ParseTimestamp(parsingValue)
                                                                    Dim currentCulture As CultureInfo = New CultureInfo(_localeId, False)
                                                                    _resultRow(attributeValue) = targetDate.ToString(currentCulture.DateTimeFormat)
                                                                End If
                                                            Else
                                                                ' Other field types are stored exactly as they
                                                                ' appear on the row element.
                                                                _resultRow(attributeValue) = childElement.Attributes(tempValue).Value

                                                            End If

                                                        Else
                                                            ' A field the row lacks is stored as an empty
                                                            ' string, so every listed column gets a value unless
                                                            ' reading that field throws.
                                                            _resultRow(child.Attributes(StringTable.FieldNameAttributeText()).Value) = ""

                                                        End If
                                                    Catch eChild As Exception
                                                        ' A failing field is logged and the loop goes on.
                                                        ' That column keeps whatever NewRow gave it.
                                                        LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.ReadFieldMethodText(), eChild.Message)
                                                    End Try
                                                Next
                                            Catch exFields As Exception
                                                ' This catch covers failures in walking the field
                                                ' list itself. The row is still added with whatever
                                                ' fields were set before the failure.
                                                LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.ReadFieldsMethodText(), exFields.Message)
                                            End Try

                                            ' The row is added before the item is built, so the
                                            ' SchemaInfo below is created while the table holds
                                            ' exactly this row.
                                            _columnTable.Rows.Add(_resultRow)

                                            If String.IsNullOrEmpty(linkUrl) Then
                                                ' Rows without a link attribute get a link made from
                                                ' the list URL suffix, the link prefix, the row
                                                ' index and the link suffix.
                                                linkUrl = _listUrlSuffix & StringTable.LinkPrefixText() & indexStr & StringTable.LinkSuffixText()
                                            End If

                                            ' A file with neither a name nor a source URL is
                                            ' logged with its link and the list title, and is not
                                            ' passed to the sink. Folders are always passed on.
                                            If isFile AndAlso String.IsNullOrEmpty(nodeLinkValue) AndAlso String.IsNullOrEmpty(sourceUrlValue) Then
                                                LoggerProvider.GetLogger().WriteToLog(StringTable.TrackerCategoryText(), StringTable.ItemsCompletedMethodText(), StringTable.EmptyItemText(), linkUrl, _listTitle)
                                            Else
                                                Dim collectedItem As SchemaInfo = New SchemaInfo(nodeLinkValue, sourceUrlValue, linkUrl, indexStr, isFile, _dataSet)
                                                collectedItem.MajorVersion = _baseTemplate
                                                collectedItem.Order = _baseType
                                                collectedItem.Category = _listUrl
                                                ' _kind is this page's row count minus the rows
                                                ' skipped so far on this page. For a page of 10 rows
                                                ' with 2 files skipped before this one, it is 8.
                                                collectedItem._kind = _batchRowCount - i
                                                ' _isFlagged tells the sink whether more pages
                                                ' follow the page this item came from.
                                                collectedItem._isFlagged = _hasPaging
                                                _collectSink.OnCollect(collectedItem)
                                            End If
                                        Else
                                            ' Only skipped rows increase i, which shifts the _kind
                                            ' value of every later item on the page.
                                            i += 1
                                        End If

                                        ' The client's IsCancelled flag is checked after every
                                        ' item. When it is set, the loop stops and paging is
                                        ' switched off, so no further page is requested and the
                                        ' end state below becomes EndByCancel unless the client is
                                        ' tracking.
                                        If _client.IsCancelled Then
                                            _hasPaging = False
                                            Exit For
                                        End If
                                    Next

                                Catch exp As Exception
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.ReadItemsMethodText(), exp.Message)
                                Finally
                                    ' The Finally block runs even after a read error, so every
                                    ' successful page leads to exactly one of three outcomes.
                                    ' Tracking is checked first, so a suspend wins over both
                                    ' paging and cancellation.
                                    If _client.IsTracking Then
                                        _isCollecting = False
                                        _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndBySuspend)
                                        _completionEvent.Set()
                                    ElseIf _hasPaging Then
                                        ' The next page is requested with the options built above.
                                        ' Its completion is handled by this same handler, and
                                        ' _completionEvent stays unset until a later call ends the
                                        ' collection.
                                        RequestItemsAsync()
                                    Else
                                        ' After the last page, the list service and the XML
                                        ' objects are released. _fieldsElement, _columnTable and
                                        ' the data set stay until Dispose.
                                        If _listsService IsNot Nothing Then
                                            _listsService.Dispose()
                                            _listsService = Nothing
                                        End If

                                        _document = Nothing
                                        _responseXml = Nothing
                                        _commandXml = Nothing
                                        _optionsElement = Nothing
                                        _extraElement = Nothing
                                        _queryOptionsElement = Nothing

                                        _isCollecting = False
                                        ' A collection stopped by the client's IsCancelled flag
                                        ' ends as EndByCancel, and any other finish ends as
                                        ' EndByComplete.
                                        If _client.IsCancelled Then
                                            _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByCancel)
                                        Else
                                            _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByComplete)
                                        End If

                                        _completionEvent.Set()
                                    End If
                                End Try
                            End If
                        Catch excp As Exception
                            ' This catch covers failures outside the row loop, including those in
                            ' the Finally block or in requesting the next page. The collection is
                            ' ended with EndByError.
                            Try
                                _isCollecting = False
                                _collectSink.OnEndCollect(Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState.EndByError)
                                _completionEvent.Set()
                            Catch ex As Exception
                                ' If reporting the end state itself fails, that failure is logged,
                                ' followed by the original error below.
                                LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.ItemsCompletedMethodText(), StringTable.HandlerErrorText(), StringTable.EndCollectErrorText(), ex.Message)
                            End Try
                            LoggerProvider.GetLogger().WriteToLog(StringTable.ScopeText(), StringTable.ItemsCompletedMethodText(), StringTable.HandlerErrorText(), excp.Message)
                        End Try
                    End If

                End If
            End Sub

            ''' <summary>
            ''' Disposes the specified disposing.
            ''' </summary>
            ''' <param name="disposing">if set to <c>true</c> [disposing].</param>
            Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
                ' _disposed makes repeated calls do nothing. Managed objects are released only
                ' when disposing is True.
                If Not Me._disposed Then
                    If disposing Then
                        Try

                            ' Each service and data object is disposed when present and then set
                            ' to Nothing, so later code that checks for Nothing sees it as
                            ' released.
                            If _listsService IsNot Nothing Then
                                _listsService.Dispose()
                                _listsService = Nothing
                            End If
                            If _viewsService IsNot Nothing Then
                                _viewsService.Dispose()
                                _viewsService = Nothing
                            End If
                            If _siteDataService IsNot Nothing Then
                                _siteDataService.Dispose()
                                _siteDataService = Nothing
                            End If

                            _document = Nothing
                            _responseXml = Nothing
                            _commandXml = Nothing
                            _optionsElement = Nothing
                            _extraElement = Nothing
                            _queryOptionsElement = Nothing
                            _queryElement = Nothing
                            _fieldsElement = Nothing
                            _resultRow = Nothing
                            metadataSchemaRow = Nothing

                            If _columnTable IsNot Nothing Then
                                _columnTable.Dispose()
                                _columnTable = Nothing
                            End If


                            If metadataSchemaTable IsNot Nothing Then
                                metadataSchemaTable.Dispose()
                                metadataSchemaTable = Nothing
                            End If


                            If _dataSet IsNot Nothing Then
                                _dataSet.Dispose()
                                _dataSet = Nothing
                            End If
                        Catch ex As Exception
                            ' A failure part-way through is logged, and the rest of the release
                            ' steps in this block are skipped.
                            LoggerProvider.GetLogger().WriteToLog(StringTable.TrackerCategoryText(), StringTable.DisposeMethodText(), ex.Message)
                        End Try

                        ' Free other state (managed objects).
                    End If
                End If
                ' The flag is set on both paths, so even a call with disposing False blocks any
                ' later managed cleanup.
                Me._disposed = True
            End Sub


            ''' <summary>
            ''' Releases unmanaged and - optionally - managed resources.
            ''' </summary>
            Public Overloads Sub Dispose() Implements IDisposable.Dispose
                ' Managed cleanup runs first. SuppressFinalize then stops the runtime from calling
                ' a finalizer for this object.
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub

        End Class

        Partial Private Class FlushQueue

            Private _searchRequest As ISearchRequest
            Private _client As SharePointRequestClient
            Private _allowCache As Boolean
            Private _enterpriseQuery As Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService = Nothing
            Private _standardQuery As Pelvera.Office.SharePoint.Remoting.StandardSearchManagement.QueryService = Nothing
            Private _resultSet As DataSet = Nothing
            Private _dataTable As DataTable = Nothing
            Private _queryText As String
            Private _namespaceManager As XmlNamespaceManager = Nothing
            Private _resultNodes As XmlNodeList = Nothing
            Private _resultNode As XmlNode = Nothing
            Private _countNodes As XmlNodeList = Nothing
            Private _countNode As XmlNode = Nothing
            Private _responseDocument As XmlDocument = Nothing
            Private _nextPageToken As String = String.Empty
            Private _resultCount As Long = 1
            Private _countStart As Long = 100
            Private _endCount As Long = 1
            ''' <summary>
            ''' Created unsignalled in the constructor. Run blocks on it, and because it is an
            ''' AutoResetEvent, each Set releases one wait and then resets.
            ''' </summary>
            Private _doneEvent As AutoResetEvent
            Private _retryCount As Integer = 0
            Private _responseXml As XmlDocument
            Private _resultElements As XmlNodeList
            Private _fieldValues As Dictionary(Of String, String)
            Private _restartCount As Integer = 0

            ''' <summary>
            ''' allowCache defaults to False. The field dictionary and the done event are created
            ''' here, so they exist before Run is called.
            ''' </summary>
            Public Sub New(ByVal client As SharePointRequestClient, ByVal searchRequest As ISearchRequest, Optional ByVal allowCache As Boolean = False)
                _client = client
                _context = client
                _searchRequest = searchRequest
                _allowCache = allowCache
                _fieldValues = New Dictionary(Of String, String)
                _doneEvent = New AutoResetEvent(False)
            End Sub

            ''' <summary>
            ''' Starts the query and waits until it has completed.
            ''' </summary>
            Public Sub Run()
                ' StartQuery is given the request passed to the constructor. Run then blocks the
                ' calling thread until _doneEvent is set, so it must not be called from the thread
                ' that would set it.
                StartQuery(_searchRequest)
                _doneEvent.WaitOne()
            End Sub

            ''' <summary>
            ''' Cancels the running query.
            ''' </summary>
            Public Sub Cancel()
                Try
                    ' Only the query service matching the request's service type is cancelled, and
                    ' any other type does nothing. If that service is still Nothing, the resulting
                    ' exception is logged and not thrown.
                    If _searchRequest.SearchServiceType = Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.EnterpriseSearch Then
                        _enterpriseQuery.CancelAsync(Nothing)
                    ElseIf _searchRequest.SearchServiceType = Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.StandardSearch Then
                        _standardQuery.CancelAsync(Nothing)
                    End If
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.SearchCategoryText(), StringTable.CancelMethodText(), ex.Message)
                End Try
            End Sub

            Public Sub Close()
            End Sub

        End Class

    End Class
End Namespace
