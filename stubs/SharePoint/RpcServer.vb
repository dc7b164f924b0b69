' Stand-in for a SharePoint server (stubs/SharePoint): the form-encoded RPC endpoint (POST, "method=name:version&...",
' HTML packet replies with meta_info blocks) and the list-data page (GET, XMLDATA rowset) that RemoteApiClient calls.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Web

Namespace SharePointStub

    ''' <summary>RPC methods on documents (version, url lookup, meta data, get, put, move, remove, check in/out) and the list-data page.</summary>
    Friend Module RpcServer

        ''' <summary>Lines of a reply packet end in LF, as the RPC protocol writes them (the client reads them as CR LF).</summary>
        Private Const Lf As String = vbLf

        Friend Sub Handle(ByVal context As HttpListenerContext, ByVal path As String, ByVal body As String)
            ' Every GET is answered with the list-data rowset, whatever the path or dll. Cmd and
            ' XMLDATA are never read, so owssvr.dll commands other than a Display rowset are not
            ' imitated.
            If context.Request.HttpMethod = "GET" Then
                ListData(context, path)
                Return
            End If
            ' The parameters end at the first line break; upload bytes follow it.
            Dim breakAt As Integer = body.IndexOf(Lf)
            Dim content As String = If(breakAt >= 0, body.Substring(breakAt + 1), String.Empty)
            Dim form As NameValueCollection = HttpUtility.ParseQueryString(If(breakAt >= 0, body.Substring(0, breakAt), body).TrimEnd(ChrW(13)))
            Dim method As String = If(form("method"), "")
            If method.Contains(":") Then method = method.Substring(0, method.IndexOf(":"c))
            Dim site As String = path.Substring(0, Math.Max(0, path.IndexOf("/_vti_bin", StringComparison.OrdinalIgnoreCase)))
            Dim reply As New StringBuilder("<html><head><title>vermeer RPC packet</title></head>" & Lf & "<body>" & Lf & "<p>method=" & method & ":" & Store.Site.GetAttribute("Version") & Lf)
            Dim file As Byte() = Nothing
            Try
                Select Case method
                    Case "server version"
                        Dim parts As String() = Store.Site.GetAttribute("Version").Split("."c)
                        reply.Append("<p>server version=" & Lf & "<ul>" & Lf & "<li>major ver=" & parts(0) & Lf & "<li>minor ver=" & parts(1) & Lf & "<li>phase ver=" & parts(2) & Lf & "<li>ver incr=" & parts(3) & Lf & "</ul>" & Lf & "<p>source control=1" & Lf)
                    Case "url to web url"
                        Dim web As XmlElement = Store.WebAt(Required(form, "url"))
                        If web Is Nothing Then Throw New ArgumentException("There is no Web named """ & form("url") & """.")
                        Dim webPath As String = Store.WebPath(web)
                        reply.Append("<p>webUrl=" & webPath & Lf & "<p>fileUrl=" & Store.ToPath(form("url")).Substring(webPath.Length).TrimStart("/"c) & Lf & "<p>webId=" & HttpUtility.UrlEncode(web.GetAttribute("ID")) & Lf)
                    Case "getDocsMetaInfo", "get document", "checkout document", "uncheckout document", "checkin document", "remove documents", "list versions"
                        Dim names As String() = If(form("url_list") IsNot Nothing, SplitList(form("url_list")), New String() {Required(form, "document_name")})
                        Dim documents As New StringBuilder()
                        For Each name As String In names
                            Dim list As XmlElement = Nothing
                            Dim item As XmlElement = Store.ItemAt(Absolute(site, name), list)
                            If item Is Nothing AndAlso method = "getDocsMetaInfo" Then Continue For
                            If item Is Nothing Then Throw New ArgumentException("The file """ & name & """ does not exist.")
                            Select Case method
                                Case "get document"
                                    Dim version As String = If(form("doc_version"), "").TrimStart("V"c, "@"c)
                                    Dim source As XmlElement = If(version = "" OrElse version = Store.CurrentVersion(item), item, DirectCast(item.SelectSingleNode("Version[@Version='" & version & "']"), XmlElement))
                                    If source Is Nothing Then Throw New ArgumentException("The version " & version & " of """ & name & """ does not exist.")
                                    file = Encoding.UTF8.GetBytes(If(source.SelectSingleNode("Content")?.InnerText, ""))
                                Case "checkout document"
                                    If item.GetAttribute("CheckoutUser") <> "" Then Throw New ArgumentException("The file """ & name & """ is checked out or locked for editing by " & item.GetAttribute("CheckoutUser") & ".")
                                    ' The checkout is always recorded for the first user of the
                                    ' store. A real server records the user who made the request.
                                    item.SetAttribute("CheckoutUser", "1;#" & Store.Site.SelectSingleNode("Users/User/@Name").Value)
                                Case "uncheckout document"
                                    If item.GetAttribute("CheckoutUser") = "" Then Throw New ArgumentException("The file """ & name & """ is not checked out.")
                                    item.RemoveAttribute("CheckoutUser")
                                ' The keep_checked_out parameter is not read here. A check-in
                                ' always releases the checkout and adds a major version, where the
                                ' real checkin document can keep the file checked out.
                                Case "checkin document"
                                    If item.GetAttribute("CheckoutUser") = "" Then Throw New ArgumentException("The file """ & name & """ is not checked out.")
                                    item.RemoveAttribute("CheckoutUser")
                                    WebsService.AddVersion(item, "major", If(form("comment"), ""))
                                Case "remove documents"
                                    list.RemoveChild(item)
                                    Continue For
                            End Select
                            If method = "list versions" Then
                                documents.Append(MetaBlock(list, item, item, "@" & Store.CurrentVersion(item)))
                                For Each version As XmlElement In item.SelectNodes("Version")
                                    documents.Append(MetaBlock(list, item, version, version.GetAttribute("Version")))
                                Next
                            Else
                                documents.Append(MetaBlock(list, item, item, Store.CurrentVersion(item)))
                            End If
                        Next
                        reply.Append(If(method = "list versions", "<p>versioning_enabled=1" & Lf & "<p>versions=", "<p>document_list=") & Lf & "<ul>" & Lf & documents.ToString() & "</ul>" & Lf)
                    Case "put document"
                        Dim document As String = Required(form, "document")
                        Dim name As String = Between(document, "document_name=", ";").TrimEnd("]"c)
                        Dim item As XmlElement = FileServer.Upload(Absolute(site, name), content)
                        If item Is Nothing Then Throw New ArgumentException("There is no document library for """ & name & """.")
                        For Each pair As KeyValuePair(Of String, String) In MetaValues(Between(document, "meta_info=[", "]"))
                            item.SetAttribute(pair.Key, pair.Value)
                        Next
                        Dim owner As XmlElement = DirectCast(item.ParentNode, XmlElement)
                        reply.Append("<p>message=successfully put document '" & name & "' as '" & name & "'" & Lf & "<p>document=" & Lf & MetaBlock(owner, item, item, Store.CurrentVersion(item)) & Lf)
                    Case "set document meta-info"
                        Dim list As XmlElement = Nothing
                        Dim name As String = Required(form, "document_name")
                        Dim item As XmlElement = Store.ItemAt(Absolute(site, name), list)
                        If item Is Nothing Then Throw New ArgumentException("The file """ & name & """ does not exist.")
                        For Each pair As KeyValuePair(Of String, String) In MetaValues(Between(Required(form, "meta_info"), "[", "]"))
                            item.SetAttribute(pair.Key, pair.Value)
                        Next
                        reply.Append("<p>document_list=" & Lf & "<ul>" & Lf & MetaBlock(list, item, item, Store.CurrentVersion(item)) & "</ul>" & Lf)
                    Case "move document"
                        Dim list As XmlElement = Nothing
                        Dim item As XmlElement = Store.ItemAt(Absolute(site, Required(form, "oldUrl")), list)
                        If item Is Nothing Then Throw New ArgumentException("The file """ & form("oldUrl") & """ does not exist.")
                        Dim target As String = Store.ToPath(Absolute(site, Required(form, "newUrl")))
                        Dim other As XmlElement = Nothing
                        If Store.ItemAt(target, other) IsNot Nothing Then Throw New ArgumentException("The file """ & form("newUrl") & """ already exists.")
                        If Not target.StartsWith(Store.ListPath(list) & "/", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("The file can only move inside its library.")
                        Dim relative As String = target.Substring(Store.ListPath(list).Length + 1)
                        item.SetAttribute("FileLeafRef", relative.Substring(relative.LastIndexOf("/"c) + 1))
                        If relative.Contains("/") Then item.SetAttribute("Folder", relative.Substring(0, relative.LastIndexOf("/"c))) Else item.RemoveAttribute("Folder")
                        reply.Append("<p>message=successfully renamed URL '" & form("oldUrl") & "' as '" & form("newUrl") & "'" & Lf & "<p>oldUrl=" & form("oldUrl") & Lf & "<p>newUrl=" & form("newUrl") & Lf)
                    ' Other methods of the protocol, such as open service, list documents or
                    ' create url-directories, land here and come back as an error packet instead
                    ' of being served.
                    Case Else
                        Throw New ArgumentException("The method """ & method & """ is not served by the stand-in.")
                End Select
            Catch ex As ArgumentException
                reply.Length = 0
                ' Every failure gets the same fixed status and an empty osmsg. A real server gives
                ' a status code that depends on the error.
                reply.Append("<html><head><title>vermeer RPC packet</title></head>" & Lf & "<body>" & Lf & "<p>method=" & method & Lf & "<p>status=" & Lf & "<ul>" & Lf & "<li>status=589826" & Lf & "<li>osstatus=0" & Lf & "<li>msg=" & HttpUtility.HtmlEncode(ex.Message) & Lf & "<li>osmsg=" & Lf & "</ul>" & Lf)
                file = Nothing
            End Try
            reply.Append("</body>" & Lf & "</html>" & Lf)
            Dim head As Byte() = Encoding.UTF8.GetBytes(reply.ToString())
            If file Is Nothing Then
                Send(context, 200, "application/x-vermeer-rpc", head)
            Else
                Dim all(head.Length + file.Length - 1) As Byte
                head.CopyTo(all, 0)
                file.CopyTo(all, head.Length)
                Send(context, 200, "application/octet-stream", all)
            End If
        End Sub

        ''' <summary>One document's meta_info block: the vti_ properties and the item's own fields as typed values.</summary>
        Private Function MetaBlock(ByVal list As XmlElement, ByVal item As XmlElement, ByVal source As XmlElement, ByVal version As String) As String
            Dim content As String = If(source.SelectSingleNode("Content")?.InnerText, "")
            Dim sb As New StringBuilder("<ul>" & Lf & "<li>document_name=" & Store.ItemPath(list, item).Substring(Store.WebPath(Store.WebOf(list)).Length + 1) & Lf & "<li>meta_info=" & Lf & "<ul>" & Lf)
            Dim values As New List(Of String()) From {
                New String() {"vti_timelastmodified", "TR|" & Rpc(source.GetAttribute("Modified"))},
                New String() {"vti_timecreated", "TR|" & Rpc(item.GetAttribute("Created"))},
                New String() {"vti_author", "SR|" & Person(item.GetAttribute("Author"))},
                New String() {"vti_modifiedby", "SR|" & Person(source.GetAttribute("Editor"))},
                New String() {"vti_filesize", "IR|" & Encoding.UTF8.GetByteCount(content)},
                New String() {"vti_sourcecontrolversion", "SR|V" & version.TrimStart("@"c)},
                New String() {"vti_sourcecontrolcheckedoutby", "SR|" & Person(item.GetAttribute("CheckoutUser"))},
                New String() {"vti_sourcecontrolcheckincomment", "SR|" & source.GetAttribute("_CheckinComment")},
                New String() {"vti_doclibrowid", "IR|" & item.GetAttribute("ID")},
                New String() {"vti_listid", "SW|" & list.GetAttribute("ID")},
                New String() {"vti_title", "SW|" & source.GetAttribute("Title")}}
            For Each attribute As XmlAttribute In source.Attributes
                If Array.IndexOf(New String() {"ID", "Title", "Modified", "Created", "Author", "Editor", "CheckoutUser", "_CheckinComment", "Version", "Folder", "FileLeafRef", "FSObjType"}, attribute.Name) < 0 Then values.Add(New String() {attribute.Name, "SW|" & attribute.Value})
            Next
            For Each pair As String() In values
                If pair(1).Length > 3 Then sb.Append("<li>").Append(pair(0)).Append(Lf).Append("<li>").Append(HttpUtility.HtmlEncode(pair(1))).Append(Lf)
            Next
            ' Only the list of values closes on a new line: the reader takes the last line break and "</ul>" of a reply as the end of the values.
            Return sb.Append("</ul></ul>").ToString()
        End Function

        ''' <summary>
        ''' The list-data page: GET ...owssvr.dll?Cmd=Display&amp;List={id}[&amp;View=..][&amp;ID=n]&amp;XMLDATA=TRUE, a rowset of the list's
        ''' items. An item asked by its ID is followed by a row for each of its stored versions (newest first), which the
        ''' version history pairs with the rows of Versions.GetVersions.
        ''' </summary>
        Private Sub ListData(ByVal context As HttpListenerContext, ByVal path As String)
            Dim query As NameValueCollection = HttpUtility.ParseQueryString(context.Request.Url.Query)
            Dim web As XmlElement = Store.WebAt(path.Substring(0, Math.Max(0, path.IndexOf("/_vti_bin", StringComparison.OrdinalIgnoreCase))))
            Dim list As XmlElement = Store.FindList(web, If(query("List"), ""))
            If list Is Nothing Then
                Send(context, 404, "text/html", "<html><body>List does not exist.</body></html>")
                Return
            End If
            Dim items As New List(Of XmlElement)
            Dim id As String = query("ID")
            Dim view As XmlElement = WebsService.FindView(list, query("View"))
            For Each item As XmlElement In list.SelectNodes("Item")
                If (String.IsNullOrEmpty(id) OrElse item.GetAttribute("ID") = id) AndAlso Caml.Matches(list, item, If(view Is Nothing, Nothing, DirectCast(view.SelectSingleNode("Query"), XmlElement))) Then
                    items.Add(item)
                    If String.IsNullOrEmpty(id) Then Continue For
                    For Each version As XmlElement In item.SelectNodes("Version")
                        items.Add(Store.VersionRow(item, version))
                    Next
                End If
            Next
            Send(context, 200, "text/xml; charset=utf-8", WebsService.Rowset(list, items))
        End Sub

#Region "Text"

        Private Function Required(ByVal form As NameValueCollection, ByVal name As String) As String
            If String.IsNullOrEmpty(form(name)) Then Throw New ArgumentException("The parameter """ & name & """ is missing.")
            Return form(name)
        End Function

        Private Function Absolute(ByVal site As String, ByVal name As String) As String
            Return If(name.StartsWith("/") OrElse name.StartsWith("http"), name, site & "/" & name)
        End Function

        Private Function SplitList(ByVal value As String) As String()
            Return value.Trim("["c, "]"c).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Function Between(ByVal text As String, ByVal start As String, ByVal [end] As String) As String
            Dim index As Integer = text.IndexOf(start)
            If index < 0 Then Return String.Empty
            text = text.Substring(index + start.Length)
            Return If(text.Contains([end]), text.Substring(0, text.IndexOf([end])), text)
        End Function

        ''' <summary>name;XX|value pairs of a meta_info list.</summary>
        Private Function MetaValues(ByVal text As String) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Dim parts As String() = text.Split(";"c)
            For index As Integer = 0 To parts.Length - 2 Step 2
                Dim value As String = parts(index + 1)
                If value.Length > 2 AndAlso value(2) = "|"c Then value = value.Substring(3)
                If parts(index) = "vti_title" Then result.Add(New KeyValuePair(Of String, String)("Title", value))
                If Not parts(index).StartsWith("vti_") Then result.Add(New KeyValuePair(Of String, String)(parts(index), value))
            Next
            Return result
        End Function

        Private Function Rpc(ByVal iso As String) As String
            Dim value As DateTime
            If Not DateTime.TryParse(iso, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, value) Then value = DateTime.UtcNow
            Return value.ToString("dd MMM yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " -0000"
        End Function

        Private Function Person(ByVal value As String) As String
            If value.Contains(";#") Then value = value.Substring(value.IndexOf(";#") + 2)
            Dim user As XmlElement = DirectCast(Store.Site.SelectSingleNode("Users/User[@Name='" & value.Replace("'", "") & "']"), XmlElement)
            Return If(user Is Nothing, value, user.GetAttribute("LoginName"))
        End Function

#End Region

    End Module

End Namespace
