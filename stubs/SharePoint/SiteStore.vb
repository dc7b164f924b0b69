' Stand-in for a SharePoint server (stubs/SharePoint): the site collection store, read from site.xml and kept
' in memory; every reply is computed from it and every write changes it.
Imports System.Globalization
Imports System.Text

Namespace SharePointStub

    ''' <summary>
    ''' The site collection: webs, lists, fields, views, items with versions and attachments, document files,
    ''' content types, users, groups, roles, portal areas and the search index, all in one XmlDocument.
    ''' </summary>
    Friend Class SiteStore

        Friend ReadOnly Doc As New XmlDocument()
        Friend ReadOnly HostUrl As String
        Friend ReadOnly SiteUrl As String

        Friend Sub New(ByVal dataFile As String, ByVal hostUrl As String)
            Doc.PreserveWhitespace = False
            Doc.Load(dataFile)
            Me.HostUrl = hostUrl
            SiteUrl = Doc.DocumentElement.GetAttribute("Url").TrimEnd("/"c)
        End Sub

        Friend ReadOnly Property Site As XmlElement
            Get
                Return Doc.DocumentElement
            End Get
        End Property

        Friend ReadOnly Property RootWeb As XmlElement
            Get
                Return DirectCast(Site.SelectSingleNode("Web"), XmlElement)
            End Get
        End Property

