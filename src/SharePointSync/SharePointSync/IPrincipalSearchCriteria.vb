' Extends ICrawlSink with read-only search criteria: the search text, the principal type and a
' maximum result count.
Namespace SharePointSync
    Public Interface IPrincipalSearchCriteria
        Inherits ICrawlSink

        ReadOnly Property SearchText() As String
        ReadOnly Property PrincipalType() As Pelvera.Office.SharePoint.Remoting.PeopleManagement.SPPrincipalType
        ReadOnly Property MaxSearchResult() As Integer
    End Interface
End Namespace
