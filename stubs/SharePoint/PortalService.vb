' Stand-in for a SharePoint server (stubs/SharePoint): AreaService.asmx (portal areas), Search.asmx and
' spsearch.asmx (the search index), and the site/list definition service, computed from the store.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SharePointStub

    ''' <summary>Portal areas, search and the definition service.</summary>
    Friend Module PortalService

        Friend Function Invoke(ByVal soap As SoapCall) As String
            Select Case soap.Operation
                Case "GetHomeAreaID"
                    Return Store.Site.SelectSingleNode("Areas/Area/@ID").Value
                Case "GetSubAreas"
                    Dim sb As New StringBuilder()
                    For Each area As XmlElement In AreaParam(soap, "parentID").SelectNodes("Area")
                        sb.Append("<guid>").Append(area.GetAttribute("ID")).Append("</guid>")
                    Next
                    Return sb.ToString()
                Case "GetAreaData"
                    Dim area As XmlElement = AreaParam(soap, "areaID")
                    Dim parent As XmlElement = TryCast(area.ParentNode, XmlElement)
                    Return String.Format("<AreaID>{0}</AreaID><ParentID>{1}</ParentID><AreaTemplate>SPSTOPIC</AreaTemplate><AreaName>{2}</AreaName><Description>{3}</Description><WebUrl>{4}</WebUrl><System>false</System>",
                        area.GetAttribute("ID"), If(parent.Name = "Area", parent.GetAttribute("ID"), Guid.Empty.ToString()), SiteStore.Escape(area.GetAttribute("Name")), SiteStore.Escape(area.GetAttribute("Description")), SiteStore.Escape(area.GetAttribute("WebUrl")))
                Case "Status"
                    Return "ONLINE"
                Case "GetSearchMetadata"
                    Return SearchMetadata()
                Case "Query"
                    Return SiteStore.Escape(Query(soap.Required("queryXml")))
                Case "Verify"
                    Return Bool(True)
                Case "HasUniqueAcl"
                    Return If(Securable(soap).GetAttribute("UniqueAcl") = "True", "Unique", "Inherited")
                Case "ModifyRoleInheritance"
                    Securable(soap).SetAttribute("UniqueAcl", If(soap.Text("modifyType").StartsWith("Break"), "True", "False"))
                    Return Nothing
                Case "CreateWeb"
                    Dim url As String = Store.ToPath(soap.Required("webUrl")).TrimEnd("/"c)
                    Dim parent As XmlElement = Store.WebAt(url.Substring(0, url.LastIndexOf("/"c)))
                    If parent Is Nothing OrElse Store.WebPath(Store.WebAt(url)).Equals(url, StringComparison.OrdinalIgnoreCase) Then Return Bool(False)
                    Dim web As XmlElement = Store.Doc.CreateElement("Web")
                    web.SetAttribute("ID", Guid.NewGuid().ToString("B"))
                    web.SetAttribute("Url", url.Substring(Store.WebPath(parent).Length + 1))
                    WriteWeb(web, soap.Param("webDetails"))
                    parent.AppendChild(web)
                    Return Bool(True)
                Case "GetWebDefinition"
                    Dim web As XmlElement = WebParam(soap, "webUrl")
                    Return String.Format("<Title>{0}</Title><Description>{1}</Description><LocaleID>{2}</LocaleID><Template>{3}</Template><UseUniquePermissions>{4}</UseUniquePermissions><ConvertIfAlreadyExists>false</ConvertIfAlreadyExists><Language>{5}</Language><SortOrder>0</SortOrder><TimeZone>0</TimeZone><CalendarType>1</CalendarType><TimeFormat>false</TimeFormat>",
                        SiteStore.Escape(web.GetAttribute("Title")), SiteStore.Escape(web.GetAttribute("Description")), web.GetAttribute("Locale"), web.GetAttribute("Template"), Bool(web.GetAttribute("UniqueAcl") = "True"), web.GetAttribute("Language"))
                Case "UpdateWeb"
                    WriteWeb(WebParam(soap, "webUrl"), soap.Param("webDetails"))
                    Return Bool(True)
                Case "UpdateList"
                    Dim web As XmlElement = Store.WebAt(soap.Required("listUrl"))
                    Dim list As XmlElement = Store.FindList(web, soap.Text("listUrl"))
                    If list Is Nothing Then Return Bool(False)
                    For Each detail As XmlNode In soap.Param("listDetails").ChildNodes
                        list.SetAttribute(detail.LocalName, detail.InnerText)
                    Next
                    Return Bool(True)
            End Select
            Return NotSupported(soap)
        End Function

#Region "Areas"

        Private Function AreaParam(ByVal soap As SoapCall, ByVal name As String) As XmlElement
            Dim id As String = soap.Required(name)
            For Each area As XmlElement In Store.Site.SelectNodes("Areas//Area")
                If area.GetAttribute("ID").Trim("{"c, "}"c).Equals(id.Trim("{"c, "}"c), StringComparison.OrdinalIgnoreCase) Then Return area
            Next
            Throw New SoapFaultException("The area " & id & " does not exist.", "0x80070002")
        End Function

#End Region

#Region "Search"

        ''' <summary>GetSearchMetadata: the managed properties and the scopes of the index, as a DataSet diffgram.</summary>
        Private Function SearchMetadata() As String
            Dim data As New DataSet("Metadata")
            Dim properties As DataTable = data.Tables.Add("Properties")
            properties.Columns.Add("Name") : properties.Columns.Add("Type") : properties.Columns.Add("Description")
            properties.Columns.Add("FullTextQueriable", GetType(Boolean)) : properties.Columns.Add("Retrievable", GetType(Boolean))
            For Each item As XmlElement In Store.Site.SelectNodes("Search/Property")
                properties.Rows.Add(item.GetAttribute("Name"), item.GetAttribute("Type"), item.GetAttribute("Description"), item.GetAttribute("FullTextQueriable") = "True", item.GetAttribute("Retrievable") = "True")
            Next
            Dim scopes As DataTable = data.Tables.Add("Scopes")
            scopes.Columns.Add("Name") : scopes.Columns.Add("Description")
            For Each item As XmlElement In Store.Site.SelectNodes("Search/Scope")
                scopes.Rows.Add(item.GetAttribute("Name"), item.GetAttribute("Description"))
            Next
            data.AcceptChanges()
            Using writer As New StringWriter()
                data.WriteXmlSchema(writer)
                Dim schema As String = writer.ToString()
                Using diffgram As New StringWriter()
                    data.WriteXml(diffgram, XmlWriteMode.DiffGram)
                    ' The rows carry no namespace, while the reply wrapper sets a default one.
                    Return Regex.Replace(schema, "^<\?xml[^>]*\?>", "") & diffgram.ToString().Replace("<Metadata>", "<Metadata xmlns="""">")
                End Using
            End Using
        End Function

        ''' <summary>Query: the documents of the search index that the query's condition selects, as a ResponsePacket (TotalRows, and per document an element of Name/Type/Value properties). A CONTAINS or FREETEXT clause holds when the document's text has every term of it; the dialog's property rules compare Path, Title, Author, Created, Write, FileName, FileExtension and Size; And, Or and Not join them as written. A full-text SQL query's SITE restriction (site: in keywords) keeps the search to that site and its subsites, and TrimDuplicates (unless false) drops duplicate hits.</summary>
        Private Function Query(ByVal queryXml As String) As String
            Dim packet As New XmlDocument()
            packet.LoadXml(queryXml)
            Dim text As String = packet.SelectSingleNode("//*[local-name()='QueryText']").InnerText
            Dim startAt As Integer = Math.Max(1, CInt(Val(packet.SelectSingleNode("//*[local-name()='StartAt']")?.InnerText)))
            Dim count As Integer = CInt(Val(packet.SelectSingleNode("//*[local-name()='Count']")?.InnerText))
            If count <= 0 Then count = 10
            ' A full-text SQL query keeps its condition; its "SITE" restriction (site: in keywords) keeps the index to that site and its subsites.
            text = Regex.Replace(text, "^\s*SELECT .*? FROM SCOPE\(\) WHERE ", "", RegexOptions.IgnoreCase)
            Dim scope As Match = Regex.Match(text, "\s*(?:AND\s+""SITE""\s*=\s*'((?:[^']|'')*)'|site:""([^""]*)"")", RegexOptions.IgnoreCase)
            Dim sitePath As String = If(scope.Success, Store.ToPath(scope.Groups(1).Value.Replace("''", "'") & scope.Groups(2).Value).TrimEnd("/"c) & "/", "/")
            If scope.Success Then text = text.Remove(scope.Index, scope.Length)
            Dim trimDuplicates As Boolean = packet.SelectSingleNode("//*[local-name()='TrimDuplicates']")?.InnerText <> "false"
            If text.Trim() = "" Then
                Return "<ResponsePacket xmlns=""urn:Microsoft.Search.Response""><Response><Status>ERROR_NO_RESPONSE</Status><DebugErrorMessage>The query text is empty.</DebugErrorMessage></Response></ResponsePacket>"
            End If
            ' Each full-text clause becomes a column K0, K1, ... of the index table (text with neither clause nor rule is one clause),
            ' a rule's day count from today a date literal, and the scope clause holds for every document.
            Dim clauses As New List(Of String)
            Dim condition As String = Regex.Replace(text, "(?:CONTAINS|FREETEXT)\s*\(\s*(?:[^,()]*,\s*)?'([^']*)'\s*\)",
                Function(m)
                    clauses.Add(m.Groups(1).Value)
                    Return "K" & (clauses.Count - 1)
                End Function, RegexOptions.IgnoreCase)
            If clauses.Count = 0 AndAlso Not Regex.IsMatch(text, "[=<>]| LIKE ") Then
                clauses.Add(text)
                condition = "K0"
            End If
            condition = Regex.Replace(condition, "DATEADD\(DAY, (-?\d+), GETGMTDATE\(\)\)", Function(m) Date.UtcNow.AddDays(CDbl(m.Groups(1).Value)).ToString("\#MM\/dd\/yyyy HH:mm:ss\#", Globalization.CultureInfo.InvariantCulture))
            condition = Regex.Replace(condition, """SCOPE""='[^']*'", "TRUE")
            Dim index As New DataTable()
            For Each name As String In New String() {"Path", "Title", "Author", "FileName", "FileExtension"}
                index.Columns.Add(name)
            Next
            index.Columns.Add("Created", GetType(Date))
            index.Columns.Add("Write", GetType(Date))
            index.Columns.Add("Size", GetType(Long))
            index.Columns.Add("Document", GetType(XmlElement))
            index.Columns.Add("IndexedText")
            For k As Integer = 0 To clauses.Count - 1
                index.Columns.Add("K" & k, GetType(Boolean))
            Next
            For Each document As XmlElement In Store.Site.SelectNodes("Search/Document")
                Dim url As String = document.GetAttribute("Url")
                If Not url.StartsWith(sitePath, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim content As XmlNode = Store.ItemAt(url, Nothing)?.SelectSingleNode("Content")
                Dim haystack As String = document.GetAttribute("Title") & " " & document.GetAttribute("Keywords") & " " & document.GetAttribute("Author") & " " & url
                Dim row As DataRow = index.Rows.Add(Store.HostUrl & url, document.GetAttribute("Title"), document.GetAttribute("Author"), url.Substring(url.LastIndexOf("/"c) + 1),
                    If(url.Contains("."), url.Substring(url.LastIndexOf("."c) + 1), ""), Date.Parse(document.GetAttribute("Created"), Nothing, Globalization.DateTimeStyles.AdjustToUniversal),
                    Date.Parse(document.GetAttribute("Modified"), Nothing, Globalization.DateTimeStyles.AdjustToUniversal), If(content Is Nothing, 0, Encoding.UTF8.GetByteCount(content.InnerText)), document,
                    document.GetAttribute("Title") & vbLf & document.GetAttribute("Author") & vbLf & document.GetAttribute("Keywords"))
                For k As Integer = 0 To clauses.Count - 1
                    Dim terms As New List(Of String)(clauses(k).Replace("""", " ").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
                    terms.RemoveAll(Function(t) t.Equals("AND", StringComparison.OrdinalIgnoreCase) OrElse t.Equals("OR", StringComparison.OrdinalIgnoreCase))
                    ' A term holds when it occurs as a case-insensitive substring of the title,
                    ' keywords, author or URL, so "port" matches "Report". Document content is
                    ' never searched and only sets Size. SharePoint's full-text search matches
                    ' indexed words, and document content is among what it indexes.
                    row("K" & k) = terms.TrueForAll(Function(t) haystack.IndexOf(t, StringComparison.OrdinalIgnoreCase) >= 0)
                Next
            Next
            ' A column computed per row: under Mono, DataTable.Select answered "K0 AND NOT K1 AND FileExtension = 'txt'" wrongly, and out of row order.
            index.Columns.Add("Hit", GetType(Boolean), condition)
            Dim hits As New List(Of XmlElement)
            ' Duplicate removal keeps the first of the hits that the index describes alike (same title, author and keywords).
            Dim seen As New HashSet(Of String)
            For Each row As DataRow In index.Rows
                If CBool(row("Hit")) AndAlso (Not trimDuplicates OrElse seen.Add(CStr(row("IndexedText")))) Then hits.Add(DirectCast(row("Document"), XmlElement))
            Next
            Dim sb As New StringBuilder("<ResponsePacket xmlns=""urn:Microsoft.Search.Response""><Response><Range>")
            Dim page As List(Of XmlElement) = hits.GetRange(Math.Min(startAt - 1, hits.Count), Math.Max(0, Math.Min(count, hits.Count - startAt + 1)))
            sb.AppendFormat("<StartAt>{0}</StartAt><Count>{1}</Count><TotalRows>{2}</TotalRows><Results>", startAt, page.Count, hits.Count)
            For Each document As XmlElement In page
                Dim list As XmlElement = Nothing
                Dim item As XmlElement = Store.ItemAt(document.GetAttribute("Url"), list)
                Dim url As String = document.GetAttribute("Url")
                ' Each document's properties are Name, Type, Value triples in one element.
                Dim properties As New List(Of String()) From {
                    New String() {"PATH", "String", Store.HostUrl & url},
                    New String() {"TITLE", "String", document.GetAttribute("Title")},
                    New String() {"AUTHOR", "String", document.GetAttribute("Author")},
                    New String() {"CREATED", "DateTime", document.GetAttribute("Created")},
                    New String() {"WRITE", "DateTime", document.GetAttribute("Modified")},
                    New String() {"FILEEXTENSION", "String", If(url.Contains("."), url.Substring(url.LastIndexOf("."c) + 1), "")},
                    New String() {"LISTITEMID", "String", If(item Is Nothing, "", item.GetAttribute("ID"))}}
                ' Every hit gets relevance 1000, and hits keep the store's order. SharePoint
                ' instead ranks results and reports a computed relevance for each document.
                sb.AppendFormat("<Document relevance=""1000""><Title>{0}</Title><Action><LinkUrl>{1}</LinkUrl></Action><element>", SiteStore.Escape(document.GetAttribute("Title")), SiteStore.Escape(Store.HostUrl & url))
                For Each triple As String() In properties
                    sb.AppendFormat("<Property><Name>{0}</Name><Type>{1}</Type><Value>{2}</Value></Property>", triple(0), triple(1), SiteStore.Escape(triple(2)))
                Next
                sb.Append("</element></Document>")
            Next
            Return sb.Append("</Results></Range><Status>SUCCESS</Status></Response></ResponsePacket>").ToString()
        End Function

#End Region

#Region "Definitions"

        Private Function WebParam(ByVal soap As SoapCall, ByVal name As String) As XmlElement
            Dim url As String = Store.ToPath(soap.Required(name)).TrimEnd("/"c)
            Dim web As XmlElement = Store.WebAt(url)
            If web Is Nothing OrElse Not Store.WebPath(web).Equals(url, StringComparison.OrdinalIgnoreCase) Then Throw New SoapFaultException("There is no Web named """ & url & """.", "0x82000001")
            Return web
        End Function

        Private Sub WriteWeb(ByVal web As XmlElement, ByVal details As XmlElement)
            If details Is Nothing Then Return
            For Each detail As XmlNode In details.ChildNodes
                Select Case detail.LocalName
                    Case "Title", "Description", "Template", "Language" : web.SetAttribute(detail.LocalName, detail.InnerText)
                    Case "LocaleID" : web.SetAttribute("Locale", detail.InnerText)
                    Case "UseUniquePermissions" : web.SetAttribute("UniqueAcl", If(detail.InnerText = "true", "True", "False"))
                End Select
            Next
        End Sub

        ''' <summary>The web, list or item that objectUrl names.</summary>
        Private Function Securable(ByVal soap As SoapCall) As XmlElement
            Dim url As String = Store.ToPath(soap.Required("objectUrl")).TrimEnd("/"c)
            Dim web As XmlElement = Store.WebAt(url)
            If web Is Nothing Then Throw New SoapFaultException("There is no Web named """ & url & """.", "0x82000001")
            If Store.WebPath(web).Equals(url, StringComparison.OrdinalIgnoreCase) Then Return web
            Dim list As XmlElement = Nothing
            Dim item As XmlElement = Store.ItemAt(url, list)
            If item IsNot Nothing Then Return item
            list = Store.FindList(web, url)
            If list Is Nothing Then Throw New SoapFaultException("The object " & url & " does not exist.", "0x80070002")
            Return list
        End Function

#End Region

    End Module

End Namespace
