Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.WebManagement

    ''' <summary>
    ''' XmlSerializer writes and reads these members by name, so renaming one changes the wire
    ''' value.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum CustomizedPageStatus
        None
        Uncustomized
        Customized
    End Enum

End Namespace
