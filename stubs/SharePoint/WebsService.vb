' Stand-in for a SharePoint server (stubs/SharePoint): Webs.asmx, Views.asmx, Versions.asmx and SiteData.asmx,
' computed from the store.
Imports System.Text

Namespace SharePointStub

    ''' <summary>Webs, Views, Versions and SiteData services.</summary>
    Friend Module WebsService

        Private Const SoapNs As String = "http://schemas.microsoft.com/sharepoint/soap/"

        Friend Function Invoke(ByVal soap As SoapCall) As String
            Select Case soap.Service & "." & soap.Operation
                Case "webs.GetWeb"
                    Dim url As String = soap.Text("webUrl")
                    Dim web As XmlElement = If(String.IsNullOrEmpty(url) OrElse url = "." OrElse url = "/", soap.Web, Store.WebAt(url))
                    If web Is Nothing Then Throw New SoapFaultException("There is no Web named """ & url & """.", "0x82000001")
                    Return WebXml(web, True)
                Case "webs.GetWebCollection"
                    Dim sb As New StringBuilder("<Webs xmlns=""" & SoapNs & """>")
                    For Each web As XmlElement In soap.Web.SelectNodes("Web")
                        sb.Append(WebXml(web, False))
                    Next
                    Return sb.Append("</Webs>").ToString()
                Case "webs.GetColumns"
                    Return "<Fields xmlns=""" & SoapNs & """>" & If(soap.Web.SelectSingleNode("Fields")?.InnerXml, "") & "</Fields>"
                Case "webs.UpdateColumns"
                    Return UpdateColumns(soap)
                Case "webs.GetContentTypes"
                    Return "<ContentTypes xmlns=""" & SoapNs & """>" & ListsService.ContentTypesXml(soap.Web) & "</ContentTypes>"
                Case "webs.GetContentType"
                    Return ListsService.ContentTypeXml(ListsService.FindContentType(soap.Web, soap.Required("contentTypeId")), True)
                Case "webs.CreateContentType"
                    Return ListsService.CreateContentType(soap.Web, soap)
                Case "views.GetViewCollection"
                    Dim sb As New StringBuilder("<Views xmlns=""" & SoapNs & """>")
                    Dim list As XmlElement = ListParam(soap, "listName")
                    For Each view As XmlElement In list.SelectNodes("Views/View")
                        sb.Append(ViewXml(list, view, False))
                    Next
                    Return sb.Append("</Views>").ToString()
                Case "views.GetView"
                    Dim list As XmlElement = ListParam(soap, "listName")
                    Return ViewXml(list, ViewParam(list, soap.Text("viewName")), True)
                Case "views.AddView", "views.UpdateView"
                    Return SaveView(soap)
                Case "versions.GetVersions"
                    Return Versions(soap)
                Case "sitedata.GetWeb"
                    Return SiteDataWeb(soap)
                Case "sitedata.GetListItems"
                    Return SiteDataItems(soap)
                Case "sitedata.GetURLSegments"
                    Dim url As String = soap.Required("strURL")
                    Dim web As XmlElement = Store.WebAt(url)
                    Dim list As XmlElement = Nothing
                    Dim item As XmlElement = If(web Is Nothing, Nothing, Store.ItemAt(url, list))
                    If list Is Nothing AndAlso web IsNot Nothing Then list = Store.FindList(web, url)
                    If web IsNot Nothing Then soap.Out("strWebID", web.GetAttribute("ID"))
                    If list IsNot Nothing Then soap.Out("strListID", list.GetAttribute("ID"))
                    If item IsNot Nothing Then soap.Out("strItemID", item.GetAttribute("ID"))
                    Return Bool(web IsNot Nothing)
            End Select
            Return NotSupported(soap)
        End Function

#Region "Webs"

        Friend Function WebXml(ByVal web As XmlElement, ByVal full As Boolean) As String
            Dim sb As New StringBuilder("<Web xmlns=""" & SoapNs & """")
            sb.AppendFormat(" Title=""{0}"" Url=""{1}""", SiteStore.Escape(web.GetAttribute("Title")), SiteStore.Escape(Store.WebFullUrl(web)))
            ' Theme is always written empty here, while SharePoint reports the web's applied
            ' theme.
            If full Then sb.AppendFormat(" Description=""{0}"" Language=""{1}"" Theme="""" Id=""{2}"" ServerRelativeUrl=""{3}"" Template=""{4}""", SiteStore.Escape(web.GetAttribute("Description")), web.GetAttribute("Language"), web.GetAttribute("ID"), SiteStore.Escape(Store.WebPath(web)), web.GetAttribute("Template"))
            Return sb.Append(" />").ToString()
        End Function

        ''' <summary>UpdateColumns on the web's site columns: new, updated and deleted fields.</summary>
        Private Function UpdateColumns(ByVal soap As SoapCall) As String
            Dim fields As XmlElement = DirectCast(soap.Web.SelectSingleNode("Fields"), XmlElement)
            If fields Is Nothing Then fields = DirectCast(soap.Web.AppendChild(Store.Doc.CreateElement("Fields")), XmlElement)
            Dim sb As New StringBuilder("<Results xmlns=""" & SoapNs & """>")
            For Each part As String In New String() {"newFields", "updateFields", "deleteFields"}
                Dim root As XmlElement = soap.Xml(part)
                If root Is Nothing Then Continue For
                For Each method As XmlElement In root.SelectNodes("//*[local-name()='Method']")
                    Dim field As XmlElement = DirectCast(method.SelectSingleNode("*[local-name()='Field']"), XmlElement)
                    Dim name As String = If(field Is Nothing, "", field.GetAttribute("Name"))
                    Dim existing As XmlElement = If(name = "", Nothing, DirectCast(fields.SelectSingleNode("Field[@Name='" & name.Replace("'", "") & "']"), XmlElement))
                    Dim code As String = "0x00000000"
                    If part = "newFields" AndAlso existing Is Nothing AndAlso name <> "" Then
                        Dim added As XmlElement = DirectCast(fields.AppendChild(Store.Doc.ImportNode(field, True)), XmlElement)
                        If Not added.HasAttribute("ID") Then added.SetAttribute("ID", Guid.NewGuid().ToString("B"))
                    ElseIf part = "updateFields" AndAlso existing IsNot Nothing Then
                        For Each attribute As XmlAttribute In field.Attributes
                            existing.SetAttribute(attribute.Name, attribute.Value)
                        Next
                    ElseIf part = "deleteFields" AndAlso existing IsNot Nothing Then
                        fields.RemoveChild(existing)
                    Else
                        code = "0x81020014"
                    End If
                    sb.Append("<Method ID=""").Append(SiteStore.Escape(method.GetAttribute("ID"))).Append("""><ErrorCode>").Append(code).Append("</ErrorCode></Method>")
                Next
            Next
            Return sb.Append("</Results>").ToString()
        End Function

#End Region

#Region "Views"

        ''' <summary>A view of the list by GUID or display name; the default view when the name is empty; Nothing when unknown.</summary>
        Friend Function FindView(ByVal list As XmlElement, ByVal name As String) As XmlElement
            For Each view As XmlElement In list.SelectNodes("Views/View")
                If String.IsNullOrEmpty(name) Then
                    If view.GetAttribute("DefaultView") = "TRUE" Then Return view
                ElseIf view.GetAttribute("Name").Trim("{"c, "}"c).Equals(name.Trim("{"c, "}"c), StringComparison.OrdinalIgnoreCase) OrElse view.GetAttribute("DisplayName").Equals(name, StringComparison.OrdinalIgnoreCase) Then
                    Return view
                End If
            Next
            Return Nothing
        End Function

        Private Function ViewParam(ByVal list As XmlElement, ByVal name As String) As XmlElement
            Dim view As XmlElement = FindView(list, name)
            If view Is Nothing Then Throw New SoapFaultException("The specified view is invalid.", "0x82000005")
            Return view
        End Function

        Friend Function ViewXml(ByVal list As XmlElement, ByVal view As XmlElement, ByVal full As Boolean) As String
            Dim sb As New StringBuilder("<View")
            sb.Append(SiteStore.Attr(view, "Name", "DefaultView", "Type", "DisplayName", "Hidden", "BaseViewID", "Scope"))
            ' The view URL is built from the display name with its spaces removed, not read from a
            ' stored URL as SharePoint does, so renaming a view through viewProperties also
            ' changes its reported URL.
            sb.Append(" Url=""").Append(SiteStore.Escape(Store.ListPath(list).TrimStart("/"c) & If(Store.IsLibrary(list), "/Forms/", "/") & view.GetAttribute("DisplayName").Replace(" ", "") & ".aspx")).Append("""")
            ' Level is fixed at 1 for every view, whereas SharePoint reports the view's own
            ' publishing level.
            sb.Append(" Level=""1"">")
            If full Then sb.Append(view.InnerXml)
            Return sb.Append("</View>").ToString()
        End Function

        ''' <summary>AddView and UpdateView: query, fields, row limit and properties into the stored view.</summary>
        Private Function SaveView(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "listName")
            Dim view As XmlElement
            If soap.Operation = "AddView" Then
                Dim name As String = soap.Required("viewName")
                If FindView(list, name) IsNot Nothing Then Throw New SoapFaultException("A view named """ & name & """ already exists.", "0x81020012")
                view = Store.Doc.CreateElement("View")
                view.SetAttribute("Name", Guid.NewGuid().ToString("B").ToUpperInvariant())
                view.SetAttribute("DisplayName", name)
                view.SetAttribute("BaseViewID", "1")
                view.SetAttribute("Type", If(soap.Text("type"), "HTML").ToUpperInvariant())
                view.InnerXml = "<Query /><ViewFields /><RowLimit Paged=""TRUE"">30</RowLimit>"
                Dim views As XmlElement = DirectCast(list.SelectSingleNode("Views"), XmlElement)
                If views Is Nothing Then views = DirectCast(list.AppendChild(Store.Doc.CreateElement("Views")), XmlElement)
                views.AppendChild(view)
                If soap.Text("makeViewDefault") = "true" Then
                    For Each other As XmlElement In views.SelectNodes("View")
                        other.RemoveAttribute("DefaultView")
                    Next
                    view.SetAttribute("DefaultView", "TRUE")
                End If
            Else
                view = ViewParam(list, soap.Text("viewName"))
                Dim properties As XmlElement = soap.Xml("viewProperties")
                If properties IsNot Nothing Then
                    For Each attribute As XmlAttribute In properties.Attributes
                        If attribute.Name <> "xmlns" Then view.SetAttribute(attribute.Name, attribute.Value)
                    Next
                End If
            End If
            ' Only query, viewFields and rowLimit are stored, so the aggregations and formats that
            ' SharePoint's UpdateView also accepts are ignored here.
            For Each part As String In New String() {"Query", "ViewFields", "RowLimit"}
                Dim given As XmlElement = soap.Xml(part.Substring(0, 1).ToLowerInvariant() & part.Substring(1))
                If given Is Nothing Then Continue For
                Dim stored As XmlNode = view.SelectSingleNode(part)
                Dim imported As XmlElement = DirectCast(Store.Doc.ImportNode(given, True), XmlElement)
                Dim fresh As XmlElement = Store.Doc.CreateElement(part)
                fresh.InnerXml = imported.InnerXml.Replace(" xmlns=""" & SoapNs & """", "")
                For Each attribute As XmlAttribute In imported.Attributes
                    If attribute.Name <> "xmlns" Then fresh.SetAttribute(attribute.Name, attribute.Value)
                Next
                If stored Is Nothing Then view.AppendChild(fresh) Else view.ReplaceChild(fresh, stored)
            Next
            Return ViewXml(list, view, True)
        End Function

#End Region

#Region "Versions"

        ''' <summary>Keeps the current state of an item or document as a Version and raises its version number.</summary>
        Friend Sub AddVersion(ByVal item As XmlElement, ByVal kind As String, ByVal comment As String)
            Dim snapshot As XmlElement = DirectCast(item.CloneNode(True), XmlElement)
            Dim version As XmlElement = Store.Doc.CreateElement("Version")
            For Each attribute As XmlAttribute In snapshot.Attributes
                If attribute.Name <> "ID" AndAlso attribute.Name <> "Folder" Then version.SetAttribute(attribute.Name, attribute.Value)
            Next
            version.SetAttribute("Version", Store.CurrentVersion(item))
            Dim content As XmlNode = item.SelectSingleNode("Content")
            If content IsNot Nothing Then version.AppendChild(content.CloneNode(True))
            Dim before As XmlNode = item.SelectSingleNode("Version")
            If before Is Nothing Then item.PrependChild(version) Else item.InsertBefore(version, before)
            Dim number As String() = Store.CurrentVersion(item).Split("."c)
            item.SetAttribute("Version", If(kind = "major", (CInt(number(0)) + 1) & ".0", number(0) & "." & (CInt(number(1)) + 1)))
            If comment IsNot Nothing Then item.SetAttribute("_CheckinComment", comment)
        End Sub

        ''' <summary>Versions.GetVersions: the current version (marked @) and the stored ones of a document.</summary>
        Private Function Versions(ByVal soap As SoapCall) As String
            Dim fileName As String = soap.Required("fileName")
            Dim list As XmlElement = Nothing
            Dim item As XmlElement = Store.ItemAt(If(fileName.StartsWith("/") OrElse fileName.StartsWith("http"), fileName, Store.WebPath(soap.Web) & "/" & fileName), list)
            If item Is Nothing Then Throw New SoapFaultException("The file " & fileName & " does not exist.", "0x80070002")
            Dim path As String = Store.ItemPath(list, item)
            Dim sb As New StringBuilder("<results xmlns=""" & SoapNs & """>")
            sb.AppendFormat("<list id=""{0}"" /><versioning enabled=""{1}"" /><settings url=""{2}"" />", list.GetAttribute("ID"), If(list.GetAttribute("EnableVersioning") = "True", "1", "0"), SiteStore.Escape(Store.HostUrl & Store.ListPath(list) & "/Forms/DocumentLibrarySettings.aspx"))
            sb.Append(VersionRow(item, "@" & Store.CurrentVersion(item), Store.HostUrl & path))
            For Each version As XmlElement In item.SelectNodes("Version")
                Dim number As String() = version.GetAttribute("Version").Split("."c)
                sb.Append(VersionRow(version, version.GetAttribute("Version"), Store.HostUrl & Store.SiteUrl & "/_vti_history/" & (CInt(number(0)) * 512 + CInt(number(1))) & path.Substring(Store.SiteUrl.Length)))
            Next
            Return sb.Append("</results>").ToString()
        End Function

        Private Function VersionRow(ByVal source As XmlElement, ByVal label As String, ByVal url As String) As String
            Dim content As XmlNode = source.SelectSingleNode("Content")
            Dim editor As String = source.GetAttribute("Editor")
            If editor.Contains(";#") Then editor = editor.Substring(editor.IndexOf(";#") + 2)
            Return String.Format("<result version=""{0}"" url=""{1}"" created=""{2}"" createdBy=""{3}"" size=""{4}"" comments=""{5}"" />", label, SiteStore.Escape(url), source.GetAttribute("Modified"), SiteStore.Escape(editor), If(content Is Nothing, 0, Encoding.UTF8.GetByteCount(content.InnerText)), SiteStore.Escape(source.GetAttribute("_CheckinComment")))
        End Function

#End Region

#Region "SiteData"

        ''' <summary>SiteData.GetWeb: the web's metadata, sub-webs and lists as out parameters.</summary>
        Private Function SiteDataWeb(ByVal soap As SoapCall) As String
            Dim web As XmlElement = soap.Web
            ' Author is the first user in the store rather than the web's creator, LastModified
            ' falls back to a fixed timestamp when the web has no Modified attribute, and
            ' InheritedSecurity only tells whether the web sits under another web; SharePoint
            ' bases these on the web's real creator, change time and permission inheritance.
            soap.Out("sWebMetadata", String.Format("<WebID>{0}</WebID><Title>{1}</Title><Description>{2}</Description><Author>{3}</Author><Language>{4}</Language><LastModified>{5}</LastModified><LastModifiedForceRecrawl>{5}</LastModifiedForceRecrawl><NoIndex>false</NoIndex><ValidSecurityInfo>true</ValidSecurityInfo><InheritedSecurity>{6}</InheritedSecurity><AllowAnonymousAccess>false</AllowAnonymousAccess><AnonymousViewListItems>false</AnonymousViewListItems><Permissions /><ExternalSecurity>false</ExternalSecurity><CategoryId /><CategoryName /><CategoryIdName /><MetaInfo /><AnonymousPermMask>0</AnonymousPermMask>",
                web.GetAttribute("ID"), SiteStore.Escape(web.GetAttribute("Title")), SiteStore.Escape(web.GetAttribute("Description")), SiteStore.Escape(If(Store.Site.SelectSingleNode("Users/User/@LoginName")?.Value, "")), web.GetAttribute("Language"), If(web.GetAttribute("Modified") = "", "2008-01-01T00:00:00Z", web.GetAttribute("Modified")), Bool(web.ParentNode.Name = "Web")))
            Dim webs As New StringBuilder()
            For Each child As XmlElement In web.SelectNodes("Web")
                ' Every sub-web and list is given the same fixed LastModified time instead of its
                ' real change time, so clients that crawl by change time see no changes.
                webs.AppendFormat("<_sWebWithTime><Url>{0}</Url><LastModified>2008-01-01T00:00:00Z</LastModified></_sWebWithTime>", SiteStore.Escape(Store.WebFullUrl(child)))
            Next
            soap.Out("vWebs", webs.ToString())
            Dim lists As New StringBuilder()
            For Each list As XmlElement In Store.Lists(web)
                lists.AppendFormat("<_sListWithTime><InternalName>{0}</InternalName><LastModified>2008-01-01T00:00:00Z</LastModified><IsEmpty>{1}</IsEmpty></_sListWithTime>", list.GetAttribute("ID"), Bool(list.SelectNodes("Item").Count = 0))
            Next
            soap.Out("vLists", lists.ToString())
            ' Front-page URLs, roles and role members are always returned empty, unlike
            ' SharePoint, which lists the web's roles and their users and groups.
            soap.Out("vFPUrls", "")
            soap.Out("strRoles", "")
            soap.Out("vRolesUsers", "")
            soap.Out("vRolesGroups", "")
            Return "0"
        End Function

        ''' <summary>SiteData.GetListItems: an ADO rowset string with the column schema and the first rows.</summary>
        Private Function SiteDataItems(ByVal soap As SoapCall) As String
            Dim list As XmlElement = ListParam(soap, "strListName")
            Dim items As New List(Of XmlElement)
            For Each item As XmlElement In list.SelectNodes("Item")
                items.Add(item)
            Next
            Dim limit As Integer = CInt(Val(If(soap.Text("uRowLimit"), "0")))
            If limit > 0 AndAlso items.Count > limit Then items = items.GetRange(0, limit)
            Return SiteStore.Escape(Rowset(list, items))
        End Function

        ''' <summary>An ADO rowset: the list's columns as s:AttributeType and the items as z:row.</summary>
        Friend Function Rowset(ByVal list As XmlElement, ByVal items As List(Of XmlElement)) As String
            Dim sb As New StringBuilder("<xml xmlns:s=""uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"" xmlns:dt=""uuid:C2F41010-65B3-11d1-A29F-00AA00C14882"" xmlns:rs=""urn:schemas-microsoft-com:rowset"" xmlns:z=""#RowsetSchema"">")
            sb.Append("<s:Schema id=""RowsetSchema""><s:ElementType name=""row"" content=""eltOnly"" rs:CommandTimeout=""30"">")
            Dim number As Integer = 1
            For Each field As XmlElement In list.SelectNodes("Fields/Field")
                Dim type As String
                Select Case field.GetAttribute("Type")
                    Case "DateTime" : type = "dateTime"
                    Case "Number", "Currency" : type = "float"
                    Case "Counter", "Integer" : type = "i4"
                    Case "Boolean" : type = "boolean"
                    Case Else : type = "string"
                End Select
                sb.AppendFormat("<s:AttributeType name=""ows_{0}"" rs:name=""{1}"" rs:number=""{2}""><s:datatype dt:type=""{3}"" dt:maxLength=""512"" /></s:AttributeType>", field.GetAttribute("Name"), SiteStore.Escape(field.GetAttribute("DisplayName")), number, type)
                number += 1
            Next
            sb.Append("</s:ElementType></s:Schema>")
            sb.Append("<rs:data ItemCount=""").Append(items.Count).Append(""">")
            For Each item As XmlElement In items
                sb.Append(Store.Row(list, item, Nothing))
            Next
            Return sb.Append("</rs:data></xml>").ToString()
        End Function

#End Region

    End Module

End Namespace
