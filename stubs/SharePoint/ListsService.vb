' Stand-in for a SharePoint server (stubs/SharePoint): Lists.asmx, computed from the store.
Imports System.Globalization
Imports System.Text

Namespace SharePointStub

    ''' <summary>Lists.asmx: lists, fields, items (CAML filter and paging), versions, attachments, batches, check-in.</summary>
    Friend Module ListsService

        Private Const ListsNs As String = "http://schemas.microsoft.com/sharepoint/soap/"
        Private Const RowsetNs As String = " xmlns:s=""uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"" xmlns:dt=""uuid:C2F41010-65B3-11d1-A29F-00AA00C14882"" xmlns:rs=""urn:schemas-microsoft-com:rowset"" xmlns:z=""#RowsetSchema"""

        Friend Function Invoke(ByVal soap As SoapCall) As String
            Select Case soap.Operation
                Case "GetListCollection"
                    Dim sb As New StringBuilder("<Lists xmlns=""" & ListsNs & """>")
                    For Each list As XmlElement In Store.Lists(soap.Web)
                        sb.Append(ListXml(list, False))
                    Next
                    Return sb.Append("</Lists>").ToString()
                Case "GetList"
                    Return ListXml(ListParam(soap, "listName"), True)
                Case "GetListItems"
                    Return GetListItems(soap)
                Case "GetAttachmentCollection"
                    Dim item As XmlElement = ItemParam(soap, ListParam(soap, "listName"), "listItemID")
                    Dim sb As New StringBuilder("<Attachments xmlns=""" & ListsNs & """>")
                    For Each attachment As XmlElement In item.SelectNodes("Attachment")
                        sb.Append("<Attachment>").Append(SiteStore.Escape(AttachmentUrl(soap, item, attachment))).Append("</Attachment>")
                    Next
                    Return sb.Append("</Attachments>").ToString()
                Case "DeleteAttachment"
                    Dim item As XmlElement = ItemParam(soap, ListParam(soap, "listName"), "listItemID")
                    Dim url As String = soap.Required("url")
                    For Each attachment As XmlElement In item.SelectNodes("Attachment")
                        If AttachmentUrl(soap, item, attachment).Equals(url, StringComparison.OrdinalIgnoreCase) OrElse url.EndsWith("/" & attachment.GetAttribute("Name")) Then
                            item.RemoveChild(attachment)
                            Return Nothing
                        End If
                    Next
                    Throw New SoapFaultException("The attachment " & url & " does not exist.", "0x81020030")
                Case "GetVersionCollection"
                    Return VersionCollection(soap)
                Case "CheckInFile"
                    Return CheckIn(soap)
                Case "UpdateList"
                    Return UpdateList(soap)
                Case "UpdateListItems"
                    Return UpdateListItems(soap)
                Case "GetListContentTypes"
                    Dim list As XmlElement = ListParam(soap, "listName")
                    Return "<ContentTypes xmlns=""" & ListsNs & """>" & ContentTypesXml(list) & "</ContentTypes>"
                Case "GetListContentType"
                    Dim list As XmlElement = ListParam(soap, "listName")
                    Return ContentTypeXml(FindContentType(list, soap.Required("contentTypeId")), True)
                Case "CreateContentType"
                    Return CreateContentType(ListParam(soap, "listName"), soap)
                Case "AddList"
                    Return AddList(soap)
            End Select
            Return NotSupported(soap)
        End Function

#Region "Lists"

        ''' <summary>A List element: the collection entry, or with fields and settings for GetList.</summary>
        Friend Function ListXml(ByVal list As XmlElement, ByVal full As Boolean) As String
            Dim web As XmlElement = Store.WebOf(list)
            Dim id As String = "{" & list.GetAttribute("ID").Trim("{"c, "}"c).ToUpperInvariant() & "}"
            Dim sb As New StringBuilder("<List")
            sb.AppendFormat(" DocTemplateUrl="""" DefaultViewUrl=""{0}"" ID=""{1}"" Title=""{2}"" Description=""{3}"" Name=""{1}""", SiteStore.Escape(DefaultViewUrl(list)), id, SiteStore.Escape(list.GetAttribute("Title")), SiteStore.Escape(list.GetAttribute("Description")))
            ' Modified is always written with the Created value in this stub, whereas SharePoint
            ' reports the time of the list's last change.
            sb.AppendFormat(" BaseType=""{0}"" ServerTemplate=""{1}"" Created=""{2}"" Modified=""{2}"" ItemCount=""{3}"" Hidden=""{4}""", list.GetAttribute("BaseType"), list.GetAttribute("ServerTemplate"), If(list.GetAttribute("Created"), ""), list.SelectNodes("Item").Count, If(list.GetAttribute("Hidden") = "", "False", list.GetAttribute("Hidden")))
            ' Flags, Direction and AllowMultiResponses are fixed values here; SharePoint derives
            ' Flags from the list's settings.
            sb.AppendFormat(" RootFolder=""{0}"" WebFullUrl=""{1}"" WebId=""{2}"" EnableVersioning=""{3}"" Version=""{4}"" EnableAttachments=""{5}"" AllowMultiResponses=""False"" Direction=""none"" Flags=""0"">", SiteStore.Escape(Store.ListPath(list)), SiteStore.Escape(Store.WebPath(web)), web.GetAttribute("ID"), If(list.GetAttribute("EnableVersioning") = "", "False", list.GetAttribute("EnableVersioning")), If(list.GetAttribute("Version") = "", "1", list.GetAttribute("Version")), If(list.HasAttribute("EnableAttachments"), list.GetAttribute("EnableAttachments"), If(Store.IsLibrary(list), "False", "True")))
            If full Then
                Dim fields As XmlNode = list.SelectSingleNode("Fields")
                sb.Append("<Fields>").Append(If(fields Is Nothing, "", fields.InnerXml)).Append("</Fields>")
                ' Time24, TimeZone, CalendarType, AdvanceHijri and SortOrder are fixed values in
                ' this stub rather than the web's own regional settings, which SharePoint returns.
                sb.AppendFormat("<RegionalSettings><Language>{0}</Language><Locale>{1}</Locale><AdvanceHijri>0</AdvanceHijri><CalendarType>1</CalendarType><Time24>False</Time24><TimeZone>0</TimeZone><SortOrder>2070</SortOrder><Presence>True</Presence></RegionalSettings>", web.GetAttribute("Language"), web.GetAttribute("Locale"))
                sb.AppendFormat("<ServerSettings><ServerVersion>{0}</ServerVersion><RecycleBinEnabled>True</RecycleBinEnabled><ServerRelativeUrl>{1}</ServerRelativeUrl></ServerSettings>", Store.Site.GetAttribute("Version"), SiteStore.Escape(Store.WebPath(web)))
            End If
            Return sb.Append("</List>").ToString()
        End Function

        Friend Function DefaultViewUrl(ByVal list As XmlElement) As String
            Return Store.ListPath(list) & If(Store.IsLibrary(list), "/Forms", "") & "/AllItems.aspx"
        End Function

        Private Function AddList(ByVal soap As SoapCall) As String
            Dim title As String = soap.Required("listName")
            If Store.FindList(soap.Web, title) IsNot Nothing Then Throw New SoapFaultException("A list, survey, discussion board, or document library with the specified title already exists in this Web site.", "0x81020012")
            Dim template As String = If(soap.Text("templateID"), "100")
            Dim list As XmlElement = Store.Doc.CreateElement("List")
            list.SetAttribute("ID", Guid.NewGuid().ToString("B").ToUpperInvariant())
            list.SetAttribute("Title", title)
            list.SetAttribute("Description", If(soap.Text("description"), ""))
            list.SetAttribute("Url", If(template = "101", title, "Lists/" & title.Replace(" ", "")))
            list.SetAttribute("ServerTemplate", template)
            list.SetAttribute("BaseType", If(template = "101", "1", "0"))
            list.SetAttribute("Created", SiteStore.Iso(DateTime.UtcNow))
            ' Only the ID and Title fields are created, whatever the template. SharePoint gives a
            ' new list its full set of base fields, such as Created, Modified, Author and Editor,
            ' and gives a library its file fields as well.
            list.InnerXml = "<Fields><Field ID=""{1d22ea11-1e32-424e-89ab-9fedbadb6ce1}"" Name=""ID"" StaticName=""ID"" DisplayName=""ID"" Type=""Counter"" ReadOnly=""TRUE"" /><Field ID=""{fa564e0f-0c70-4ab9-b863-0177e6ddd247}"" Name=""Title"" StaticName=""Title"" DisplayName=""Title"" Type=""Text"" Required=""TRUE"" /></Fields><Views><View Name=""" & Guid.NewGuid().ToString("B").ToUpperInvariant() & """ DisplayName=""All Items"" BaseViewID=""1"" DefaultView=""TRUE"" Type=""HTML""><Query /><ViewFields><FieldRef Name=""Title"" /></ViewFields><RowLimit Paged=""TRUE"">30</RowLimit></View></Views>"
            soap.Web.AppendChild(list)
            Return ListXml(list, True)
        End Function

        ''' <summary>UpdateList: list properties, new, updated and deleted fields; the Results of each method.</summary>
        Private Function UpdateList(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "listName")
            Dim fields As XmlElement = DirectCast(list.SelectSingleNode("Fields"), XmlElement)
            Dim sb As New StringBuilder("<Results xmlns=""" & ListsNs & """>")
            For Each part As String In New String() {"newFields", "updateFields", "deleteFields"}
                Dim root As XmlElement = soap.Xml(part)
                sb.Append("<").Append(Char.ToUpper(part(0)) & part.Substring(1)).Append(">")
                If root IsNot Nothing Then
                    For Each method As XmlElement In root.SelectNodes("//*[local-name()='Method']")
                        Dim field As XmlElement = DirectCast(method.SelectSingleNode("*[local-name()='Field']"), XmlElement)
                        Dim name As String = If(field Is Nothing, "", If(field.GetAttribute("Name") <> "", field.GetAttribute("Name"), field.GetAttribute("DisplayName")))
                        Dim existing As XmlElement = If(name = "", Nothing, DirectCast(fields.SelectSingleNode("Field[@Name='" & name.Replace("'", "") & "']"), XmlElement))
                        Dim code As String = "0x00000000"
                        Dim result As XmlElement = Nothing
                        If part = "newFields" Then
                            If existing IsNot Nothing OrElse name = "" Then
                                code = "0x81020014"
                            Else
                                result = DirectCast(fields.AppendChild(Store.Doc.ImportNode(field, True)), XmlElement)
                                result.SetAttribute("Name", name.Replace(" ", "_x0020_"))
                                If Not result.HasAttribute("StaticName") Then result.SetAttribute("StaticName", result.GetAttribute("Name"))
                                If Not result.HasAttribute("ID") Then result.SetAttribute("ID", Guid.NewGuid().ToString("B"))
                                If Not result.HasAttribute("DisplayName") Then result.SetAttribute("DisplayName", name)
                            End If
                        ElseIf existing Is Nothing Then
                            code = "0x81020014"
                        ElseIf part = "updateFields" Then
                            For Each attribute As XmlAttribute In field.Attributes
                                If attribute.Name <> "Name" AndAlso attribute.Name <> "ID" Then existing.SetAttribute(attribute.Name, attribute.Value)
                            Next
                            If field.HasChildNodes Then existing.InnerXml = field.InnerXml
                            result = existing
                        Else
                            fields.RemoveChild(existing)
                        End If
                        sb.Append("<Method ID=""").Append(SiteStore.Escape(method.GetAttribute("ID"))).Append("""><ErrorCode>").Append(code).Append("</ErrorCode>")
                        If result IsNot Nothing Then sb.Append(result.OuterXml)
                        sb.Append("</Method>")
                    Next
                End If
                sb.Append("</").Append(Char.ToUpper(part(0)) & part.Substring(1)).Append(">")
            Next
            Dim properties As XmlElement = soap.Xml("listProperties")
            If properties IsNot Nothing Then
                For Each attribute As XmlAttribute In properties.Attributes
                    If attribute.Name <> "xmlns" Then list.SetAttribute(attribute.Name, attribute.Value)
                Next
            End If
            list.SetAttribute("Version", CStr(CInt(Val(list.GetAttribute("Version"))) + 1))
            Return sb.Append(ListXml(list, False)).Append("</Results>").ToString()
        End Function

#End Region

#Region "Items"

        Friend Function ItemParam(ByVal soap As SoapCall, ByVal list As XmlElement, ByVal name As String) As XmlElement
            Dim item As XmlElement = Store.FindItem(list, soap.Required(name))
            If item Is Nothing Then Throw New SoapFaultException("Item does not exist. It may have been deleted by another user.", "0x81020016")
            Return item
        End Function

        Friend Function AttachmentUrl(ByVal soap As SoapCall, ByVal item As XmlElement, ByVal attachment As XmlElement) As String
            Dim list As XmlElement = DirectCast(item.ParentNode, XmlElement)
            Return Store.HostUrl & Store.ListPath(list) & "/Attachments/" & item.GetAttribute("ID") & "/" & attachment.GetAttribute("Name")
        End Function

        ''' <summary>GetListItems: the view's or the caller's fields, the CAML filter, the folder scope and 'Paged=TRUE&amp;p_ID=n' paging.</summary>
        Private Function GetListItems(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "listName")
            Dim view As XmlElement = WebsService.FindView(list, soap.Text("viewName"))
            Dim query As XmlElement = soap.Xml("query")
            If query Is Nothing AndAlso view IsNot Nothing Then query = DirectCast(view.SelectSingleNode("Query"), XmlElement)
            Dim fields As New List(Of String)
            Dim viewFields As XmlElement = soap.Xml("viewFields")
            If viewFields Is Nothing AndAlso view IsNot Nothing Then viewFields = DirectCast(view.SelectSingleNode("ViewFields"), XmlElement)
            If viewFields IsNot Nothing Then
                For Each ref As XmlElement In viewFields.SelectNodes(".//*[local-name()='FieldRef']")
                    fields.Add(ref.GetAttribute("Name"))
                Next
            End If
            Dim options As XmlElement = soap.Xml("queryOptions")
            Dim folder As String = Nothing
            Dim recursive As Boolean = False
            Dim after As Integer = 0
            If options IsNot Nothing Then
                Dim folderNode As XmlNode = options.SelectSingleNode(".//*[local-name()='Folder']")
                If folderNode IsNot Nothing AndAlso folderNode.InnerText.Trim() <> "" Then folder = folderNode.InnerText.Trim()
                Dim viewAttributes As XmlElement = DirectCast(options.SelectSingleNode(".//*[local-name()='ViewAttributes']"), XmlElement)
                recursive = viewAttributes IsNot Nothing AndAlso viewAttributes.GetAttribute("Scope").StartsWith("Recursive")
                Dim paging As XmlElement = DirectCast(options.SelectSingleNode(".//*[local-name()='Paging']"), XmlElement)
                If paging IsNot Nothing Then after = PagingPosition(paging.GetAttribute("ListItemCollectionPositionNext"))
            End If
            Dim limit As Integer = CInt(Val(If(soap.Text("rowLimit"), "")))
            If limit <= 0 AndAlso view IsNot Nothing Then limit = CInt(Val(view.SelectSingleNode("RowLimit")?.InnerText))
            If limit <= 0 Then limit = 100
            Dim folderPath As String = Store.ListPath(list)
            If folder IsNot Nothing Then folderPath = If(folder.StartsWith("/") OrElse folder.StartsWith("http"), Store.ToPath(folder), Store.WebPath(soap.Web) & "/" & folder).TrimEnd("/"c)
            If Not folderPath.StartsWith(Store.ListPath(list), StringComparison.OrdinalIgnoreCase) Then Throw New SoapFaultException("The folder " & folder & " does not exist in the list.", "0x82000006")
            Dim matched As New List(Of XmlElement)
            For Each item As XmlElement In list.SelectNodes("Item")
                Dim parent As String = Store.ItemPath(list, item)
                parent = parent.Substring(0, parent.LastIndexOf("/"c))
                Dim inScope As Boolean = If(recursive, parent.StartsWith(folderPath, StringComparison.OrdinalIgnoreCase), parent.Equals(folderPath, StringComparison.OrdinalIgnoreCase))
                If inScope AndAlso CInt(item.GetAttribute("ID")) > after AndAlso Caml.Matches(list, item, query) Then matched.Add(item)
            Next
            ' Items always come back in ID order in this stub: an OrderBy in the query or view is
            ' ignored, whereas SharePoint sorts by it.
            matched.Sort(Function(a, b) CInt(a.GetAttribute("ID")).CompareTo(CInt(b.GetAttribute("ID"))))
            Dim page As List(Of XmlElement) = matched.GetRange(0, Math.Min(limit, matched.Count))
            Dim sb As New StringBuilder("<listitems" & RowsetNs & ">")
            sb.Append("<rs:data ItemCount=""").Append(page.Count).Append("""")
            If matched.Count > page.Count Then sb.Append(" ListItemCollectionPositionNext=""").Append(SiteStore.Escape("Paged=TRUE&p_ID=" & page(page.Count - 1).GetAttribute("ID"))).Append("""")
            sb.Append(">")
            For Each item As XmlElement In page
                sb.Append(Store.Row(list, item, fields))
            Next
            Return sb.Append("</rs:data></listitems>").ToString()
        End Function

        ''' <summary>The last ID of a 'Paged=TRUE&amp;p_ID=n' token (HTML-encoded or not).</summary>
        Private Function PagingPosition(ByVal token As String) As Integer
            token = System.Web.HttpUtility.HtmlDecode(System.Web.HttpUtility.HtmlDecode(If(token, "")))
            For Each part As String In token.Split("&"c)
                If part.StartsWith("p_ID=", StringComparison.OrdinalIgnoreCase) Then Return CInt(Val(part.Substring(5)))
            Next
            Return 0
        End Function

        ''' <summary>GetVersionCollection: one Version element per stored version of a field, newest first.</summary>
        Private Function VersionCollection(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "strlistID")
            Dim item As XmlElement = ItemParam(soap, list, "strlistItemID")
            Dim field As String = soap.Required("strFieldName")
            Dim sb As New StringBuilder("<Versions xmlns=""" & ListsNs & """>")
            sb.AppendFormat("<Version {0}=""{1}"" Modified=""{2}"" Editor=""{3}"" />", field, SiteStore.Escape(Store.FieldValue(list, item, field)), item.GetAttribute("Modified"), SiteStore.Escape(item.GetAttribute("Editor")))
            ' Stored versions are kept newest first; each is read as the item with the version's values.
            For Each version As XmlElement In item.SelectNodes("Version")
                Dim row As XmlElement = Store.VersionRow(item, version)
                sb.AppendFormat("<Version {0}=""{1}"" Modified=""{2}"" Editor=""{3}"" />", field, SiteStore.Escape(Store.FieldValue(list, row, field)), version.GetAttribute("Modified"), SiteStore.Escape(version.GetAttribute("Editor")))
            Next
            Return sb.Append("</Versions>").ToString()
        End Function

        ''' <summary>CheckInFile on the document at pageUrl: a minor (0), major (1) or overwriting (2) check-in.</summary>
        Private Function CheckIn(ByVal soap As SoapCall) As String
            Dim list As XmlElement = Nothing
            Dim item As XmlElement = Store.ItemAt(soap.Required("pageUrl"), list)
            If item Is Nothing Then Throw New SoapFaultException("The file " & soap.Text("pageUrl") & " does not exist.", "0x80070002")
            If item.GetAttribute("CheckoutUser") = "" Then Throw New SoapFaultException("The file " & soap.Text("pageUrl") & " is not checked out.", "0x81020015")
            item.RemoveAttribute("CheckoutUser")
            If soap.Text("CheckinType") <> "2" Then WebsService.AddVersion(item, If(soap.Text("CheckinType") = "1", "major", "minor"), soap.Text("comment"))
            Return Bool(True)
        End Function

        ''' <summary>UpdateListItems: New, Update and Delete methods of a Batch; one Result per method.</summary>
        Private Function UpdateListItems(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "listName")
            Dim batch As XmlElement = soap.Xml("updates")
            If batch Is Nothing Then Throw New SoapFaultException("The updates parameter holds no Batch.", "0x80070057")
            Dim stopOnError As Boolean = Not batch.GetAttribute("OnError").Equals("Continue", StringComparison.OrdinalIgnoreCase)
            Dim sb As New StringBuilder("<Results xmlns=""" & ListsNs & """>")
            For Each method As XmlElement In batch.SelectNodes("*[local-name()='Method']")
                Dim command As String = method.GetAttribute("Cmd")
                Dim values As New Dictionary(Of String, String)
                For Each field As XmlElement In method.SelectNodes("*[local-name()='Field']")
                    values(field.GetAttribute("Name")) = field.InnerText
                Next
                Dim item As XmlElement = Nothing
                Dim code As String = "0x00000000"
                Dim message As String = Nothing
                Dim id As String = Nothing
                values.TryGetValue("ID", id)
                Dim unknown As String = values.Keys.FirstOrDefault(Function(name) list.SelectSingleNode("Fields/Field[@Name='" & name.Replace("'", "") & "']") Is Nothing)
                If unknown IsNot Nothing AndAlso command <> "Delete" Then command = "Unknown field " & unknown
                Select Case command
                    Case "New"
                        item = Store.Doc.CreateElement("Item")
                        item.SetAttribute("ID", CStr(Store.NextId(list, "Item")))
                        item.SetAttribute("Created", SiteStore.Iso(DateTime.UtcNow))
                        If batch.GetAttribute("RootFolder") <> "" AndAlso Not Store.ToPath(batch.GetAttribute("RootFolder")).Equals(Store.ListPath(list), StringComparison.OrdinalIgnoreCase) Then
                            item.SetAttribute("Folder", Store.ToPath(batch.GetAttribute("RootFolder")).Substring(Store.ListPath(list).Length + 1))
                        End If
                        list.AppendChild(item)
                    Case "Update", "Delete", "Moderate"
                        item = Store.FindItem(list, If(id, "0"))
                        If item Is Nothing Then code = "0x81020016" : message = "Item does not exist. It may have been deleted by another user."
                    Case Else
                        code = If(unknown Is Nothing, "0x80070057", "0x81020014")
                        message = If(unknown Is Nothing, "The command " & command & " is not known.", "One or more field types are not installed properly. Go to the list settings page to delete these fields.")
                End Select
                If item IsNot Nothing Then
                    If command = "Delete" Then
                        list.RemoveChild(item)
                    Else
                        If command <> "New" Then WebsService.AddVersion(item, "minor", Nothing)
                        For Each pair As KeyValuePair(Of String, String) In values
                            If pair.Key <> "ID" Then item.SetAttribute(pair.Key, pair.Value)
                        Next
                        item.SetAttribute("Modified", SiteStore.Iso(DateTime.UtcNow))
                    End If
                End If
                sb.Append("<Result ID=""").Append(SiteStore.Escape(method.GetAttribute("ID") & "," & method.GetAttribute("Cmd"))).Append("""><ErrorCode>").Append(code).Append("</ErrorCode>")
                If message IsNot Nothing Then sb.Append("<ErrorText>").Append(SiteStore.Escape(message)).Append("</ErrorText>")
                If item IsNot Nothing AndAlso command <> "Delete" Then sb.Append(Store.Row(list, item, Nothing).Replace("<z:row", "<z:row xmlns:z=""#RowsetSchema"""))
                sb.Append("</Result>")
                If message IsNot Nothing AndAlso stopOnError Then Exit For
            Next
            Return sb.Append("</Results>").ToString()
        End Function

