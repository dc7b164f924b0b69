Namespace App.SharePointFiles

    ''' <summary>
    ''' The CAML a list read sends: the inner XML of the Query, ViewFields and QueryOptions
    ''' elements, and the options that shape the query options of a paged crawl.
    ''' </summary>
    Public Class CamlQuery
        Public Property Query() As String = String.Empty
        Public Property ViewFields() As String = String.Empty
        Public Property QueryOptions() As String = String.Empty
        Public Property USO() As Boolean
        Public Property ReturnOnlyChildItemsWithinFolder() As Boolean
        Public Property IncludeContentTypeID() As Boolean
    End Class

End Namespace
