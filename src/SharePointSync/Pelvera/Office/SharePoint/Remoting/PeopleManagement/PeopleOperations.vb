Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.PeopleManagement

    Partial Public Class People

        ''' <summary>
        ''' Prefixes each SOAP action and names the request and response elements.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        <SoapDocumentMethod(ServiceNamespace & "SearchPrincipals", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function SearchPrincipals(ByVal searchText As String, ByVal maxResults As Integer, ByVal principalType As SPPrincipalType) As PrincipalInfo()
            ' The reply is cast directly to a PrincipalInfo array with no ResultContent.Of step. A
            ' missing value yields Nothing, not an empty array.
            Return CType(Me.Invoke("SearchPrincipals", New Object() {searchText, maxResults, principalType})(0), PrincipalInfo())
        End Function

    End Class

End Namespace
