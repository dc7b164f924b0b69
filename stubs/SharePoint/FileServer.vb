' Stand-in for a SharePoint server (stubs/SharePoint): plain file GETs (documents, attachments, old versions)
' read from the store, and the upload that the RPC endpoint writes into it.
Imports System.Net
Imports System.Text

Namespace SharePointStub

    ''' <summary>Serves the content of documents, attachments and stored versions by their URL.</summary>
    Friend Module FileServer

        Friend Sub Handle(ByVal context As HttpListenerContext, ByVal path As String, ByVal body As String)
            Dim content As XmlNode = Find(path)
            If content Is Nothing Then
                Send(context, 404, "text/html", "<html><body>404 NOT FOUND: " & SiteStore.Escape(path) & "</body></html>")
            Else
                ' Every file is sent as application/octet-stream holding the UTF-8 bytes of the
                ' stored text, whereas SharePoint sends the file's own bytes with a content type
                ' taken from its extension.
                Send(context, 200, "application/octet-stream", Encoding.UTF8.GetBytes(content.InnerText))
            End If
        End Sub

        ''' <summary>The element whose text is the file at the path: a document's Content, an Attachment, or a Version's Content.</summary>
        Friend Function Find(ByVal path As String) As XmlNode
            Dim history As Integer = path.IndexOf("/_vti_history/", StringComparison.OrdinalIgnoreCase)
            If history >= 0 Then
                Dim rest As String = path.Substring(history + "/_vti_history/".Length)
                Dim number As Integer = CInt(Val(rest.Substring(0, rest.IndexOf("/"c))))
                Dim historyList As XmlElement = Nothing
                Dim current As XmlElement = Store.ItemAt(path.Substring(0, history) & rest.Substring(rest.IndexOf("/"c)), historyList)
                If current Is Nothing Then Return Nothing
                Return current.SelectSingleNode("Version[@Version='" & (number \ 512) & "." & (number Mod 512) & "']/Content")
            End If
            Dim marker As Integer = path.IndexOf("/Attachments/", StringComparison.OrdinalIgnoreCase)
            If marker >= 0 Then
                Dim list As XmlElement = Store.FindList(Store.WebAt(path), path.Substring(0, marker))
                Dim parts As String() = path.Substring(marker + "/Attachments/".Length).Split("/"c)
                If list Is Nothing OrElse parts.Length <> 2 Then Return Nothing
                Return list.SelectSingleNode("Item[@ID='" & CInt(Val(parts(0))) & "']/Attachment[@Name='" & parts(1).Replace("'", "") & "']")
            End If
            Dim owner As XmlElement = Nothing
            Dim item As XmlElement = Store.ItemAt(path, owner)
            Return If(item Is Nothing, Nothing, item.SelectSingleNode("Content"))
        End Function

        ''' <summary>Writes a document into the library that holds the path; an existing one gets a new minor version.</summary>
        Friend Function Upload(ByVal path As String, ByVal text As String) As XmlElement
            Dim list As XmlElement = Nothing
            Dim item As XmlElement = Store.ItemAt(path, list)
            If item IsNot Nothing Then
                WebsService.AddVersion(item, "minor", Nothing)
            Else
                Dim web As XmlElement = Store.WebAt(path)
                If web Is Nothing Then Return Nothing
                For Each candidate As XmlElement In Store.Lists(web)
                    If Store.IsLibrary(candidate) AndAlso path.StartsWith(Store.ListPath(candidate) & "/", StringComparison.OrdinalIgnoreCase) Then list = candidate
                Next
                If list Is Nothing Then Return Nothing
                Dim relative As String = path.Substring(Store.ListPath(list).Length + 1)
                ' A new document gets no Author or Editor in this stub, whereas SharePoint records
                ' the uploading user in both.
                item = Store.Doc.CreateElement("Item")
                item.SetAttribute("ID", CStr(Store.NextId(list, "Item")))
                item.SetAttribute("FileLeafRef", relative.Substring(relative.LastIndexOf("/"c) + 1))
                If relative.Contains("/") Then item.SetAttribute("Folder", relative.Substring(0, relative.LastIndexOf("/"c)))
                item.SetAttribute("Created", SiteStore.Iso(DateTime.UtcNow))
                item.SetAttribute("ContentTypeId", "0x0101")
                list.AppendChild(item)
            End If
            item.SetAttribute("Modified", SiteStore.Iso(DateTime.UtcNow))
            Dim content As XmlNode = item.SelectSingleNode("Content")
            If content Is Nothing Then content = item.PrependChild(Store.Doc.CreateElement("Content"))
            content.InnerText = text
            Return item
        End Function

    End Module

End Namespace
