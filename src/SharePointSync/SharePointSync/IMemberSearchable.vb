' Adds to IQueryBase a Search call whose MemberSearchType level defaults to Any when the caller
' omits it.
Namespace SharePointSync
    Public Interface IMemberSearchable
        Inherits IQueryBase
        Sub Search(Optional ByVal searchLevel As Pelvera.Office.SharePoint.Remoting.RequestManagement.MemberSearchType = Pelvera.Office.SharePoint.Remoting.RequestManagement.MemberSearchType.Any)
    End Interface
End Namespace
