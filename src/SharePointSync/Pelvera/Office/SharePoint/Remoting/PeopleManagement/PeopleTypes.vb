Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.PeopleManagement

    ''' <summary>
    ''' Each member is one bit, so members combine with Or. All is 15, which is 1+2+4+8, every other
    ''' type together.
    ''' </summary>
    <Flags(), XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum SPPrincipalType
        None = 0
        User = 1
        DistributionList = 2
        SecurityGroup = 4
        SharePointGroup = 8
        All = 15
    End Enum

    ''' <summary>One principal found by People.SearchPrincipals.</summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class PrincipalInfo
        ''' <summary>
        ''' The serializer maps these public fields by name, so renaming one breaks reading of the
        ''' reply element with that name.
        ''' </summary>
        Public AccountName As String
        Public UserInfoID As Integer
        Public DisplayName As String
        Public Email As String
        Public IsResolved As Boolean
        Public PrincipalType As SPPrincipalType
    End Class

End Namespace
