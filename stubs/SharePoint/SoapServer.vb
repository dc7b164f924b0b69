' Stand-in for a SharePoint server (stubs/SharePoint): the SOAP 1.1 side, document/literal wrapped, of the
' /_vti_bin/*.asmx services and of the definition service.
Imports System.Net
Imports System.Text

Namespace SharePointStub

    ''' <summary>A fault that goes back as soap:Fault with a detail element.</summary>
    Friend Class SoapFaultException
        Inherits Exception
        Friend ReadOnly ErrorCode As String
        Friend Sub New(ByVal message As String, Optional ByVal errorCode As String = "0x82000006")
            MyBase.New(message)
            Me.ErrorCode = errorCode
        End Sub
    End Class

    ''' <summary>One SOAP call: the web it was sent to, the operation and its parameters.</summary>
    Friend Class SoapCall
        Friend Web As XmlElement
        Friend Service As String
        Friend Operation As String
        Friend [Namespace] As String
        Friend Body As XmlElement
        Friend ReadOnly Outs As New List(Of KeyValuePair(Of String, String))

        ''' <summary>Text of a parameter; Nothing when absent.</summary>
        Friend Function Text(ByVal name As String) As String
            Dim node As XmlElement = Param(name)
            Return If(node Is Nothing, Nothing, node.InnerText)
        End Function

        ''' <summary>The element of a parameter; Nothing when absent.</summary>
        Friend Function Param(ByVal name As String) As XmlElement
            For Each child As XmlNode In Body.ChildNodes
                If TypeOf child Is XmlElement AndAlso child.LocalName.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return DirectCast(child, XmlElement)
            Next
            Return Nothing
        End Function

        ''' <summary>The first element inside an XML parameter (CAML passed as XmlNode), or one parsed from its text.</summary>
        Friend Function Xml(ByVal name As String) As XmlElement
            Dim node As XmlElement = Param(name)
            If node Is Nothing Then Return Nothing
            For Each child As XmlNode In node.ChildNodes
                If TypeOf child Is XmlElement Then Return DirectCast(child, XmlElement)
            Next
            If node.InnerText.Trim().StartsWith("<") Then
                Dim doc As New XmlDocument()
                doc.LoadXml(node.InnerText)
                Return doc.DocumentElement
            End If
            Return Nothing
        End Function

        Friend Function Required(ByVal name As String) As String
            Dim value As String = Text(name)
            If String.IsNullOrEmpty(value) Then Throw New SoapFaultException("Value does not fall within the expected range: " & name & " is empty.", "0x80070057")
            Return value
        End Function

        ''' <summary>Adds an out parameter of the reply.</summary>
        Friend Sub Out(ByVal name As String, ByVal innerXml As String)
            Outs.Add(New KeyValuePair(Of String, String)(name, innerXml))
        End Sub
    End Class

    ''' <summary>Parses the envelope, dispatches by service file name and writes the reply or fault.</summary>
    Friend Module SoapServer

        Friend Sub Handle(ByVal context As HttpListenerContext, ByVal path As String, ByVal body As String)
            Dim lower As String = path.ToLowerInvariant()
            Dim soap As New SoapCall()
            soap.Service = lower.Substring(lower.LastIndexOf("/"c) + 1).Replace(".asmx", "")
            Dim index As Integer = lower.IndexOf("/_vti_bin/")
            soap.Web = Store.WebAt(If(index >= 0, path.Substring(0, index), Store.SiteUrl))
            If context.Request.HttpMethod <> "POST" Then
                ' Any request other than POST gets one plain-text line here, where an ASMX service
                ' answers GET with an HTML help page describing its operations.
                Send(context, 200, "text/plain", soap.Service & " service of the SharePoint stand-in")
                Return
            End If
            Dim result As String
            Try
                Dim envelope As New XmlDocument()
                envelope.LoadXml(body)
                Dim bodyNode As XmlNode = Nothing
                For Each node As XmlNode In envelope.DocumentElement.ChildNodes
                    If node.LocalName = "Body" Then bodyNode = node
                Next
                soap.Body = Nothing
                For Each node As XmlNode In bodyNode.ChildNodes
                    If TypeOf node Is XmlElement Then soap.Body = DirectCast(node, XmlElement) : Exit For
                Next
                soap.Operation = soap.Body.LocalName
                soap.Namespace = soap.Body.NamespaceURI
                If soap.Web Is Nothing Then Throw New SoapFaultException("There is no Web named """ & path & """.", "0x82000001")
                Select Case soap.Service
                    Case "lists" : result = ListsService.Invoke(soap)
                    Case "webs", "views", "versions", "sitedata" : result = WebsService.Invoke(soap)
                    Case "usergroup", "permissions", "people" : result = SecurityService.Invoke(soap)
                    ' Every service name not matched above, however unknown, goes to PortalService
                    ' rather than being refused at this point.
                    Case Else : result = PortalService.Invoke(soap)
                End Select
            Catch ex As SoapFaultException
                Send(context, 500, "text/xml; charset=utf-8", Fault(ex.Message, ex.ErrorCode))
                Return
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Send(context, 500, "text/xml; charset=utf-8", Fault(ex.Message, "0x80004005"))
                Return
            End Try
            Dim sb As New StringBuilder()
            sb.Append("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>")
            sb.Append("<").Append(soap.Operation).Append("Response xmlns=""").Append(soap.Namespace).Append(""">")
            If result IsNot Nothing Then sb.Append("<").Append(soap.Operation).Append("Result>").Append(result).Append("</").Append(soap.Operation).Append("Result>")
            For Each pair As KeyValuePair(Of String, String) In soap.Outs
                sb.Append("<").Append(pair.Key).Append(">").Append(pair.Value).Append("</").Append(pair.Key).Append(">")
            Next
            sb.Append("</").Append(soap.Operation).Append("Response></soap:Body></soap:Envelope>")
            Send(context, 200, "text/xml; charset=utf-8", sb.ToString())
        End Sub

        ''' <summary>A soap:Fault whose detail carries the error text and code, as SharePoint writes it.</summary>
        Friend Function Fault(ByVal message As String, ByVal code As String) As String
            Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><soap:Fault>" &
                "<faultcode>soap:Server</faultcode><faultstring>Exception of type 'Microsoft.SharePoint.SoapServer.SoapServerException' was thrown.</faultstring>" &
                "<detail><errorstring xmlns=""http://schemas.microsoft.com/sharepoint/soap/"">" & SiteStore.Escape(message) & "</errorstring>" &
                "<errorcode xmlns=""http://schemas.microsoft.com/sharepoint/soap/"">" & code & "</errorcode></detail></soap:Fault></soap:Body></soap:Envelope>"
        End Function

        Friend Function NotSupported(ByVal soap As SoapCall) As String
            ' Operations the stub does not implement fault with this code instead of doing what
            ' the SharePoint service would.
            Throw New SoapFaultException("The stand-in does not serve " & soap.Service & "." & soap.Operation & ".", "0x80004001")
        End Function

        ''' <summary>The list named by a parameter; a fault when the web has no such list.</summary>
        Friend Function ListParam(ByVal soap As SoapCall, ByVal name As String) As XmlElement
            Dim listName As String = soap.Required(name)
            Dim list As XmlElement = Store.FindList(soap.Web, listName)
            If list Is Nothing Then Throw New SoapFaultException("List does not exist." & vbLf & vbLf & "The page you selected contains a list that does not exist.  It may have been deleted by another user.", "0x82000006")
            Return list
        End Function

        Friend Function Bool(ByVal value As Boolean) As String
            Return If(value, "true", "false")
        End Function

    End Module

End Namespace
