''' <summary>
''' Gathers the options of one search: word strings, scope entries, result groups, property items
''' and switches. Each list starts as a new empty list per instance, and Flags combines relevant,
''' high-confidence and special-term results with Or. The string fields have no initializer and
''' start as Nothing.
''' </summary>
Public Class SearchSettings

    Public ScopeName As String
    Public AnyWords As String
    Public NoneWords As String
    Public AllWords As String
    Public ExactPhrase As String
    Public ScopeEntries As New List(Of ScopeEntry)
    Public ResultGroups As New List(Of ResultGroup)
    Public PropertyItems As New List(Of PropertyItem)
    Public Flags As ResultType = ResultType.RelevantResults Or ResultType.HighConfidenceResults Or ResultType.SpecialTermResults
    Public MatchAllRules As Boolean = True
    Public Scope As SearchScope = SearchScope.CurrentSiteAndItsSubsite
    Public ResultsMode As ResultsMode = ResultsMode.ItemsMatchingAllKeywords
    Public IncludeStemming As Boolean = False
    Public TrimDuplicates As Boolean = True
    Public UseCache As Boolean = False
    Public IncludeRelevance As Boolean = True
    Public ShowPreview As Boolean = False
    Public EnableSpellCheck As Boolean = True
    Public KeywordQuery As Boolean = False
End Class
