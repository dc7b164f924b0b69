Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.SiteDataManagement

    ''' <summary>The metadata of a web (the sWebMetadata of SiteData.GetWeb).</summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sWebMetadata
        ''' <summary>
        ''' Fields are matched to reply elements by exact, case-sensitive name. This type uses URL
        ''' while _sWebWithTime and _sFPUrl use Url, and each spelling must match its own element.
        ''' </summary>
        Public URL As String
        Public LastModified As DateTime
        Public Description As String
        Public Title As String
        Public Language As UInteger
        Public WebID As String
    End Class

    ''' <summary>
    ''' The SharePoint SOAP namespace is set on the type so that the array items in GetWeb's reply
    ''' deserialize into it.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sWebWithTime
        Public Url As String
        Public LastModified As DateTime
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sListWithTime
        Public InternalName As String
        Public LastModified As DateTime
        ''' <summary>
        ''' IsEmpty is parsed as an XML Schema boolean, so the reply must carry true, false, 1 or 0.
        ''' </summary>
        Public IsEmpty As Boolean
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sFPUrl
        Public Url As String
        Public LastModified As DateTime
        Public IsFolder As Boolean
    End Class

End Namespace
