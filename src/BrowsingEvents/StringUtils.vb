''' <summary>
''' Text helpers for the full-text query that the advanced search dialog builds.
''' </summary>
Friend NotInheritable Class StringUtils

    ''' <summary>
    ''' Doubles the single quotes inside a query literal. A value wrapped in single quotes keeps
    ''' its outer pair, so "'it's'" gives "'it''s'".
    ''' </summary>
    Public Shared Function EscapeQuery(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        If text.Length >= 2 AndAlso text.StartsWith("'") AndAlso text.EndsWith("'") Then
            Return "'" & text.Substring(1, text.Length - 2).Replace("'", "''") & "'"
        End If
        Return text.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Wraps text in double quotes: a phrase, or a property name of the query.
    ''' </summary>
    Public Shared Function Quote(ByVal text As String) As String
        Return """" & text & """"
    End Function

End Class
