Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.StandardSearchManagement

    ''' <summary>
    ''' SOAP proxy of the QueryService web service, with the operations this library calls. The URL starts
    ''' from its setting; callers point it at a web with SharePointRequestClient.BuildManagementUrl.
    ''' </summary>
    <WebServiceBinding(Name:="QueryServiceSoap", [Namespace]:="urn:Microsoft.Search")> _
    Partial Public Class QueryService
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = Global.My.MySettings.Default.Pelvera_Office_SharePoint_Remoting_StandardSearchManagement_QueryService
        End Sub

    End Class

End Namespace
