' Talks to a SharePoint server over HTTP for a SharePointRequestClient, whose credentials and
' forms cookie go onto nearly every request. Remote procedures are called by wrapping a
' StringTable template in an envelope and posting it through SendSiteRequest or a SendRequest
' overload. Each of those leaves the decoded reply, or the server's error text, in the shared
' outputMessage field. The calling methods then either throw that text or parse it with
' ProcessResult, ProcessResultSet, ProcessUserResult or ParseRecordFields. Query-string requests
' instead buffer their reply in _response, which the QueryXml and Load methods load into an
' XmlDocument and turn into records with ReadRows. ReadClientVersion fills _siteInfo and _version,
' which change the envelope's version text and how replies are decoded, and because outputMessage,
' _response and _records are rewritten by each call, results must be read before the next call on
' the same instance.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Xml
Imports App.Embedded
Imports App.SharePointFiles
Imports LogHost

Namespace SharePointSync
    ''' <summary>
    ''' Sharepoint Object Service Interface class.
    ''' </summary>
    Public Class RemoteApiClient

#Region " Properties "

        ''' <summary>
        ''' Shared result slot for every request helper. It holds the whole decoded reply after
        ''' success, the text of the reply's error node when one is present, or an exception message
        ''' after a failure. Callers read it straight after their own SendRequest call, either to
        ''' parse it or to throw it as the exception message.
        ''' </summary>
        Private outputMessage As String
        ''' <summary>
        ''' The text form of _siteInfo, set only by ReadClientVersion. While it is Nothing or empty,
        ''' SendRequest envelopes carry DefaultVersionText and SendSiteRequest envelopes carry an
        ''' empty string.
        ''' </summary>
        Private _version As String
        ''' <summary>
        ''' Stays Nothing until ReadClientVersion succeeds. IsVersionSupported reads it, and that
        ''' flag is passed to DecodeHtmlEntities for every envelope reply.
        ''' </summary>
        Private _siteInfo As SiteInfo
        ''' <summary>
        ''' Captured once from the request client in the constructor. It is used as both request and
        ''' proxy credentials.
        ''' </summary>
        Private _credentials As ICredentials
        ''' <summary>
        ''' Source of the credentials, and of the forms cookie that ApplyFormsCookie puts on each
        ''' request before it is sent.
        ''' </summary>
        Private _requestClient As SharePointRequestClient
        ''' <summary>
        ''' Name of the field that GetRecordDictionaryByPage and GetRecordTablePaged copy from a
        ''' paging query into the records. The same text is also passed as the startPosition
        ''' argument of that paging query.
        ''' </summary>
        Private _mergeKey As String = StringTable.DecodedText383()
        ''' <summary>
        ''' Internal names of fields that CollectBooleanFields found to be boolean. The list is
        ''' filled only while it is empty, so the first reply that ReadRows sees decides it for the
        ''' rest of this instance's life.
        ''' </summary>
        Private _booleanFields As New List(Of String)()
        ''' <summary>
        ''' Holds the fully buffered reply of the last query-string request as a StringReader, so
        ''' the XML can be loaded after the connection is closed. A failed request leaves the
        ''' previous reader in place, and loading consumes the reader.
        ''' </summary>
        Private _response As TextReader = TextReader.Null
        ''' <summary>
        ''' Target of the one-argument ReadRows. Each Load method replaces it with a new dictionary
        ''' and returns that same object, so the caller's result is this field until the next load.
        ''' </summary>
        Private _records As Dictionary(Of String, Hashtable) = Nothing
#End Region

#Region " Method "

        ''' <summary>
        ''' Keeps the client for its cookie handling and copies the credentials object it reports
        ''' now. A different object assigned to the client later is not seen here.
        ''' </summary>
        Friend Sub New(ByVal client As SharePointRequestClient)

            _requestClient = client
            _credentials = _requestClient.Credentials

        End Sub

        ''' <summary>
        ''' Calls a list function on the server and returns the result as a name value collection.
        ''' </summary>
        ''' <param name="siteUrl">Server url</param>
        ''' <param name="listName">List name</param>
        ''' <param name="result">(Reference) Result as NameValueCollection</param>
        ''' <returns>Returns true if more than one value was returned</returns>
        ''' <remarks></remarks>
        Friend Function QueryCollection(ByVal siteUrl As String, ByVal listName As String, ByRef result As NameValueCollection) As Boolean
            ' Builds the ListQueryTemplate body with the encoded list name and sends it as
            ' ListQueryMethod with no file attached.
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.ListQueryTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            ' On failure, outputMessage holds either the server's error node text or the exception
            ' message, and that text becomes the thrown exception's message.
            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.ListQueryMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
               Throw New Exception(outputMessage)
            ' ProcessResult assigns a new collection to result, so any collection the caller
            ' passed in is discarded.
            ProcessResult(outputMessage, result)
            ' True only when at least two name/value pairs were parsed; a reply with a single
            ' field gives False even though it succeeded.
            Return (result.Count > 1)

        End Function

        ''' <summary>
        ''' Sends the same request as QueryCollection but parses the reply with ProcessResultSet. A
        ''' repeated name then keeps only its last value, values of the EncodedTypeText type are
        ''' rewritten, and the three-character type prefix is kept rather than removed. Failure
        ''' throws, and the result is True only for two or more fields.
        ''' </summary>
        Friend Function QuerySetCollection(ByVal siteUrl As String, ByVal listName As String, ByRef result As NameValueCollection) As Boolean
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.ListQueryTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.ListQueryMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
               Throw New Exception(outputMessage)
            ProcessResultSet(outputMessage, result)
            Return (result.Count > 1)

        End Function

        ''' <summary>
        ''' Same request as QueryCollection, parsed into a Hashtable. The Hashtable overload of
        ''' ProcessResult writes through the indexer into the caller's own table, so existing
        ''' entries stay and repeated names overwrite, last one winning.
        ''' </summary>
        Friend Function QueryHashtable(ByVal siteUrl As String, ByVal listName As String, ByRef result As Hashtable) As Boolean
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.ListQueryTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.ListQueryMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)
            ' result must be an existing table here, because this overload of ProcessResult does
            ' not create one.
            ProcessResult(outputMessage, result)
            Return (result.Count > 1)
        End Function

        ''' <summary>
        ''' Requests a list view through the query-string path instead of an envelope. The pairs are
        ''' added in the order BuildQueryString must emit them, and the reply goes to ReadRows.
        ''' Every failure, including the one thrown below, is caught and logged, so this method
        ''' returns False rather than throwing.
        ''' </summary>
        Friend Function QueryXmlRecords(ByVal siteUrl As String, ByVal listName As String, ByVal viewName As String, ByRef records As Hashtable) As Boolean
            Dim bReturn As Boolean
            Try
                Dim ConnectionString As NameValueCollection
                Dim xmlDoc As New XmlDocument()
                ' Stops the XmlDocument from fetching any external DTD or entity the server reply
                ' refers to while it loads.
                xmlDoc.XmlResolver = Nothing
                ConnectionString = New NameValueCollection()
                ' records is replaced before the request, so on any failure the caller receives an
                ' empty table, not its old contents.
                records = New Hashtable()
                ' The site URL is the name of the first pair, so BuildQueryString formats it
                ' through QueryStringFirstTemplate and it leads the URL; NameValueCollection keeps
                ' the insertion order.
                ConnectionString.Add(siteUrl, StringTable.QueryPagePath())
                ConnectionString.Add(StringTable.CommandParamName(), StringTable.CommandParamValue())
                ConnectionString.Add(StringTable.DecodeText604x8(), listName)
                ConnectionString.Add(StringTable.StartParamName(), StringTable.DecodeText10508x2())
                ConnectionString.Add(StringTable.FlagParamName(), StringTable.FlagParamValue())
                ConnectionString.Add(StringTable.ViewParamName(), viewName)
                ConnectionString.Add(StringTable.FormatParamName(), StringTable.FormatParamValue())

                ' This throw is caught by the handler below, logged, and turned into a False
                ' result.
                If (Not SendRequest(siteUrl, ConnectionString)) Then _
                    Throw New Exception(outputMessage)

                ' _response was just replaced by SendRequest with a reader over the full reply
                ' text.
                xmlDoc.Load(_response)
                ReadRows(xmlDoc, records)
                ' The two-argument ReadRows merges every row into one flat table, so this counts
                ' distinct field names, not rows.
                bReturn = (records.Count > 1)
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.QueryXmlLogSource(), ex.Message)
            End Try
            Return bReturn
        End Function

        ''' <summary>
        ''' Paged form of QueryXmlRecords. startPosition fills the StartParamName pair, rowLimit is
        ''' sent as text under ViewParamName, and one more DecodeText7966x20 pair is added. Errors
        ''' are logged and give False.
        ''' </summary>
        Friend Function QueryXmlPage(ByVal siteUrl As String, ByVal listName As String, ByVal rowLimit As Integer, ByRef records As Hashtable, ByVal startPosition As String) As Boolean
            Dim bReturn As Boolean
            Try
                Dim ConnectionString As NameValueCollection
                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                ConnectionString = New NameValueCollection()
                records = New Hashtable()
                ConnectionString.Add(siteUrl, StringTable.QueryPagePath())
                ConnectionString.Add(StringTable.CommandParamName(), StringTable.CommandParamValue())
                ConnectionString.Add(StringTable.DecodeText604x8(), listName)
                ConnectionString.Add(StringTable.StartParamName(), startPosition)
                ConnectionString.Add(StringTable.FlagParamName(), StringTable.FlagParamValue())
                ' CStr turns the row limit into plain digits, so 100 is sent as "100".
                ConnectionString.Add(StringTable.ViewParamName(), CStr(rowLimit))
                ConnectionString.Add(StringTable.DecodeText7966x20(), StringTable.DecodeText10508x2())
                ConnectionString.Add(StringTable.FormatParamName(), StringTable.FormatParamValue())

                If (Not SendRequest(siteUrl, ConnectionString)) Then _
                    Throw New Exception(outputMessage)

                xmlDoc.Load(_response)
                ReadRows(xmlDoc, records)
                bReturn = (records.Count > 1)
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.QueryXmlLogSource(), ex.Message)
            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' Same as QueryXmlPage with one more ExtraParamName pair, logged under its own source.
        ''' GetRecordDictionaryByPage calls it with _mergeKey as the start position.
        ''' </summary>
        Friend Function QueryXmlPageCurrent(ByVal siteUrl As String, ByVal listName As String, ByVal rowLimit As Integer, ByRef records As Hashtable, ByVal startPosition As String) As Boolean
            Dim bReturn As Boolean
            Try
                Dim ConnectionString As NameValueCollection
                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                ConnectionString = New NameValueCollection()
                records = New Hashtable()
                ConnectionString.Add(siteUrl, StringTable.QueryPagePath())
                ConnectionString.Add(StringTable.CommandParamName(), StringTable.CommandParamValue())
                ConnectionString.Add(StringTable.DecodeText604x8(), listName)
                ConnectionString.Add(StringTable.StartParamName(), startPosition)
                ConnectionString.Add(StringTable.FlagParamName(), StringTable.FlagParamValue())
                ConnectionString.Add(StringTable.ViewParamName(), CStr(rowLimit))
                ConnectionString.Add(StringTable.ExtraParamName(), StringTable.FormatParamValue())
                ConnectionString.Add(StringTable.DecodeText7966x20(), StringTable.DecodeText10508x2())
                ConnectionString.Add(StringTable.FormatParamName(), StringTable.FormatParamValue())

                If (Not SendRequest(siteUrl, ConnectionString)) Then _
                    Throw New Exception(outputMessage)

                xmlDoc.Load(_response)
                ReadRows(xmlDoc, records)
                bReturn = (records.Count > 1)
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.QueryXmlPageLogSource(), ex.Message)
            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' Sends ListCommandMethod with the list-query body. The reply body is ignored, and the
        ''' method either returns True or throws with outputMessage.
        ''' </summary>
        Friend Function ResetItem(ByVal siteUrl As String, ByVal listName As String) As Boolean

            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.ListQueryTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.ListCommandMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)
            Return True

        End Function

        ''' <summary>
        ''' Uploads the bytes of fileStream together with a parameter block built from properties.
        ''' It then reads the DecodedText359 field from the reply into itemKey. A request failure
        ''' throws; a reply without that field sets itemKey to MissingValueText and returns False.
        ''' </summary>
        Friend Function UploadFileAndReadKey(ByVal siteUrl As String, ByVal listName As String, ByVal fileStream As Stream, ByVal fileName As String, ByVal properties As NameValueCollection, ByRef itemKey As String) As Boolean

            Dim sb As New StringBuilder()

            Dim hasKey As Boolean = True

            ' The body starts with the method name, DecodeText5412x10 and the encoded file name,
            ' followed by the list, the optional parameter text and finally ParamXmlEnd.
            sb.AppendFormat(StringTable.UploadTemplate(), StringTable.UploadMethodName(), StringTable.DecodeText5412x10(), SharePointRequestClient.EncodeForSharePoint(fileName))
            sb.AppendFormat(StringTable.UploadListTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oOutput As NameValueCollection
            Dim strparamXML As String = GetParamXML(properties)
            ' The DecodedText341 separator goes in front of the parameter text only when
            ' GetParamXML returned something, so an empty result adds no stray separator.
            If strparamXML <> "" Then strparamXML = StringTable.DecodedText341() + strparamXML
            sb.Append(strparamXML + StringTable.ParamXmlEnd())

            ' This overload copies the stream from its current position after the envelope, in the
            ' same request body. The caller keeps ownership of the stream, which is neither
            ' rewound nor closed here.
            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.UploadMethod(), sb.ToString(), fileStream)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            oOutput = New NameValueCollection()
            ProcessResult(outputMessage, oOutput)

            ' AllKeys is searched, so a field that is present but has an empty value still counts
            ' as a key.
            If Array.IndexOf(oOutput.AllKeys, StringTable.DecodedText359()) <> -1 Then
                itemKey = oOutput(StringTable.DecodedText359())
            Else
                itemKey = StringTable.MissingValueText()
                hasKey = False
            End If

            ' The local collection is emptied and dropped once the key has been read, since
            ' nothing else holds it.
            oOutput.Clear() : oOutput = Nothing
            Return hasKey
        End Function

        ''' <summary>
        ''' Same upload as UploadFileAndReadKey, except that the reply is parsed by ProcessResultSet
        ''' into properties itself. After the call, properties holds the server's reply fields, not
        ''' the values that were sent.
        ''' </summary>
        Friend Function UploadFileAndReadValue(ByVal siteUrl As String, ByVal listName As String, ByVal fileStream As Stream, ByVal fileName As String, ByRef properties As NameValueCollection, ByRef itemKey As String) As Boolean

            Dim sb As New StringBuilder()

            Dim hasKey As Boolean = True
            sb.AppendFormat(StringTable.UploadTemplate(), StringTable.UploadMethodName(), StringTable.DecodeText5412x10(), SharePointRequestClient.EncodeForSharePoint(fileName))
            sb.AppendFormat(StringTable.UploadListTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))
            Dim strparamXML As String = GetParamXML(properties)
            If strparamXML <> "" Then strparamXML = StringTable.DecodedText341() + strparamXML
            sb.Append(strparamXML + StringTable.ParamXmlEnd())

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.UploadMethod(), sb.ToString(), fileStream)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            ' ProcessResultSet keeps the three-character type prefix on values, which is why the
            ' key is trimmed below.
            ProcessResultSet(outputMessage, properties)

            If Array.IndexOf(properties.AllKeys, StringTable.DecodedText359()) <> -1 Then
                itemKey = properties(StringTable.DecodedText359())
                ' When the third character is '|', the first three characters are dropped, so
                ' "ab|17" becomes "17". The index needs a key of at least three characters.
                If (itemKey(2) = "|"c) Then itemKey = itemKey.Substring(3)
            Else
                itemKey = StringTable.MissingValueText()
                hasKey = False
            End If

            Return hasKey
        End Function

        ''' <summary>
        ''' Downloads a file with an envelope request. The reply's XML header is parsed into
        ''' properties, and the raw bytes after it are written to fileStream. itemKey is sent when
        ''' it is not MissingValueText, and it is replaced by the key from the reply; when the reply
        ''' has no key, the method returns False.
        ''' </summary>
        Friend Function DownloadFileToStream(ByVal siteUrl As String, ByVal fileUrl As String, ByRef properties As NameValueCollection, ByRef fileStream As Stream, ByRef itemKey As String) As Boolean

            Dim sb As New StringBuilder()
            Dim bReturn As Boolean
            Dim strHeader As String = ""
            bReturn = True
            sb.AppendFormat(StringTable.FileRequestTemplate(), SharePointRequestClient.EncodeForSharePoint(fileUrl))
            ' IIf evaluates both branches, and the key-prefixed text is used only when an actual
            ' key is known; otherwise the option is sent empty.
            sb.AppendFormat(StringTable.FileOptionsTemplate(), StringTable.FileOptionName(), IIf(itemKey = StringTable.MissingValueText(), "", StringTable.FileKeyPrefix() + itemKey))

            ' This overload splits the reply: the header text ends up in outputMessage and
            ' strHeader, and the remaining bytes go to fileStream, which is rewound to position 0.
            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.DownloadMethod(), sb.ToString(), fileStream, strHeader)
            If Not oResult Then _
                Throw New Exception(outputMessage)
            ' ProcessResult assigns a new collection, so whatever properties held before is
            ' replaced by the header fields.
            ProcessResult(outputMessage, properties)

            If Array.IndexOf(properties.AllKeys, StringTable.DecodedText359()) <> -1 Then
                itemKey = properties(StringTable.DecodedText359())
            Else
                itemKey = StringTable.MissingValueText()
                bReturn = False
            End If

            Return bReturn
        End Function

        ''' <summary>
        ''' Like DownloadFileToStream, but the file bytes go to writer and are flushed chunk by
        ''' chunk. The writer is not rewound.
        ''' </summary>
        Friend Function DownloadFileToWriter(ByVal siteUrl As String, ByVal fileUrl As String, ByRef properties As NameValueCollection, ByVal writer As BinaryWriter, ByRef itemKey As String) As Boolean

            Dim sb As New StringBuilder()
            Dim bReturn As Boolean
            Dim strHeader As String = ""
            bReturn = True
            sb.AppendFormat(StringTable.FileRequestTemplate(), SharePointRequestClient.EncodeForSharePoint(fileUrl))
            sb.AppendFormat(StringTable.FileOptionsTemplate(), StringTable.FileOptionName(), IIf(itemKey = StringTable.MissingValueText(), "", StringTable.FileKeyPrefix() + itemKey))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.DownloadMethod(), sb.ToString(), writer, strHeader)
            If Not oResult Then _
                Throw New Exception(outputMessage)
            ProcessResult(outputMessage, properties)

            If Array.IndexOf(properties.AllKeys, StringTable.DecodedText359()) <> -1 Then
                itemKey = properties(StringTable.DecodedText359())
            Else
                itemKey = StringTable.MissingValueText()
                bReturn = False
            End If

            Return bReturn
        End Function

        ''' <summary>
        ''' Fetches fileUrl directly, with no envelope. It returns True or throws with the exception
        ''' message that SendRequest stored.
        ''' </summary>
        Friend Function DownloadToWriter(ByVal fileUrl As String, ByVal writer As BinaryWriter) As Boolean

            Dim bReturn As Boolean
            bReturn = True
            If Not SendRequest(fileUrl, writer) Then _
                Throw New Exception(outputMessage)
            Return bReturn
        End Function

        ''' <summary>
        ''' Direct fetch into fileStream, which is rewound afterwards. The Object returned by this
        ''' SendRequest overload holds the Boolean result, so Not works on it at run time.
        ''' </summary>
        Friend Function DownloadToStream(ByVal fileUrl As String, ByRef fileStream As Stream) As Boolean

            Dim bReturn As Boolean = True
            If Not SendRequest(fileUrl, fileStream) Then _
                Throw New Exception(outputMessage)
            Return bReturn
        End Function

        ''' <summary>
        ''' Posts one form field inside the FormPostMethod envelope. It returns True or throws, and
        ''' the reply text is not parsed.
        ''' </summary>
        Friend Function PostEncodedForm(ByVal siteUrl As String, ByVal fieldName As String, ByVal fieldValue As String) As Boolean

            Dim sb As New StringBuilder()
            ' The joined text is the format string, with no arguments. UrlEncode turns braces in
            ' the name or value into percent escapes, so they cannot be read as format items.
            sb.AppendFormat(StringTable.FormFieldStart() + HttpUtility.UrlEncode(fieldName) + StringTable.FormFieldSeparator() + HttpUtility.UrlEncode(fieldValue) + StringTable.FormFieldEnd())

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.FormPostMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Return True

        End Function

        ''' <summary>
        ''' Sends the list name and the GetUserParamXML block. From the reply's user section it
        ''' reads two fields, DecodedText359 into itemKey and DecodedText390 into itemValue.
        ''' </summary>
        Friend Function LookupUserFields(ByVal siteUrl As String, ByVal listName As String, ByVal properties As NameValueCollection, ByRef itemKey As String, ByRef itemValue As String) As Boolean

            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.UserLookupTemplate(), SharePointRequestClient.EncodeForSharePoint(listName), GetUserParamXML(properties))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.UserLookupMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Dim oOutput As New NameValueCollection()
            ' ProcessUserResult starts at UserResultStartTag instead of the usual result tag;
            ' otherwise it scans the reply the same way.
            ProcessUserResult(outputMessage, oOutput)

            If Array.IndexOf(oOutput.AllKeys, StringTable.DecodedText359()) <> -1 Then
                itemKey = oOutput(StringTable.DecodedText359())
            Else
                itemKey = StringTable.MissingValueText()
            End If

            ' Each missing field falls back to MissingValueText on its own, so a reply can yield a
            ' key with no value, or the other way round.
            If Array.IndexOf(oOutput.AllKeys, StringTable.DecodedText390()) <> -1 Then
                itemValue = oOutput(StringTable.DecodedText390())
            Else
                itemValue = StringTable.MissingValueText()
            End If

            oOutput.Clear() : oOutput = Nothing
            ' Unlike the upload and download methods, missing fields never turn the result to
            ' False; only a failed request ends the call early, by throwing.
            Return True
        End Function

        ''' <summary>
        ''' Fire-and-check call. The ActionTemplate body is sent, any reply without an error node
        ''' counts as success, and its content is ignored.
        ''' </summary>
        Friend Function RequestAction(ByVal siteUrl As String, ByVal listName As String) As Boolean

            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.ActionTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.ActionMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Return True

        End Function

        ''' <summary>
        ''' Sends the encoded list and Id through PairTemplate. It returns True or throws with
        ''' outputMessage.
        ''' </summary>
        Friend Function SendRequestPair(ByVal siteUrl As String, ByVal list As String, ByVal Id As String) As Boolean

            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.PairTemplate(), SharePointRequestClient.EncodeForSharePoint(list), SharePointRequestClient.EncodeForSharePoint(Id))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.PairMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Return True

        End Function

        ''' <summary>
        ''' Sends CommandTemplate with the encoded list name. It returns True or throws, and the
        ''' reply content is not read.
        ''' </summary>
        Friend Function SendSimpleCommand(ByVal siteUrl As String, ByVal listName As String) As Boolean

            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.CommandTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.CommandMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Return True

        End Function

        ''' <summary>
        ''' Sends NotificationTemplate with the encoded list name through NotificationMethod. It
        ''' returns True or throws with outputMessage.
        ''' </summary>
        Friend Function CheckOut(ByVal siteUrl As String, ByVal listName As String) As Boolean
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.NotificationTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))

            Dim oResult As Boolean = SendRequest(siteUrl, StringTable.NotificationMethod(), sb.ToString(), Nothing)
            If Not oResult Then _
                Throw New Exception(outputMessage)

            Return True

        End Function

        ''' <summary>
        ''' Goes through SendSiteRequest, the site service path, with an empty parameter block. Four
        ''' integers are read from the reply to build the SiteInfo, and from then on every envelope
        ''' carries _version.
        ''' </summary>
        Friend Function ReadClientVersion(ByVal siteUrl As String) As SiteInfo
            If SendSiteRequest(siteUrl, StringTable.VersionMethod(), "") Then

                ' A node that is missing gives "" from GetNodevalue, and Integer.Parse then throws
                ' FormatException. That exception leaves this method, and _siteInfo keeps its
                ' previous value.
                _siteInfo = New SiteInfo(Integer.Parse(GetNodevalue(outputMessage, StringTable.VersionNode1())), Integer.Parse(GetNodevalue(outputMessage, StringTable.VersionNode2())), _
                                        Integer.Parse(GetNodevalue(outputMessage, StringTable.VersionNode3())), Integer.Parse(GetNodevalue(outputMessage, StringTable.VersionNode4())))
                ' Setting these two fields changes later requests: SendRequest stops sending
                ' DefaultVersionText, and IsVersionSupported may turn False.
                _version = _siteInfo.ToString
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.VersionLogSource(), _version.ToString())
                Return _siteInfo
            Else
                Throw New Exception(outputMessage)
            End If
        End Function

        ''' <summary>
        ''' Asks the site service which web holds pageUrl. ReturnUrl is built from the page's
        ''' scheme, host and port plus the web's path, and webId is taken from the reply,
        ''' URL-decoded.
        ''' </summary>
        Friend Sub ResolveBaseUrl(ByVal siteUrl As String, ByVal pageUrl As String, ByRef ReturnUrl As String, ByRef webId As String)

            Dim sb As StringBuilder
            ' The two-argument Uri constructor with True keeps the path exactly as written,
            ' without escaping it again.
            Dim uri As System.Uri = New Uri(pageUrl, True)
            sb = New StringBuilder()
            sb.AppendFormat(StringTable.UrlLookupTemplate(), SharePointRequestClient.EncodeForSharePoint(uri.AbsolutePath))
            If (SendSiteRequest(siteUrl, StringTable.UrlLookupMethod(), sb.ToString())) Then

                ' GetLeftPart(Authority) keeps only the scheme, host and port, with no path.
                ReturnUrl = uri.GetLeftPart(UriPartial.Authority)
                Dim wrurl As String = GetNodevalue(outputMessage, StringTable.WebUrlNode())
                ' RootPathText means the web sits at the server root, so nothing is appended.
                ' Otherwise a path such as "/sites/a" is appended, giving the host part followed
                ' by "/sites/a".
                If wrurl <> StringTable.RootPathText() Then
                    ReturnUrl = ReturnUrl + wrurl
                End If

                webId = HttpUtility.UrlDecode(GetNodevalue(outputMessage, StringTable.WebIdNode()))
            Else
                ' Both outputs are cleared before throwing, so the caller's variables hold empty
                ' strings even though the exception propagates.
                ReturnUrl = ""
                webId = ""
                Throw New Exception(outputMessage)
            End If

        End Sub

        ''' <summary>
        ''' Standalone form post that bypasses the shared helpers. It sends no forms cookie,
        ''' performs no error-node check and catches nothing, so exceptions reach the caller and the
        ''' raw reply text is returned unchanged.
        ''' </summary>
        <Obsolete()> _
        Friend Function PostFormAndReadResponse(ByVal siteUrl As String, ByVal value As String) As String
            Dim urlstr As String = siteUrl + StringTable.ServicePath()
            Dim xmlRequest As Byte()
            Dim enc As ASCIIEncoding
            Dim totalPackagesSent As Integer

            ' The value is URL-encoded and placed between FormValueStart and FormValueEnd, then
            ' turned into bytes with ASCIIEncoding.
            Dim paramValueXml As String = StringTable.FormValueStart() + HttpUtility.UrlEncode(value) + StringTable.FormValueEnd()
            enc = New ASCIIEncoding()

            xmlRequest = enc.GetBytes(paramValueXml)
            ' The byte count is taken from the string's length, which matches the ASCII byte array
            ' when each character encodes to one byte.
            Dim paramValueLength As Long = paramValueXml.Length

            ' Create a HttpWebRequest object
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(urlstr), HttpWebRequest)
            ' Headers go out first, and the body follows after the server's 100-Continue. The
            ' setting lives on the ServicePoint, which .NET shares among requests to the same
            ' host.
            request.ServicePoint.Expect100Continue = True

            request.Method = StringTable.PostMethod()

            ' ContentType is given the same value as the SOAP action header.
            request.ContentType = StringTable.SoapActionValue()
            request.Headers.Add(StringTable.SoapActionHeader(), StringTable.SoapActionValue())
            ' Uses the public Credentials property, which returns the object captured at
            ' construction.
            request.Credentials = Credentials

            Dim requestStream As Stream = request.GetRequestStream()

            totalPackagesSent = 0
            ' Writes the body in 4096-byte slices. For a 10000-byte body this means 4096 bytes at
            ' offset 0, 4096 at offset 4096, and then the remaining 1808 at offset 8192.
            While (paramValueLength > 0)
                If (paramValueLength > 4096) Then
                    requestStream.Write(xmlRequest, totalPackagesSent, 4096)

                    paramValueLength -= 4096
                    totalPackagesSent += 4096
                Else
                    requestStream.Write(xmlRequest, totalPackagesSent, Convert.ToInt32(paramValueLength))
                    Exit While
                End If
            End While

            ' Close the Request Stream before sending the HTTP Request
            requestStream.Close()

            ' GetResponse throws WebException for HTTP error statuses, and with no handler here
            ' that exception reaches the caller.
            Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)

            Dim responseStream As Stream = response.GetResponseStream()

            Dim reader As New StreamReader(responseStream)

            Dim result As String = reader.ReadToEnd()

            reader.Close()
            responseStream.Close()

            Return result
        End Function

        ''' <summary>
        ''' Sends RawResponseMethod with the encoded list name and returns the whole decoded reply
        ''' text without parsing it. The GetRecord methods slice rows out of that text themselves.
        ''' </summary>
        Friend Function FetchRawResponse(ByVal siteUrl As String, ByVal listName As String) As String
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.FileRequestTemplate(), SharePointRequestClient.EncodeForSharePoint(listName))
            If Not SendRequest(siteUrl, StringTable.RawResponseMethod(), sb.ToString(), Nothing) Then
                Throw New Exception(outputMessage)
            End If
            Return outputMessage
        End Function

        ''' <summary>
        ''' Parses one result element's attribute text into fields and returns Nothing when there is
        ''' nothing to read. Each name/value pair is cut out at fixed character offsets from
        ''' AttributeMarker positions. Fields are added with Add, so a name that repeats throws
        ''' inside the loop; that field is logged and skipped. When parsing runs, the boxed value
        ''' True is returned.
        ''' </summary>
        Friend Shared Function ParseRecordFields(ByVal source As String, ByRef fields As Hashtable) As Object
            Dim position As Integer
            Dim startTag As String = StringTable.ResultStartTag()
            ' Without ResultStartTag the text holds no result, and fields is left untouched.
            position = source.IndexOf(startTag)
            If -1 = position Then
                Return Nothing
            End If
            source = source.Substring(position + startTag.Length)
            If source.IndexOf(StringTable.AttributeMarker()) = -1 Then
                Return Nothing
            End If
            ' Keeps the text from one character before the first marker. The next line drops that
            ' character again and also cuts off everything from the last ElementEnd onward, so the
            ' source then starts at a marker.
            source = source.Substring(source.IndexOf(StringTable.AttributeMarker()) - 1)
            source = source.Substring(1, source.LastIndexOf(StringTable.ElementEnd()) - 1)

            Dim text As String
            Dim typeCode As String
            While source <> ""
                Try
                    ' The search starts at index 2 so that the marker at the head of the text is
                    ' not found again.
                    position = source.IndexOf(StringTable.AttributeMarker(), 2)
                    ' A line too short for a name is passed over; with no further marker the list ends.
                    If position < 6 Then source = If(position < 0, "", source.Substring(position)) : Continue While
                    ' The name lies between offset 6 and the next marker. With the next marker at
                    ' 15, the name is the nine characters at 6–14, which are then trimmed and
                    ' HTML-decoded.
                    text = source.Substring(6, position - 6)
                    text = HttpUtility.HtmlDecode(text.Trim())

                    ' Skips two characters past the marker that was found; the value search then
                    ' starts from there.
                    source = source.Substring(position + 2)
                    position = source.IndexOf(StringTable.AttributeMarker())
                    Dim value As String
                    ' When no marker follows, this is the last field. Its value runs from offset 4
                    ' to the first ElementEnd or, without one, to the end, and the loop then ends.
                    If -1 = position Then
                        position = source.IndexOf(StringTable.ElementEnd())
                        If -1 = position Then
                            If source.StartsWith(StringTable.ValuePrefix()) Then
                                value = source.Substring(4)
                            Else
                                value = source
                            End If
                        Else
                            value = source.Substring(4, position - 4)
                        End If
                        source = ""
                    Else
                        ' With the next marker at 24, the value is the 20 characters at 4–23, and
                        ' the text restarts at that marker for the next field.
                        value = source.Substring(4, position - 4)
                        source = source.Substring(position)
                    End If

                    If Not String.IsNullOrEmpty(value) Then
                        ' The first character is taken as the type code, before any prefix is
                        ' removed below.
                        typeCode = value.Substring(0, 1)
                        If (value.Length > 2 AndAlso value.ToString()(2) = "|"c) Then
                            value = HttpUtility.HtmlDecode(value.Substring(3))
                        End If
                    End If
                    ' Values of SpecialTypeText lose their last six characters, with a floor of
                    ' zero: a 10-character value keeps 4, and a 5-character value becomes "".
                    If typeCode = StringTable.SpecialTypeText() Then
                        Dim currentlen As Integer = value.Length - 6
                        If (currentlen < 0) Then currentlen = 0

                        value = value.ToString().Substring(0, currentlen)
                    End If

                    ' Hashtable.Add throws on a name already present. The handler below logs it
                    ' and the scan goes on with the next field.
                    fields.Add(text.Trim(), value.Trim())
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ParseRecordLogSource(), ex.Message)
                End Try
            End While
            ' True is returned as a boxed Object to fit the Object return type, which can also be
            ' Nothing.
            Return True
        End Function

        ''' <summary>
        ''' SendSiteRequest and every envelope SendRequest pass this flag to DecodeHtmlEntities, so
        ''' a successful ReadClientVersion can change how every later reply is decoded.
        ''' </summary>
        Friend ReadOnly Property IsVersionSupported() As Boolean
            Get
                ' The property returns True until a version has been read. It returns False only
                ' once the server reports a VersionFamily of SharePoint2010 or later.
                If _siteInfo IsNot Nothing AndAlso _siteInfo.VersionFamily >= Pelvera.Office.SharePoint.Remoting.SPVersionFamily.SharePoint2010 Then
                    Return False
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds records keyed by display name rather than internal name. First a map from
        ''' internal name to display name is read from the first FieldsElementName element; then
        ''' each row keeps only the attributes found in that map. Rows go into _records, so a Load
        ''' method must have created it first.
        ''' </summary>
        Private Sub ReadMappedRows(ByVal xmlDoc As XmlDocument)
            Dim HashItems As New Hashtable()
            Dim oFieldAttributes As New Hashtable()

            Try
                ' Only the first matching element is used. When there is none, the cast or the
                ' loop throws, the map stays empty, and every row then yields no mapped fields.
                Dim fieldNodes As XmlNodeList = xmlDoc.GetElementsByTagName(StringTable.FieldsElementName())
                Dim fieldsElement As XmlElement = DirectCast(fieldNodes(0), XmlElement)

                For Each FieldsItem As XmlElement In fieldsElement
                    ' A repeated internal name makes Add throw, which is caught below and ends the
                    ' map at that point.
                    HashItems.Add(FieldsItem.Attributes(StringTable.NameAttribute()).Value, FieldsItem.Attributes(StringTable.DisplayNameAttribute()).Value)
                Next
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ReadRowsLogSource(), StringTable.FieldsLogText(), ex.Message)
            End Try

            Try
                Dim ListItems As XmlNodeList = xmlDoc.GetElementsByTagName(StringTable.RowElementName())
                For Each RowsItem As XmlElement In ListItems
                    oFieldAttributes = New Hashtable()

                    'ColumnName, InternalName, Value
                    For oFieldIndex As Integer = 0 To RowsItem.Attributes.Count - 1
                        ' Attributes without a field definition are left out, and for two
                        ' attributes with the same display name the first one in the row wins.
                        If HashItems.ContainsKey(RowsItem.Attributes(oFieldIndex).Name) Then
                            Dim oColumnName As String = CStr(HashItems(RowsItem.Attributes(oFieldIndex).Name))
                            If Not oFieldAttributes.ContainsKey(oColumnName) Then

                                ' The DecodedText353 column is also stored a second time under
                                ' IdFieldName, so the row can be found by either name.
                                If (oColumnName = StringTable.DecodedText353()) Then
                                    oFieldAttributes.Add(oColumnName, RowsItem.Attributes(oFieldIndex).Value)
                                    oFieldAttributes.Add(StringTable.IdFieldName(), RowsItem.Attributes(oFieldIndex).Value)
                                Else
                                    oFieldAttributes.Add(oColumnName, RowsItem.Attributes(oFieldIndex).Value)
                                End If

                            End If
                        End If
                    Next
                    ' The row key is DecodeText674x2 followed by the DecodedText353 value.
                    Dim rowIDvalue As String = CStr(oFieldAttributes(StringTable.DecodedText353()))
                    ' A second row with the same id makes Add throw. The handler below then logs
                    ' it and skips all rows that remain.
                    _records.Add(StringTable.DecodeText674x2() + rowIDvalue, oFieldAttributes)
                Next
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ReadRowsLogSource(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Records the Name attribute of each field element whose inner XML contains
        ''' BooleanTypeText. InnerXml covers only the element's children, not its own attributes, so
        ''' the text must appear inside the element.
        ''' </summary>
        Private Sub CollectBooleanFields(ByVal fieldNodes As XmlNodeList)
            Try
                If fieldNodes.Count > 0 Then
                    For Each fieldElement As XmlElement In fieldNodes
                        ' The test is a plain substring search on the serialized child markup,
                        ' case-sensitive.
                        If fieldElement.InnerXml.Contains(StringTable.BooleanTypeText()) Then
                            _booleanFields.Add(fieldElement.GetAttribute(StringTable.NameAttribute()))
                        End If
                    Next
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.BooleanFieldsLogSource(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Turns every row element into a Hashtable of mapped field names and values and adds it to
        ''' _records. Field names pass through MapFieldName, values through StripValuePrefix, and
        ''' boolean fields become "True" or "False".
        ''' </summary>
        Private Sub ReadRows(ByVal xmlDoc As XmlDocument)
            Dim oFieldAttributes As New Hashtable()
            Dim oFieldName As String
            Dim oFieldValue As String

            Try
                Dim ListItems As XmlNodeList = xmlDoc.GetElementsByTagName(StringTable.RowElementName())
                ' Boolean fields are collected only once per instance, from the first reply whose
                ' list is non-empty.
                If _booleanFields.Count <= 0 Then _
                    CollectBooleanFields(xmlDoc.GetElementsByTagName(StringTable.FieldElementName()))

                If ListItems.Count > 0 Then
                    'loop all rows inside listitems
                    For Each RowsItem As XmlElement In ListItems

                        oFieldAttributes = New Hashtable()
                        'reading the field name and field value from node
                        For oFieldIndex As Integer = 0 To RowsItem.Attributes.Count - 1

                            ' Mapping happens per attribute, so two different internal names can
                            ' end up under one key; the first attribute in the row then wins.
                            oFieldName = MapFieldName(RowsItem.Attributes(oFieldIndex).Name)
                            oFieldValue = StripValuePrefix(RowsItem.Attributes(oFieldIndex).Value)

                            ' The check uses the raw attribute name, which is also what
                            ' CollectBooleanFields stored. Only the two known texts are converted,
                            ' and any other value is kept as it is.
                            If _booleanFields.Contains(RowsItem.Attributes(oFieldIndex).Name) Then
                                If oFieldValue = StringTable.DecodeText740x2() Then
                                    oFieldValue = CStr(False)
                                ElseIf oFieldValue = StringTable.DecodedText421() Then
                                    oFieldValue = CStr(True)
                                End If
                            End If

                            ' Keeps the first value for each mapped name, so a later attribute
                            ' that maps to the same name is dropped silently.
                            If Not oFieldAttributes.ContainsKey(oFieldName) Then _
                                oFieldAttributes.Add(oFieldName, oFieldValue)
                        Next
                        ' The key is read under DecodedText359, the name MapFieldName gives to the
                        ' id field.
                        Dim rowIDvalue As String = CStr(oFieldAttributes(StringTable.DecodedText359()))
                        ' A duplicate key makes Add throw, and the single handler below then stops
                        ' all remaining rows, not just this one.
                        _records.Add(StringTable.DecodeText674x2() + rowIDvalue, oFieldAttributes)
                    Next
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ReadRowsLogSource(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Same field mapping and boolean conversion as the one-argument ReadRows, but every row
        ''' writes into the caller's single table. A field is taken from the first row that has it;
        ''' later rows only add names not seen before.
        ''' </summary>
        Private Sub ReadRows(ByVal xmlDoc As XmlDocument, ByRef out As Hashtable)
            Dim oFieldName As String
            Dim oFieldValue As String

            Try
                Dim ListItems As XmlNodeList = xmlDoc.GetElementsByTagName(StringTable.RowElementName())
                If _booleanFields.Count <= 0 Then _
                    CollectBooleanFields(xmlDoc.GetElementsByTagName(StringTable.FieldElementName()))

                If ListItems.Count > 0 Then
                    'loop all rows inside listitems
                    For Each RowsItem As XmlElement In ListItems
                        'reading the field name and field value from node
                        For oFieldIndex As Integer = 0 To RowsItem.Attributes.Count - 1

                            oFieldName = MapFieldName(RowsItem.Attributes(oFieldIndex).Name)
                            oFieldValue = StripValuePrefix(RowsItem.Attributes(oFieldIndex).Value)

                            If _booleanFields.Contains(RowsItem.Attributes(oFieldIndex).Name) Then
                                If oFieldValue = StringTable.DecodeText740x2() Then
                                    oFieldValue = CStr(False)
                                ElseIf oFieldValue = StringTable.DecodedText421() Then
                                    oFieldValue = CStr(True)
                                End If
                            End If

                            ' out must be an existing table. Across several rows, first occurrence
                            ' wins, so the values are mostly those of the first row.
                            If Not out.ContainsKey(oFieldName) Then _
                                out.Add(oFieldName, oFieldValue)
                        Next
                    Next
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ReadRowsLogSource(), ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Turns a raw attribute name into the name used as a record key. The name is XML-decoded,
        ''' a leading DecodedText403 is removed, and then several alias groups are folded onto one
        ''' canonical name each. Comparisons ignore case except where noted.
        ''' </summary>
        Private Function MapFieldName(ByVal internalName As String) As String

            Dim oSharepointKey As String
            Dim OutPutvalue As String = String.Empty
            oSharepointKey = StringTable.DecodedText403()

            Try

                ' XmlConvert.DecodeName restores escaped characters, so "Due_x0020_Date" becomes
                ' "Due Date".
                OutPutvalue = XmlConvert.DecodeName(internalName)
                ' The StartsWith test only decides whether to proceed. Replace then removes every
                ' occurrence of the text, not just the leading one.
                If OutPutvalue.StartsWith(oSharepointKey, StringComparison.InvariantCulture) Then _
                    OutPutvalue = OutPutvalue.Replace(oSharepointKey, "")

                ' Branches are tested in order and the first match wins. Several branches list
                ' more than one spelling joined with Or, which evaluates every comparison.
                If String.Equals(OutPutvalue, StringTable.FieldAlias01(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText342()
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias02(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodeText40860x30()
                ElseIf String.Equals(OutPutvalue, StringTable.DecodeText7528x30(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodeText39454x22()
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias03(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.DecodedText338(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText356()
                ElseIf String.Equals(OutPutvalue, StringTable.DecodedText411(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.FieldAlias04(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText412()
                ElseIf String.Equals(OutPutvalue, StringTable.DecodedText386(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.FieldAlias05(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText385()
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias06(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.FieldAlias07(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodeText33206x58()
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias08(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.FieldAlias09(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.FieldAlias10(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText390()
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias11(), StringComparison.InvariantCultureIgnoreCase) Or String.Equals(OutPutvalue, StringTable.DecodedText381(), StringComparison.InvariantCultureIgnoreCase) Or OutPutvalue = StringTable.DecodeText29380x62() Then
                    Return OutPutvalue
                ElseIf String.Equals(OutPutvalue, StringTable.FieldAlias12(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.FieldTarget12()
                ElseIf String.Equals(OutPutvalue, StringTable.IdFieldName(), StringComparison.InvariantCultureIgnoreCase) Then
                    OutPutvalue = StringTable.DecodedText359()
                End If

            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.FieldNameLogSource(), ex.Message)
            End Try
            ' If DecodeName throws, the logged error leaves String.Empty as the result.
            Return OutPutvalue
        End Function

        ''' <summary>
        ''' Drops everything up to the first ValueDelimiter and the character after its start
        ''' position. With the delimiter at index 3, the text from index 5 on is kept; values
        ''' without it are returned as they are.
        ''' </summary>
        Private Function StripValuePrefix(ByVal value As String) As String

            If value.IndexOf(StringTable.ValueDelimiter()) >= 0 Then
                value = value.Substring(value.IndexOf(StringTable.ValueDelimiter()) + 2)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="outputMessage">XML String as answer from the server</param>
        ''' <param name="nvcResult">Result</param>
        ''' <remarks>
        ''' Process the Result and convert the string to namevalue collection.
        ''' </remarks>
        Private Sub ProcessResult(ByVal outputMessage As String, ByRef nvcResult As NameValueCollection)
            Dim iResult As Integer
            Dim strElementStart As String = StringTable.ResultStartTag()
            ' A new collection is always assigned, so even an early return leaves the caller with
            ' an empty collection rather than its old one.
            nvcResult = New NameValueCollection()
            iResult = outputMessage.IndexOf(strElementStart)
            If -1 = iResult Then
                Return
            End If

            outputMessage = outputMessage.Substring(iResult + strElementStart.Length)

            If outputMessage.IndexOf(StringTable.AttributeMarker()) = -1 Then
                Return
            End If

            ' Same two-step trim as in ParseRecordFields: from the first marker up to, but not
            ' including, the last ElementEnd.
            outputMessage = outputMessage.Substring(outputMessage.IndexOf(StringTable.AttributeMarker()) - 1)
            outputMessage = outputMessage.Substring(1, outputMessage.LastIndexOf(StringTable.ElementEnd()) - 1)

            Dim attributeName As String
            Dim attributeType As String
            While outputMessage <> ""
                Try
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker(), 2)
                    ' A line too short for a name is passed over; with no further marker the list ends.
                    If iResult < 6 Then outputMessage = If(iResult < 0, "", outputMessage.Substring(iResult)) : Continue While
                    attributeName = outputMessage.Substring(6, iResult - 6)
                    attributeName = HttpUtility.HtmlDecode(attributeName)

                    ' Two characters past the found marker position, the value begins; this
                    ' matches the offset used in ParseRecordFields.
                    outputMessage = outputMessage.Substring(iResult + 2)
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker())
                    Dim attributeValue As String
                    ' No further marker means this is the last pair. Its value ends at ElementEnd
                    ' or at the end of the text.
                    If -1 = iResult Then
                        iResult = outputMessage.IndexOf(StringTable.ElementEnd())
                        If -1 = iResult Then
                            If outputMessage.StartsWith(StringTable.ValuePrefix()) Then
                                attributeValue = outputMessage.Substring(4)
                            Else
                                attributeValue = outputMessage
                            End If
                        Else
                            attributeValue = outputMessage.Substring(4, iResult - 4)
                        End If
                        outputMessage = ""
                    Else
                        attributeValue = outputMessage.Substring(4, iResult - 4)
                        outputMessage = outputMessage.Substring(iResult)
                    End If

                    If Not String.IsNullOrEmpty(attributeValue) Then
                        ' The first character is the type code. When the third character is '|',
                        ' the three-character prefix is removed and the rest is HTML-decoded, so
                        ' "ab|x&amp;y" becomes "x&y".
                        attributeType = attributeValue.Substring(0, 1)
                        If (attributeValue.Length > 2 AndAlso attributeValue.ToString()(2) = "|"c) Then
                            attributeValue = HttpUtility.HtmlDecode(attributeValue.Substring(3))
                        End If
                    End If
                    If attributeType = StringTable.SpecialTypeText() Then
                        Dim currentlen As Integer = attributeValue.Length - 6
                        If (currentlen < 0) Then currentlen = 0

                        attributeValue = attributeValue.ToString().Substring(0, currentlen)

                    End If

                    ' NameValueCollection.Add keeps every value of a repeated name, and reading
                    ' that name returns the values joined by commas.
                    nvcResult.Add(attributeName.Trim(), attributeValue.Trim())
                Catch ex As Exception
                    ' A failing pair is logged. The text has already moved past it, so the loop
                    ' continues with the next marker.
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ProcessResultLogSource(), ex.Message)
                End Try
            End While
        End Sub

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="outputMessage">XML String as answer from the server</param>
        ''' <param name="nvcResult">Result</param>
        ''' <remarks>
        ''' Process the Result and convert the string to hash table.
        ''' </remarks>
        Private Sub ProcessResult(ByVal outputMessage As String, ByRef nvcResult As Hashtable)
            Dim iResult As Integer
            Dim strElementStart As String = StringTable.ResultStartTag()
            ' An early return here leaves the caller's table exactly as it was.
            iResult = outputMessage.IndexOf(strElementStart)
            If -1 = iResult Then
                Return
            End If

            outputMessage = outputMessage.Substring(iResult + strElementStart.Length)
            If outputMessage.IndexOf(StringTable.AttributeMarker()) = -1 Then
                Return
            End If
            outputMessage = outputMessage.Substring(outputMessage.IndexOf(StringTable.AttributeMarker()) - 1)
            outputMessage = outputMessage.Substring(1, outputMessage.LastIndexOf(StringTable.ElementEnd()) - 1)
            Dim attributeName As String
            Dim attributeType As String
            While outputMessage <> ""

                Try
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker(), 2)
                    ' A line too short for a name is passed over; with no further marker the list ends.
                    If iResult < 6 Then outputMessage = If(iResult < 0, "", outputMessage.Substring(iResult)) : Continue While
                    attributeName = outputMessage.Substring(6, iResult - 6)
                    attributeName = HttpUtility.HtmlDecode(attributeName.Trim())

                    outputMessage = outputMessage.Substring(iResult + 2)
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker())
                    Dim attributeValue As String
                    If -1 = iResult Then
                        iResult = outputMessage.IndexOf(StringTable.ElementEnd())
                        If -1 = iResult Then
                            If outputMessage.StartsWith(StringTable.ValuePrefix()) Then
                                attributeValue = outputMessage.Substring(4)
                            Else
                                attributeValue = outputMessage
                            End If
                        Else
                            attributeValue = outputMessage.Substring(4, iResult - 4)
                        End If
                        outputMessage = ""
                    Else
                        attributeValue = outputMessage.Substring(4, iResult - 4)
                        outputMessage = outputMessage.Substring(iResult)
                    End If

                    If Not String.IsNullOrEmpty(attributeValue) Then
                        attributeType = attributeValue.Substring(0, 1)
                        If (attributeValue.Length > 2 AndAlso attributeValue.ToString()(2) = "|"c) Then
                            attributeValue = HttpUtility.HtmlDecode(attributeValue.Substring(3))
                        End If
                    End If
                    If attributeType = StringTable.SpecialTypeText() Then
                        Dim currentlen As Integer = attributeValue.Length - 6
                        If (currentlen < 0) Then currentlen = 0

                        attributeValue = attributeValue.ToString().Substring(0, currentlen).Trim()

                    End If

                    ' Indexer assignment adds a missing key and overwrites an existing one, so it
                    ' never throws on duplicates the way Add does.
                    nvcResult(attributeName.Trim()) = attributeValue.Trim()

                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ProcessResultLogSource(), ex.Message)
                End Try

            End While
        End Sub

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="outputMessage">XML String as answer from the server</param>
        ''' <param name="nvcResult">Result</param>
        ''' <remarks>
        ''' Process the user result and convert the string to namevalue collection.
        ''' </remarks>
        Private Sub ProcessUserResult(ByVal outputMessage As String, ByRef nvcResult As NameValueCollection)
            Dim iResult As Integer
            ' The scan starts after UserResultStartTag, which LookupUserFields relies on to reach
            ' the user section of the reply.
            Dim strElementStart As String = StringTable.UserResultStartTag()
            nvcResult = New NameValueCollection()
            iResult = outputMessage.IndexOf(strElementStart)
            If -1 = iResult Then
                Return
            End If

            outputMessage = outputMessage.Substring(iResult + strElementStart.Length)

            If outputMessage.IndexOf(StringTable.AttributeMarker()) = -1 Then
                Return
            End If

            outputMessage = outputMessage.Substring(outputMessage.IndexOf(StringTable.AttributeMarker()) - 1)
            outputMessage = outputMessage.Substring(1, outputMessage.LastIndexOf(StringTable.ElementEnd()) - 1)

            Dim attributeName As String
            Dim attributeType As String
            While outputMessage <> ""
                Try
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker(), 2)
                    ' A line too short for a name is passed over; with no further marker the list ends.
                    If iResult < 6 Then outputMessage = If(iResult < 0, "", outputMessage.Substring(iResult)) : Continue While
                    attributeName = outputMessage.Substring(6, iResult - 6)
                    attributeName = HttpUtility.HtmlDecode(attributeName)

                    outputMessage = outputMessage.Substring(iResult + 2)
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker())
                    Dim attributeValue As String
                    If -1 = iResult Then
                        iResult = outputMessage.IndexOf(StringTable.ElementEnd())
                        If -1 = iResult Then
                            If outputMessage.StartsWith(StringTable.ValuePrefix()) Then
                                attributeValue = outputMessage.Substring(4)
                            Else
                                attributeValue = outputMessage
                            End If
                        Else
                            attributeValue = outputMessage.Substring(4, iResult - 4)
                        End If
                        outputMessage = ""
                    Else
                        attributeValue = outputMessage.Substring(4, iResult - 4)
                        outputMessage = outputMessage.Substring(iResult)
                    End If

                    If Not String.IsNullOrEmpty(attributeValue) Then
                        attributeType = attributeValue.Substring(0, 1)
                        If (attributeValue.Length > 2 AndAlso attributeValue.ToString()(2) = "|"c) Then
                            attributeValue = HttpUtility.HtmlDecode(attributeValue.Substring(3))
                        End If
                    End If
                    If attributeType = StringTable.SpecialTypeText() Then
                        Dim currentlen As Integer = attributeValue.Length - 6
                        If (currentlen < 0) Then currentlen = 0

                        attributeValue = attributeValue.ToString().Substring(0, currentlen)

                    End If
                    nvcResult.Add(attributeName.Trim(), attributeValue.Trim())
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.UserResultLogSource(), ex.Message)
                End Try
            End While
        End Sub

        ''' <summary>
        ''' Variant of the result scan used for uploads and QuerySetCollection. Set keeps only the
        ''' last value of a repeated name, the type prefix stays on the value, and values of the
        ''' EncodedTypeText type get an extra replacement.
        ''' </summary>
        Private Sub ProcessResultSet(ByVal outputMessage As String, ByRef nvcResult As NameValueCollection)

            Dim iResult As Integer
            Dim iLength As Integer
            Dim iNewStart As Integer
            Dim strElementStart As String = StringTable.ResultStartTag()
            nvcResult = New NameValueCollection()

            iResult = outputMessage.IndexOf(strElementStart)
            If -1 = iResult Then
                Return
            End If

            outputMessage = outputMessage.Substring(iResult + strElementStart.Length)
            If outputMessage.IndexOf(StringTable.AttributeMarker()) = -1 Then
                Return
            End If
            outputMessage = outputMessage.Substring(outputMessage.IndexOf(StringTable.AttributeMarker()) - 1)
            outputMessage = outputMessage.Substring(1, outputMessage.LastIndexOf(StringTable.ElementEnd()) - 1)

            While outputMessage <> ""
                Try

                    ' iLength is the name length between offset 6 and the next marker. A marker
                    ' found before offset 6 gives a negative length and is skipped by the check
                    ' below.
                    iResult = outputMessage.IndexOf(StringTable.AttributeMarker(), 2)
                    iNewStart = iResult + 2
                    iLength = iResult - 6

                    Dim attributeName As String = String.Empty
                    Dim attributeType As String = String.Empty
                    Dim attributeValue As String = String.Empty
                    ' The name is read only when the marker was found and the length fits;
                    ' otherwise the text is passed over up to that marker, or to its end.
                    If iResult >= 0 And iNewStart >= 0 And iLength >= 0 And iLength <= outputMessage.Length Then
                        attributeName = outputMessage.Substring(6, iLength)
                        attributeName = HttpUtility.HtmlDecode(attributeName)

                        outputMessage = outputMessage.Substring(iNewStart)

                        iResult = outputMessage.IndexOf(StringTable.AttributeMarker())

                        If -1 = iResult Then
                            iResult = outputMessage.IndexOf(StringTable.ElementEnd())

                            If -1 = iResult Then
                                If outputMessage.StartsWith(StringTable.ValuePrefix()) Then
                                    attributeValue = outputMessage.Substring(4)
                                Else
                                    attributeValue = outputMessage
                                End If
                            Else
                                attributeValue = outputMessage.Substring(4, iResult - 4)
                            End If

                            outputMessage = ""
                        Else
                            attributeValue = outputMessage.Substring(4, iResult - 4)
                            outputMessage = outputMessage.Substring(iResult)
                        End If

                        If Not String.IsNullOrEmpty(attributeValue) Then
                            attributeType = attributeValue.Substring(0, 1)
                            If (attributeValue.Length > 2 AndAlso attributeValue.ToString()(2) = "|"c) Then
                                ' The whole value is HTML-decoded with its three-character prefix
                                ' kept. Callers such as UploadFileAndReadValue remove the prefix
                                ' themselves.
                                attributeValue = HttpUtility.HtmlDecode(attributeValue)
                            End If
                        End If

                        ' Only values whose type code is EncodedTypeText get DecodedText406
                        ' replaced with DecodedText407.
                        If (attributeType = StringTable.EncodedTypeText()) Then
                            attributeValue = attributeValue.Replace(StringTable.DecodedText406(), StringTable.DecodedText407())
                        End If

                        ' Set replaces any earlier value for the same name instead of joining them
                        ' as Add would.
                        nvcResult.[Set](attributeName.Trim(), attributeValue.Trim())
                    Else
                        outputMessage = If(iResult < 0, "", outputMessage.Substring(iResult))
                    End If
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ResultSetLogSource(), ex.Message)
                End Try
            End While

        End Sub

        ''' <summary>
        ''' Returns the trimmed text after nodeName, or "" when the start text is absent. The
        ''' senders treat "" as "no error", so an error node that carries no text counts as success.
        ''' </summary>
        Private Function GetNodevalue(ByVal outputMessage As String, ByVal nodeName As String) As String
            Dim iEnd, iResult As Integer
            Dim strStartTag As String = nodeName + StringTable.NodeValueStart()
            iResult = outputMessage.IndexOf(strStartTag)
            If -1 = iResult Then
                Return ""
            End If

            ' The value starts one character after the name. With a three-character name found at
            ' 10, it starts at 14.
            Dim StartIndex As Integer = iResult + nodeName.Length + 1
            ' The end is the first DecodeText706x2 at or after the name's position. If it sits at
            ' 20, the result is the six characters 14–19, trimmed.
            iEnd = outputMessage.IndexOf(StringTable.DecodeText706x2(), iResult)
            ' A missing end gives -1 and Substring throws. Inside a sender's try that becomes a
            ' failed request; in ReadClientVersion or ResolveBaseUrl the exception reaches the
            ' caller.
            Return outputMessage.Substring(StartIndex, iEnd - StartIndex).Trim()
        End Function

        ''' <summary>
        ''' Builds the parameter block for uploads. It consists of one entry per property, then two
        ''' entries carrying the current Windows user name, then ParamXmlEnd, all prefixed with
        ''' ParamXmlStart. A Nothing collection still yields the two user entries.
        ''' </summary>
        Private Function GetParamXML(ByVal oParam As NameValueCollection) As String

            Dim isFirst As Boolean = True
            Dim sbParamXML As New StringBuilder()

            ' DecodeText54x2 opens the block before the first entry.
            sbParamXML.Append(StringTable.DecodeText54x2())

            If oParam IsNot Nothing Then
                For Each sParam As String In oParam.Keys
                    Try
                        ' isFirst puts DecodedText341 between entries but not before the first
                        ' one.
                        If isFirst Then
                            isFirst = False
                        Else
                            sbParamXML.Append(StringTable.DecodedText341())
                        End If
                        ' Each value's first three characters and the rest are encoded separately
                        ' and then joined. A value shorter than three characters throws, and that
                        ' entry is logged and left out.
                        sbParamXML.Append(SharePointRequestClient.EncodeForSharePoint(sParam) + StringTable.DecodedText341() + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(0, 3)) + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(3)))
                    Catch ex As Exception
                        LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ParamXmlLogSource(), ex.Message)
                    End Try
                Next

            End If
            ' A separator is needed only when at least one property entry was started, so that the
            ' user entries follow it.
            If Not (isFirst) Then
                sbParamXML.Append(StringTable.DecodedText341())
            End If
            ' Environment.UserName is the account name of the current thread's user.
            ' DecodedText378 is replaced by UserNameSeparator before encoding, and the same value
            ' is sent under both prefixes.
            sbParamXML.Append(StringTable.UserParamPrefix() + SharePointRequestClient.EncodeForSharePoint(Environment.UserName.Replace(StringTable.DecodedText378(), StringTable.UserNameSeparator())))
            sbParamXML.Append(StringTable.ContextParamPrefix() + SharePointRequestClient.EncodeForSharePoint(Environment.UserName.Replace(StringTable.DecodedText378(), StringTable.UserNameSeparator())))
            sbParamXML.Append(StringTable.ParamXmlEnd())

            ' ParamXmlStart goes in front of the finished text. The upload methods then add
            ' DecodedText341 before this block and another ParamXmlEnd after it.
            Return StringTable.ParamXmlStart() + sbParamXML.ToString()

        End Function

        ''' <summary>
        ''' Same layout as GetParamXML, but each value is sent as its type code, TypeSeparator and
        ''' text. The only exception is a value that is exactly a three-character SpecialTypeText
        ''' code, which is sent like GetParamXML with an empty rest.
        ''' </summary>
        Private Function GetUserParamXML(ByVal oParam As NameValueCollection) As String

            Dim isFirst As Boolean = True
            Dim sbParamXML As New StringBuilder()

            sbParamXML.Append(StringTable.DecodeText54x2())

            If oParam IsNot Nothing Then
                For Each sParam As String In oParam.Keys
                    Try
                        If isFirst Then
                            isFirst = False
                        Else
                            sbParamXML.Append(StringTable.DecodedText341())
                        End If

                        ' Both the SpecialTypeText prefix and a length of exactly three are
                        ' required. A longer special value takes the Else branch.
                        If oParam(sParam).StartsWith(StringTable.SpecialTypeText()) AndAlso oParam(sParam).Length = 3 Then
                            sbParamXML.Append(SharePointRequestClient.EncodeForSharePoint(sParam) + StringTable.DecodedText341() + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(0, 3)) + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(3)))
                        Else
                            ' Only the first character and the text from index 3 on are sent, so
                            ' "ABCdef" becomes encoded "A", TypeSeparator, then encoded "def", and
                            ' "BC" is dropped.
                            sbParamXML.Append(SharePointRequestClient.EncodeForSharePoint(sParam) + StringTable.DecodedText341() + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(0, 1)) + StringTable.TypeSeparator() + SharePointRequestClient.EncodeForSharePoint(oParam(sParam).Substring(3)))
                        End If
                    Catch ex As Exception
                        LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.UserParamXmlLogSource(), ex.Message)
                    End Try

                Next
            End If
            If Not (isFirst) Then
                sbParamXML.Append(StringTable.DecodedText341())
            End If
            sbParamXML.Append(StringTable.UserParamPrefix() + SharePointRequestClient.EncodeForSharePoint(Environment.UserName.Replace(StringTable.DecodedText378(), StringTable.UserNameSeparator())))
            sbParamXML.Append(StringTable.ContextParamPrefix() + SharePointRequestClient.EncodeForSharePoint(Environment.UserName.Replace(StringTable.DecodedText378(), StringTable.UserNameSeparator())))
            sbParamXML.Append(StringTable.ParamXmlEnd())

            Return StringTable.ParamXmlStart() + sbParamXML.ToString()

        End Function

#Region " Connection "
        ''' <summary>
        ''' Send request to the site service (function invocation)
        ''' </summary>
        ''' <param name="siteUrl">Server url</param>
        ''' <param name="methodName">WebService Function Name to be called</param>
        ''' <param name="parameters">Parameters</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendSiteRequest(ByVal siteUrl As String, ByVal methodName As String, ByVal parameters As String) As Boolean

            Dim Success As Boolean = False
            Dim xmlRequest As Byte()
            Dim paramValueLength As Integer
            Dim requestStream As Stream = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing
            Dim totalPackagesSent As Integer
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim sb As New StringBuilder()

            ' Before ReadClientVersion, this envelope carries an empty version, where SendRequest
            ' would use DefaultVersionText.
            sb.AppendFormat(StringTable.RequestEnvelopeTemplate(), SharePointRequestClient.EncodeForSharePoint(methodName), IIf(_version Is Nothing OrElse _version = "", "", _version))

            sb.Append(StringTable.RequestBodyStart())
            sb.Append(parameters + StringTable.RequestEnvelopeEnd())
            ' The envelope is UTF-8 encoded, so the byte count can exceed the character count; the
            ' chunk loop counts bytes.
            xmlRequest = Encoding.UTF8.GetBytes(sb.ToString())
            paramValueLength = xmlRequest.Length

            ' Request setup happens outside the try, so a failure in WebRequest.Create or in the
            ' property setters reaches the caller instead of being logged.
            request = DirectCast(WebRequest.Create(siteUrl + StringTable.SiteServicePath()), HttpWebRequest)
            request.ContentType = StringTable.RequestContentType()
            request.Credentials = _credentials
            request.Headers.Add(StringTable.SoapActionHeader(), StringTable.SoapActionValue())
            request.Method = StringTable.PostMethod()
            request.Proxy.Credentials = _credentials
            ' Headers are sent first and the body waits for 100-Continue. The setting is per
            ' ServicePoint, which .NET shares for the host.
            request.ServicePoint.Expect100Continue = True
            ' 1800000 ms is 30 minutes. HttpWebRequest.Timeout covers GetRequestStream and
            ' GetResponse, not the reading of the reply stream.
            request.Timeout = 1800000

            Try

                ' The forms cookie is attached before the request stream is opened, which is when
                ' headers are committed.
                _requestClient.ApplyFormsCookie(request)

                requestStream = request.GetRequestStream()

                totalPackagesSent = 0
                ' The same 4096-byte slicing as in PostFormAndReadResponse. A body of exactly 4096
                ' bytes goes out in the Else branch as a single write.
                While paramValueLength > 0
                    If (paramValueLength > 4096) Then

                        requestStream.Write(xmlRequest, totalPackagesSent, 4096)

                        paramValueLength -= 4096
                        totalPackagesSent += 4096
                    Else
                        requestStream.Write(xmlRequest, totalPackagesSent, paramValueLength)
                        Exit While
                    End If
                End While

                ' Close the Request Stream before sending the HTTP Request
                xmlRequest = Nothing
                ' Closing the request stream finishes the body; only then does GetResponse send
                ' the request and wait for the reply.
                requestStream.Close()

                ' HTTP error statuses make GetResponse throw WebException, which is handled as a
                ' failure below.
                response = DirectCast(request.GetResponse(), HttpWebResponse)

                responseStream = response.GetResponseStream()

                reader = New StreamReader(responseStream)

                outputMessage = reader.ReadToEnd()

                ' This replacement runs before entity decoding, so text that only takes the
                ' RequestEnvelopeEnd form after decoding is not replaced.
                outputMessage = outputMessage.Replace(StringTable.RequestEnvelopeEnd(), StringTable.DecodedText407())
                ' The result of decoding depends on IsVersionSupported, and therefore on whether
                ' ReadClientVersion has run.
                outputMessage = SharePointRequestClient.DecodeHtmlEntities(outputMessage, IsVersionSupported)

                ' The local named version actually holds the error node text. Any non-empty text
                ' becomes outputMessage and marks the call as failed.
                Dim version As String = GetNodevalue(outputMessage, StringTable.ErrorNodeName())

                If version <> "" Then
                    outputMessage = version
                    Success = False
                Else
                    Success = True
                End If

            Catch ex As Exception
                ' The log gets the request envelope text, not the exception, and the exception
                ' message goes into outputMessage for the caller to throw.
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SiteRequestLogSource(), sb.ToString())
                outputMessage = ex.Message
                Success = False
            Finally

                ' Cleanup runs on both paths. Each object is closed only if it was created, so an
                ' early failure leaves nothing open.
                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If

                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If

                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try

            Return Success

        End Function

        ''' <summary>
        ''' Send request to the server, upload file to the web service
        ''' </summary>
        ''' <param name="siteUrl">Server url</param>
        ''' <param name="methodName">WebService Function Name to be called</param>
        ''' <param name="parameters">Parameters</param>
        ''' <param name="fileStream">File content to append to the request</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendRequest(ByVal siteUrl As String, ByVal methodName As String, ByVal parameters As String, _
                                     ByVal fileStream As Stream) As Boolean
            ' Envelope request to siteUrl plus ServicePath, optionally followed by raw file bytes
            ' in the same body. The reply is read as text and checked for an error node, and the
            ' result is stored in outputMessage.
            Dim Success As Boolean = False
            Dim xmlRequest As Byte()
            Dim paramValueLength As Integer
            Dim requestStream As Stream = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing
            Dim totalPackagesSent As Integer
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim sb As New StringBuilder()
            Dim bytesRead As Integer

            ' A missing version falls back to DefaultVersionText, unlike SendSiteRequest, which
            ' sends an empty version.
            sb.AppendFormat(StringTable.RequestEnvelopeTemplate(), SharePointRequestClient.EncodeForSharePoint(methodName), IIf(_version Is Nothing OrElse _version = "", StringTable.DefaultVersionText(), _version))
            sb.Append(StringTable.RequestBodyStart())
            sb.Append(parameters + StringTable.RequestEnvelopeEnd())

            xmlRequest = Encoding.UTF8.GetBytes(sb.ToString())
            paramValueLength = xmlRequest.Length

            ' ServicePath, not SiteServicePath: these calls go to a different service endpoint
            ' than ReadClientVersion and ResolveBaseUrl.
            request = DirectCast(WebRequest.Create(siteUrl + StringTable.ServicePath()), HttpWebRequest)
            request.ContentType = StringTable.RequestContentType()
            request.Credentials = _credentials
            request.Headers.Add(StringTable.SoapActionHeader(), StringTable.SoapActionValue())
            request.Method = StringTable.PostMethod()
            request.Proxy.Credentials = _credentials
            request.ServicePoint.Expect100Continue = True
            request.Timeout = 1800000
            Try
                _requestClient.ApplyFormsCookie(request)

                requestStream = request.GetRequestStream()

                totalPackagesSent = 0
                While paramValueLength > 0
                    If (paramValueLength > 4096) Then
                        requestStream.Write(xmlRequest, totalPackagesSent, 4096)

                        paramValueLength -= 4096
                        totalPackagesSent += 4096
                    Else
                        requestStream.Write(xmlRequest, totalPackagesSent, paramValueLength)
                        Exit While
                    End If
                End While

                xmlRequest = Nothing
                Dim version As String
                ' The file is copied in 4096-byte reads, and only the first bytesRead bytes of the
                ' buffer are written each time. Copying stops when Read returns 0.
                If fileStream IsNot Nothing Then

                    Dim buffer As Byte() = New Byte(4095) {}
                    bytesRead = fileStream.Read(buffer, 0, buffer.Length)
                    While bytesRead > 0
                        requestStream.Write(buffer, 0, bytesRead)
                        Array.Clear(buffer, 0, buffer.Length)
                        bytesRead = fileStream.Read(buffer, 0, buffer.Length)
                    End While
                End If

                ' The request stream is closed only after both the envelope and the file have been
                ' written, so they form one body.
                requestStream.Close()

                response = DirectCast(request.GetResponse(), HttpWebResponse)

                responseStream = response.GetResponseStream()
                reader = New StreamReader(responseStream)
                outputMessage = reader.ReadToEnd()
                outputMessage = outputMessage.Replace(StringTable.RequestEnvelopeEnd(), StringTable.DecodedText407())
                outputMessage = SharePointRequestClient.DecodeHtmlEntities(outputMessage, IsVersionSupported)
                ' A non-empty error node turns the call into a failure even when the HTTP status
                ' was a success.
                version = GetNodevalue(outputMessage, StringTable.ErrorNodeName())

                If version <> "" Then
                    outputMessage = version
                    Success = False
                Else
                    Success = True
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SendRequestLogSource(), sb.ToString())
                outputMessage = ex.Message
                Success = False
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If
                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If
                request = Nothing
            End Try
            Return Success
        End Function

        Private Function SendRequest(ByVal siteUrl As String, ByVal methodName As String, ByVal parameters As String, _
                                     ByRef fileStream As Stream, ByRef header As String) As Boolean
            ' removeEndpart and endpart track the text after the most recent '<' while the header
            ' is read byte by byte.
            Dim removeEndpart As Boolean
            Dim endpart As String
            Dim Success As Boolean = False
            Dim xmlRequest As Byte()
            Dim paramValueLength As Integer
            Dim requestStream As Stream = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing
            Dim totalPackagesSent As Integer
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.RequestEnvelopeTemplate(), SharePointRequestClient.EncodeForSharePoint(methodName), IIf(_version Is Nothing OrElse _version = "", StringTable.DefaultVersionText(), _version))
            sb.Append(StringTable.RequestBodyStart())
            sb.Append(parameters + StringTable.RequestEnvelopeEnd())

            xmlRequest = Encoding.UTF8.GetBytes(sb.ToString())
            paramValueLength = xmlRequest.Length

            request = DirectCast(WebRequest.Create(siteUrl + StringTable.ServicePath()), HttpWebRequest)
            request.ContentType = StringTable.RequestContentType()
            request.Credentials = _credentials
            request.Headers.Add(StringTable.SoapActionHeader(), StringTable.SoapActionValue())
            request.Method = StringTable.PostMethod()
            request.Proxy.Credentials = _credentials
            request.ServicePoint.Expect100Continue = True
            request.Timeout = 1800000

            Try
                _requestClient.ApplyFormsCookie(request)

                requestStream = request.GetRequestStream()

                totalPackagesSent = 0

                While paramValueLength > 0
                    If (paramValueLength > 4096) Then
                        requestStream.Write(xmlRequest, totalPackagesSent, 4096)

                        paramValueLength -= 4096
                        totalPackagesSent += 4096
                    Else
                        requestStream.Write(xmlRequest, totalPackagesSent, paramValueLength)
                        Exit While
                    End If
                End While

                xmlRequest = Nothing
                requestStream.Close()

                response = DirectCast(request.GetResponse(), HttpWebResponse)

                responseStream = response.GetResponseStream()

                Dim itemValue As String
                Dim sResponse As New StringBuilder()
                ' The reply is read one byte at a time so that reading stops exactly at the end of
                ' the XML header. Everything left in responseStream afterwards is the raw file
                ' body. Each byte becomes one character here; the header is then decoded as the
                ' UTF-8 text it is.
                Dim oByte As Integer = responseStream.ReadByte()
                While oByte >= 0
                    sResponse.Append(Convert.ToChar(oByte))
                    ' Each '<' starts a new candidate. So endpart always begins with '<', and it
                    ' can match only a ResponseHeaderEnd that begins with '<' and has no other '<'
                    ' in it.
                    If oByte = Convert.ToByte("<"c) Then
                        removeEndpart = True
                        endpart = String.Empty
                    End If
                    If removeEndpart Then
                        endpart &= Convert.ToChar(oByte)

                        ' On a match, one more byte is read into the header before stopping, so
                        ' the file body starts after that byte.
                        If endpart = StringTable.ResponseHeaderEnd() Then
                            oByte = responseStream.ReadByte()
                            If oByte >= 0 Then sResponse.Append(Convert.ToChar(oByte))
                            Exit While
                        End If
                    End If
                    oByte = responseStream.ReadByte()
                End While
                If oByte >= 0 Then sResponse.Append(Convert.ToChar(oByte))

                ' Code page 28591 (ISO-8859-1) maps characters 0–255 back to the same byte values.
                ' This restores the raw header bytes, which are then decoded as UTF-8.
                header = Encoding.UTF8.GetString(Encoding.GetEncoding(28591).GetBytes(sResponse.ToString()))

                ' Everything left on the response stream is the file body. It is written before
                ' the header is checked for an error node, so the stream is filled even when the
                ' call then fails.
                If fileStream IsNot Nothing Then

                    ' New Byte(4096) in Visual Basic creates 4097 elements, and each read asks for
                    ' buffer.Length bytes.
                    Dim oByteBuffer As Byte() = New Byte(4096) {}
                    Dim iBytesRead As Integer = responseStream.Read(oByteBuffer, 0, oByteBuffer.Length)

                    While iBytesRead > 0
                        fileStream.Write(oByteBuffer, 0, iBytesRead)
                        Array.Clear(oByteBuffer, 0, oByteBuffer.Length)
                        iBytesRead = responseStream.Read(oByteBuffer, 0, oByteBuffer.Length)
                    End While
                    ' Rewinding needs a seekable stream. A stream that cannot seek throws
                    ' NotSupportedException, which is handled as a failed request.
                    fileStream.Position = 0
                End If

                header = header.Replace(StringTable.RequestEnvelopeEnd(), StringTable.DecodedText407())
                header = SharePointRequestClient.DecodeHtmlEntities(header, IsVersionSupported)
                ' Callers read outputMessage, which now holds the decoded header and not the file
                ' bytes.
                outputMessage = header
                ' An error node in the header makes the call fail, and its text replaces
                ' outputMessage.
                itemValue = GetNodevalue(outputMessage, StringTable.ErrorNodeName())

                If itemValue <> "" Then
                    outputMessage = itemValue
                    Success = False
                Else
                    Success = True
                End If

            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SendRequestLogSource(), sb.ToString())
                outputMessage = ex.Message
                Success = False
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If

                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If

                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Same header-then-body split as the stream overload, but the body goes to a BinaryWriter.
        ''' It is flushed after every chunk and not rewound; a Nothing writer just leaves the body
        ''' unread.
        ''' </summary>
        Private Function SendRequest(ByVal siteUrl As String, ByVal methodName As String, ByVal parameters As String, _
                                     ByVal writer As BinaryWriter, ByRef header As String) As Boolean
            Dim removeEndpart As Boolean
            Dim endpart As String
            Dim Success As Boolean = False
            Dim xmlRequest As Byte()
            Dim paramValueLength As Integer
            Dim requestStream As Stream = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing
            Dim totalPackagesSent As Integer
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim sb As New StringBuilder()
            sb.AppendFormat(StringTable.RequestEnvelopeTemplate(), SharePointRequestClient.EncodeForSharePoint(methodName), IIf(_version Is Nothing OrElse _version = "", StringTable.DefaultVersionText(), _version))
            sb.Append(StringTable.RequestBodyStart())
            sb.Append(parameters + StringTable.RequestEnvelopeEnd())

            xmlRequest = Encoding.UTF8.GetBytes(sb.ToString())
            paramValueLength = xmlRequest.Length

            request = DirectCast(WebRequest.Create(siteUrl + StringTable.ServicePath()), HttpWebRequest)
            request.ContentType = StringTable.RequestContentType()
            request.Credentials = _credentials
            request.Headers.Add(StringTable.SoapActionHeader(), StringTable.SoapActionValue())
            request.Method = StringTable.PostMethod()
            request.Proxy.Credentials = _credentials
            request.ServicePoint.Expect100Continue = True
            request.Timeout = 1800000

            Try
                _requestClient.ApplyFormsCookie(request)

                requestStream = request.GetRequestStream()

                totalPackagesSent = 0

                While paramValueLength > 0
                    If (paramValueLength > 4096) Then
                        requestStream.Write(xmlRequest, totalPackagesSent, 4096)

                        paramValueLength -= 4096
                        totalPackagesSent += 4096
                    Else
                        requestStream.Write(xmlRequest, totalPackagesSent, paramValueLength)
                        Exit While
                    End If
                End While

                xmlRequest = Nothing
                requestStream.Close()

                response = DirectCast(request.GetResponse(), HttpWebResponse)

                responseStream = response.GetResponseStream()

                Dim itemValue As String
                Dim sResponse As New StringBuilder()
                Dim oByte As Integer = responseStream.ReadByte()
                While oByte >= 0
                    sResponse.Append(Convert.ToChar(oByte))
                    If oByte = Convert.ToByte("<"c) Then
                        removeEndpart = True
                        endpart = String.Empty
                    End If
                    If removeEndpart Then
                        endpart &= Convert.ToChar(oByte)

                        If endpart = StringTable.ResponseHeaderEnd() Then
                            oByte = responseStream.ReadByte()
                            If oByte >= 0 Then sResponse.Append(Convert.ToChar(oByte))
                            Exit While
                        End If
                    End If
                    oByte = responseStream.ReadByte()
                End While
                If oByte >= 0 Then sResponse.Append(Convert.ToChar(oByte))

                header = Encoding.UTF8.GetString(Encoding.GetEncoding(28591).GetBytes(sResponse.ToString()))

                ' The header has already been taken from the stream, so only the file bytes reach
                ' the writer.
                If writer IsNot Nothing Then

                    Dim oByteBuffer As Byte() = New Byte(4096) {}
                    Dim iBytesRead As Integer = responseStream.Read(oByteBuffer, 0, oByteBuffer.Length)

                    While iBytesRead > 0
                        writer.Write(oByteBuffer, 0, iBytesRead)
                        ' Flushing after every write pushes each chunk to the writer's underlying
                        ' stream right away.
                        writer.Flush()
                        Array.Clear(oByteBuffer, 0, oByteBuffer.Length)
                        iBytesRead = responseStream.Read(oByteBuffer, 0, oByteBuffer.Length)
                    End While
                End If

                header = header.Replace(StringTable.RequestEnvelopeEnd(), StringTable.DecodedText407())
                header = SharePointRequestClient.DecodeHtmlEntities(header, IsVersionSupported)
                outputMessage = header
                itemValue = GetNodevalue(outputMessage, StringTable.ErrorNodeName())

                If itemValue <> "" Then
                    outputMessage = itemValue
                    Success = False
                Else
                    Success = True
                End If

            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SendRequestLogSource(), sb.ToString())
                outputMessage = ex.Message
                Success = False
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If

                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If

                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' DownLoad File.
        ''' </summary>
        ''' <param name="fileUrl">File URL</param>
        ''' <param name="writer">Target writer</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendRequest(ByVal fileUrl As String, ByVal writer As BinaryWriter) As Boolean
            ' Plain request to the file URL itself, with no envelope and no error-node check. Any
            ' reply that GetResponse accepts counts as success, and the body is copied to writer
            ' when one is given.
            Dim Success As Boolean = False
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing

            ' Create the web request
            request = DirectCast(WebRequest.Create(fileUrl), HttpWebRequest)

            ' Credentials and the forms cookie are the same as for the service calls. The request
            ' method is left at its default, a GET.
            request.Credentials = _credentials
            request.Proxy.Credentials = _credentials
            request.ServicePoint.Expect100Continue = True
            request.Timeout = 1800000

            Try
                _requestClient.ApplyFormsCookie(request)

                ' HTTP error statuses throw here. The handler logs the URL and the message and
                ' stores the message in outputMessage.
                response = DirectCast(request.GetResponse(), HttpWebResponse)

                responseStream = response.GetResponseStream()

                If writer IsNot Nothing Then

                    Dim buffer As Byte() = New Byte(4096) {}
                    Dim bytesRead As Integer = responseStream.Read(buffer, 0, buffer.Length)
                    While bytesRead > 0
                        writer.Write(buffer, 0, bytesRead)
                        writer.Flush()
                        Array.Clear(buffer, 0, buffer.Length)
                        bytesRead = responseStream.Read(buffer, 0, buffer.Length)
                    End While

                End If

                ' Success is set even when writer is Nothing and no bytes were read.
                Success = True
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SendRequestLogSource(), fileUrl, ex.Message)
                outputMessage = ex.Message
                Success = False
            Finally

                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If

                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If

                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Stream version of the direct file fetch. It returns its Boolean boxed in Object, copies
        ''' the body into fileStream and rewinds it.
        ''' </summary>
        Private Function SendRequest(ByVal fileUrl As String, ByRef fileStream As Stream) As Object
            Dim Success As Boolean = False
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim responseStream As Stream = Nothing
            request = DirectCast(WebRequest.Create(fileUrl), HttpWebRequest)
            request.Credentials = _credentials
            request.Proxy.Credentials = _credentials
            request.ServicePoint.Expect100Continue = True
            request.Timeout = 1800000
            Try
                _requestClient.ApplyFormsCookie(request)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                responseStream = response.GetResponseStream()
                ' A Nothing stream skips the copy and still reports success.
                If fileStream IsNot Nothing Then

                    Dim buffer As Byte() = New Byte(4096) {}
                    Dim bytesRead As Integer = responseStream.Read(buffer, 0, buffer.Length)
                    While bytesRead > 0
                        fileStream.Write(buffer, 0, bytesRead)
                        Array.Clear(buffer, 0, buffer.Length)
                        bytesRead = responseStream.Read(buffer, 0, buffer.Length)
                    End While

                    ' The rewind lets the caller read the downloaded bytes from the start. A
                    ' non-seekable stream throws here, which turns into a False result.
                    fileStream.Position = 0
                End If
                Success = True
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.SendRequestLogSource(), fileUrl, ex.Message)
                outputMessage = ex.Message
                Success = False
            Finally
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Send a query to the web service and keep the answer for reading.
        ''' </summary>
        ''' <param name="siteUrl">Server url</param>
        ''' <param name="parameters">Query parameters</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendRequest(ByVal siteUrl As String, ByVal parameters As NameValueCollection) As Boolean
            ' Sends a GET built from parameters and buffers the whole reply in _response for later
            ' XML loading. Success starts as True and is cleared only by an exception.
            Dim Success As Boolean = True
            Dim sResponse As New StringBuilder()
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim responseStream As Stream = Nothing
            Dim reader As StreamReader = Nothing

            ' Create the web request
            Try
                ' CreateRequest swallows its own errors and can return Nothing. The GetResponse
                ' call then throws, and that is handled below as a failure.
                request = CreateRequest(siteUrl, parameters)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                responseStream = response.GetResponseStream()
                reader = New StreamReader(responseStream)
                ' The reply is read completely into memory here, so the response can be closed
                ' before the caller loads the XML.
                _response = New StringReader(reader.ReadToEnd())
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.QueryRequestLogSource(), sResponse.ToString())
                ' outputMessage is set only on failure. On success it keeps the text of the
                ' previous call.
                outputMessage = ex.Message
                Success = False
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                    reader.Dispose()
                    reader = Nothing
                End If

                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If

                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                request = Nothing
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Creates a GET request whose entire URL, site address included, comes from params through
        ''' BuildQueryString. It attaches the credentials and forms cookie and returns Nothing on
        ''' any error.
        ''' </summary>
        Private Function CreateRequest(ByVal strUrl As String, ByVal params As NameValueCollection) As HttpWebRequest
            Dim request As HttpWebRequest = Nothing

            Try
                Dim url As New StringBuilder()
                ' The URL starts empty, so the first pair, with the site URL as its name, supplies
                ' its beginning.
                BuildQueryString(url, params)
                request = DirectCast(WebRequest.Create(url.ToString()), HttpWebRequest)
                request.Credentials = _credentials
                ' The cookie is applied before the request is returned, because the caller sends
                ' it right away.
                _requestClient.ApplyFormsCookie(request)
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.CreateRequestLogSource(), ex.Message)
            End Try
            ' Nothing after an exception; the caller finds this when it calls GetResponse.
            Return request
        End Function

        ''' <summary>
        ''' Appends each pair through a StringTable template, the first through
        ''' QueryStringFirstTemplate and the rest through QueryStringNextTemplate. Names and values
        ''' are inserted as given, with no URL encoding here.
        ''' </summary>
        Private Sub BuildQueryString(ByVal sb As StringBuilder, ByVal params As NameValueCollection)
            Try
                Dim isFirst As Boolean = True
                ' Iterating a NameValueCollection yields its keys in insertion order, which fixes
                ' the order of the URL pieces.
                For Each sParam As String In params
                    If isFirst Then
                        ' params(sParam) returns every value of a repeated name joined by commas.
                        sb.AppendFormat(StringTable.QueryStringFirstTemplate(), sParam, params(sParam))
                        isFirst = False
                    Else
                        sb.AppendFormat(StringTable.QueryStringNextTemplate(), sParam, params(sParam))
                    End If
                Next
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.QueryStringLogSource(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Fetches one page of list data through the query page, using a hash computed from the
        ''' site, view and paging info. The reply is buffered into _response for XML loading. A
        ''' failure is logged and gives False without touching outputMessage or _response.
        ''' </summary>
        Private Function FetchListData(ByVal siteUrl As String, ByVal listName As String, ByVal pagingInfo As String, ByVal viewName As String) As Boolean
            Dim responseStream As Stream = Nothing
            Dim fieldsParam, viewParam As String
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim listParam, commandParam As String
            Dim url As StringBuilder
            Dim pagedParam As String
            Dim Success As Boolean = True
            url = New StringBuilder()
            commandParam = String.Empty
            listParam = String.Empty
            Dim pagingParam, optionParam1, optionParam2 As String
            Dim hashParam As String = String.Empty
            pagedParam = StringTable.PagedQueryParam()
            fieldsParam = StringTable.FieldsParam()
            viewParam = StringTable.ViewParamPrefix() + viewName
            ' pagingParam is only used inside the hash input; the URL itself gets PagedQueryParam
            ' in that slot.
            pagingParam = StringTable.PagingParamPrefix() + pagingInfo
            optionParam1 = StringTable.OptionParam1()
            optionParam2 = StringTable.OptionParam2()
            Try
                url.Append(siteUrl + StringTable.QueryPagePath())
                commandParam = StringTable.ListDataCommand()
                listParam = StringTable.ListParamPrefix() + listName
                ' Hashing.ComputeHash receives siteUrl, HashSeparator, viewName, HashSuffix and
                ' the paging text. Changing any of them, pagingInfo included, changes the hash
                ' sent.
                hashParam = StringTable.HashParamPrefix() + Hashing.ComputeHash(siteUrl + StringTable.HashSeparator() + viewName + StringTable.HashSuffix() + pagingParam)
                ' The template has nine slots, in this order: command, list, view name, hash,
                ' paged flag, fields, view parameter and the two options.
                url.AppendFormat(StringTable.ListDataUrlTemplate(), commandParam, listParam, viewName, hashParam, pagedParam, fieldsParam, viewParam, optionParam1, optionParam2)
                request = DirectCast(WebRequest.Create(url.ToString()), HttpWebRequest)
                request.Credentials = _credentials
                _requestClient.ApplyFormsCookie(request)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                responseStream = response.GetResponseStream()
                ' The reply is read as UTF-8 unless a byte order mark says otherwise, because BOM
                ' detection is turned on.
                Dim reader As New StreamReader(responseStream, Encoding.UTF8, True)
                ' Buffering the text lets the response be closed in Finally before the XML is
                ' parsed.
                _response = New StringReader(reader.ReadToEnd())
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ListDataLogSource(), ex.Message)
                ' Only the log records the failure. The caller sees False and skips loading, so
                ' _response keeps whatever it held before.
                Success = False
            Finally
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If
                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If
                request = Nothing
            End Try
            Return Success
        End Function

        ''' <summary>
        ''' Same request as the paged FetchListData, but with the fixed DefaultHashParam and
        ''' DefaultPagingParam in place of the computed hash and the paged flag.
        ''' </summary>
        Private Function FetchListData(ByVal siteUrl As String, ByVal listName As String, ByVal viewName As String) As Boolean
            Dim responseStream As Stream = Nothing
            Dim fieldsParam, viewParam As String
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Dim listParam, commandParam As String
            Dim url As StringBuilder
            Dim pagingParam As String
            Dim Success As Boolean = True
            url = New StringBuilder()
            commandParam = String.Empty
            listParam = String.Empty
            Dim optionParam1, optionParam2 As String
            ' The hash is fixed here instead of computed, so this request does not depend on
            ' paging info.
            Dim hashParam As String = StringTable.DefaultHashParam()
            pagingParam = StringTable.DefaultPagingParam()
            fieldsParam = StringTable.FieldsParam()
            viewParam = StringTable.ViewParamPrefix() + viewName
            optionParam1 = StringTable.OptionParam1()
            optionParam2 = StringTable.OptionParam2()
            Try
                url.Append(siteUrl + StringTable.QueryPagePath())
                commandParam = StringTable.ListDataCommand()
                listParam = StringTable.ListParamPrefix() + listName
                url.AppendFormat(StringTable.ListDataUrlTemplate(), commandParam, listParam, viewName, hashParam, pagingParam, fieldsParam, viewParam, optionParam1, optionParam2)
                request = DirectCast(WebRequest.Create(url.ToString()), HttpWebRequest)
                request.Credentials = _credentials
                _requestClient.ApplyFormsCookie(request)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                responseStream = response.GetResponseStream()
                Dim reader As New StreamReader(responseStream, Encoding.UTF8, True)
                _response = New StringReader(reader.ReadToEnd())
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.ListDataLogSource(), ex.Message)
                Success = False
            Finally
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If
                If responseStream IsNot Nothing Then
                    responseStream.Close()
                    responseStream.Dispose()
                    responseStream = Nothing
                End If
                request = Nothing
            End Try
            Return Success
        End Function
