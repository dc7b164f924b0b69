Namespace SharePointSync
    ''' <summary>
    ''' The common base of the result sinks and searchers.
    ''' </summary>
    Public Interface IQueryBase
    End Interface
End Namespace
