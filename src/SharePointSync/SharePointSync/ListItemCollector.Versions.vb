' Gathers version histories, list rows and area identifiers from remote SharePoint web services
' and hands each result to the callback on the request object. Version rows come either from the
' versions service or from this class's GetVersions helper. Each row can be paired with a stored
' record from _context.Authenticator, keyed by StringTable.DecodeText674x2() joined to the version
' URL, and is passed on wrapped in a PropertyMapXml. The two record-matching paths require the
' record count to equal the row count; otherwise they clear DoesItemHasVersions and delegate to
' CollectVersionsWithoutMetadata. In the methods that catch SoapException, a fault is logged and
' rethrown as AreaException, while other failures are logged and swallowed, leaving nothing
' collected.
Imports System.Xml
Imports System.Web.Services.Protocols
Imports Pelvera.Office.SharePoint.Remoting.SiteDataManagement
Imports Pelvera.Office.SharePoint.Remoting.ListManagement
Imports Pelvera.Office.SharePoint.Remoting.AreaManagement
Imports Pelvera.Office.SharePoint.Remoting.VersionManagement
Imports App.Embedded
Imports App.SharePointFiles


Namespace SharePointSync
Partial Public Class ListItemCollector

    ''' <summary>
    ''' Calls the versions service for para.RelativeUrl, then passes every returned row to
    ''' para.OnCollect, attaching the stored record whose key matches the row's version URL when one
    ''' exists. The service call and the row processing are separate Try blocks, so a non-SOAP
    ''' failure in the call is only logged: versionsNode stays Nothing and the second block does
    ''' nothing.
    ''' </summary>
    Friend Sub CollectItemVersions(ByVal para As CollectRequest)

        Dim versionsWs As Pelvera.Office.SharePoint.Remoting.VersionManagement.Versions = Nothing
        Dim versionsNode As XmlElement = Nothing
        Try
            versionsWs = New Pelvera.Office.SharePoint.Remoting.VersionManagement.Versions()
            versionsWs.Url = SharePointRequestClient.BuildManagementUrl(para.Url, SharePointRequestClient.ManagementType.Version)
            versionsWs.Credentials = Credentials
            _context.ApplyFormsCookie(versionsWs)
            versionsNode = versionsWs.GetVersions(para.RelativeUrl)
        Catch soapEx As SoapException
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsTitle(), _
                soapEx.Message, soapEx.Detail.InnerText, _
                para.Url, para.RelativeUrl, para.ServerRelativeUrl, _
                para.ItemID)
            ' The AreaException carries the original SOAP fault as its inner exception, so callers
            ' can still reach the service's detail.
            Throw New AreaException(StringTable.GetVersionsFaultText(), soapEx)
        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsTitle(), _
                ex.Message, para.Url, _
                para.RelativeUrl, para.ServerRelativeUrl, _
                para.ItemID)
        Finally
            ' Runs on success and on both catch paths, including the rethrow, so the proxy is
            ' disposed before an AreaException leaves the method.
            If versionsWs IsNot Nothing Then
                versionsWs.Dispose()
                versionsWs = Nothing
            End If
        End Try

        Try

            If versionsNode IsNot Nothing Then

                ' Reduces the item URL to a path relative to the web. For RelativeUrl
                ' "/sites/a/Docs/f.txt" and ServerRelativeUrl "/sites/a", the case-insensitive
                ' prefix match leaves "/Docs/f.txt". When the result then begins with
                ' StringTable.SlashText(), Substring(1) drops exactly one character.
                Dim webRelativeUrl As String = para.RelativeUrl
                If webRelativeUrl.StartsWith(para.ServerRelativeUrl, StringComparison.InvariantCultureIgnoreCase) Then
                    webRelativeUrl = webRelativeUrl.Substring(para.ServerRelativeUrl.Length)
                End If
                If webRelativeUrl.StartsWith(StringTable.SlashText(), StringComparison.InvariantCultureIgnoreCase) Then
                    webRelativeUrl = webRelativeUrl.Substring(1)
                End If

                ' Each key in this dictionary is StringTable.DecodeText674x2() joined to a version
                ' URL, which is how the rows below are matched to their stored records.
                Dim listHistoryColls As Dictionary(Of String, Hashtable) = _context.Authenticator.GetRecordDictionaryByPage(para.Url, _
                                                                                                             webRelativeUrl, _
                                                                                                             para.ListGuid.ToString, _
                                                                                                             para.ItemID)
                ' GetElementsByTagName searches all descendants, so every element named by
                ' StringTable.RowTagText() anywhere in the response counts as one version row.
                Dim versionList As XmlNodeList = versionsNode.GetElementsByTagName(StringTable.RowTagText())
                For Each versionRow As XmlElement In versionList
                    ' Each row has its own Try, so a failure in one row, including one thrown by
                    ' the OnCollect callback, is logged and the loop moves on to the next row.
                    Try
                        Dim propertyCollection As Hashtable = Nothing
                        ' A row gets a record only when three things hold: it has the
                        ' StringTable.DecodedText370() attribute, the attribute value does not
                        ' start with StringTable.DecodedText371(), and the dictionary holds the
                        ' prefixed key. In every other case propertyCollection stays Nothing, but
                        ' the row is still passed on.
                        If versionRow.HasAttribute(StringTable.DecodedText370()) Then
                            Dim versionAbsoluteUrl As String = versionRow.Attributes(StringTable.DecodedText370()).Value
                            If versionAbsoluteUrl.StartsWith(StringTable.DecodedText371()) Then
                                propertyCollection = Nothing
                            ElseIf listHistoryColls.ContainsKey(StringTable.DecodeText674x2() & versionAbsoluteUrl) Then
                                propertyCollection = listHistoryColls.Item(StringTable.DecodeText674x2() & versionAbsoluteUrl)
                            End If
                        End If
                        para.OnCollect(New PropertyMapXml(versionRow, propertyCollection))
                    Catch ex As System.Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsTitle(), _
                             StringTable.ItemErrorText(), _
                             para.Url, para.ServerRelativeUrl, _
                             para.RelativeUrl, ex.Message)
                    End Try
                Next
                versionList = Nothing

            End If
        Catch exception As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsTitle(), _
                 para.Url, para.ServerRelativeUrl, _
                 para.RelativeUrl, exception.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same service call and URL reduction as CollectItemVersions. Here the records come
    ''' from LoadRecordDictionary, scoped by folder, item ID and list template, and each matched
    ''' record is tagged before it is passed on. If the record count differs from the row count, no
    ''' row is emitted here; the item is flagged as having no versions and
    ''' CollectVersionsWithoutMetadata collects it instead.
    ''' </summary>
    Friend Sub CollectItemVersionsWithMetadata(ByVal para As CollectRequest)

        Dim versionsWs As Pelvera.Office.SharePoint.Remoting.VersionManagement.Versions = Nothing
        Dim versionsNode As XmlElement = Nothing
        Dim versionList As XmlNodeList = Nothing

        Try
            versionsWs = New Pelvera.Office.SharePoint.Remoting.VersionManagement.Versions()
            versionsWs.Url = SharePointRequestClient.BuildManagementUrl(para.Url, SharePointRequestClient.ManagementType.Version)
            versionsWs.Credentials = Credentials
            _context.ApplyFormsCookie(versionsWs)
            versionsNode = versionsWs.GetVersions(para.RelativeUrl)
        Catch soapEx As SoapException
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsWithMetadataTitle(), _
                soapEx.Message, soapEx.Detail.InnerText, _
                para.Url, para.RelativeUrl, para.ServerRelativeUrl, _
                para.ItemID)
            Throw New AreaException(StringTable.GetVersionsWithMetadataFaultText(), soapEx)
        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsWithMetadataTitle(), _
                ex.Message, para.Url, _
                para.RelativeUrl, para.ServerRelativeUrl, _
                para.ItemID)
        Finally
            If versionsWs IsNot Nothing Then
                versionsWs.Dispose()
                versionsWs = Nothing
            End If
        End Try

        Try

            If versionsNode IsNot Nothing Or versionList IsNot Nothing Then

                Dim webRelativeUrl As String = para.RelativeUrl
                If webRelativeUrl.StartsWith(para.ServerRelativeUrl, StringComparison.InvariantCultureIgnoreCase) Then
                    webRelativeUrl = webRelativeUrl.Substring(para.ServerRelativeUrl.Length)
                End If
                If webRelativeUrl.StartsWith(StringTable.SlashText(), StringComparison.InvariantCultureIgnoreCase) Then
                    webRelativeUrl = webRelativeUrl.Substring(1)
                End If

                'Property Collection hashtable Mapping To Current Versions in SPD
                Dim property_collection As New Dictionary(Of String, Hashtable)
                ' The empty Dictionary created above is replaced by this result. Its size is
                ' compared with the row count below, so each version row is expected to have
                ' exactly one record.
                property_collection = _context.Authenticator.LoadRecordDictionary(para.Url, _
                                                                         webRelativeUrl, _
                                                                         para.ListGuid.ToString, _
                                                                         para.FolderUrl, _
                                                                         CStr(para.ItemID), _
                                                                         para.ListTemplate)

                Dim _key As String = String.Empty

                versionList = versionsNode.GetElementsByTagName(StringTable.RowTagText())
                _key = StringTable.DecodedText370()

                ' Example: 4 version rows with 4 records go through the matching loop, while 4
                ' rows with 3 records go to the fallback, so rows are never paired against a
                ' partial record set.
                If property_collection.Count = versionList.Count Then

                    For Each versionRow As XmlElement In versionList
                        Try
                            Dim propertyCollection As Hashtable = Nothing
                            If versionRow.HasAttribute(_key) Then
                                Dim versionAbsoluteUrl As String = versionRow.Attributes(_key).Value
                                If versionAbsoluteUrl.StartsWith(StringTable.DecodedText371()) Then
                                    propertyCollection = Nothing
                                ElseIf property_collection.ContainsKey(StringTable.DecodeText674x2() & versionAbsoluteUrl) Then
                                    propertyCollection = property_collection.Item(StringTable.DecodeText674x2() & versionAbsoluteUrl)

                                    ' The matched table is tagged with
                                    ' StringTable.VersionFlagKey() and with the version URL under
                                    ' StringTable.FileRefText(). Hashtable.Add throws if either
                                    ' key already exists; the per-row Catch logs that, and
                                    ' OnCollect is skipped for the row.
                                    propertyCollection.Add(StringTable.VersionFlagKey(), StringTable.DecodeText22308x8())
                                    propertyCollection.Add(StringTable.FileRefText(), versionAbsoluteUrl)

                                End If

                            End If
                            para.OnCollect(New PropertyMapXml(versionRow, propertyCollection))

                        Catch ex As System.Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsWithMetadataTitle(), _
                                            StringTable.ItemErrorText(), _
                                            para.Url, para.ServerRelativeUrl, _
                                            para.RelativeUrl, ex.Message)
                        End Try
                    Next
                    versionList = Nothing
                Else
                    ' The flag is cleared before the fallback runs, so anything reading para
                    ' during the fallback's OnCollect calls already sees False.
                    para.DoesItemHasVersions = False
                    CollectVersionsWithoutMetadata(para)
                End If

            End If
        Catch exception As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionsWithMetadataTitle(), _
                            para.Url, para.ServerRelativeUrl, _
                            para.RelativeUrl, exception.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fetches version rows for the item through this class's GetVersions, requesting
    ''' StringTable.FileRefText(). For each row it builds a small element from the file reference
    ''' and the StringTable.DecodedText338() attribute, then passes it to OnCollect with either the
    ''' matched stored record or a two-entry table. A failure in GetVersions is logged and leaves
    ''' nothing to collect.
    ''' </summary>
    Friend Sub CollectVersionXml(ByVal para As CollectRequest)

        Dim _doc As New XmlDocument

        Dim nodeDocXml As XmlElement = Nothing
        Try
            nodeDocXml = Me.GetVersions(para.Url, para.ListGuid, para.ItemID, StringTable.FileRefText())
        Catch ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionXmlTitle(), _
                        ex.Message)
        End Try

        Try
            If nodeDocXml IsNot Nothing Then

                Dim _date As DateTime = DateTime.Now
                Dim fileRef As String = String.Empty

                ' A response with one child node or none is treated as empty, and nothing is
                ' collected.
                If nodeDocXml.ChildNodes.Count > 1 Then
                    Dim relativeUrl As String = para.RelativeUrl
                    Dim prop_coll As New Dictionary(Of String, Hashtable)

                    ' Unlike the versions-service paths, RelativeUrl is passed as given here,
                    ' without removing the server-relative prefix or the leading character.
                    prop_coll = _context.Authenticator.LoadRecordDictionary(para.Url, _
                                                                   relativeUrl, _
                                                                   para.ListGuid.ToString, _
                                                                   para.FolderUrl, _
                                                                   CStr(para.ItemID), _
                                                                   para.ListTemplate)

                    ' Rows are the descendants named StringTable.DecodedText353(). Their count
                    ' must equal the record count; otherwise the same fallback as in
                    ' CollectItemVersionsWithMetadata runs.
                    Dim ResultList As XmlNodeList = nodeDocXml.GetElementsByTagName(StringTable.DecodedText353())

                    If prop_coll.Count = ResultList.Count Then


                        ' _doc serves only as a factory for NewNode, which is never appended to
                        ' it. NewNode is reused for every row, and each InnerXml assignment
                        ' replaces its children, so FirstChild is always the element built for the
                        ' current row.
                        _doc.LoadXml(StringTable.EmptyDocumentText())

                        Dim hashResult As Hashtable
                        Dim NewNode As XmlElement = _doc.CreateElement(StringTable.CustomNodeText())


                        ' Rows are visited from the end of the list toward the start.
                        For i As Integer = ResultList.Count To 1 Step -1
                            Dim rowsResult As XmlElement = Nothing

                            Try
                                rowsResult = CType(ResultList(i), System.Xml.XmlElement)
                                If rowsResult IsNot Nothing Then
                                    ' If either attribute is missing, Attributes(...) returns
                                    ' Nothing and reading Value throws; the row's Catch logs this
                                    ' and the row is skipped.
                                    _date = RemoteApiClient.ParseTimestamp(rowsResult.Attributes(StringTable.DecodedText338()).Value)
                                    fileRef = CType(IIf(rowsResult.Attributes(StringTable.FileRefText()).Value IsNot System.DBNull.Value, rowsResult.Attributes(StringTable.FileRefText()).Value, ""), String)

                                    hashResult = New Hashtable
                                    Dim keyItem As String = StringTable.DecodeText674x2() & fileRef
                                    ' A matching record is tagged the same way as in
                                    ' CollectItemVersionsWithMetadata. Without a match, the fresh
                                    ' table holds only the raw timestamp under
                                    ' StringTable.DecodedText356() and the file reference under
                                    ' StringTable.DecodedText359().
                                    If prop_coll.ContainsKey(keyItem) Then

                                        hashResult = prop_coll(StringTable.DecodeText674x2() & fileRef)
                                        hashResult.Add(StringTable.VersionFlagKey(), StringTable.DecodeText22308x8())
                                        hashResult.Add(StringTable.FileRefText(), fileRef)

                                    Else
                                        hashResult.Add(StringTable.DecodedText356(), rowsResult.Attributes(StringTable.DecodedText338()).Value)
                                        hashResult.Add(StringTable.DecodedText359(), fileRef)
                                    End If

                                    ' The values are escaped before they go into the markup.
                                    NewNode.InnerXml = String.Format(StringTable.SubCustomNodeFormat(), System.Security.SecurityElement.Escape(fileRef), System.Security.SecurityElement.Escape(rowsResult.Attributes(StringTable.DecodedText338()).Value))

                                    para.OnCollect(New PropertyMapXml(CType(NewNode.FirstChild, System.Xml.XmlElement), hashResult))
                                End If
                            Catch ex As System.Exception
                                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionXmlTitle(), _
                                                ex.Message)
                                _date = DateTime.UtcNow
                            Finally
                                rowsResult = Nothing
                            End Try

                        Next
                    Else
                        para.DoesItemHasVersions = False
                        CollectVersionsWithoutMetadata(para)
                    End If
                End If
            End If
        Catch ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectVersionXmlTitle(), _
                            ex.Message)
        Finally
            _doc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the same rows as CollectVersionXml, but pairs every row with a new two-entry table
    ''' (timestamp and file reference) and never consults stored records. It serves as the fallback
    ''' for both record-matching paths, and when the response has one child node or none it collects
    ''' nothing.
    ''' </summary>
    Friend Sub CollectVersionsWithoutMetadata(ByVal para As CollectRequest)

        Dim _doc As New Xml.XmlDocument

        Dim nodeDocXml As Xml.XmlElement = Nothing
        Try
            nodeDocXml = Me.GetVersions(para.Url, para.ListGuid, para.ItemID, StringTable.FileRefText())
        Catch ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectWithoutMetadataTitle(), _
                            ex.Message)
        End Try

        Try
            If nodeDocXml IsNot Nothing Then

                Dim hashResult As Hashtable
                Dim _date As DateTime = DateTime.Now
                Dim fileRef As String = String.Empty

                If nodeDocXml.ChildNodes.Count > 1 Then
                    Dim resultListDocChanges As Xml.XmlNodeList = nodeDocXml.GetElementsByTagName(StringTable.DecodedText353())

                    _doc.LoadXml(StringTable.EmptyDocumentText())

                    Dim NewNode As Xml.XmlElement = _doc.CreateElement(StringTable.CustomNodeText())

                    ' Rows are visited from the last toward index 1, so the element at index 0 is
                    ' never passed on; with a single row the loop body does not run.
                    For i As Integer = resultListDocChanges.Count - 1 To 1 Step -1
                        Dim rowsResult As Xml.XmlElement = Nothing

                        Try
                            rowsResult = CType(resultListDocChanges(i), System.Xml.XmlElement)
                            If rowsResult IsNot Nothing Then
                                ' As in CollectVersionXml, a missing attribute makes reading Value
                                ' throw, and the row is logged and skipped.
                                _date = RemoteApiClient.ParseTimestamp(rowsResult.Attributes(StringTable.DecodedText338()).Value)
                                fileRef = CType(IIf(rowsResult.Attributes(StringTable.FileRefText()).Value IsNot System.DBNull.Value, rowsResult.Attributes(StringTable.FileRefText()).Value, ""), String)

                                hashResult = New Hashtable

                                hashResult.Add(StringTable.DecodedText356(), rowsResult.Attributes(StringTable.DecodedText338()).Value)
                                hashResult.Add(StringTable.DecodedText359(), fileRef)

                                ' The values are escaped here as well.
                                NewNode.InnerXml = String.Format(StringTable.SubCustomNodeFormat(), System.Security.SecurityElement.Escape(fileRef), System.Security.SecurityElement.Escape(rowsResult.Attributes(StringTable.DecodedText338()).Value))

                                para.OnCollect(New PropertyMapXml(CType(NewNode.FirstChild, System.Xml.XmlElement), hashResult))
                            End If
                        Catch ex As System.Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectWithoutMetadataTitle(), _
                                            ex.Message)
                            _date = DateTime.UtcNow
                        Finally
                            rowsResult = Nothing
                        End Try

                    Next
                End If
            End If
        Catch ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectWithoutMetadataTitle(), _
                            ex.Message)
        Finally
            _doc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks the SiteData service for the list's items and trims the raw response at the first
    ''' StringTable.SeekText(). It appends StringTable.InsertText() before parsing, then emits one
    ''' ScopedValue per child of the first rows element. A SOAP fault is rethrown as AreaException;
    ''' any other failure is logged, ending collection.
    ''' </summary>
    Friend Sub CollectSiteListItems(ByVal para As ListRequest)

        Dim siteWs As Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData = Nothing
        Dim _result As String
        Try
            siteWs = New Pelvera.Office.SharePoint.Remoting.SiteDataManagement.SiteData()
            siteWs.Url = SharePointRequestClient.BuildManagementUrl(para.Url, SharePointRequestClient.ManagementType.SiteData)
            siteWs.Credentials = Credentials
            _context.ApplyFormsCookie(siteWs)
            _result = siteWs.GetListItems(para.ListGuid.ToString, _
                                                                "", _
                                                                "", _
                                                                Convert.ToUInt32(1))
            ' If StringTable.SeekText() does not occur, IndexOf returns -1 and Remove throws
            ' ArgumentOutOfRangeException; the general Catch logs this and nothing is collected.
            _result = _result.Remove(_result.IndexOf(StringTable.SeekText())) & StringTable.InsertText()

            Dim _doc As New XmlDocument
            _doc.LoadXml(_result)
            Dim rowsList As XmlNodeList = _doc.GetElementsByTagName(StringTable.RowsNodeText())
            ' Only the first element named StringTable.RowsNodeText() is used. If there is none,
            ' rowsNode is Nothing and the next line throws, which the general Catch logs.
            Dim rowsNode As XmlElement = CType(rowsList(0), XmlElement)
            ' _count is the total number of child nodes and is passed unchanged with every row.
            Dim _count As Integer = rowsNode.ChildNodes.Count

            For Each _row As XmlElement In rowsNode
                Try
                    Dim newnode As XmlElement = CType(_row.ChildNodes(0), XmlElement)
                    ' The third ScopedValue argument depends on the row's first child. It is
                    ' StringTable.DecodedText344() when that child's
                    ' StringTable.TypeAttributeText() attribute equals
                    ' StringTable.DecodeText12238x16(), and StringTable.DecodeText3702x8()
                    ' otherwise. A missing attribute throws, and the row is logged and skipped.
                    para.OnCollect(New ScopedValue(_row.Attributes(StringTable.ServerUrlAttributeText()).Value, _row.Attributes(StringTable.ItemNameAttributeText()).Value, CStr(IIf(newnode.Attributes(StringTable.TypeAttributeText()).Value = StringTable.DecodeText12238x16(), StringTable.DecodedText344(), StringTable.DecodeText3702x8())), _count))
                Catch _listEx As System.Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectSiteListItemsTitle(), _
                                                StringTable.CollectItemsErrorText(), _listEx.Message)
                End Try
            Next
        Catch _soapEx As SoapException
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectSiteListItemsTitle(), _soapEx.Message, _
                                                _soapEx.Detail.InnerText)
            Throw New AreaException(StringTable.GetListItemsFaultText(), _soapEx)
        Catch _ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectSiteListItemsTitle(), _
                                                    _ex.Message)
        Finally
            If Not siteWs Is Nothing Then
                siteWs.Dispose()
                siteWs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gets the list element through this class's GetListElement and passes each child of its
    ''' StringTable.DecodeText4136x12() element to OnCollect, paired with the whole list element. If
    ''' either element is absent, nothing is collected.
    ''' </summary>
    Friend Sub CollectListItems(ByVal para As ListRequest)
        Dim listNode As XmlElement
        Dim webRelatedListNode As XmlElement = Nothing
        listNode = Nothing

        Try
            webRelatedListNode = Me.GetListElement(para.Url, para.ListGuid)
            If webRelatedListNode IsNot Nothing Then

                ' XmlElement.Item returns the first child element with that name, or Nothing, in
                ' which case the method ends without collecting.
                listNode = webRelatedListNode.Item(StringTable.DecodeText4136x12())

                If listNode IsNot Nothing Then

                    For Each listItem As XmlElement In listNode.ChildNodes
                        Try
                            ' A failing callback for one item is logged and the loop continues
                            ' with the next item.
                            para.OnCollect(New ElementPair(listItem, webRelatedListNode))
                        Catch _ex As System.Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectListItemsTitle(), _
                                                     _ex.Message)
                        Finally
                            listItem = Nothing
                        End Try
                    Next
                End If
            End If
        Catch _soapEx As SoapException
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectListItemsTitle(), _soapEx.Message, _
                                                _soapEx.Detail.InnerText)
            Throw New AreaException(StringTable.CollectListItemsFaultText(), _soapEx)
        Catch _ex As System.Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.CollectListItemsTitle(), _
                                                _ex.Message)
        Finally
            webRelatedListNode = Nothing
            listNode = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs a depth-first search below areaGuid for the sub-area whose WebUrl equals Weburl,
    ''' ignoring case. Each child is compared and then searched recursively before its next sibling,
    ''' so the first match in that order wins; areaGuid itself is never compared. An empty Weburl
    ''' returns areaGuid unchanged, and Guid.Empty means no match was found or the sub-areas could
    ''' not be listed.
    ''' </summary>
    Friend Function FindAreaGuidByUrl(ByVal areaService As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaService, ByVal areaGuid As Guid, ByVal Weburl As String) As Guid
        If Weburl = String.Empty Then
            Return areaGuid
        Else
            Try
                ' If GetSubAreas itself fails, the error is logged and the method falls through to
                ' return Guid.Empty.
                Dim _subAreas() As Guid = areaService.GetSubAreas(areaGuid)
                For Each _subareaItems As Guid In _subAreas
                    ' A failure while reading one sub-area is logged, and the search continues
                    ' with the next sibling.
                    Try
                        Dim _areainfo As Pelvera.Office.SharePoint.Remoting.AreaManagement.AreaData = areaService.GetAreaData(_subareaItems)
                        If String.Compare(Weburl, _areainfo.WebUrl, True) = 0 Then
                            Return _subareaItems
                        Else
                            ' Example: root R has children A and B, and A has a child C whose
                            ' WebUrl matches. A fails the comparison, the recursive call on A
                            ' finds C and returns it, and B is never queried. A recursive call
                            ' returning Guid.Empty lets the loop move to the next sibling.
                            Dim _areaguid As Guid = FindAreaGuidByUrl(areaService, _subareaItems, Weburl)
                            If Not _areaguid.Equals(Guid.Empty) Then
                                Return _areaguid
                            End If
                        End If
                    Catch _ex As System.Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.FindAreaTitle(), _
                                                          StringTable.SubAreaErrorText(), _ex.Message)
                    End Try
                Next
            Catch _ex As System.Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.LogSourceText(), StringTable.FindAreaTitle(), _
                                                _ex.Message)
            End Try

        End If
        Return Guid.Empty
    End Function

End Class

End Namespace
