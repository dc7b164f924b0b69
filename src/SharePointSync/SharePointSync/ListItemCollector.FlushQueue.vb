' Runs one search against a SharePoint search web service and turns the XML rows it returns into
' SearchResult objects, handing each one to the request's OnCollect. StartQuery saves the
' requested row window, picks the enterprise or standard query service, attaches its completion
' handler and sends the query without waiting. The handler then passes a result to
' ProcessResultXml or ProcessResponse, or logs the failure. ProcessResultXml reads marker text in
' the response to decide between a delayed resend, a change of content class, a stop, a restart
' with a window widened by 100 rows, or parsing the rows. _retryCount, _restartCount, _countStart
' and _endCount carry state from one call to the next. _doneEvent marks the end of a run: it is
' set on a finished parse, on a stop marker, on cancellation, on error, on an empty result and on
' the exceptions caught in StartQuery, the Run methods and the completion handlers.
#Region "Imports"

Imports System.Xml
Imports System.Threading
Imports App.Embedded
Imports LogHost
Imports Search

#End Region

Namespace SharePointSync

    Partial Public Class ListItemCollector


#Region "Private Class"

        Partial Private Class FlushQueue

#Region "Private properties"

            ''' <summary>
            ''' Every query this object sends uses this context: it supplies the credentials and
            ''' forms cookie for each web-service proxy, and its IsCancelled flag is checked before
            ''' a resend and after each parsed row.
            ''' </summary>
            Private _context As SharePointRequestClient


#End Region

#Region "SearchByQuery"

            ''' <summary>
            ''' Entry point for a query, and also the restart path taken from ProcessResultXml. Each
            ''' call creates a fresh proxy and only sends the request; the answer comes later
            ''' through OnEnterpriseQueryCompleted or OnStandardQueryCompleted.
            ''' </summary>
            Private Sub StartQuery(ByVal request As ISearchRequest)

                Try
                    ' The row window is saved here so that later resends can write it back into
                    ' the query before it is rebuilt. ProcessResultXml changes these saved copies
                    ' between attempts.
                    _countStart = request.SearchQuery.CountStart

                    _endCount = request.SearchQuery.EndCount

                    ' MainQuery is read right after this, so the query text must be built before
                    ' either service is called.
                    request.SearchQuery.BuildSearchQuery()

                    ' The enterprise service is reached at Search.asmx and the standard one at
                    ' spsearch.asmx under the request's URL. Each has its own proxy and
                    ' completion-event types, so the two branches repeat the same steps.
                    If request.SearchServiceType = Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.EnterpriseSearch Then
                        _enterpriseQuery = New Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryService()

                        _enterpriseQuery.Url = request.Url & "/_vti_bin/Search.asmx"
                        _enterpriseQuery.Credentials = _context.Credentials

                        _context.ApplyFormsCookie(_enterpriseQuery)

                        ' The handler is attached before the send so that the completion raised
                        ' for QueryAsync reaches this object.
                        AddHandler _enterpriseQuery.QueryCompleted, AddressOf Me.OnEnterpriseQueryCompleted

                        Call RunEnterpriseQuery(request.SearchQuery.MainQuery.ToString())
                    Else
                        _standardQuery = New Pelvera.Office.SharePoint.Remoting.StandardSearchManagement.QueryService()


                        _standardQuery.Url = request.Url & "/_vti_bin/spsearch.asmx"
                        _standardQuery.Credentials = _context.Credentials

                        _context.ApplyFormsCookie(_standardQuery)
                        AddHandler _standardQuery.QueryCompleted, AddressOf Me.OnStandardQueryCompleted

                        RunStandardQuery(request.SearchQuery.MainQuery.ToString())
                    End If
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StartQuerySource(), ex.Message)
                    ' No query was sent, so no completion event comes; the done event is set here.
                    _doneEvent.Set()

                End Try

            End Sub

#End Region

