' Runs an advanced search dialog that edits a SearchSettings object and turns it into a query
' string. The constructor fills the keyword boxes, the property list, the operator list and the
' rule list from the settings. The user then adds or removes rules, each holding a display caption
' and a query fragment. On OK, a ProgressReporter run raises ExecuteProcess, whose handler calls
' BuildQuery: SaveControls copies every control back into searchCriteria, then the search schema
' is loaded and the keyword sections, rule fragments and an optional scope clause are joined.
' Schema checks on custom rules and on the scope name leave failures in errorMessage, which keeps
' the dialog open; otherwise the query becomes ResultFilter.
Imports System.Text
Imports TextResources

Public Class AdvancedSearchForm
    ''' <summary>
    ''' Error slot for one OK click. OkButton_Click clears it, and BuildRuleQuery and
    ''' IsValidManagedProperty overwrite it on failure, so only the last failure found is shown. Any
    ''' non-empty value keeps the dialog open.
    ''' </summary>
    Private errorMessage As String = String.Empty
    ''' <summary>
    ''' Schema spelling of the scope name. IsValidManagedProperty sets it when a match is found, and
    ''' BuildQuery reads it for the scope clause.
    ''' </summary>
    Private managedPropertyName As String
    ''' <summary>
    ''' Query returned through ResultFilter. OkButton_Click copies builtQuery here only when no
    ''' error was recorded.
    ''' </summary>
    Private resultFilterText As String
    Private selectedResultType As ResultType
    ''' <summary>
    ''' Output of the latest BuildQuery run inside the progress process. OkButton_Click reads it
    ''' once StartProcess returns.
    ''' </summary>
    Private builtQuery As String

    ''' <summary>
    ''' The settings being edited. The same object is read on load, overwritten by SaveControls and
    ''' passed to BuildQuery, and SearchTunerButton_Click or the Criteria setter may replace it.
    ''' </summary>
    Private searchCriteria As SearchSettings
    Private activeContext As SearchContext
    ''' <summary>
    ''' Filled by LoadManagedProperties on each build. It is Nothing until the first OK click and
    ''' keeps its earlier value if loading throws.
    ''' </summary>
    Private searchSchema As SearchSchema
    Private managedProperties As List(Of ManagedProperty)
    Private propertyDefinitions As List(Of PropertyDefinition)

    ''' <summary>
    ''' Declared WithEvents, so assigning a reporter in StartProcess hooks
    ''' processStatusUpdater_ExecuteProcess through its Handles clause, and setting it to Nothing
    ''' unhooks it.
    ''' </summary>
    Private WithEvents processStatusUpdater As ProgressReporter

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' parameterized constructor
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="settings">search settings edited in this dialog</param>
    Public Sub New(ByVal context As SearchContext, ByVal settings As SearchSettings)
        ' Chaining to the parameterless constructor runs InitializeComponent, so the controls
        ' exist before LoadControls fills them.
        Me.New()

        'Add any initialization after the InitializeComponent() call.
        activeContext = context
        searchCriteria = settings
        ' searchCriteria must be assigned before this call because every loader reads it.
        LoadControls()
    End Sub

    ''' <summary>
    ''' This method will be called in the class constructor to populate all the controls
    ''' </summary>
    ''' 
    Private Sub LoadControls()
        LoadProperties(searchCriteria)
        ' Starts with all eight operators because no property is selected yet.
        LoadOperators(True, True)
        LoadRules(searchCriteria)
        Try
            'Populate the data to the control from the search settings
            If Not String.IsNullOrEmpty(searchCriteria.AllWords) Then
                ' Each field fills the box of its name; SaveControls writes them back.
                AllKeywordsTextBox.Text = searchCriteria.AllWords
            End If
            If Not String.IsNullOrEmpty(searchCriteria.AnyWords) Then
                AnyKeywordsTextBox.Text = searchCriteria.AnyWords
            End If
            If Not String.IsNullOrEmpty(searchCriteria.ExactPhrase) Then
                ExactPhraseTextBox.Text = searchCriteria.ExactPhrase
            End If
            If Not String.IsNullOrEmpty(searchCriteria.NoneWords) Then
                NoneWordsTextBox.Text = searchCriteria.NoneWords
            End If
            If Not String.IsNullOrEmpty(searchCriteria.ScopeName) Then
                ScopeTextBox.Text = searchCriteria.ScopeName
            End If

            'Show the result type
            ShowResultType(searchCriteria)

            'Disable the add button
            AddPropertyButton.Enabled = False
            'Show the selected Filter operator
            AndFilterOption.Checked = searchCriteria.MatchAllRules
            ' Setting either option raises FilterOption_CheckedChanged, which rewrites the joining
            ' word of every rule after the first to match MatchAllRules.
            OrFilterOption.Checked = Not searchCriteria.MatchAllRules
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text467(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the result type of the search settings in the combo box
    ''' </summary>
    ''' <param name="settings"></param>
    Private Sub ShowResultType(ByVal settings As SearchSettings)
        ' Select Case tests Flags for equality with each member, so a value equal to none of them
        ' leaves the combo box as the designer set it. GetResultType maps the other way, and both
        ' must list the same pairs.
        Select Case settings.Flags
            Case ResultType.Source1
                ResultTypeComboBox.SelectedItem = StringTable.Text507()
            Case ResultType.Source0
                ResultTypeComboBox.SelectedItem = StringTable.Text506()
            Case ResultType.Source9
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem9()
            Case ResultType.Source5
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem5()
            Case ResultType.Source16
                ResultTypeComboBox.SelectedItem = StringTable.Text518()
            Case ResultType.Source10
                ResultTypeComboBox.SelectedItem = StringTable.Text512()
            Case ResultType.Source11
                ResultTypeComboBox.SelectedItem = StringTable.Text513()
            Case ResultType.Source6
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem6()
            Case ResultType.Source3
                ResultTypeComboBox.SelectedItem = StringTable.Text509()
            Case ResultType.Source13
                ResultTypeComboBox.SelectedItem = StringTable.Text515()
            Case ResultType.Source14
                ResultTypeComboBox.SelectedItem = StringTable.Text516()
            Case ResultType.Source7
                ResultTypeComboBox.SelectedItem = StringTable.Text511()
            Case ResultType.Source15
                ResultTypeComboBox.SelectedItem = StringTable.Text517()
            Case ResultType.Source8
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem8()
            Case ResultType.Source12
                ResultTypeComboBox.SelectedItem = StringTable.Text514()
            Case ResultType.Source4
                ResultTypeComboBox.SelectedItem = StringTable.Text510()
            Case ResultType.Source20
                ResultTypeComboBox.SelectedItem = StringTable.Text521()
            Case ResultType.Source17
                ResultTypeComboBox.SelectedItem = StringTable.Text519()
            Case ResultType.Source21
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem21()
            Case ResultType.Source19
                ResultTypeComboBox.SelectedItem = StringTable.ResultTypeItem19()
            Case ResultType.Source18
                ResultTypeComboBox.SelectedItem = StringTable.Text520()
            Case ResultType.Source2
                ResultTypeComboBox.SelectedItem = StringTable.Text508()
        End Select
    End Sub

    ''' <summary>
    ''' Loads the predefined and the custom properties
    ''' </summary>
    ''' <param name="settings"></param>
    Private Sub LoadProperties(ByVal settings As SearchSettings)
        Try
            ' Clearing first lets AddManagedButton_Click call this again without duplicating
            ' entries.
            PropertiesComboBox.Items.Clear()
            ' Ten fixed entries come first, each with a display name, a query value and a
            ' category. AddManagedButton_Click later reads their values so that custom properties
            ' cannot reuse them.
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text556(), StringTable.Text557(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text559(), StringTable.Text560(), StringTable.Text302(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.PropertyItemName2(), StringTable.Text561(), StringTable.Text302(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text562(), StringTable.Text563(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text564(), StringTable.Text565(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text566(), StringTable.Text567(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text568(), StringTable.Text569(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.PropertyItemName7(), StringTable.Text570(), StringTable.Text558(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text571(), StringTable.Text552(), StringTable.Text480(), ItemKind.Predefined))
            PropertiesComboBox.Items.Add(New PropertyOption(StringTable.Text572(), StringTable.Text573(), StringTable.Text558(), ItemKind.Predefined))
            ' For custom entries the Label serves as both display name and query value. The
            ' entry's Value becomes the category that AddRule, ValidateRule and IsValidType branch
            ' on. Entries with an empty Label are skipped.
            For Each entry As ScopeEntry In settings.ScopeEntries
                If Not String.IsNullOrEmpty(entry.Label) Then
                    PropertiesComboBox.Items.Add(New PropertyOption(entry.Label, entry.Label, entry.Value, ItemKind.Custom))
                End If
            Next
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text574(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rules of the search settings into the list
    ''' </summary>
    ''' <param name="settings"></param>
    Private Sub LoadRules(ByVal settings As SearchSettings)
        ' The list is rebuilt from scratch. It is empty right after Clear, so the remove buttons
        ' are disabled, then enabled again as soon as one group is added.
        RulesList.Items.Clear()
        If RulesList.Items.Count = 0 Then
            EnableRemoveButtons(False)
        End If
        For Each filterGroup As ResultGroup In searchCriteria.ResultGroups
            ' A group's Caption and Query become the item's; SaveControls writes them back.
            Dim item As New RuleItem(filterGroup.Caption, filterGroup.Query)
            If filterGroup.Rule IsNot Nothing Then
                ' Copies the stored SearchRule into RuleDetails field by field: Name, Value,
                ' Operator, Pattern, Category, Label. SaveControls uses the same order in reverse,
                ' so a saved custom rule survives reopening the dialog. Groups without a Rule come
                ' back with no details and skip the schema check in BuildRuleQuery.
                item.Details = New RuleDetails(filterGroup.Rule.Name, filterGroup.Rule.Value, filterGroup.Rule.[Operator], filterGroup.Rule.Pattern, filterGroup.Rule.Category, filterGroup.Rule.Label)
            End If
            RulesList.Items.Add(item)
            EnableRemoveButtons(True)
        Next
    End Sub

    ''' <summary>
    ''' Loads the operators
    ''' </summary>
    ''' <param name="includeTextOperators"></param>
    ''' <param name="includeComparisonOperators"></param>
    Private Sub LoadOperators(Optional ByVal includeTextOperators As Boolean = True, Optional ByVal includeComparisonOperators As Boolean = True)
        ' Builds the operator list in a fixed order: four comparison entries when requested, two
        ' entries always, and two text entries when requested. For example, (False, True) gives
        ' six entries and (True, False) gives four.
        OperatorComboBox.Items.Clear()
        If includeComparisonOperators Then
            OperatorComboBox.Items.Add(StringTable.Text307())
            OperatorComboBox.Items.Add(StringTable.OperatorItem1())
            OperatorComboBox.Items.Add(StringTable.Text326())
            OperatorComboBox.Items.Add(StringTable.Text329())
        End If
        OperatorComboBox.Items.Add(StringTable.Text321())
        OperatorComboBox.Items.Add(StringTable.Text555())
        If includeTextOperators Then
            OperatorComboBox.Items.Add(StringTable.Text333())
            OperatorComboBox.Items.Add(StringTable.Text529())
        End If
    End Sub

    Private Sub SearchTunerButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchTunerButton.Click
        Dim optionsForm As SearchOptionsForm = Nothing
        Try
            optionsForm = New SearchOptionsForm(searchCriteria)
            ' On OK the options form's Settings replaces searchCriteria. The boxes are not
            ' reloaded from it, so SaveControls later overwrites its text fields, rules, Flags and
            ' MatchAllRules from the controls.
            If optionsForm.ShowDialog() = DialogResult.OK Then
                searchCriteria = optionsForm.Settings
            End If
            optionsForm.Dispose()
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text554(), ex.Message)
        End Try
    End Sub

    Private Sub AddManagedButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddManagedButton.Click
        Dim mappingForm As FieldMappingForm = Nothing
        Try
            mappingForm = New FieldMappingForm(searchCriteria)
            ' A custom property may not take the name of a predefined one.
            mappingForm.FieldNames = PropertiesComboBox.Items.OfType(Of PropertyOption)().Where(Function(o) o.Kind = ItemKind.Predefined).Select(Function(o) o.Value).ToList()
            ' The mapping form receives the same settings object. After OK, LoadProperties
            ' rebuilds the property list from searchCriteria so that new custom entries appear.
            If mappingForm.ShowDialog() = DialogResult.OK Then
                LoadProperties(searchCriteria)
            End If
            mappingForm.Dispose()
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text553(), ex.Message)
        End Try
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton.Click
        RemoveSelectedRule()
    End Sub

    Private Sub RemoveAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveAllButton.Click
        ' Only the list is cleared. searchCriteria.ResultGroups is rebuilt from the list when
        ' SaveControls runs on OK.
        RulesList.Items.Clear()
        EnableRemoveButtons(False)
    End Sub

    Private Sub PropertiesComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertiesComboBox.SelectionChangeCommitted
        ' SelectionChangeCommitted fires for user choices, not for programmatic changes such as
        ' LoadProperties clearing the items.
        Dim selectedOption As PropertyOption = CType(PropertiesComboBox.SelectedItem, PropertyOption)
        If selectedOption IsNot Nothing Then
            AddPropertyButton.Enabled = True
            Dim propertyName As String = selectedOption.DisplayName.ToLower()
            ' Picks the value control and operator set from the selected property. Two names
            ' (compared lower-cased) and the Text302 category get the date picker with comparison
            ' operators. The Text552 name gets the text box with comparison operators, and
            ' everything else gets the text box with text operators only. The text box is emptied
            ' in the last two cases, while the date picker keeps its value.
            If propertyName = StringTable.Text550() Or propertyName = StringTable.Text551() Or selectedOption.Category = StringTable.Text302() Then
                ValueTextBox.Visible = False
                ValueDatePicker.Visible = True
                LoadOperators(False, True)
            ElseIf propertyName = StringTable.Text552() Then
                ValueDatePicker.Visible = False
                ValueTextBox.Visible = True
                LoadOperators(False, True)
                ValueTextBox.Text = ""
            Else
                ValueDatePicker.Visible = False
                ValueTextBox.Visible = True
                LoadOperators(True, False)
                ValueTextBox.Text = ""
            End If
        End If
    End Sub

    Private Sub AddPropertyButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddPropertyButton.Click
        ' The joining word follows the current radio option. AddRule discards it while the list is
        ' still empty, so the first rule never carries one.
        If ValidateRule() Then
            If AndFilterOption.Checked Then
                AddRule(StringTable.Text502())
            Else
                AddRule(StringTable.Text549())
            End If
        End If
    End Sub

    Private Sub FilterOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AndFilterOption.CheckedChanged, OrFilterOption.CheckedChanged
        ' Handles both options. When one option's change unchecks the other it runs twice, and the
        ' second pass finds the words already matching. Index 0 is skipped because the first rule
        ' has no joining word.
        Dim logicalOperator As String = StringTable.Text547()
        If OrFilterOption.Checked Then
            logicalOperator = StringTable.Text548()
        End If
        For index As Integer = 1 To RulesList.Items.Count - 1
            Dim item As RuleItem = CType(RulesList.Items(index), RuleItem)
            Dim trimmedText As String = item.Query.TrimStart()
            ' StartsWith checks the trimmed query without regard to case. String.Replace is
            ' case-sensitive and replaces every occurrence in Query and Caption, not only the
            ' leading one.
            If trimmedText.StartsWith(StringTable.Text547(), StringComparison.InvariantCultureIgnoreCase) Then
                item.Query = item.Query.Replace(StringTable.Text547(), logicalOperator)
                item.Caption = item.Caption.Replace(StringTable.Text547(), logicalOperator)
            ElseIf trimmedText.StartsWith(StringTable.Text548(), StringComparison.InvariantCultureIgnoreCase) Then
                item.Query = item.Query.Replace(StringTable.Text548(), logicalOperator)
                item.Caption = item.Caption.Replace(StringTable.Text548(), logicalOperator)
            End If
            ' Removing and reinserting the same item makes the ListBox redraw it, because the list
            ' does not notice that its ToString result changed.
            RulesList.Items.RemoveAt(index)
            RulesList.Items.Insert(index, item)
        Next
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Cleared before building, so only errors found in this run decide whether the dialog
        ' closes.
        errorMessage = String.Empty
        StartProcess(Nothing, StringTable.Text545())
        If String.IsNullOrEmpty(errorMessage) Then
            resultFilterText = builtQuery
            ' Setting DialogResult closes the modal dialog. None keeps it open so the user can
            ' correct the rules or the scope.
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show(errorMessage, StringTable.Text472(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub processStatusUpdater_ExecuteProcess(ByVal sender As Object, ByVal e As ProgressEventArgs) Handles processStatusUpdater.ExecuteProcess
        processStatusUpdater.SetBusy(True)
        ' The reporter raises this event with the process name given to Run. Only the name passed
        ' by OkButton_Click triggers a build, and the result goes into builtQuery for that click
        ' to read.
        If e.GetProcessName() = StringTable.Text545() Then
            processStatusUpdater.UpdateStatus(StringTable.Text546(), 0)
            builtQuery = BuildQuery(searchCriteria)
        End If
    End Sub

    Private Sub StartProcess(ByVal node As TreeNode, ByVal processName As String)
        ' A new reporter is made for each run. Assigning the WithEvents field attaches the
        ' ExecuteProcess handler before Run, and clearing it afterwards detaches it. Refresh
        ' repaints the form before the process starts.
        processStatusUpdater = New ProgressReporter(False)
        Me.Refresh()
        processStatusUpdater.Run(Me, processName, node)
        processStatusUpdater = Nothing
    End Sub

    ''' <summary>
    ''' Validates the rule entered by the user
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidateRule() As Boolean
        Dim selectedOption As PropertyOption = Nothing
        Dim isValid As Boolean
        Dim number As Integer = 0
        isValid = False
        Try
            selectedOption = CType(PropertiesComboBox.SelectedItem, PropertyOption)
            ' The property and operator boxes are checked on their trimmed text. Each failure
            ' shows a message, moves focus to that box when it can take focus, and returns False.
            If PropertiesComboBox.Text.Trim() = String.Empty Then
                MessageBox.Show(StringTable.Text541(), StringTable.Text472(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If PropertiesComboBox.CanFocus Then
                    PropertiesComboBox.Focus()
                End If
                Return False
            End If
            If OperatorComboBox.Text.Trim() = String.Empty Then
                MessageBox.Show(StringTable.Text542(), StringTable.Text472(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If OperatorComboBox.CanFocus Then
                    OperatorComboBox.Focus()
                End If
                Return False
            End If
            ' For the Text480 category the value must parse as an Integer: "12" passes, while
            ' "12.5" or an empty box fails. The Text334 and Text337 operators skip the value check
            ' and pass at once.
            If selectedOption IsNot Nothing AndAlso selectedOption.Category = StringTable.Text480() Then
                If OperatorComboBox.Text.Trim() = StringTable.Text334() Or OperatorComboBox.Text.Trim() = StringTable.Text337() Then
                    Return True
                End If
                If Not Integer.TryParse(ValueTextBox.Text, number) Then
                    MessageBox.Show(StringTable.Text543(), StringTable.Text472(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If ValueTextBox.CanFocus Then
                        ValueTextBox.Focus()
                    End If
                    Return False
                End If
                Return True
            End If
            isValid = True
        Catch ex As Exception
            ' Any exception is logged and the rule is rejected.
            isValid = False
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text504(), StringTable.Text544(), ex.Message)
        End Try
        Return isValid
    End Function

    ''' <summary>
    ''' Adds a rule for the selected property to the list
    ''' </summary>
    ''' <param name="logicalOperator"></param>
    Private Sub AddRule(ByVal logicalOperator As String)
        Dim ruleCaption As String
        Dim selectedOption As PropertyOption
        Dim ruleQuery As String
        Dim item As RuleItem = Nothing
        Dim details As RuleDetails = Nothing
        Dim valueText As String
        Dim dayDifference As Long
        Dim parsedDate As DateTime
        Try
            ' The first rule gets an empty joining word, so its query and caption start directly
            ' with the condition. RemoveSelectedRule strips the word again when a later rule moves
            ' to the front.
            logicalOperator = CStr(IIf(RulesList.Items.Count > 0, logicalOperator, ""))
            selectedOption = CType(PropertiesComboBox.SelectedItem, PropertyOption)
            ' The value comes from whichever control SelectionChangeCommitted made visible, so
            ' date properties use the date picker's text.
            If ValueTextBox.Visible Then
                valueText = ValueTextBox.Text
            Else
                valueText = ValueDatePicker.Text
            End If
            ' In AddRule only custom properties get RuleDetails. Predefined rules keep Details as
            ' Nothing and later enter the query without the schema check. Custom options built by
            ' LoadProperties always have a non-empty Value, so they always receive details.
            If selectedOption.Kind = ItemKind.Custom Then
                details = Nothing
                If Not String.IsNullOrEmpty(selectedOption.Value) Then
                    details = New RuleDetails(selectedOption.DisplayName, selectedOption.Value, OperatorComboBox.Text, valueText, selectedOption.Category, logicalOperator)
                End If
            End If
            ' Branching goes by operator first, then by category. Text522, Text333 and Text529
            ' wrap the escaped value in their own forms. The Text480 category builds numeric forms
            ' from the unescaped value that ValidateRule checked as an Integer, and Text302 builds
            ' date forms. Everything else uses the generic property, operator, escaped-value form.
            If OperatorComboBox.Text = StringTable.Text522() Then
                ruleQuery = logicalOperator & StringTable.Text313() & selectedOption.Value & StringTable.Text523() & StringUtils.EscapeQuery(StringTable.Text524() & valueText & StringTable.Text524())
                ruleCaption = logicalOperator & StringTable.Text525() & selectedOption.ToString() & StringTable.Text526() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
            ElseIf OperatorComboBox.Text = StringTable.Text333() Then
                ruleQuery = logicalOperator & selectedOption.Value & StringTable.Text527() & StringUtils.EscapeQuery(StringTable.Text528() & valueText & StringTable.Text528())
                ruleCaption = logicalOperator & StringTable.Text526() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
            ElseIf OperatorComboBox.Text = StringTable.Text529() Then
                ruleQuery = logicalOperator & StringTable.Text530() & selectedOption.Value & StringTable.Text527() & StringUtils.EscapeQuery(StringTable.Text528() & valueText & StringTable.Text528())
                ruleCaption = logicalOperator & StringTable.Text526() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
            ElseIf selectedOption.Category = StringTable.Text480() Then
                ' Text307 and Text326 get their own prefix and comparison strings. Any other
                ' operator is placed verbatim between the property value and the number.
                If OperatorComboBox.Text = StringTable.Text307() Then
                    ruleQuery = logicalOperator & StringTable.Text531() & selectedOption.Value & StringTable.Text532() & valueText
                ElseIf OperatorComboBox.Text = StringTable.Text326() Then
                    ruleQuery = logicalOperator & StringTable.Text531() & selectedOption.Value & StringTable.Text533() & valueText
                Else
                    ruleQuery = logicalOperator & StringTable.Text313() & selectedOption.Value & StringTable.Text313() & OperatorComboBox.Text & StringTable.Text313() & valueText
                End If
                ruleCaption = logicalOperator & StringTable.Text311() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
            ElseIf selectedOption.Category = StringTable.Text302() Then
                ' The date caption uses the raw value plus a suffix, not the escaped value.
                ruleCaption = logicalOperator & StringTable.Text311() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text534() & valueText & StringTable.DateValueSuffix()
                parsedDate = DateTime.MinValue
                ' DateDiff counts whole days from today to the chosen date: a date three days
                ' ahead gives 3, and one two days back gives -2. The query uses this offset, not
                ' the date itself. Convert.ToDateTime throws on text it cannot parse, and the
                ' catch below then logs it and adds no rule.
                dayDifference = DateDiff(DateInterval.Day, Now.Date, Convert.ToDateTime(valueText))
                If DateTime.TryParse(valueText, parsedDate) Then
                    If OperatorComboBox.Text = StringTable.Text307() Then
                        ruleQuery = logicalOperator & StringTable.Text535() & selectedOption.Value & StringTable.Text536() & CStr(dayDifference) & StringTable.Text537()
                    ElseIf OperatorComboBox.Text = StringTable.Text326() Then
                        ruleQuery = logicalOperator & StringTable.Text535() & selectedOption.Value & StringTable.Text538() & CStr(dayDifference) & StringTable.Text537()
                    Else
                        ruleQuery = logicalOperator & StringTable.Text313() & selectedOption.Value & StringTable.Text313() & OperatorComboBox.Text & StringTable.Text539() & CStr(dayDifference) & StringTable.Text537()
                    End If
                Else
                    If OperatorComboBox.Text = StringTable.Text307() Then
                        ruleQuery = logicalOperator & StringTable.Text535() & selectedOption.Value & StringTable.Text536() & CStr(dayDifference) & StringTable.Text537()
                    ElseIf OperatorComboBox.Text = StringTable.Text326() Then
                        ruleQuery = logicalOperator & StringTable.Text535() & selectedOption.Value & StringTable.Text538() & CStr(dayDifference) & StringTable.Text537()
                    Else
                        ruleQuery = logicalOperator & StringTable.Text313() & selectedOption.Value & StringTable.Text313() & OperatorComboBox.Text & StringTable.Text539() & CStr(dayDifference) & StringTable.Text537()
                    End If
                    ruleCaption = logicalOperator & StringTable.Text311() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
                End If
            Else
                ruleCaption = logicalOperator & StringTable.Text311() & selectedOption.ToString() & StringTable.Text312() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
                ruleQuery = logicalOperator & StringTable.Text313() & selectedOption.Value & StringTable.Text313() & OperatorComboBox.Text & StringTable.Text313() & StringUtils.EscapeQuery(valueText)
            End If
            ' The list shows the item's Caption and keeps its Query beside it.
            item = New RuleItem(ruleCaption, ruleQuery)
            ' Details stays Nothing unless the custom branch above set it.
            item.Details = details
            RulesList.Items.Add(item)
            EnableRemoveButtons(True)
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text540(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result type selected in the combo box
    ''' </summary>
    ''' <returns></returns>
    Private Function GetResultType() As ResultType
        ' Source0 is the fallback when the combo text matches no listed caption, including an
        ' empty box.
        Dim selectedType As ResultType = ResultType.Source0
        Dim selectedText As String = ResultTypeComboBox.Text
        If selectedText = StringTable.Text506() Then
            selectedType = ResultType.Source0
        ElseIf selectedText = StringTable.Text507() Then
            selectedType = ResultType.Source1
        ElseIf selectedText = StringTable.Text508() Then
            selectedType = ResultType.Source2
        ElseIf selectedText = StringTable.Text509() Then
            selectedType = ResultType.Source3
        ElseIf selectedText = StringTable.Text510() Then
            selectedType = ResultType.Source4
        ElseIf selectedText = StringTable.ResultTypeItem5() Then
            selectedType = ResultType.Source5
        ElseIf selectedText = StringTable.ResultTypeItem6() Then
            selectedType = ResultType.Source6
        ElseIf selectedText = StringTable.Text511() Then
            selectedType = ResultType.Source7
        ElseIf selectedText = StringTable.ResultTypeItem8() Then
            selectedType = ResultType.Source8
        ElseIf selectedText = StringTable.ResultTypeItem9() Then
            selectedType = ResultType.Source9
        ElseIf selectedText = StringTable.Text512() Then
            selectedType = ResultType.Source10
        ElseIf selectedText = StringTable.Text513() Then
            selectedType = ResultType.Source11
        ElseIf selectedText = StringTable.Text514() Then
            selectedType = ResultType.Source12
        ElseIf selectedText = StringTable.Text515() Then
            selectedType = ResultType.Source13
        ElseIf selectedText = StringTable.Text516() Then
            selectedType = ResultType.Source14
        ElseIf selectedText = StringTable.Text517() Then
            selectedType = ResultType.Source15
        ElseIf selectedText = StringTable.Text518() Then
            selectedType = ResultType.Source16
        ElseIf selectedText = StringTable.Text519() Then
            selectedType = ResultType.Source17
        ElseIf selectedText = StringTable.Text520() Then
            selectedType = ResultType.Source18
        ElseIf selectedText = StringTable.ResultTypeItem19() Then
            selectedType = ResultType.Source19
        ElseIf selectedText = StringTable.Text521() Then
            selectedType = ResultType.Source20
        ElseIf selectedText = StringTable.ResultTypeItem21() Then
            selectedType = ResultType.Source21
        End If
        Return selectedType
    End Function

    ''' <summary>
    ''' Removes the selected rule from the list
    ''' </summary>
    Private Sub RemoveSelectedRule()
        Try
            Dim selectedIndex As Integer = RulesList.SelectedIndex
            ' With no selection nothing is removed, but the first rule is still normalised below.
            If selectedIndex <> -1 Then
                RulesList.Items.RemoveAt(selectedIndex)
            End If
            If RulesList.Items.Count > 0 Then
                Dim firstItem As RuleItem = CType(RulesList.Items(0), RuleItem)
                ' When the new first rule starts with Text502 or Text503, the first four
                ' characters are cut from both Query and Caption, so the list again starts without
                ' a joining word. Reassigning Items(0) makes the ListBox redraw the changed
                ' caption.
                If firstItem.Query.StartsWith(StringTable.Text502()) Then
                    firstItem.Query = firstItem.Query.Substring(4)
                    firstItem.Caption = firstItem.Caption.Substring(4)
                ElseIf firstItem.Query.StartsWith(StringTable.Text503()) Then
                    firstItem.Query = firstItem.Query.Substring(4)
                    firstItem.Caption = firstItem.Caption.Substring(4)
                End If
                RulesList.Items(0) = firstItem
                ' Selecting the first rule lets the user keep pressing Remove without selecting
                ' again.
                RulesList.SelectedIndex = 0
                EnableRemoveButtons(True)
                Return
            End If
            EnableRemoveButtons(False)
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text504(), StringTable.Text505(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Remove and Remove all are enabled or disabled together.
    ''' </summary>
    Private Sub EnableRemoveButtons(Optional ByVal enabled As Boolean = True)
        RemoveButton.Enabled = enabled
        RemoveAllButton.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Builds the search query from the search settings
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <returns></returns>
    Private Function BuildQuery(ByVal settings As SearchSettings) As String
        ' SaveControls must run first: settings is the searchCriteria passed by the ExecuteProcess
        ' handler, so the sections below read the values just copied from the controls.
        ' LoadManagedProperties must precede BuildRuleQuery and IsValidManagedProperty, which read
        ' the lists it fills.
        SaveControls()
        LoadManagedProperties()
        Dim query As New StringBuilder
        Try
            If (Not String.IsNullOrEmpty(settings.AllWords)) Then
                Dim words As String = settings.AllWords
                ' The words are split on a space character. Every word but the last is wrapped
                ' with Text487 and Text488, and the last with Text489 and Text490; for "a b c", a
                ' and b get the first pair and c the second. Text without Text313 is wrapped whole
                ' with Text487 and Text491.
                If words.Contains(StringTable.Text313()) Then
                    Dim wordList() As String = words.Split(" "c)
                    For index As Integer = 0 To wordList.Length - 2
                        query.Append(StringTable.Text487() & (wordList(index)) & StringTable.Text488())
                    Next
                    query.Append(StringTable.Text489() & (wordList(wordList.Length - 1)) & StringTable.Text490())
                Else
                    query.Append(StringTable.Text487() & (words) & StringTable.Text491())
                End If
            End If
            If (Not String.IsNullOrEmpty(settings.ExactPhrase)) Then
                ' Text492 goes before a section only when earlier sections already wrote
                ' something, so the first non-empty section never starts with it.
                If (Not String.IsNullOrEmpty(query.ToString())) Then query.Append(StringTable.Text492())
                query.Append(StringTable.Text493() & StringUtils.EscapeQuery(StringUtils.Quote(settings.ExactPhrase)) & StringTable.Text494())
            End If
            If (Not String.IsNullOrEmpty(settings.AnyWords)) Then
                If (Not String.IsNullOrEmpty(query.ToString())) Then query.Append(StringTable.Text492())
                query.Append(StringTable.Text495() & StringUtils.EscapeQuery(settings.AnyWords) & StringTable.Text494())
            End If
            If (Not String.IsNullOrEmpty(settings.NoneWords)) Then
                If (Not String.IsNullOrEmpty(query.ToString())) Then query.Append(StringTable.Text492())
                query.Append(StringTable.Text496() & StringUtils.EscapeQuery(settings.NoneWords) & StringTable.Text497())
            End If
            ' BuildRuleQuery may set errorMessage while still returning the fragments it accepted.
            If (settings.ResultGroups.Count > 0) Then
                If (Not String.IsNullOrEmpty(query.ToString())) Then query.Append(StringTable.Text492())
                query.Append(BuildRuleQuery(settings))
            End If
            ' AndAlso skips the schema check when ScopeName is empty, so no error is raised then.
            ' Otherwise IsValidManagedProperty sets errorMessage when no property matches.
            If Not String.IsNullOrEmpty(settings.ScopeName) AndAlso IsValidManagedProperty() Then
                query.Append(StringTable.Text498() & StringUtils.Quote(StringTable.Text499()) & StringTable.Text500() & StringUtils.EscapeQuery(managedPropertyName) & StringTable.Text494())
            End If

        Catch ex As Exception
            ' On an exception the error is logged and the partial query built so far is returned.
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text472(), StringTable.Text501(), ex.Message)
        End Try
        Return query.ToString()
    End Function

    ''' <summary>
    ''' Returns the Rules defined in the Advanced Filter dialog
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <returns></returns>
    Private Function BuildRuleQuery(ByVal settings As SearchSettings) As String
        Dim ruleQuery As New StringBuilder
        Dim isFound As Boolean = False
        Try
            ' Groups with a Rule are matched by name against the schema's property definitions,
            ' ignoring case. A compatible type adds the group's query, an incompatible type sets
            ' errorMessage, and no match sets errorMessage naming the property. Groups without a
            ' Rule are added unchecked, and each accepted query is followed by Text313.
            For Each filterGroup As ResultGroup In settings.ResultGroups
                If (Not filterGroup.Rule Is Nothing) Then
                    isFound = False
                    For Each definition As PropertyDefinition In propertyDefinitions
                        If (String.Compare(filterGroup.Rule.Name, definition.GetName(), StringComparison.InvariantCultureIgnoreCase) = 0) Then
                            isFound = True
                            ' IsValidType compares the property's category (Rule.Category)
                            ' against the schema type.
                            If IsValidType(filterGroup.Rule.Category, definition.GetPropertyType().ToString()) Then
                                ruleQuery.Append(filterGroup.Query & StringTable.Text313())
                            Else
                                errorMessage = StringTable.Text483()

                            End If
                            ' The first definition with a matching name decides, and later ones
                            ' are not examined.
                            Exit For
                        End If
                    Next
                    If (Not isFound) Then
                        errorMessage = StringTable.Text484() & (filterGroup.Rule.Name) & StringTable.Text485()
                    End If
                Else
                    ruleQuery.Append(filterGroup.Query & StringTable.Text313())
                End If
            Next
        Catch ex As Exception
            ' If propertyDefinitions is Nothing the loop throws, the exception is logged here, and
            ' the fragments added so far are returned.
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text472(), StringTable.Text486(), ex.Message)
        End Try
        Return ruleQuery.ToString()

    End Function

    ''' <summary>
    ''' Validates the types 
    ''' </summary>
    ''' <param name="filterType"></param>
    ''' <param name="propertyType"></param>
    ''' <returns></returns>
    Private Function IsValidType(ByVal filterType As String, ByVal propertyType As String) As Boolean
        Dim isValid As Boolean = False
        ' Each filter category accepts specific schema type names, and Text480 accepts either of
        ' two. Case expressions are evaluated in order, and a category matching none of them
        ' returns False.
        Select Case filterType
            Case StringTable.Text476()
                If (propertyType = StringTable.Text477()) Then isValid = True
                Exit Select
            Case StringTable.Text303()
                If (propertyType = StringTable.Text478()) Then isValid = True
                Exit Select
            Case StringTable.Text302()
                If (propertyType = StringTable.Text479()) Then isValid = True
                Exit Select
            Case StringTable.Text480()
                If (propertyType = StringTable.Text481()) Or (propertyType = StringTable.Text482()) Then isValid = True
                Exit Select
        End Select

        Return isValid
    End Function
    ''' <summary>
    ''' Load all the Properties
    ''' </summary>
    Private Sub LoadManagedProperties()
        Try
            ' The schema is fetched again on each build, so properties added since the last OK
            ' click are seen. If a call throws, the error is logged and the lists keep their
            ' earlier values, which are Nothing before the first build.
            searchSchema = activeContext.GetSearchSchema()
            managedProperties = searchSchema.GetManagedProperties()
            propertyDefinitions = searchSchema.GetPropertyDefinitions()
        Catch ex As Exception
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text474(), StringTable.Text475(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the managed property name
    ''' </summary>
    ''' <returns></returns>
    Private Function IsValidManagedProperty() As Boolean
        Dim isValid As Boolean = False
        Try
            For Each propertyItem As ManagedProperty In managedProperties
                ' The first managed property whose name matches the saved ScopeName, ignoring
                ' case, wins. Its schema spelling is kept in managedPropertyName for the scope
                ' clause.
                If (String.Compare(propertyItem.GetName(), searchCriteria.ScopeName, StringComparison.InvariantCultureIgnoreCase) = 0) Then
                    isValid = True
                    managedPropertyName = propertyItem.GetName()
                    Exit For
                End If
            Next
            If (Not isValid) Then
                ' The message shows the box text as typed, while the match used the trimmed
                ' ScopeName.
                errorMessage = StringTable.Text470() & (ScopeTextBox.Text) & StringTable.Text471()
            End If

        Catch ex As Exception
            ' If managedProperties is Nothing the loop throws, and after logging the method
            ' returns False.
            AppLogHost.AppLogger.GetInstance().WriteToLog(StringTable.Text472(), StringTable.Text473(), ex.Message)
        End Try
        Return isValid
    End Function

    ''' <summary>
    ''' Populates all the control information to output variable
    ''' </summary>
    Private Sub SaveControls()
        ' ResultGroups is cleared and rebuilt in list order, so removed rules disappear and the
        ' order on screen becomes the query order. Each RuleDetails becomes a SearchRule with its
        ' fields in the order LoadRules reads back.
        searchCriteria.ResultGroups.Clear()
        For Each item As RuleItem In RulesList.Items
            Dim filterGroup As New ResultGroup(item.Caption, item.Query)
            If Not item.Details Is Nothing Then
                filterGroup.Rule = New SearchRule(item.Details.PropertyName, item.Details.PropertyKey, item.Details.OperatorName, item.Details.ValueText, item.Details.Category, item.Details.LogicalOperator)
            End If

            searchCriteria.ResultGroups.Add(filterGroup)
        Next

        ' Text fields are stored trimmed. LoadControls later fills only the boxes whose stored
        ' value is non-empty.
        searchCriteria.ScopeName = ScopeTextBox.Text.Trim
        searchCriteria.AllWords = AllKeywordsTextBox.Text.Trim
        searchCriteria.AnyWords = AnyKeywordsTextBox.Text.Trim
        searchCriteria.NoneWords = NoneWordsTextBox.Text.Trim
        searchCriteria.ExactPhrase = ExactPhraseTextBox.Text.Trim
        searchCriteria.Flags = GetResultType()
        ' MatchAllRules stores the And option, and LoadControls reads it back the same way.
        searchCriteria.MatchAllRules = AndFilterOption.Checked
    End Sub
    ''' <summary>
    ''' Setting new settings after construction changes what SaveControls and BuildQuery use but
    ''' does not reload the controls.
    ''' </summary>
    Public Property Criteria() As SearchSettings
        Set(ByVal value As SearchSettings)
            searchCriteria = value
        End Set
        Get
            Return searchCriteria
        End Get
    End Property
    ''' <summary>
    ''' Holds the query accepted by the last successful OK click.
    ''' </summary>
    Public Property ResultFilter() As String
        Set(ByVal value As String)
            resultFilterText = value
        End Set
        Get
            Return resultFilterText
        End Get
    End Property

    ''' <summary>
    ''' Entry of the property combo box. ToString returns DisplayName, so the box and the rule
    ''' captions show it, while queries use Value. Category selects the value control, the
    ''' validation and the query form.
    ''' </summary>
    Private Class PropertyOption
        Public DisplayName As String
        Public Value As String
        Public Category As String
        Public Kind As ItemKind = ItemKind.Predefined

        Public Sub New(ByVal displayText As String, ByVal optionValue As String, ByVal categoryName As String, ByVal optionKind As ItemKind)
            DisplayName = displayText
            Value = optionValue
            Category = categoryName
            Kind = optionKind
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>
    ''' ToString returns Caption, so the list shows the caption while Query holds the query
    ''' fragment.
    ''' </summary>
    Private Class RuleItem
        Public Caption As String
        Public Query As String
        Public PropertyName As String
        Public OperatorName As String
        Public FilterType As String
        Public ScopeName As String
        Public ExtraText As String
        Public Details As RuleDetails = Nothing

        Public Sub New(ByVal captionText As String, ByVal queryText As String)
            Caption = captionText
            Query = queryText
        End Sub

        ''' <summary>
        ''' This form also builds a RuleDetails from its arguments. The form's own code creates
        ''' items only with the two-argument constructor.
        ''' </summary>
        Public Sub New(ByVal captionText As String, ByVal queryText As String, ByVal propertyText As String, ByVal operatorText As String, ByVal extra As String, ByVal typeText As String, ByVal scopeText As String)
            Caption = captionText
            Query = queryText
            PropertyName = propertyText
            OperatorName = operatorText
            FilterType = typeText
            ScopeName = scopeText
            ExtraText = extra
            Details = New RuleDetails(captionText, queryText, propertyText, operatorText, typeText, ScopeName)
        End Sub

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    ''' <summary>
    ''' Rule data for a custom property, kept on a RuleItem so SaveControls can turn it into a
    ''' SearchRule for schema checking. PropertyKey carries the option's Value and LogicalOperator
    ''' the joining word.
    ''' </summary>
    Private Class RuleDetails
        Public PropertyName As String
        Public PropertyKey As String
        Public OperatorName As String
        Public ValueText As String
        Public Category As String
        Public LogicalOperator As String

        Public Sub New(ByVal nameText As String, ByVal keyText As String, ByVal operatorText As String, ByVal valueData As String, ByVal categoryText As String, ByVal logicalOperatorText As String)
            PropertyName = nameText
            PropertyKey = keyText
            OperatorName = operatorText
            ValueText = valueData
            Category = categoryText
            LogicalOperator = logicalOperatorText
        End Sub
    End Class

    ''' <summary>
    ''' Predefined marks the fixed entries from LoadProperties and Custom those from ScopeEntries.
    ''' Only Custom options produce RuleDetails in AddRule.
    ''' </summary>
    Private Enum ItemKind As Integer
        Predefined = 0
        Custom = 1
    End Enum

End Class
