Partial Public Class BrowseEventArgs

    ''' <summary>
    ''' The context that raised the event, set by the constructor and read through Source.
    ''' </summary>
    Private _source As SourceContext

End Class
