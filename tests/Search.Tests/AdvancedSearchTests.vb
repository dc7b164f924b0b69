Imports TextResources
Imports Xunit

Public Class AdvancedSearchTests

    Private Const SiteUrl As String = "http://127.0.0.1:1/sites/none"
    ''' <summary>
    ''' Indexes into PropertiesComboBox; the filters asserted below show index 1 as Created, 3 as
    ''' Author and 8 as size.
    ''' </summary>
    Private Const CreatedProperty As Integer = 1
    Private Const AuthorProperty As Integer = 3
    Private Const SizeProperty As Integer = 8

    ''' <summary>
    ''' The form is shown modelessly, so the test keeps the thread and can drive its controls and
    ''' buttons itself.
    ''' </summary>
    Private Shared Function OpenDialog(ByVal settings As SearchSettings) As AdvancedSearchForm
        Dim form As New AdvancedSearchForm(New SearchContext(SiteUrl, Nothing), settings)
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Pick raises SelectionChangeCommitted as a user's choice would; this sets up the operator and
    ''' value controls for the chosen property.
    ''' </summary>
    Private Shared Sub AddRule(ByVal form As AdvancedSearchForm, ByVal propertyIndex As Integer, ByVal operatorText As String, ByVal value As String)
        DialogDriver.Pick(form.PropertiesComboBox, propertyIndex)
        form.OperatorComboBox.SelectedItem = operatorText
        form.ValueTextBox.Text = value
        form.AddPropertyButton.PerformClick()
    End Sub

    <Fact>
    Public Sub QueryIsBuiltFromTwoKeywordsAndAPropertyRule()
        Using form As AdvancedSearchForm = OpenDialog(New SearchSettings())
            form.AllKeywordsTextBox.Text = "alpha beta"
            AddRule(form, SizeProperty, StringTable.Text307(), "1000")
            form.OkButton.PerformClick()
            ' "alpha beta" is split into two CONTAINS terms joined by AND, and the rule's own text
            ' " size > 1000 " carries its spaces, which gives the double space after the last AND.
            Assert.Equal("CONTAINS('""alpha""') AND CONTAINS('""beta""') AND  size > 1000 ", form.ResultFilter)
        End Using
    End Sub

    <Fact>
    Public Sub TextAndDateRulesQuoteTheValueAndCountDaysFromToday()
        Using form As AdvancedSearchForm = OpenDialog(New SearchSettings())
            ' A text rule quotes its value, and the apostrophe in O'Brien is doubled to O''Brien
            ' inside the quotes.
            AddRule(form, AuthorProperty, StringTable.Text321(), "O'Brien")
            DialogDriver.Pick(form.PropertiesComboBox, CreatedProperty)
            form.OperatorComboBox.SelectedItem = StringTable.Text307()
            ' A date rule is written as a day offset from today: five days ahead becomes
            ' DATEADD(DAY, 5, GETGMTDATE()).
            form.ValueDatePicker.Value = Date.Today.AddDays(5)
            form.AddPropertyButton.PerformClick()
            form.OkButton.PerformClick()
            Assert.Equal(" Author = 'O''Brien' AND  Created > DATEADD(DAY, 5, GETGMTDATE()) ", form.ResultFilter)
        End Using
    End Sub

    <Fact>
    Public Sub RuleWithoutPropertyOrOperatorIsRefusedWithItsMessage()
        Using form As AdvancedSearchForm = OpenDialog(New SearchSettings())
            ' The button is forced on so the click reaches the rule checks with no property
            ' chosen.
            form.AddPropertyButton.Enabled = True
            ' The answer is armed before the click, because the message box runs modally inside
            ' PerformClick and only the timer can close it.
            Dim message As Func(Of String) = DialogDriver.AnswerMessageBox()
            form.AddPropertyButton.PerformClick()
            Assert.Equal(StringTable.Text541(), message())

            ' A property is now chosen but no operator yet, which brings the second message.
            DialogDriver.Pick(form.PropertiesComboBox, SizeProperty)
            message = DialogDriver.AnswerMessageBox()
            form.AddPropertyButton.PerformClick()
            Assert.Equal(StringTable.Text542(), message())

            form.OperatorComboBox.SelectedItem = StringTable.Text307()
            ' "many" is not a number for the size property, which brings the third message.
            form.ValueTextBox.Text = "many"
            message = DialogDriver.AnswerMessageBox()
            form.AddPropertyButton.PerformClick()
            Assert.Equal(StringTable.Text543(), message())
            ' None of the three refused rules reached the list.
            Assert.Empty(form.RulesList.Items)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingToOrRewritesTheJoinAndRemovingTheFirstRuleDropsIt()
        Using form As AdvancedSearchForm = OpenDialog(New SearchSettings())
            AddRule(form, SizeProperty, StringTable.Text307(), "1000")
            AddRule(form, SizeProperty, StringTable.Text326(), "5000")
            ' Checking the Or option rewrites the join between rules already added, not only
            ' between later ones.
            form.OrFilterOption.Checked = True
            form.OkButton.PerformClick()
            Assert.Equal(" size > 1000 OR   size < 5000 ", form.ResultFilter)

            form.RulesList.SelectedIndex = 0
            ' Removing the first rule also drops the join word that followed it, leaving only "
            ' size < 5000 ".
            form.RemoveButton.PerformClick()
            form.OkButton.PerformClick()
            Assert.Equal(" size < 5000 ", form.ResultFilter)
            ' The Or choice is kept in the settings as MatchAllRules set to False.
            Assert.False(form.Criteria.MatchAllRules)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsDialogEditsTheSettingsInPlace()
        Dim settings As New SearchSettings()
        Using form As AdvancedSearchForm = OpenDialog(settings)
            ' The handler is armed before the click because SearchTunerButton opens the options
            ' dialog modally.
            DialogDriver.WhenShown(Of SearchOptionsForm)(
                Sub(options)
                    options.AllContentIndexOption.Checked = True
                    options.AllResultsRadioButton.Checked = True
                    options.IncludeStemmingCheckBox.Checked = True
                    options.TrimDuplicatesCheckBox.Checked = False
                    options.OKButton.PerformClick()
                End Sub)
            form.SearchTunerButton.PerformClick()
            ' Criteria is the very settings object passed in, so the options dialog's edits land
            ' in the caller's settings.
            Assert.Same(settings, form.Criteria)
        End Using
        Assert.Equal(SearchScope.AllContentIndexes, settings.Scope)
        Assert.Equal(ResultsMode.AllResult, settings.ResultsMode)
        Assert.True(settings.IncludeStemming)
        Assert.False(settings.TrimDuplicates)
    End Sub

    <Fact>
    Public Sub FieldMappingAddsUpdatesAndRemovesCustomProperties()
        Dim settings As New SearchSettings()
        ' The Obsolete entry is there so the mapping dialog can remove it below; as the first row
        ' it sits at index 0.
        settings.ScopeEntries.Add(New ScopeEntry("Obsolete", StringTable.Text476()))
        Dim refused As Func(Of String) = Nothing
        Using form As AdvancedSearchForm = OpenDialog(settings)
            DialogDriver.WhenShown(Of FieldMappingForm)(
                Sub(mapping)
                    mapping.FieldNameTextBox.Text = "Department"
                    mapping.AddButton.PerformClick()
                    mapping.FieldNameTextBox.Text = "Department"
                    mapping.FieldTypeComboBox.SelectedItem = StringTable.Text480()
                    ' Adding Department a second time, now with the Text480 type, updates its
                    ' entry instead of adding another, as the single Department entry asserted
                    ' below shows.
                    mapping.AddButton.PerformClick()
                    refused = DialogDriver.AnswerMessageBox()
                    ' The answer for the refusal of "title" was armed just before this add, since
                    ' the message box is modal.
                    mapping.FieldNameTextBox.Text = "title"
                    mapping.AddButton.PerformClick()
                    ' Row 0 is the Obsolete entry, so removing it leaves only Department.
                    mapping.MappingGrid.CurrentCell = mapping.MappingGrid.Rows(0).Cells(0)
                    mapping.RemoveButton.PerformClick()
                    mapping.OkButton.PerformClick()
                End Sub)
            form.AddManagedButton.PerformClick()
            ' The mapped field is appended as the last property of the dialog's list.
            Assert.Equal("Department", form.PropertiesComboBox.Items(form.PropertiesComboBox.Items.Count - 1).ToString())
        End Using
        Assert.Equal(StringTable.Text631(), refused())
        Dim entry As ScopeEntry = Assert.Single(settings.ScopeEntries)
        Assert.Equal("Department", entry.Label)
        Assert.Equal(StringTable.Text480(), entry.Value)

        ' With no name set through FieldNames, or one, another name is not taken.
        Using mapping As New FieldMappingForm(settings)
            ' Region is checked first against no names and then against a list holding only Title;
            ' neither holds Region, so it is not a duplicate.
            mapping.FieldNameTextBox.Text = "Region"
            Assert.False(mapping.IsFieldNameDuplicate())
            mapping.FieldNames = New List(Of String) From {"Title"}
            Assert.False(mapping.IsFieldNameDuplicate())
        End Using
    End Sub

End Class