#Region "Start search query"

            ''' <summary>
            ''' Sends the query text without waiting for the answer. Only a failure raised while
            ''' starting the call is caught here; _doneEvent is then set because the send did not
            ''' start.
            ''' </summary>
            Private Sub RunEnterpriseQuery(ByVal str As String)

                Try


                    _enterpriseQuery.QueryAsync(str)
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseQuerySource(), Ex.Message)
                    _doneEvent.Set()
                End Try

            End Sub

            ''' <summary>
            ''' Standard-service counterpart of RunEnterpriseQuery, with the same failure handling.
            ''' </summary>
            Private Sub RunStandardQuery(ByVal str As String)

                Try


                    _standardQuery.QueryAsync(str)
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StandardQuerySource(), Ex.Message)
                    _doneEvent.Set()
                End Try
            End Sub

            ''' <summary>
            ''' Resend path used by ProcessResultXml. It writes the saved window back into the
            ''' query, so a _countStart change made between attempts takes effect here, then
            ''' rebuilds the text. Unlike StartQuery, it reuses the existing proxy and the handler
            ''' already attached to it.
            ''' </summary>
            Private Sub RetryEnterpriseSearch()
                Try
                    _searchRequest.SearchQuery.EndCount = _endCount
                    _searchRequest.SearchQuery.CountStart = _countStart
                    _searchRequest.SearchQuery.BuildSearchQuery()
                    ' When IsCancelled is true, no resend is made and the run ends.
                    If _context.IsCancelled = True Then
                        Cancel()
                        _doneEvent.Set()
                    Else
                        RunEnterpriseQuery(_searchRequest.SearchQuery.MainQuery.ToString())
                    End If
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseQuerySource(), Ex.Message)
                End Try
            End Sub

            ''' <summary>
            ''' Same resend steps as RetryEnterpriseSearch, for the standard proxy.
            ''' </summary>
            Private Sub RetryStandardSearch()
                Try
                    _searchRequest.SearchQuery.EndCount = _endCount
                    _searchRequest.SearchQuery.CountStart = _countStart
                    _searchRequest.SearchQuery.BuildSearchQuery()
                    If _context.IsCancelled = True Then
                        Cancel()
                        _doneEvent.Set()
                    Else
                        RunStandardQuery(_searchRequest.SearchQuery.MainQuery.ToString())
                    End If
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseQuerySource(), Ex.Message)
                End Try
            End Sub

#End Region

#Region "Event handler"

            ''' <summary>
            ''' Runs when the enterprise service answers. A cancellation, an error (logged with its
            ''' inner exception when there is one) or a missing result ends the run by setting
            ''' _doneEvent. Only a non-null result goes on to ProcessResultXml, which then decides
            ''' whether to end the run, resend or restart.
            ''' </summary>
            Private Sub OnEnterpriseQueryCompleted(ByVal sender As Object, ByVal e As Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryCompletedEventArgs)
                Try
                    If e.Cancelled Then
                        LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseCompletedSource(), StringTable.CancelledMessage())
                        _doneEvent.Set()
                    Else
                        If (Not e.[Error] Is Nothing) Then
                            LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseCompletedSource(), StringTable.ErrorMessageLabel(), e.[Error].Message)
                            If e.[Error].InnerException IsNot Nothing Then
                                LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseCompletedSource(), e.[Error].InnerException.Message)
                            End If
                            _doneEvent.Set()
                        ElseIf (Not e.Result Is Nothing) Then
                            Call ProcessResultXml(e.Result)
                        Else
                            LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.EnterpriseCompletedSource(), StringTable.EmptyResultMessage())
                            _doneEvent.Set()
                        End If
                    End If
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.EnterpriseCompletedSource(), Ex.Message)
                    _doneEvent.Set()
                End Try
            End Sub

            ''' <summary>
            ''' Mirrors OnEnterpriseQueryCompleted for the standard proxy, except that a result goes
            ''' to ProcessResponse instead.
            ''' </summary>
            Private Sub OnStandardQueryCompleted(ByVal sender As Object, ByVal e As Pelvera.Office.SharePoint.Remoting.StandardSearchManagement.QueryCompletedEventArgs)
                Try
                    If e.Cancelled Then
                        LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StandardCompletedSource(), StringTable.CancelledMessage())
                        _doneEvent.Set()
                    Else
                        If (Not e.[Error] Is Nothing) Then
                            LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StandardCompletedSource(), StringTable.ErrorMessageLabel(), e.[Error].Message)
                            If e.[Error].InnerException IsNot Nothing Then
                                LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StandardCompletedSource(), e.[Error].InnerException.Message)
                            End If
                            _doneEvent.Set()
                        ElseIf (Not e.Result Is Nothing) Then
                            Call ProcessResponse(e.Result)
                        Else
                            LoggerProvider.GetLogger().WriteToLog(StringTable.QueryLogCategory(), StringTable.StandardCompletedSource(), StringTable.EmptyResultMessage())
                            _doneEvent.Set()
                        End If
                    End If
                Catch Ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.StandardCompletedSource(), Ex.Message)
                    _doneEvent.Set()
                End Try
            End Sub

#End Region

#Region "Additional Methods"

#Region "FillSearchResults"

            ''' <summary>
            ''' The Fill search results.
            ''' </summary>
            Private Sub ProcessResultXml(ByVal str As String)
                Try
                    ' The marker checks run in order, so a response that holds several markers
                    ' takes the first branch that matches. The retry branches fire only while
                    ' _retryCount is 5 or less. Counting up from 0 to 6 gives six resends, each
                    ' after a 10-second sleep. A seventh marked response skips both retry branches
                    ' and, if no later marker matches, reaches the restart logic below.
                    If str.Contains(StringTable.RetryMarker()) And _retryCount <= 5 Then
                        LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), str)
                        ' The sleep blocks the thread that raised the completion event for the
                        ' whole ten seconds before the resend.
                        System.Threading.Thread.Sleep(10000)
                        _retryCount = _retryCount + 1
                        RetryEnterpriseSearch()
                    ElseIf str.Contains(StringTable.AlternateRetryMarker()) And _retryCount <= 5 Then
                        LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), str)
                        System.Threading.Thread.Sleep(10000)
                        _retryCount = _retryCount + 1
                        RetryEnterpriseSearch()
                    ElseIf str.Contains(StringTable.ContentClassMarker()) Then
                        ' The new ContentClassSearch value reaches the service only when the query
                        ' is next rebuilt, by a later StartQuery or retry.
                        _searchRequest.SearchQuery.ContentClassSearch = StringTable.EmptyContentClass()
                        LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), str)
                        ' No resend is made, so the counter starts over and the response is parsed.
                        _retryCount = 0
                    ElseIf str.Contains(StringTable.StopMarker()) Then
                        ' A stop marker ends the run without parsing the response and without
                        ' resetting _retryCount or _restartCount.
                        _doneEvent.Set()
                        Exit Sub
                    ElseIf str.Contains(StringTable.AlternateStopMarker()) Then
                        _doneEvent.Set()
                        Exit Sub
                    Else
                        ' A count above 5 is reached only after the retry branches are used up.
                        ' Traced: after the sixth resend _retryCount is 6, so the next response
                        ' that matches no other marker lands here. The counter is reset, the
                        ' thread sleeps two minutes, and the window grows, so an _endCount of 100
                        ' becomes 200.
                        If _retryCount > 5 Then
                            _retryCount = 0
                            Thread.Sleep(120000)
                            ' The handler comes off the old proxy because StartQuery builds a new
                            ' proxy and attaches its own handler, so the old proxy no longer calls
                            ' back into this object.
                            RemoveHandler _enterpriseQuery.QueryCompleted, New Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement.QueryCompletedEventHandler(AddressOf Me.OnEnterpriseQueryCompleted)
                            _endCount = _endCount + 100
                            _restartCount = _restartCount + 1
                            ' StartQuery reads the page back from the query, so it is written there.
                            _searchRequest.SearchQuery.EndCount = _endCount
                            ' Restarts happen while _restartCount is 1 to 4. Above 5 the run ends.
                            ' At exactly 5 neither branch runs, and the current response is parsed
                            ' below.
                            If _restartCount < 5 Then
                                StartQuery(_searchRequest)
                                Exit Sub
                            ElseIf _restartCount > 5 Then
                                _doneEvent.Set()
                                Exit Sub
                            End If
                        End If
                        ' A response that reaches this point without a resend, including the one
                        ' at _restartCount 5, resets the counter so the parse below runs.
                        _retryCount = 0
                    End If
                    ' _retryCount is 0 only when this call issued no resend. This branch therefore
                    ' parses the current response and then sets _doneEvent.
                    If _retryCount = 0 Then
                        Try
                            _responseXml = New XmlDocument
                            ' Clearing the resolver stops LoadXml from fetching external DTDs or
                            ' entities that the response names.
                            _responseXml.XmlResolver = Nothing

                            ' The response is not loaded on its own: a fixed prefix from
                            ' StringTable is put in front of it first.
                            _responseXml.LoadXml(StringTable.DecodeText9760x78() + str)
                            _resultElements = _responseXml.GetElementsByTagName("element")

                            ' Each TotalRows node overwrites _resultCount and Resultrow, so when
                            ' there are several, the last one that parses as a number wins. If
                            ' none parse, both stay at 0.
                            _countNodes = _responseXml.GetElementsByTagName("TotalRows")
                            _resultCount = 0
                            _searchRequest.SearchQuery.Resultrow = CType(0, String)
                            If Not (_countNodes Is Nothing) Then
                                For Each _countNode In _countNodes
                                    Try
                                        _resultCount = CLng(_countNode.InnerText)
                                        _searchRequest.SearchQuery.Resultrow = CType(_resultCount, String)
                                    Catch Ex As Exception
                                        LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.TotalCountError(), Ex.Message)
                                    End Try
                                Next


                            End If

                        Catch Ex As Exception
                            LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.ElementLoadError(), Ex.Message)
                        End Try

                        If Not (_resultElements Is Nothing) Then
                            ' Each element is one result row. _fieldValues is shared by all rows,
                            ' so the Finally block empties it after every row, whether or not the
                            ' row succeeded.
                            For j = 0 To _resultElements.Count - 1
                                ' Declared in the row loop, so a row missing a field, or with an
                                ' unparsable date, has it empty and not the previous row's value.
                                Dim sFileExtension As String = String.Empty
                                Dim fileUrl As String = String.Empty
                                Dim docListItemID As String = String.Empty
                                ' A date that is missing or fails to convert stays Nothing, which
                                ' for Date is its minimum value.
                                Dim created, modified As Date
                                created = Nothing
                                modified = Nothing
                                Try
                                    Dim resultElement As XmlElement = CType(_resultElements.Item(j), XmlElement)
                                    Dim temp As XmlNode
                                    If Not resultElement Is Nothing Then
                                        For Each temp In resultElement
                                            Try
                                                ' Each property node holds its name in the first
                                                ' child and its value in the third. The name is
                                                ' upper-cased, and the key lookups below compare
                                                ' against that upper-cased name. A property that
                                                ' lacks those children, or that Add rejects, is
                                                ' logged and skipped, and the rest of the row still
                                                ' loads.
                                                _fieldValues.Add(temp.ChildNodes(0).InnerText.ToUpper(), temp.ChildNodes(2).InnerText)
                                            Catch Ex As Exception
                                                LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.PropertyLoadError(), Ex.Message)
                                            End Try
                                        Next
                                    End If

                                    ' A field is taken only when it is present and not empty;
                                    ' otherwise the row's empty default stays, so SearchResult
                                    ' gets a non-null string.
                                    If _fieldValues.ContainsKey(StringTable.FileExtensionKey()) AndAlso Not String.IsNullOrEmpty(_fieldValues(StringTable.FileExtensionKey())) Then
                                        sFileExtension = _fieldValues(StringTable.FileExtensionKey())
                                    End If

                                    If _fieldValues.ContainsKey(StringTable.FileUrlKey()) AndAlso Not String.IsNullOrEmpty(_fieldValues(StringTable.FileUrlKey())) Then
                                        fileUrl = _fieldValues(StringTable.FileUrlKey())
                                    End If

                                    If _fieldValues.ContainsKey(StringTable.ItemIdKey()) AndAlso Not String.IsNullOrEmpty(_fieldValues(StringTable.ItemIdKey())) Then
                                        docListItemID = _fieldValues(StringTable.ItemIdKey())
                                    End If

                                    If _fieldValues.ContainsKey(StringTable.CreatedKey()) AndAlso Not String.IsNullOrEmpty(_fieldValues(StringTable.CreatedKey())) Then
                                        Dim samplestring As String = _fieldValues(StringTable.CreatedKey())
                                        Try
                                            ' Only the text before the first space is converted,
                                            ' so a value with a date part and then a time part
                                            ' gives a Date at midnight of that day.
                                            ' Convert.ToDateTime parses with the current culture,
                                            ' so the day and month order depends on the machine's
                                            ' settings.
                                            Dim tempstr As String() = samplestring.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                            If tempstr.Length > 0 Then
                                                samplestring = tempstr(0)
                                            End If
                                        Catch ex As Exception
                                            LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.CreatedSplitError(), samplestring, ex.Message)
                                        End Try

                                        Try
                                            created = Convert.ToDateTime(samplestring)
                                        Catch ex As Exception
                                            LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.CreatedDateError(), samplestring, ex.Message)
                                        End Try
                                    End If

                                    ' Same first-token trimming and conversion as the created
                                    ' value.
                                    If _fieldValues.ContainsKey(StringTable.ModifiedKey()) AndAlso Not String.IsNullOrEmpty(_fieldValues(StringTable.ModifiedKey())) Then
                                        Dim samplestring As String = _fieldValues(StringTable.ModifiedKey())
                                        Try
                                            Dim tempstr As String() = samplestring.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                            If tempstr.Length > 0 Then
                                                samplestring = tempstr(0)
                                            End If
                                        Catch ex As Exception
                                            LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.ModifiedSplitError(), samplestring, ex.Message)
                                        End Try

                                        Try
                                            modified = Convert.ToDateTime(samplestring)

                                        Catch ex As Exception
                                            LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.ModifiedDateError(), samplestring, ex.Message)
                                        End Try
                                    End If

                                    Dim result As New SearchResult(fileUrl, sFileExtension, created, modified, docListItemID)

                                    ' When the URL contains FolderMarker, RelativeFilePath is the
                                    ' URL cut just before the last FolderSeparator: a separator at
                                    ' index k keeps the first k characters. If the separator is
                                    ' absent, LastIndexOf gives -1, Substring throws, and the row
                                    ' is logged and not collected.
                                    If fileUrl.Contains(StringTable.FolderMarker()) = True Then
                                        result.RelativeFilePath = fileUrl.Substring(0, fileUrl.LastIndexOf(StringTable.FolderSeparator()))
                                    End If

                                    ' RowLoc holds the TotalRows figure for the whole response,
                                    ' not this row's position, so every row from one response gets
                                    ' the same value.
                                    result.RowLoc = _resultCount

                                    ' Each parsed row is handed over here. An exception thrown by
                                    ' OnCollect is logged as an item error, and the loop moves on
                                    ' to the next row.
                                    _searchRequest.OnCollect(result)
                                Catch Ex As Exception
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.ItemError(), Ex.Message)
                                Finally
                                    _fieldValues.Clear()
                                End Try

                                ' Cancellation is checked after each row. Rows already collected
                                ' stay collected, the loop stops before the next row, and
                                ' _doneEvent is still set below.
                                If _context.IsCancelled = True Then
                                    LoggerProvider.GetLogger().WriteToLog(StringTable.ResultLogCategory(), StringTable.ProcessResultSource(), StringTable.StoppedMessage())
                                    Exit For
                                End If
                            Next
                        End If
                        ' Set once after the last row, or after a failed load, so a waiter is
                        ' released whether or not any rows were collected.
                        _doneEvent.Set()
                    Else
                        ' A resend was already issued above. These values only reach the query
                        ' through the next RetryEnterpriseSearch, which copies _countStart into
                        ' CountStart.
                        If _retryCount = 3 Then
                            _countStart = 10
                            Exit Sub
                        End If
                        If _retryCount = 5 Then
                            _countStart = 5
                            Exit Sub
                        End If

                    End If
                Catch Ex As Exception
                    ' Any exception not caught deeper is logged under the failure category and
                    ' ends the run by setting _doneEvent.
                    LoggerProvider.GetLogger().WriteToLog(StringTable.FailureLogCategory(), StringTable.ProcessResultSource(), Ex.Message)
                    _doneEvent.Set()
                End Try
            End Sub
#End Region
#End Region
        End Class

#End Region

    End Class
End Namespace