#End Region

#Region "Content types"

        Friend Function ContentTypesXml(ByVal owner As XmlElement) As String
            Dim sb As New StringBuilder()
            For Each type As XmlElement In owner.SelectNodes("ContentTypes/ContentType")
                sb.Append(ContentTypeXml(type, False))
            Next
            Return sb.ToString()
        End Function

        Friend Function ContentTypeXml(ByVal type As XmlElement, ByVal full As Boolean) As String
            If full Then Return type.OuterXml
            Return "<ContentType" & SiteStore.Attr(type, "Name", "ID", "Description", "Group", "Version") & " />"
        End Function

        Friend Function FindContentType(ByVal owner As XmlElement, ByVal key As String) As XmlElement
            For Each type As XmlElement In owner.SelectNodes("ContentTypes/ContentType")
                If type.GetAttribute("ID").Equals(key, StringComparison.OrdinalIgnoreCase) OrElse type.GetAttribute("Name").Equals(key, StringComparison.OrdinalIgnoreCase) Then Return type
            Next
            Throw New SoapFaultException("Content type " & key & " not found.", "0x81020030")
        End Function

        ''' <summary>CreateContentType on a list or web: a child id of the parent type, with the given field links, description and group.</summary>
        Friend Function CreateContentType(ByVal owner As XmlElement, ByVal soap As SoapCall) As String
            Dim name As String = soap.Required("displayName")
            Dim parent As XmlElement = FindContentType(If(owner.Name = "List", owner, Store.RootWeb), soap.Required("parentType"))
            For Each type As XmlElement In owner.SelectNodes("ContentTypes/ContentType")
                If type.GetAttribute("Name").Equals(name, StringComparison.OrdinalIgnoreCase) Then Throw New SoapFaultException("A content type with the name """ & name & """ already exists.", "0x81020030")
            Next
            Dim types As XmlElement = DirectCast(owner.SelectSingleNode("ContentTypes"), XmlElement)
            If types Is Nothing Then types = DirectCast(owner.AppendChild(Store.Doc.CreateElement("ContentTypes")), XmlElement)
            Dim created As XmlElement = Store.Doc.CreateElement("ContentType")
            created.SetAttribute("ID", parent.GetAttribute("ID") & "00" & Guid.NewGuid().ToString("N").ToUpperInvariant())
            created.SetAttribute("Name", name)
            Dim properties As XmlElement = soap.Xml("contentTypeProperties")
            created.SetAttribute("Group", If(properties IsNot Nothing AndAlso properties.HasAttribute("Group"), properties.GetAttribute("Group"), parent.GetAttribute("Group")))
            If properties IsNot Nothing AndAlso properties.HasAttribute("Description") Then created.SetAttribute("Description", properties.GetAttribute("Description"))
            Dim refs As XmlElement = DirectCast(created.AppendChild(Store.Doc.CreateElement("FieldRefs")), XmlElement)
            For Each ref As XmlNode In parent.SelectNodes("FieldRefs/FieldRef")
                refs.AppendChild(ref.CloneNode(True))
            Next
            ' Lists.CreateContentType names its field links "fields", Webs.CreateContentType "newFields"; a field the type already links is linked once.
            Dim fields As XmlElement = soap.Xml(If(owner.Name = "List", "fields", "newFields"))
            If fields IsNot Nothing Then
                For Each field As XmlElement In fields.SelectNodes(".//*[local-name()='Field' or local-name()='FieldRef']")
                    If refs.SelectSingleNode("FieldRef[@Name='" & field.GetAttribute("Name").Replace("'", "") & "']") IsNot Nothing Then Continue For
                    Dim ref As XmlElement = Store.Doc.CreateElement("FieldRef")
                    ref.SetAttribute("ID", field.GetAttribute("ID"))
                    ref.SetAttribute("Name", field.GetAttribute("Name"))
                    refs.AppendChild(ref)
                Next
            End If
            types.AppendChild(created)
            Return created.GetAttribute("ID")
        End Function

#End Region

    End Module

End Namespace
