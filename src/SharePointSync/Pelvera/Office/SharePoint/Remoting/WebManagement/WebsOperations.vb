Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.WebManagement

    Partial Public Class Webs

        ''' <summary>
        ''' This is the SOAP action prefix and wrapper namespace for all seven operations in this
        ''' part, and it matches the binding namespace of the Webs proxy.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        <SoapDocumentMethod(ServiceNamespace & "GetWeb", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetWeb(ByVal webUrl As String) As XmlNode
            ' Invoke locates this method by the name string, so renaming either one alone breaks
            ' the call. Slot 0 of the result array holds the return value.
            Return ResultContent.Of(Me.Invoke("GetWeb", New Object() {webUrl})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetWebCollection", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetWebCollection() As XmlNode
            ' The operation takes no parameters, so an empty argument array sends an empty wrapper
            ' element.
            Return ResultContent.Of(Me.Invoke("GetWebCollection", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetColumns", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetColumns() As XmlNode
            ' This is also parameterless, and ResultContent.Of unwraps the reply node.
            Return ResultContent.Of(Me.Invoke("GetColumns", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "UpdateColumns", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function UpdateColumns(ByVal newFields As XmlNode, ByVal updateFields As XmlNode, ByVal deleteFields As XmlNode) As XmlNode
            ' The three field nodes travel in signature order, because Invoke pairs the array with
            ' the parameters by position.
            Return ResultContent.Of(Me.Invoke("UpdateColumns", New Object() {newFields, updateFields, deleteFields})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "CreateContentType", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreateContentType(ByVal displayName As String, ByVal parentType As String, ByVal newFields As XmlNode, ByVal contentTypeProperties As XmlNode) As String
            ' Unlike the other operations, the reply value is a string, so it is converted
            ' directly rather than passed through ResultContent.Of.
            Return CType(Me.Invoke("CreateContentType", New Object() {displayName, parentType, newFields, contentTypeProperties})(0), String)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetContentTypes", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetContentTypes() As XmlNode
            ' This follows the same parameterless pattern as GetWebCollection.
            Return ResultContent.Of(Me.Invoke("GetContentTypes", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetContentType", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetContentType(ByVal contentTypeId As String) As XmlNode
            ' The content type ID is the single wrapped parameter, and the reply node goes through
            ' ResultContent.Of like the other XML results.
            Return ResultContent.Of(Me.Invoke("GetContentType", New Object() {contentTypeId})(0))
        End Function

    End Class

End Namespace
