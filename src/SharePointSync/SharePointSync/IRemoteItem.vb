Namespace SharePointSync
    ''' <summary>
    ''' An object on the server reached through a request client, with the time its state was last read.
    ''' </summary>
    Public Interface IRemoteItem
        ReadOnly Property RequestManager() As SharePointRequestClient
        ReadOnly Property TimeVerified() As DateTime
    End Interface
End Namespace
