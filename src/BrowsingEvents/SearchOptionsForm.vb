''' <summary>
''' Lets the user edit part of a SearchSettings object. The constructor that takes settings builds
''' the controls, keeps the object and copies its values in, skipping the copy when given Nothing.
''' Each radio pair is driven by one comparison, so any Scope other than CurrentSiteAndItsSubsite
''' shows as all content indexes, and any ResultsMode other than AllResult shows as items matching
''' all keywords. Clicking OK writes the controls back into that same held object, changing it in
''' place, so a settings object must be held by then. Only scope, results mode, keyword query,
''' relevance, stemming and duplicate trimming are read or written; other fields stay untouched.
''' </summary>
Public Class SearchOptionsForm

    Private _settings As SearchSettings


    Public Sub New()
        InitializeComponent()
    End Sub


    Public Sub New(ByVal options As SearchSettings)
        Me.New()
        _settings = options
        LoadDataToControls(options)
    End Sub


    Private Sub LoadDataToControls(ByVal options As SearchSettings)
        If options IsNot Nothing Then
            Dim SearchCurrentSiteAndItsSubsiteSelected As Boolean = options.Scope = SearchScope.CurrentSiteAndItsSubsite
            Dim AllResultSelected As Boolean = options.ResultsMode = ResultsMode.AllResult
            Me.SearchCurrentSiteAndItsSubsiteOption.Checked = SearchCurrentSiteAndItsSubsiteSelected
            Me.AllContentIndexOption.Checked = Not SearchCurrentSiteAndItsSubsiteSelected
            Me.AllResultsRadioButton.Checked = AllResultSelected
            Me.ItemsRadioButton.Checked = Not AllResultSelected
            Me.IncludeRelevanceResultsCheckBox.Checked = options.IncludeRelevance
            Me.IncludeStemmingCheckBox.Checked = options.IncludeStemming
            Me.TrimDuplicatesCheckBox.Checked = options.TrimDuplicates
            Me.KeywordQueryOption.Checked = options.KeywordQuery
        End If
    End Sub


    Private Sub WriteControlStateToDataEntry()
        _settings.Scope = CType(IIf(Me.AllContentIndexOption.Checked, SearchScope.AllContentIndexes, SearchScope.CurrentSiteAndItsSubsite), SearchScope)
        _settings.ResultsMode = CType(IIf(Me.AllResultsRadioButton.Checked, ResultsMode.AllResult, ResultsMode.ItemsMatchingAllKeywords), ResultsMode)
        _settings.KeywordQuery = Me.KeywordQueryOption.Checked
        _settings.IncludeRelevance = Me.IncludeRelevanceResultsCheckBox.Checked
        _settings.IncludeStemming = Me.IncludeStemmingCheckBox.Checked
        _settings.TrimDuplicates = Me.TrimDuplicatesCheckBox.Checked
    End Sub


    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        WriteControlStateToDataEntry()
    End Sub


    Public Property Settings() As SearchSettings
        Get
            Return _settings
        End Get
        Set(ByVal value As SearchSettings)
            _settings = value
        End Set
    End Property
End Class
