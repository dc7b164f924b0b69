Namespace SharePointSync
    ''' <summary>
    ''' A sink for the items of one list: the list, folder, view and query the items are read with.
    ''' </summary>
    Public Interface ICollectTarget
        Inherits ICrawlSink
        ReadOnly Property RelativeUrl() As String
        ReadOnly Property ListGuid() As System.Guid
        ReadOnly Property ViewGuid() As System.Guid
        ReadOnly Property ViewQuery() As App.SharePointFiles.CamlQuery
        ReadOnly Property CollectFolderOnly() As Boolean
    End Interface
End Namespace
