' Handles one search-service response for a queued search request. It matches known fault codes in
' the response text and then retries, restarts the whole query, gives up, or parses the rows. Each
' parsed row becomes a SearchResult that is passed to the request's OnCollect. Instance fields
' keep state between calls: _retryCount and _restartCount count attempts, _endCount and
' _countStart are changed here, and _fieldValues holds one row's columns at a time. _doneEvent is
' set whenever the request ends here, and retry branches do not set it themselves.
Namespace SharePointSync

    Partial Public Class ListItemCollector

        Partial Private Class FlushQueue

            ''' <summary>
            ''' Fault codes are checked in a fixed order, so a response that contains several codes
            ''' takes the first branch that matches. A search or connection-string fault is retried
            ''' while _retryCount is at most 5, which allows six retries (the count goes from 1 to
            ''' 6). The seventh such fault reaches the final Else with _retryCount at 6.
            ''' </summary>
            Private Sub ProcessResponse(ByVal response As String)

                Try

                    If response.Contains(My.Resources.EnterpriseSearchWCFModule_FaultCodeSearchFailure) And _retryCount <= 5 Then
                        _retryCount += 1
                        LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, response)
                        Threading.Thread.Sleep(10000)
                        RetryStandardSearch()
                        ' ConnectionString validation failure
                    ElseIf response.Contains(My.Resources.SearchWCFModule_FaultCodeConnStringValidationFailure) And _retryCount <= 5 Then
                        _retryCount += 1
                        LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, response)
                        Threading.Thread.Sleep(10000)
                        RetryStandardSearch()
                    ElseIf response.Contains(My.Resources.SearchWCFModule_FaultCodeInvalidFAST) Then
                        ' This branch does not exit. No retry is made, so the counter starts over
                        ' and the response text still goes through the parse below.
                        _searchRequest.SearchQuery.Status = "ERR"
                        LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, response)
                        _retryCount = 0
                    ElseIf response.Contains(My.Resources.SearchWCFModule_FaultCodeServerTooBusy) Then
                        ' A busy server or an incomplete crawl ends the request at once: the done
                        ' event is signalled and nothing is parsed or retried.
                        _doneEvent.Set()
                        Exit Sub
                    ElseIf response.Contains(My.Resources.SearchWCFModule_FaultCodeCrawlIncomplete) Then
                        _doneEvent.Set()
                        Exit Sub
                    Else
                        ' _retryCount is above 5 here only after the retries for a search or
                        ' connection-string fault have run out, since only those branches raise it
                        ' and every other path resets it.
                        If _retryCount > 5 Then
                            _retryCount = 0
                            Threading.Thread.Sleep(120000)
                            RemoveHandler _enterpriseQuery.QueryCompleted, AddressOf OnEnterpriseQueryCompleted
                            ' _endCount grows by 100 on each restart, so after three restarts it
                            ' is 300 above its starting value.
                            _endCount += 100
                            _restartCount += 1
                            ' Restart counts 1 to 4 start the query again. A count of 5 matches
                            ' neither test and falls through, so this response is parsed. From 6
                            ' on, the request ends without parsing.
                            If _restartCount < 5 Then
                                StartQuery(_searchRequest)
                                Exit Sub
                            ElseIf _restartCount > 5 Then
                                _doneEvent.Set()
                                Exit Sub
                            End If
                        End If
                        ' Any response that reaches this line clears the retry count, which
                        ' selects the parse path below.
                        _retryCount = 0
                    End If
                    ' The count is nonzero only after a retry branch ran above. Those responses
                    ' are not parsed.
                    If _retryCount = 0 Then
                        Try
                            _responseXml = New Xml.XmlDocument
                            ' The response is prefixed with the method XML declaration before
                            ' loading. If loading throws, the catch below logs it and execution
                            ' still continues to the row loop.
                            _responseXml.LoadXml(Pelvera.Office.SharePoint.Remoting.Constants.MethodXmlDeclaration & response)
                            _resultElements = _responseXml.GetElementsByTagName(My.Resources.EnterpriseSearchWCFModule_RowsXMLTag)
                            _countNodes = _responseXml.GetElementsByTagName(My.Resources.EnterpriseSearchWCFModule_RowTag)
                            ' Totals are reset first, so a response with no count node reports 0.
                            ' With several count nodes, the last one CLng can convert wins, and
                            ' any that fail are logged and skipped.
                            _resultCount = 0
                            _searchRequest.SearchQuery.TotalRowCount = CStr(0)
                            If _countNodes IsNot Nothing Then
                                For Each _countNode In _countNodes
                                    Try
                                        _resultCount = CLng(_countNode.InnerText)
                                        _searchRequest.SearchQuery.TotalRowCount = CStr(_resultCount)
                                    Catch ex As Exception
                                        LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_NumberOfResultsRetrieveFailed, ex.Message)
                                    End Try
                                Next
                            End If
                        Catch ex As Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_SearchXMLTagFault, ex.Message)
                        End Try

                        If _resultElements IsNot Nothing Then
                            For row As Integer = 0 To _resultElements.Count - 1
                                ' Declared in the row loop, so a row missing a value has it empty and
                                ' not the previous row's.
                                Dim title As String = String.Empty
                                Dim path As String = String.Empty
                                Dim author As String = String.Empty
                                Dim modified As Date = Date.MinValue
                                Dim created As Date = Date.MinValue
                                Try

                                    Dim searchRow As Xml.XmlElement = CType(_resultElements.Item(row), Xml.XmlElement)

                                    If searchRow IsNot Nothing Then
                                        For Each searchItem As Xml.XmlNode In searchRow
                                            Try
                                                ' Each column is read by position: child 0 is the
                                                ' name, upper-cased to form the key, and child 2 is
                                                ' the value. A node with fewer than three children
                                                ' gets Nothing from ChildNodes and throws on
                                                ' InnerText. The catch logs this and skips only that
                                                ' column.
                                                _fieldValues.Add(searchItem.ChildNodes(0).InnerText.ToUpper, searchItem.ChildNodes(2).InnerText)
                                            Catch ex As Exception
                                                LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_SearchItemsAdditionFailure, ex.Message)
                                            End Try
                                        Next
                                    End If

                                    ' Keys were upper-cased when added, so a lookup finds a column
                                    ' only if the resource name is upper case too, unless
                                    ' _fieldValues compares keys without regard to case. A missing
                                    ' or empty value keeps the default set at the top of the loop.
                                    If _fieldValues.ContainsKey(My.Resources.EnterpriseSearchWCFModule_TitleColumn) AndAlso Not String.IsNullOrEmpty(_fieldValues(My.Resources.EnterpriseSearchWCFModule_TitleColumn)) Then
                                        title = _fieldValues(My.Resources.EnterpriseSearchWCFModule_TitleColumn)
                                    End If
                                    If _fieldValues.ContainsKey(My.Resources.EnterpriseSearchWCFModule_PathColumn) AndAlso Not String.IsNullOrEmpty(_fieldValues(My.Resources.EnterpriseSearchWCFModule_PathColumn)) Then
                                        path = _fieldValues(My.Resources.EnterpriseSearchWCFModule_PathColumn)
                                    End If
                                    If _fieldValues.ContainsKey(My.Resources.EnterpriseSearchWCFModule_AuthorColumn) AndAlso Not String.IsNullOrEmpty(_fieldValues(My.Resources.EnterpriseSearchWCFModule_AuthorColumn)) Then
                                        author = _fieldValues(My.Resources.EnterpriseSearchWCFModule_AuthorColumn)
                                    End If

                                    If _fieldValues.ContainsKey(My.Resources.EnterpriseSearchWCFModule_LastModifiedDatetimeColumn) AndAlso Not String.IsNullOrEmpty(_fieldValues(My.Resources.EnterpriseSearchWCFModule_LastModifiedDatetimeColumn)) Then
                                        Dim tempdate As String = _fieldValues(My.Resources.EnterpriseSearchWCFModule_LastModifiedDatetimeColumn)

                                        Try
                                            Dim tempstring() As String
                                            ' Only the text before the first space is kept, so a
                                            ' value "D T" becomes "D". RemoveEmptyEntries skips
                                            ' leading spaces. A value of only spaces gives an
                                            ' empty array, stays unchanged and then fails
                                            ' conversion.
                                            tempstring = tempdate.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                            If (tempstring.Length > 0) Then
                                                tempdate = tempstring(0)
                                            End If
                                        Catch ex As Exception
                                            LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_LastModifiedDateStringFormatFailure, tempdate, ex.Message)
                                        End Try

                                        ' Convert.ToDateTime parses with the current culture, so
                                        ' the order of day and month depends on the machine's
                                        ' settings.
                                        Try
                                            ' On failure modified stays MinValue, and the row is still
                                            ' collected.
                                            modified = Convert.ToDateTime(tempdate)
                                        Catch ex As Exception
                                            LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_LastModifiedDateStringDateFailure, tempdate, ex.Message)
                                        End Try

                                    End If

                                    If _fieldValues.ContainsKey(My.Resources.EnterpriseSearchWCFModule_CreatedDatetimeColumn) AndAlso Not String.IsNullOrEmpty(_fieldValues(My.Resources.EnterpriseSearchWCFModule_CreatedDatetimeColumn)) Then
                                        Dim tempCreateDate As String = _fieldValues(My.Resources.EnterpriseSearchWCFModule_CreatedDatetimeColumn)

                                        Try
                                            Dim strarray() As String
                                            strarray = tempCreateDate.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                            If (strarray.Length > 0) Then
                                                tempCreateDate = strarray(0)
                                            End If
                                        Catch ex As Exception
                                            LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_CreatedDateStringFormatFailure, tempCreateDate, ex.Message)
                                        End Try

                                        Try
                                            ' This uses the same split-then-convert handling as
                                            ' the modified date. On failure, created stays
                                            ' Date.MinValue and the row is still collected.
                                            created = Convert.ToDateTime(tempCreateDate)
                                        Catch ex As Exception
                                            LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_CreatedDateStringDateFailure, tempCreateDate, ex.Message)
                                        End Try
                                    End If

                                    Dim oSearchData As New Search.SearchResult(path, title, modified, created, author)
                                    ' Every row carries the response total taken from the count
                                    ' nodes, not its own position.
                                    oSearchData.ResultCount = _resultCount
                                    _searchRequest.OnCollect(oSearchData)

                                Catch ex As Exception
                                    LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_SearchItemsAdditionFailure, ex.Message)
                                Finally

                                    ' Clearing in Finally empties the shared dictionary even when
                                    ' the row failed, so one row's columns do not carry into the
                                    ' next.
                                    _fieldValues.Clear()
                                End Try

                                ' When IsCancelled is True, the loop stops after the current row.
                                ' Rows already passed to OnCollect stay collected.
                                If _context.IsCancelled Then
                                    LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_RetrievalStopped)
                                    Exit For
                                End If

                            Next

                        End If
                        ' The event is signalled after the loop, whether the loop finished, was
                        ' cancelled, or the document failed to load.
                        _doneEvent.Set()
                        Exit Sub
                    ElseIf _retryCount = 3 Then
                        ' After a retry leaves _retryCount at 3, _countStart becomes 10, and at 5
                        ' it becomes 5. Neither case sets the done event.
                        _countStart = 10
                        Exit Sub
                    ElseIf _retryCount = 5 Then
                        _countStart = 5
                    End If

                Catch ex As Exception
                    ' Any other error, including one thrown from a retry or restart call, is
                    ' logged and ends the request by setting the done event.
                    LogHost.LoggerProvider.GetLogger().WriteToLog(My.Resources.SearchWCFModule_Log, My.Resources.Title, My.Resources.SearchWCFModule_SearchResultsLoadFailed, ex.Message)
                    _doneEvent.Set()
                End Try

            End Sub
        End Class

        ''' <summary>
        ''' The members have explicit values 0, 1 and 2, so reordering them does not change their
        ''' numbers.
        ''' </summary>
        Public Enum DefinitionType
            Web = 0
            SharePointGroup = 1
            RoleDefinition = 2
        End Enum
    End Class
End Namespace