#Region "Webs"

        ''' <summary>Server-relative URL of a web, from the Url attributes of it and its parents.</summary>
        Friend Function WebPath(ByVal web As XmlElement) As String
            Dim path As String = String.Empty
            Dim node As XmlElement = web
            While node IsNot Nothing AndAlso node.Name = "Web"
                If node.GetAttribute("Url") <> "" Then path = "/" & node.GetAttribute("Url") & path
                node = TryCast(node.ParentNode, XmlElement)
            End While
            Return SiteUrl & path
        End Function

        Friend Function WebFullUrl(ByVal web As XmlElement) As String
            Return HostUrl & WebPath(web)
        End Function

        Friend Function AllWebs() As List(Of XmlElement)
            Dim result As New List(Of XmlElement)
            For Each web As XmlElement In Site.SelectNodes("//Web")
                result.Add(web)
            Next
            Return result
        End Function

        ''' <summary>The deepest web whose server-relative URL starts the given path (absolute or relative).</summary>
        Friend Function WebAt(ByVal url As String) As XmlElement
            Dim path As String = ToPath(url).TrimEnd("/"c)
            Dim best As XmlElement = Nothing
            For Each web As XmlElement In AllWebs()
                Dim candidate As String = WebPath(web)
                If path.Equals(candidate, StringComparison.OrdinalIgnoreCase) OrElse path.StartsWith(candidate & "/", StringComparison.OrdinalIgnoreCase) Then
                    If best Is Nothing OrElse candidate.Length > WebPath(best).Length Then best = web
                End If
            Next
            Return best
        End Function

        ''' <summary>The server-relative path of an absolute or relative URL.</summary>
        Friend Function ToPath(ByVal url As String) As String
            If url Is Nothing Then Return String.Empty
            Dim absolute As Uri = Nothing
            If Uri.TryCreate(url, UriKind.Absolute, absolute) AndAlso absolute.Scheme.StartsWith("http") Then url = Uri.UnescapeDataString(absolute.AbsolutePath)
            If Not url.StartsWith("/") Then url = "/" & url
            Return url
        End Function

#End Region

#Region "Lists and items"

        Friend Function Lists(ByVal web As XmlElement) As XmlNodeList
            Return web.SelectNodes("List")
        End Function

        ''' <summary>A list of the web by its GUID (with or without braces), title or URL; Nothing when unknown.</summary>
        Friend Function FindList(ByVal web As XmlElement, ByVal name As String) As XmlElement
            If web Is Nothing OrElse name Is Nothing Then Return Nothing
            Dim key As String = name.Trim().Trim("{"c, "}"c)
            For Each list As XmlElement In Lists(web)
                If list.GetAttribute("ID").Trim("{"c, "}"c).Equals(key, StringComparison.OrdinalIgnoreCase) _
                    OrElse list.GetAttribute("Title").Equals(name, StringComparison.OrdinalIgnoreCase) _
                    OrElse list.GetAttribute("Url").Equals(name.Trim("/"c), StringComparison.OrdinalIgnoreCase) _
                    OrElse ListPath(list).Equals(ToPath(name), StringComparison.OrdinalIgnoreCase) Then Return list
            Next
            Return Nothing
        End Function

        Friend Function WebOf(ByVal node As XmlNode) As XmlElement
            While node IsNot Nothing AndAlso node.Name <> "Web"
                node = node.ParentNode
            End While
            Return DirectCast(node, XmlElement)
        End Function

        Friend Function ListPath(ByVal list As XmlElement) As String
            Return WebPath(WebOf(list)) & "/" & list.GetAttribute("Url")
        End Function

        Friend Function IsLibrary(ByVal list As XmlElement) As Boolean
            Return list.GetAttribute("BaseType") = "1"
        End Function

        Friend Function FindItem(ByVal list As XmlElement, ByVal id As String) As XmlElement
            If list Is Nothing Then Return Nothing
            Return DirectCast(list.SelectSingleNode("Item[@ID='" & CInt(Val(id)) & "']"), XmlElement)
        End Function

        ''' <summary>Server-relative URL of an item: the file or folder of a library, the form name of a list item.</summary>
        Friend Function ItemPath(ByVal list As XmlElement, ByVal item As XmlElement) As String
            Dim folder As String = item.GetAttribute("Folder")
            Dim leaf As String = If(IsLibrary(list) OrElse item.GetAttribute("FSObjType") = "1", item.GetAttribute("FileLeafRef"), item.GetAttribute("ID") & "_.000")
            Return ListPath(list) & If(folder = "", "", "/" & folder) & "/" & leaf
        End Function

        ''' <summary>Finds the list item or file behind a server-relative or absolute URL.</summary>
        Friend Function ItemAt(ByVal url As String, ByRef list As XmlElement) As XmlElement
            Dim path As String = ToPath(url)
            Dim web As XmlElement = WebAt(path)
            If web Is Nothing Then Return Nothing
            For Each candidate As XmlElement In Lists(web)
                For Each item As XmlElement In candidate.SelectNodes("Item")
                    If ItemPath(candidate, item).Equals(path, StringComparison.OrdinalIgnoreCase) Then
                        list = candidate
                        Return item
                    End If
                Next
            Next
            Return Nothing
        End Function

        Friend Function NextId(ByVal parent As XmlElement, ByVal childName As String) As Integer
            Dim max As Integer = 0
            For Each child As XmlElement In parent.SelectNodes(childName)
                max = Math.Max(max, CInt(Val(child.GetAttribute("ID"))))
            Next
            Return max + 1
        End Function

        ''' <summary>The value of one field of an item as SharePoint writes it in an ows_ attribute.</summary>
        Friend Function FieldValue(ByVal list As XmlElement, ByVal item As XmlElement, ByVal name As String) As String
            Dim id As String = item.GetAttribute("ID")
            Dim path As String = ItemPath(list, item).TrimStart("/"c)
            Select Case name
                Case "FileRef" : Return id & ";#" & path
                Case "FileLeafRef" : Return id & ";#" & path.Substring(path.LastIndexOf("/"c) + 1)
                Case "FileDirRef" : Return id & ";#" & path.Substring(0, path.LastIndexOf("/"c))
                Case "FSObjType" : Return id & ";#" & If(item.GetAttribute("FSObjType") = "", "0", item.GetAttribute("FSObjType"))
                Case "LinkFilename", "LinkFilenameNoMenu", "BaseName" : Return path.Substring(path.LastIndexOf("/"c) + 1)
                Case "EncodedAbsUrl" : Return HostUrl & "/" & path
                Case "ServerUrl" : Return "/" & path
                Case "Attachments" : Return If(item.SelectNodes("Attachment").Count > 0, "1", "0")
                Case "_UIVersionString" : Return CurrentVersion(item)
                Case "owshiddenversion" : Return CStr(item.SelectNodes("Version").Count + 1)
                Case "File_x0020_Size", "FileSizeDisplay" : Return If(item.SelectSingleNode("Content") Is Nothing, "", id & ";#" & Encoding.UTF8.GetByteCount(item.SelectSingleNode("Content").InnerText))
                ' UniqueId is computed on each call from the item ID and the first eight
                ' characters of the list title, padded with spaces, rather than read from a stored
                ' GUID as SharePoint keeps for each item, so two lists whose titles share those
                ' characters give equal UniqueIds for equal item IDs.
                Case "UniqueId" : Return id & ";#{" & New Guid(CInt(id), 0, 0, Text.Encoding.ASCII.GetBytes(list.GetAttribute("Title").PadRight(8).Substring(0, 8))).ToString() & "}"
            End Select
            Return item.GetAttribute(name)
        End Function

        ''' <summary>A stored version read as an item: the item's attributes overlaid with the version's.</summary>
        Friend Function VersionRow(ByVal item As XmlElement, ByVal version As XmlElement) As XmlElement
            Dim row As XmlElement = DirectCast(item.CloneNode(False), XmlElement)
            For Each attribute As XmlAttribute In version.Attributes
                row.SetAttribute(attribute.Name, attribute.Value)
            Next
            Return row
        End Function

        Friend Function CurrentVersion(ByVal item As XmlElement) As String
            Return If(item.GetAttribute("Version") = "", "1.0", item.GetAttribute("Version"))
        End Function

        ''' <summary>One z:row of an item with the given fields (all the item holds when none are named).</summary>
        Friend Function Row(ByVal list As XmlElement, ByVal item As XmlElement, ByVal fields As IEnumerable(Of String)) As String
            Dim names As New List(Of String)(New String() {"ID", "FileRef", "FileLeafRef", "FileDirRef", "FSObjType", "Modified", "Created", "_UIVersionString", "owshiddenversion", "UniqueId", "ContentTypeId", "Attachments", "ServerUrl", "EncodedAbsUrl"})
            If fields IsNot Nothing Then names.AddRange(fields)
            ' Every attribute of the item is written even when fields are named, so a row here
            ' carries more columns than a SharePoint reply limited to its ViewFields.
            For Each attribute As XmlAttribute In item.Attributes
                If attribute.Name <> "Folder" AndAlso attribute.Name <> "Version" Then names.Add(attribute.Name)
            Next
            Dim sb As New StringBuilder("<z:row")
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each name As String In names
                If Not seen.Add(name) Then Continue For
                Dim value As String = FieldValue(list, item, name)
                If value <> "" Then sb.Append(" ows_").Append(name).Append("=""").Append(Escape(value)).Append("""")
            Next
            Return sb.Append(" />").ToString()
        End Function

#End Region

#Region "Text"

        Friend Shared Function Escape(ByVal value As String) As String
            Return Security.SecurityElement.Escape(If(value, String.Empty))
        End Function

        Friend Shared Function Attr(ByVal element As XmlElement, ByVal ParamArray names As String()) As String
            Dim sb As New StringBuilder()
            For Each name As String In names
                If element.HasAttribute(name) Then sb.Append(" ").Append(name).Append("=""").Append(Escape(element.GetAttribute(name))).Append("""")
            Next
            Return sb.ToString()
        End Function

        Friend Shared Function Iso(ByVal value As DateTime) As String
            Return value.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture)
        End Function

#End Region

    End Class

End Namespace
