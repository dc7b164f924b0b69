Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.SiteDataManagement

    Partial Public Class SiteData

        ''' <summary>
        ''' Each SOAPAction below is this namespace followed directly by the operation name, so the
        ''' namespace must keep its trailing separator.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        <SoapDocumentMethod(ServiceNamespace & "GetWeb", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetWeb(<Runtime.InteropServices.Out()> ByRef sWebMetadata As _sWebMetadata, <Runtime.InteropServices.Out()> ByRef vWebs As _sWebWithTime(), <Runtime.InteropServices.Out()> ByRef vLists As _sListWithTime(), <Runtime.InteropServices.Out()> ByRef vFPUrls As _sFPUrl(), <Runtime.InteropServices.Out()> ByRef strRoles As String, <Runtime.InteropServices.Out()> ByRef vRolesUsers As String(), <Runtime.InteropServices.Out()> ByRef vRolesGroups As String()) As UInteger
            ' Invoke returns the return value at index 0, followed by the ByRef parameters in the
            ' order they are declared in the signature. The indexes read below depend on that
            ' order, so reordering the out parameters changes which reply value each one receives.
            Dim results() As Object = Me.Invoke("GetWeb", New Object() {})
            sWebMetadata = CType(results(1), _sWebMetadata)
            vWebs = CType(results(2), _sWebWithTime())
            vLists = CType(results(3), _sListWithTime())
            vFPUrls = CType(results(4), _sFPUrl())
            strRoles = CType(results(5), String)
            vRolesUsers = CType(results(6), String())
            vRolesGroups = CType(results(7), String())
            ' The UInteger result is read from index 0, after the seven out values have been
            ' filled.
            Return CType(results(0), UInteger)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetListItems", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetListItems(ByVal strListName As String, ByVal strQuery As String, ByVal strViewFields As String, ByVal uRowLimit As UInteger) As String
            ' The list name, query and view fields are all sent as strings, so any markup in
            ' strQuery or strViewFields travels escaped as text. The single string that comes back
            ' is the only result.
            Return CType(Me.Invoke("GetListItems", New Object() {strListName, strQuery, strViewFields, uRowLimit})(0), String)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetURLSegments", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetURLSegments(ByVal strURL As String, <Runtime.InteropServices.Out()> ByRef strWebID As String, <Runtime.InteropServices.Out()> ByRef strBucketID As String, <Runtime.InteropServices.Out()> ByRef strListID As String, <Runtime.InteropServices.Out()> ByRef strItemID As String) As Boolean
            ' Only strURL is sent. The four IDs come back as out values at indexes 1 to 4, and the
            ' Boolean result is at index 0.
            Dim results() As Object = Me.Invoke("GetURLSegments", New Object() {strURL})
            strWebID = CType(results(1), String)
            strBucketID = CType(results(2), String)
            strListID = CType(results(3), String)
            strItemID = CType(results(4), String)
            Return CType(results(0), Boolean)
        End Function

    End Class

End Namespace
