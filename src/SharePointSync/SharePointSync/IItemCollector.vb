' Adds to IQueryBase one callback, OnCollect, which takes a ResultBase.
Namespace SharePointSync
    Public Interface IItemCollector
        Inherits IQueryBase
        Sub OnCollect(ByVal result As ResultBase)
    End Interface
End Namespace
