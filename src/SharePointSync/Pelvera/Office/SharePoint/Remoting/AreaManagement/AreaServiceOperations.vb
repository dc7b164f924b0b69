Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.AreaManagement

    Partial Public Class AreaService

        ''' <summary>
        ''' This is both the SOAP action prefix and the wrapper namespace. Each action is this text
        ''' with the operation name appended, for example …/WebQueryService/GetSubAreas.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/"

        <SoapDocumentMethod(ServiceNamespace & "GetHomeAreaID", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetHomeAreaID() As Guid
            ' Invoke returns the output values of the wrapped response, and element 0 is the
            ' return value. If that element is Nothing, the CType yields Guid.Empty.
            Return CType(Me.Invoke("GetHomeAreaID", New Object() {})(0), Guid)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetSubAreas", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetSubAreas(ByVal parentID As Guid) As Guid()
            ' The parent id is the only request parameter. If the response carries no array, CType
            ' passes Nothing through to the caller.
            Return CType(Me.Invoke("GetSubAreas", New Object() {parentID})(0), Guid())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetAreaData", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetAreaData(ByVal areaID As Guid) As AreaData
            ' The area id is the only request parameter. The AreaData that comes back is the
            ' object XmlSerializer built from the response.
            Return CType(Me.Invoke("GetAreaData", New Object() {areaID})(0), AreaData)
        End Function

    End Class

End Namespace
