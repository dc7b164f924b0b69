Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.VersionManagement

    Partial Public Class Versions

        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        ''' <summary>
        ''' The SOAP action is the namespace plus the operation name, and the Wrapped style puts
        ''' fileName inside an element named after the method.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "GetVersions", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetVersions(ByVal fileName As String) As XmlNode
            ' Invoke looks this method up by the name string, so the string and the method name
            ' must change together; slot 0 of the returned array holds the return value.
            Return ResultContent.Of(Me.Invoke("GetVersions", New Object() {fileName})(0))
        End Function

    End Class

End Namespace
