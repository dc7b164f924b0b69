Namespace SharePointSync
    ''' <summary>
    ''' An object whose schema can be created on another server, or brought in line with a source.
    ''' </summary>
    Public Interface ICopyable(Of TSelf, TCreate, TUpdate)
        Function GetCreateSchema() As TCreate
        Function GetUpdateSchema(ByVal source As TSelf, ByVal copy As Pelvera.Office.SharePoint.Remoting.RequestManagement.RemoteObjectCopyType) As TUpdate
    End Interface
End Namespace
