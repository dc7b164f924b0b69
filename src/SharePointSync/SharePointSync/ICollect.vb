Namespace SharePointSync
    ''' <summary>
    ''' A sink for the sub-areas of one portal area.
    ''' </summary>
    Public Interface ICollect
        Inherits ICrawlSink
        ReadOnly Property AreaGuid() As System.Guid
    End Interface
End Namespace
