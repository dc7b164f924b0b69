Namespace SharePointSync
    ''' <summary>
    ''' A result sink for one collection run, with the site URL the run reads.
    ''' </summary>
    Public Interface ICrawlSink
        Inherits IItemCollector
        ReadOnly Property Url() As String
    End Interface
End Namespace