#End Region

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' The credentials captured from the request client at construction, also used by
        ''' PostFormAndReadResponse.
        ''' </summary>
        Public ReadOnly Property Credentials() As ICredentials
            Get
                Return _credentials
            End Get
        End Property

        ''' <summary>
        ''' Fetches the raw reply and returns one Hashtable per row element, in reply order. Each
        ''' row is parsed by ParseRecordFields. A failed request throws from FetchRawResponse.
        ''' </summary>
        Public Function GetRecordList(ByVal siteUrl As String, ByVal listName As String) As List(Of Hashtable)
            Dim idx As Integer
            Dim FieldsAndValues As New List(Of Hashtable)()
            'Getting the output as XML from the web service
            Dim siteStatus As String = FetchRawResponse(siteUrl, listName)
            Dim oItem As Hashtable

            Dim linearResult As String = siteStatus
            ' IndexOf returns -1 when FieldsTag is missing, and adding 1 then keeps the whole
            ' text.
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.FieldsTag()) + 1)
            ' A reply without RowsTag makes Substring(-1) throw, and that exception leaves the
            ' method.
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.RowsTag()))

            While (linearResult <> "")
                'Check for the index of next row
                idx = linearResult.IndexOf(StringTable.RowTag(), 2)
                ' The search from index 2 skips the tag at the head of the current text. With the
                ' next row tag at 57, the text is cut to start there, which is what moves the loop
                ' forward.
                If idx = -1 Then
                    'Final item
                    Exit While
                End If

                linearResult = linearResult.Substring(idx)
                oItem = New Hashtable()
                ' Only the text up to the row's first ElementEnd is parsed, with RowClose appended
                ' to end it, so the row does not take fields from the rows after it.
                idx = linearResult.IndexOf(StringTable.ElementEnd())
                If idx = -1 Then Exit While
                ' ParseRecordFields may return Nothing and leave oItem empty; the result is not
                ' checked.
                ParseRecordFields(linearResult.Substring(0, idx) + StringTable.RowClose(), oItem)

                ' Rows with no parsed fields are still added as empty tables, so the list count
                ' equals the number of row tags found.
                FieldsAndValues.Add(oItem)
            End While
            Return FieldsAndValues
        End Function

        ''' <summary>
        ''' Same row slicing as GetRecordList, but the rows are keyed by their DecodedText359 value.
        ''' Rows without that value are skipped. A failing row is logged and skipped without
        ''' stopping the loop.
        ''' </summary>
        Public Function GetRecordDictionary(ByVal siteUrl As String, ByVal listName As String) As Dictionary(Of String, Hashtable)
            Dim idx As Integer
            Dim FieldsAndValues As New Dictionary(Of String, Hashtable)()
            'Getting the output as XML from the web service
            Dim siteStatus As String = FetchRawResponse(siteUrl, listName)
            Dim oItem As Hashtable

            Dim linearResult As String = siteStatus
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.FieldsTag()) + 1)
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.RowsTag()))

            While (linearResult <> "")
                Try
                    'Check for the index of next row
                    idx = linearResult.IndexOf(StringTable.RowTag(), 2)
                    If idx = -1 Then
                        'Final item
                        Exit While
                    End If
                    linearResult = linearResult.Substring(idx)

                    idx = linearResult.IndexOf(StringTable.ElementEnd())
                    If idx = -1 Then
                        'Wrong response format
                        Exit While
                    End If

                    Dim sItemID As String
                    Dim sAttributes As String = linearResult.Substring(0, idx)
                    sAttributes += StringTable.RowClose()

                    'Reading the attributes found in the response
                    oItem = New Hashtable()
                    ParseRecordFields(sAttributes, oItem)

                    ' CStr of a missing entry gives Nothing, which the check below uses to skip
                    ' the row.
                    sItemID = CStr(oItem(StringTable.DecodedText359()))

                    If sItemID IsNot Nothing Then
                        ' A duplicate id throws here. The text has already moved past the row, so
                        ' the handler logs it and the next row is read.
                        FieldsAndValues.Add(sItemID, oItem)
                    End If
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.RecordDictionaryLogSource(), ex.Message)
                End Try

            End While
            Return FieldsAndValues
        End Function

        ''' <summary>
        ''' Combines the raw row list with one paged query. If the paged reply carries a _mergeKey
        ''' field, every returned row gets that value, added or overwritten.
        ''' </summary>
        Public Function GetRecordDictionaryByPage(ByVal siteUrl As String, ByVal listName As String, ByVal pageListName As String, ByVal rowLimit As Integer) As Dictionary(Of String, Hashtable)

            Dim oCollection As Hashtable
            Dim idx As Integer
            Dim FieldsAndValues As New Dictionary(Of String, Hashtable)()

            Dim siteStatus As String = FetchRawResponse(siteUrl, listName)
            oCollection = New Hashtable()
            ' The paging query runs after FetchRawResponse, which throws first on failure. Its own
            ' failures return False and leave oCollection empty, so no merge happens.
            QueryXmlPageCurrent(siteUrl, pageListName, rowLimit, oCollection, _mergeKey)

            Dim oItem As Hashtable
            Dim linearResult As String = siteStatus
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.FieldsTag()) + 1)
            linearResult = linearResult.Substring(linearResult.IndexOf(StringTable.RowsTag()))

            While (linearResult <> "")
                Try
                    'Check for the index of next row
                    idx = linearResult.IndexOf(StringTable.RowTag(), 2)
                    If idx = -1 Then
                        'Final item
                        Exit While
                    End If
                    linearResult = linearResult.Substring(idx)

                    idx = linearResult.IndexOf(StringTable.ElementEnd())
                    If idx = -1 Then
                        'Wrong response format
                        Exit While
                    End If

                    Dim sItemID As String
                    Dim sAttributes As String = linearResult.Substring(0, idx)
                    sAttributes += StringTable.RowClose()

                    'Reading the attributes found in the response
                    oItem = New Hashtable()
                    ParseRecordFields(sAttributes, oItem)
                    sItemID = CStr(oItem(StringTable.DecodedText359()))
                    ' Both branches below leave the row holding the paging value: it is added when
                    ' missing and replaced when empty or different under an ordinal compare.
                    If oCollection.ContainsKey(_mergeKey) Then
                        If Not oItem.ContainsKey(_mergeKey) Then
                            oItem.Add(_mergeKey, oCollection(_mergeKey))
                        ElseIf oItem(_mergeKey) = Nothing Or Not String.Equals(CStr(oItem(_mergeKey)), CStr(oCollection(_mergeKey)), _
                                                                   StringComparison.InvariantCulture) Then

                            oItem(_mergeKey) = oCollection(_mergeKey)

                        End If
                    End If

                    ' Rows without an id are dropped even after the merge value was added.
                    If sItemID IsNot Nothing Then
                        FieldsAndValues.Add(sItemID, oItem)
                    End If
                Catch ex As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.RecordDictionaryLogSource(), ex.Message)
                End Try
            End While

            Return FieldsAndValues

        End Function

        ''' <summary>
        ''' Resets _records, fetches one page with the paged FetchListData and fills _records
        ''' through the one-argument ReadRows. On any failure, the empty or partly filled dictionary
        ''' is still returned.
        ''' </summary>
        Public Function LoadRecordDictionary(ByVal siteUrl As String, ByVal listTitle As String, ByVal listName As String, ByVal pagingInfo As String, ByVal viewName As String, ByVal rowLimit As Integer) As Dictionary(Of String, Hashtable)
            Dim xmlDoc As New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            ' The field is replaced before the fetch, so any dictionary returned by an earlier
            ' call stays as it was.
            _records = New Dictionary(Of String, Hashtable)()

            Try
                If FetchListData(siteUrl, listName, pagingInfo, viewName) Then
                    xmlDoc.Load(_response)
                    ' ReadRows writes into _records and stops at the first duplicate row key,
                    ' keeping the rows read before it.
                    ReadRows(xmlDoc)
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LoadRecordsLogSource(), ex.Message)
            End Try
            ' The returned object is the field itself; the next load replaces the field but not
            ' this object.
            Return _records

        End Function

        ''' <summary>
        ''' Same steps and results as LoadRecordDictionary.
        ''' </summary>
        Public Function LoadRecordDictionaryBuffered(ByVal siteUrl As String, ByVal listTitle As String, ByVal listName As String, ByVal pagingInfo As String, ByVal viewName As String, ByVal rowLimit As Integer, ByVal buffer As StringBuilder) As Dictionary(Of String, Hashtable)
            Dim xmlDoc As New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            _records = New Dictionary(Of String, Hashtable)()

            Try
                If FetchListData(siteUrl, listName, pagingInfo, viewName) Then
                    xmlDoc.Load(_response)
                    ReadRows(xmlDoc)
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LoadRecordsLogSource(), ex.Message)
            End Try
            Return _records

        End Function

        ''' <summary>
        ''' Fetches the unpaged list data and returns it as an XmlDocument, which is empty when the
        ''' fetch or the load fails. _records is reset to an empty dictionary and is not filled.
        ''' </summary>
        Public Function LoadXmlDocument(ByVal siteUrl As String, ByVal listName As String, ByVal viewName As String) As XmlDocument
            Dim xDocResult As New XmlDocument()
            xDocResult.XmlResolver = Nothing
            ' Any dictionary that an earlier load returned is no longer the one held in _records
            ' after this line.
            _records = New Dictionary(Of String, Hashtable)()

            Try
                If FetchListData(siteUrl, listName, viewName) Then
                    xDocResult.Load(_response)
                End If
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.LoadXmlLogSource(), ex.Message)
            End Try
            ' The caller cannot tell an empty document from a failed request, because errors are
            ' only logged.
            Return xDocResult

        End Function

        ''' <summary>
        ''' Returns QueryHashtable's result directly, so a failed request throws.
        ''' </summary>
        Public Function GetRecordTable(ByVal siteUrl As String, ByVal listName As String, ByRef records As Hashtable) As Boolean
            Return QueryHashtable(siteUrl, listName, records)
        End Function

        ''' <summary>
        ''' Combines a paged query with the plain list query. If the paged reply has a _mergeKey
        ''' field, records ends up holding that value, either added or replacing a different or
        ''' empty one.
        ''' </summary>
        Public Function GetRecordTablePaged(ByVal siteUrl As String, ByVal listName As String, ByRef records As Hashtable, ByVal pageListName As String, ByVal rowLimit As Integer) As Boolean
            Dim oPaging As New Hashtable()
            ' QueryXmlPage assigns a new table to oPaging, and its failures only give False and an
            ' empty table, so no merge happens then.
            QueryXmlPage(siteUrl, pageListName, rowLimit, oPaging, _mergeKey)
            ' This call throws on failure, and the merge below is then skipped.
            Dim bRet As Boolean = QueryHashtable(siteUrl, listName, records)
            ' Same add-or-replace rule as in GetRecordDictionaryByPage, applied to the single
            ' records table.
            If oPaging.ContainsKey(_mergeKey) Then
                If Not records.ContainsKey(_mergeKey) Then
                    records.Add(_mergeKey, oPaging(_mergeKey))
                ElseIf records(_mergeKey) = Nothing Or Not String.Equals(CStr(records(_mergeKey)), CStr(oPaging(_mergeKey)), _
                                                           StringComparison.InvariantCulture) Then

                    records(_mergeKey) = oPaging(_mergeKey)

                End If
            End If
            Return bRet

        End Function

        ''' <summary>
        ''' Get Date Time Object.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ParseTimestamp(ByVal obj As Object) As DateTime
            ' obj.ToString runs outside the try, so a Nothing argument throws
            ' NullReferenceException to the caller.
            Dim s As String = obj.ToString()
            Dim dt As DateTime = DateTime.Now
            Try

                ' Digits are read from fixed positions: year 0–3, month 5–6, day 8–9, hour 11–12,
                ' minute 14–15 and second 17–18. The characters between them are not checked, so
                ' the text needs at least 19 characters.
                Dim year As Integer = CInt(s.Substring(0, 4))
                Dim mon As Integer = CInt(s.Substring(5, 2))
                Dim day As Integer = CInt(s.Substring(8, 2))
                Dim hour As Integer = CInt(s.Substring(11, 2))
                Dim min As Integer = CInt(s.Substring(14, 2))
                Dim ss As Integer = CInt(s.Substring(17, 2))
                ' Short text, non-digits or an invalid date such as month 13 throw, and the
                ' handler falls back to parsing with the invariant culture.
                dt = New DateTime(year, mon, day, hour, min, ss)
            Catch ex As Exception
                LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.TimestampLogSource(), ex.Message)
                Try
                    ' DateTime.Parse with the invariant culture accepts other common layouts that
                    ' the fixed positions above cannot read.
                    dt = DateTime.Parse(s, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex1 As Exception
                    LoggerProvider.GetLogger().WriteToLog(StringTable.LogCategory(), StringTable.TimestampInvariantLogSource(), ex.Message)
                    ' When both parses fail, the current local time is returned, so the caller
                    ' cannot tell it from a parsed value.
                    dt = DateTime.Now
                End Try
            End Try
            Return dt
        End Function

#End Region

        ''' <summary>
        ''' Yes is 0 and No is 1, the reverse of the usual False 0 and True 1, so conversions to or
        ''' from Boolean or 0/1 flags must go through the names.
        ''' </summary>
        Private Enum BooleanType As Integer
            Yes = 0
            No = 1
        End Enum

    End Class
End Namespace
