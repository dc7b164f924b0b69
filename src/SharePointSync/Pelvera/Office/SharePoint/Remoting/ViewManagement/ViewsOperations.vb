Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.ViewManagement

    Partial Public Class Views

        ''' <summary>
        ''' This serves as the SOAP action prefix and as the request and response wrapper namespace
        ''' for every operation in this part of the class.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        <SoapDocumentMethod(ServiceNamespace & "GetViewCollection", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetViewCollection(ByVal listName As String) As XmlNode
            ' Invoke finds the calling method by the name string, so the string and the method
            ' name must change together. Slot 0 of the returned array is the reply value, which
            ' ResultContent.Of turns into the result node.
            Return ResultContent.Of(Me.Invoke("GetViewCollection", New Object() {listName})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetView", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetView(ByVal listName As String, ByVal viewName As String) As XmlNode
            ' The two arguments are in signature order: the list first, then the view.
            Return ResultContent.Of(Me.Invoke("GetView", New Object() {listName, viewName})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "AddView", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function AddView(ByVal listName As String, ByVal viewName As String, ByVal viewFields As XmlNode, ByVal query As XmlNode, ByVal rowLimit As XmlNode, ByVal type As String, ByVal makeViewDefault As Boolean) As XmlNode
            ' Invoke pairs the array with the parameters by position, so its order must follow the
            ' signature. The Boolean is boxed into the array like any other argument.
            Return ResultContent.Of(Me.Invoke("AddView", New Object() {listName, viewName, viewFields, query, rowLimit, type, makeViewDefault})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "UpdateView", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function UpdateView(ByVal listName As String, ByVal viewName As String, ByVal viewProperties As XmlNode, ByVal query As XmlNode, ByVal viewFields As XmlNode, ByVal aggregations As XmlNode, ByVal formats As XmlNode, ByVal rowLimit As XmlNode) As XmlNode
            ' The eight arguments are in the same order as the parameters, because Invoke pairs
            ' them by position.
            Return ResultContent.Of(Me.Invoke("UpdateView", New Object() {listName, viewName, viewProperties, query, viewFields, aggregations, formats, rowLimit})(0))
        End Function

    End Class

End Namespace
