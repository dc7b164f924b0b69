Imports MainForm = App.Proxy.MainForm
Imports TextResources
Imports Xunit

''' <summary>
''' The search joined to the main window, and the dialog's checks against the site's search schema,
''' run against the SharePoint stand-in.
''' </summary>
Public Class MainWindowSearchTests
    Inherits MainWindowOnSite(Of StandIn)

    Public Sub New(ByVal standIn As StandIn)
        MyBase.New(standIn)
    End Sub

    <Fact>
    Public Sub SearchFromTheMainWindowListsTheMatchingDocuments()
        Using form As New MainForm()
            form.Show()
            ' The handler is armed before the toolbar click because the search dialog opens
            ' modally from it.
            DialogDriver.WhenShown(Of AdvancedSearchForm)(
                Sub(dialog)
                    ' Both keywords are in report.txt and old-plan.txt; the Author rule leaves out old-plan.txt.
                    dialog.AllKeywordsTextBox.Text = "report demo"
                    ' Index 3 is the Author property, the same index AdvancedSearchTests uses.
                    DialogDriver.Pick(dialog.PropertiesComboBox, 3)
                    dialog.OperatorComboBox.SelectedItem = StringTable.Text321()
                    dialog.ValueTextBox.Text = "Bob Builder"
                    dialog.AddPropertyButton.PerformClick()
                    dialog.OkButton.PerformClick()
                End Sub)
            ' The main window runs the search built by the dialog and lists the matching documents
            ' by name.
            form.ToolbarSearchButton.PerformClick()
            Assert.Equal({"report.txt"}, ListedNames(form))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsAndFieldMappingCarryToTheNextSearch()
        Dim allIndexesShown As Boolean
        Using form As New MainForm()
            form.Show()
            DialogDriver.WhenShown(Of AdvancedSearchForm)(
                Sub(dialog)
                    ' Each inner handler is armed inside the outer dialog's handler, just before
                    ' the button that opens its dialog modally.
                    DialogDriver.WhenShown(Of FieldMappingForm)(
                        Sub(mapping)
                            ' Path is added as a custom field; it becomes the last entry of the
                            ' properties list, which the second search picks below.
                            mapping.FieldNameTextBox.Text = "Path"
                            mapping.AddButton.PerformClick()
                            mapping.OkButton.PerformClick()
                        End Sub)
                    dialog.AddManagedButton.PerformClick()
                    DialogDriver.WhenShown(Of SearchOptionsForm)(
                        Sub(options)
                            options.AllContentIndexOption.Checked = True
                            options.OKButton.PerformClick()
                        End Sub)
                    dialog.SearchTunerButton.PerformClick()
                    ' The dialog is closed without searching, yet the mapping and options carry
                    ' over to the next time it opens.
                    dialog.CloseButton.PerformClick()
                End Sub)
            form.ToolbarSearchButton.PerformClick()

            DialogDriver.WhenShown(Of AdvancedSearchForm)(
                Sub(dialog)
                    DialogDriver.WhenShown(Of SearchOptionsForm)(
                        Sub(options)
                            ' Reading the option and closing the dialog, rather than pressing OK,
                            ' shows the scope kept from the first search.
                            allIndexesShown = options.AllContentIndexOption.Checked
                            options.CloseButton.PerformClick()
                        End Sub)
                    dialog.SearchTunerButton.PerformClick()
                    dialog.AllKeywordsTextBox.Text = "report"
                    DialogDriver.Pick(dialog.PropertiesComboBox, dialog.PropertiesComboBox.Items.Count - 1)
                    dialog.OperatorComboBox.SelectedItem = StringTable.Text321()
                    ' The full URL of old-plan.txt as the Path value matches only that document.
                    dialog.ValueTextBox.Text = Site.SiteUrl & "/Shared Documents/Archive/old-plan.txt"
                    dialog.AddPropertyButton.PerformClick()
                    dialog.OkButton.PerformClick()
                End Sub)
            form.ToolbarSearchButton.PerformClick()
            Assert.True(allIndexesShown)
            ' The custom Path rule passed the schema check and leaves out report.txt, which holds the keyword too.
            Assert.Equal({"old-plan.txt"}, ListedNames(form))
        End Using
    End Sub

    <Fact>
    Public Sub ScopeAndDuplicateRemovalInTheOptionsDecideWhatTheNextSearchLists()
        Using form As New MainForm()
            form.Show()
            ' Each call opens the dialog, sets scope and duplicate trimming, searches for
            ' "meeting" and returns the listed names; the handlers are armed anew on every call.
            Dim search As Func(Of Boolean, Boolean, String()) =
                Function(allContent, trimDuplicates)
                    DialogDriver.WhenShown(Of AdvancedSearchForm)(
                        Sub(dialog)
                            DialogDriver.WhenShown(Of SearchOptionsForm)(
                                Sub(options)
                                    options.AllContentIndexOption.Checked = allContent
                                    ' The two scope options are always set opposite, so exactly
                                    ' one scope is chosen.
                                    options.SearchCurrentSiteAndItsSubsiteOption.Checked = Not allContent
                                    options.TrimDuplicatesCheckBox.Checked = trimDuplicates
                                    options.OKButton.PerformClick()
                                End Sub)
                            dialog.SearchTunerButton.PerformClick()
                            dialog.AllKeywordsTextBox.Text = "meeting"
                            dialog.OkButton.PerformClick()
                        End Sub)
                    form.ToolbarSearchButton.PerformClick()
                    Return ListedNames(form)
                End Function
            ' The index holds notes.txt, its duplicate in the projects subsite, and minutes.txt of another site.
            Assert.Equal({"notes.txt"}, search(False, True))
            ' Without trimming, the duplicate from the projects subsite is listed too.
            Assert.Equal({"notes.txt", "notes.txt"}, search(False, False))
            ' Searching all content indexes adds minutes.txt from the other site, while trimming
            ' still drops the duplicate of notes.txt.
            Assert.Equal({"notes.txt", "minutes.txt"}, search(True, True))
        End Using
    End Sub

    <Fact>
    Public Sub CustomRulesAndScopeAreCheckedAgainstTheSchema()
        Dim settings As New SearchSettings()
        ' The scope entries become custom properties at the end of the list: Write with the
        ' Text302 type, then Author with the Text480 type.
        settings.ScopeEntries.Add(New ScopeEntry("Write", StringTable.Text302()))
        settings.ScopeEntries.Add(New ScopeEntry("Author", StringTable.Text480()))
        Using form As New AdvancedSearchForm(New SearchContext(Site.SiteUrl, Nothing), settings)
            form.Show()
            ' Two from the end is Write, and the last entry, custom plus one, is the custom
            ' Author.
            Dim custom As Integer = form.PropertiesComboBox.Items.Count - 2
            DialogDriver.Pick(form.PropertiesComboBox, custom)
            form.OperatorComboBox.SelectedItem = StringTable.Text307()
            ' Today as the date gives a day offset of 0 in the filter.
            form.ValueDatePicker.Value = Date.Today
            form.AddPropertyButton.PerformClick()
            ' The scope is checked against the site's schema and written with the schema's
            ' spelling, so "all sites" becomes 'All Sites'.
            form.ScopeTextBox.Text = "all sites"
            form.OkButton.PerformClick()
            Assert.Equal(" Write > DATEADD(DAY, 0, GETGMTDATE())  AND (""SCOPE""='All Sites')", form.ResultFilter)

            DialogDriver.Pick(form.PropertiesComboBox, custom + 1)
            form.OperatorComboBox.SelectedItem = StringTable.Text321()
            form.ValueTextBox.Text = "7"
            ' The add itself is accepted; the refusal comes from the schema check when OK is
            ' pressed.
            form.AddPropertyButton.PerformClick()
            Dim message As Func(Of String) = DialogDriver.AnswerMessageBox()
            form.OkButton.PerformClick()
            Assert.Equal(StringTable.Text483(), message())

            ' Index 1 is the custom Author rule, so the Write rule is kept.
            form.RulesList.SelectedIndex = 1
            form.RemoveButton.PerformClick()
            form.ScopeTextBox.Text = "Nowhere"
            message = DialogDriver.AnswerMessageBox()
            form.OkButton.PerformClick()
            ' An unknown scope is refused with a message that puts its name between two fixed
            ' texts.
            Assert.Equal(StringTable.Text470() & "Nowhere" & StringTable.Text471(), message())
        End Using
    End Sub

End Class
