Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.AreaManagement

    ''' <summary>One portal area as AreaService.GetAreaData returns it.</summary>
    <XmlType([Namespace]:="http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/")> _
    Public Class AreaData
        ''' <summary>
        ''' XmlSerializer fills these public fields from the child elements of the same names, in
        ''' the XmlType namespace, so renaming a field breaks that mapping.
        ''' </summary>
        Public AreaID As Guid
        Public ParentID As Guid
        Public AreaName As String
        Public WebUrl As String
    End Class

End Namespace
