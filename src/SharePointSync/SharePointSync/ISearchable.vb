' Adds to IQueryBase a Search call whose SearchType level defaults to Any when the caller omits
' it.
Namespace SharePointSync
    Public Interface ISearchable
        Inherits IQueryBase

        Sub Search(Optional ByVal searchLevel As Pelvera.Office.SharePoint.Remoting.RequestManagement.SearchType = Pelvera.Office.SharePoint.Remoting.RequestManagement.SearchType.Any)
    End Interface
End Namespace
