Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.SiteDataManagement

    ''' <summary>
    ''' SOAP proxy of the SiteData web service, with the operations this library calls. The URL starts
    ''' from its setting; callers point it at a web with SharePointRequestClient.BuildManagementUrl.
    ''' </summary>
    <WebServiceBinding(Name:="SiteDataSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Partial Public Class SiteData
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = Global.My.MySettings.Default.Pelvera_Office_SharePoint_Remoting_SiteDataManagement_SiteData
        End Sub

    End Class

End Namespace
