Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.AreaManagement

    ''' <summary>
    ''' SOAP proxy of the AreaService web service, with the operations this library calls. The URL starts
    ''' from its setting; callers point it at a web with SharePointRequestClient.BuildManagementUrl.
    ''' </summary>
    <WebServiceBinding(Name:="AreaServiceSoap", [Namespace]:="http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/")> _
    Partial Public Class AreaService
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = Global.My.MySettings.Default.Pelvera_Office_SharePoint_Remoting_AreaManagement_AreaService
        End Sub

    End Class

End Namespace
