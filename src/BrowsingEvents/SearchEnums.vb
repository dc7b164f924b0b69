''' <summary>
''' The result type chosen in the advanced search dialog: one Source value per item of its result
''' type list, and the default flags a new SearchSettings combines with Or.
''' </summary>
Public Enum ResultType
    Source0 = 0
    Source1 = 1
    Source2 = 2
    Source3 = 3
    Source4 = 4
    Source5 = 5
    Source6 = 6
    Source7 = 7
    Source8 = 8
    Source9 = 9
    Source10 = 10
    Source11 = 11
    Source12 = 12
    Source13 = 13
    Source14 = 14
    Source15 = 15
    Source16 = 16
    Source17 = 17
    Source18 = 18
    Source19 = 19
    Source20 = 20
    Source21 = 21
    RelevantResults = &H100
    HighConfidenceResults = &H200
    SpecialTermResults = &H400
End Enum

''' <summary>
''' Where a search looks, as set in the search options dialog.
''' </summary>
Public Enum SearchScope
    CurrentSiteAndItsSubsite = 0
    AllContentIndexes = 1
End Enum

''' <summary>
''' Which results a search returns, as set in the search options dialog.
''' </summary>
Public Enum ResultsMode
    ItemsMatchingAllKeywords = 0
    AllResult = 1
End Enum

''' <summary>
''' The state a browse event handler reports back to the raiser.
''' </summary>
Public Enum BrowseState
    None = 0
End Enum
