''' <summary>
''' Text helpers for the search query that the advanced search dialog builds.
''' </summary>
Friend NotInheritable Class StringUtils

    ''' <summary>
    ''' Makes text safe inside the query, which travels as the text of the XML query packet: the
    ''' markup characters are escaped, quotes are left as they are.
    ''' </summary>
    Public Shared Function EscapeQuery(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    ''' <summary>
    ''' Wraps text in double quotes: a phrase, or a property name of the query.
    ''' </summary>
    Public Shared Function Quote(ByVal text As String) As String
        Return """" & text & """"
    End Function

End Class
