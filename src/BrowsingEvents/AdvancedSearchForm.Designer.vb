Imports TextResources

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedSearchForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedSearchForm))
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.UserContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FirstMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SecondMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AllWordsLabel = New System.Windows.Forms.Label
        Me.AnyWordsLabel = New System.Windows.Forms.Label
        Me.ExactPhraseLabel = New System.Windows.Forms.Label
        Me.NoneWordsLabel = New System.Windows.Forms.Label
        Me.AllKeywordsTextBox = New System.Windows.Forms.TextBox
        Me.AnyKeywordsTextBox = New System.Windows.Forms.TextBox
        Me.ExactPhraseTextBox = New System.Windows.Forms.TextBox
        Me.NoneWordsTextBox = New System.Windows.Forms.TextBox
        Me.AdvancedFilterImages = New System.Windows.Forms.ImageList(Me.components)
        Me.KeywordPanel = New System.Windows.Forms.Panel
        Me.ResultTypePanel = New System.Windows.Forms.Panel
        Me.ScopeTextBox = New System.Windows.Forms.TextBox
        Me.ResultTypeLabel = New System.Windows.Forms.Label
        Me.ScopeLabel = New System.Windows.Forms.Label
        Me.ResultTypeComboBox = New System.Windows.Forms.ComboBox
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.OkButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SearchTunerButton = New System.Windows.Forms.Button
        Me.ValueDatePicker = New System.Windows.Forms.DateTimePicker
        Me.ValueTextBox = New System.Windows.Forms.TextBox
        Me.AddPropertyButton = New System.Windows.Forms.Button
        Me.AddManagedButton = New System.Windows.Forms.Button
        Me.AndFilterOption = New System.Windows.Forms.RadioButton
        Me.OrFilterOption = New System.Windows.Forms.RadioButton
        Me.ValueLabel = New System.Windows.Forms.Label
        Me.OperatorLabel = New System.Windows.Forms.Label
        Me.PropertiesLabel = New System.Windows.Forms.Label
        Me.RulesList = New System.Windows.Forms.ListBox
        Me.OperatorComboBox = New System.Windows.Forms.ComboBox
        Me.PropertiesComboBox = New System.Windows.Forms.ComboBox
        Me.CriteriaPanel = New System.Windows.Forms.Panel
        Me.RulesPanel = New System.Windows.Forms.Panel
        Me.SectionLabel = New System.Windows.Forms.Label
        Me.RulesButtonPanel = New System.Windows.Forms.Panel
        Me.RemoveAllButton = New System.Windows.Forms.Button
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.LogicalOperatorLabel = New System.Windows.Forms.Label
        Me.NarrowSearchLabel = New System.Windows.Forms.Label
        Me.HeaderPanel.SuspendLayout()
        Me.UserContextMenu.SuspendLayout()
        Me.KeywordPanel.SuspendLayout()
        Me.ResultTypePanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        Me.CriteriaPanel.SuspendLayout()
        Me.RulesPanel.SuspendLayout()
        Me.RulesButtonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Location = New System.Drawing.Point(12, 9)
        Me.HeaderLabel.Name = StringTable.HeaderLabelName()
        Me.HeaderLabel.Size = New System.Drawing.Size(420, 20)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = StringTable.Text575()
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = StringTable.HeaderPanelName()
        Me.HeaderPanel.Size = New System.Drawing.Size(446, 37)
        Me.HeaderPanel.TabIndex = 0
        '
        'UserContextMenu
        '
        Me.UserContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstMenuItem, Me.SecondMenuItem})
        Me.UserContextMenu.Name = StringTable.Text576()
        Me.UserContextMenu.Size = New System.Drawing.Size(251, 48)
        '
        'FirstMenuItem
        '
        Me.FirstMenuItem.Name = StringTable.Text577()
        Me.FirstMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.FirstMenuItem.Text = StringTable.Text578()
        '
        'SecondMenuItem
        '
        Me.SecondMenuItem.Name = StringTable.Text579()
        Me.SecondMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.SecondMenuItem.Text = StringTable.Text580()
        '
        'AllWordsLabel
        '
        Me.AllWordsLabel.AutoSize = True
        Me.AllWordsLabel.Location = New System.Drawing.Point(12, 8)
        Me.AllWordsLabel.Name = StringTable.Text581()
        Me.AllWordsLabel.Size = New System.Drawing.Size(97, 13)
        Me.AllWordsLabel.TabIndex = 0
        Me.AllWordsLabel.Text = StringTable.Text582()
        '
        'AnyWordsLabel
        '
        Me.AnyWordsLabel.AutoSize = True
        Me.AnyWordsLabel.Location = New System.Drawing.Point(12, 32)
        Me.AnyWordsLabel.Name = StringTable.Text583()
        Me.AnyWordsLabel.Size = New System.Drawing.Size(105, 13)
        Me.AnyWordsLabel.TabIndex = 2
        Me.AnyWordsLabel.Text = StringTable.Text584()
        '
        'ExactPhraseLabel
        '
        Me.ExactPhraseLabel.AutoSize = True
        Me.ExactPhraseLabel.Location = New System.Drawing.Point(12, 56)
        Me.ExactPhraseLabel.Name = StringTable.Text585()
        Me.ExactPhraseLabel.Size = New System.Drawing.Size(74, 13)
        Me.ExactPhraseLabel.TabIndex = 4
        Me.ExactPhraseLabel.Text = StringTable.Text586()
        '
        'NoneWordsLabel
        '
        Me.NoneWordsLabel.AutoSize = True
        Me.NoneWordsLabel.Location = New System.Drawing.Point(12, 80)
        Me.NoneWordsLabel.Name = StringTable.Text587()
        Me.NoneWordsLabel.Size = New System.Drawing.Size(111, 13)
        Me.NoneWordsLabel.TabIndex = 6
        Me.NoneWordsLabel.Text = StringTable.Text588()
        '
        'AllKeywordsTextBox
        '
        Me.AllKeywordsTextBox.Location = New System.Drawing.Point(125, 5)
        Me.AllKeywordsTextBox.Name = StringTable.Text589()
        Me.AllKeywordsTextBox.Size = New System.Drawing.Size(309, 21)
        Me.AllKeywordsTextBox.TabIndex = 1
        '
        'AnyKeywordsTextBox
        '
        Me.AnyKeywordsTextBox.Location = New System.Drawing.Point(125, 29)
        Me.AnyKeywordsTextBox.Name = StringTable.Text590()
        Me.AnyKeywordsTextBox.Size = New System.Drawing.Size(309, 21)
        Me.AnyKeywordsTextBox.TabIndex = 3
        '
        'ExactPhraseTextBox
        '
        Me.ExactPhraseTextBox.Location = New System.Drawing.Point(125, 53)
        Me.ExactPhraseTextBox.Name = StringTable.Text591()
        Me.ExactPhraseTextBox.Size = New System.Drawing.Size(309, 21)
        Me.ExactPhraseTextBox.TabIndex = 5
        '
        'NoneWordsTextBox
        '
        Me.NoneWordsTextBox.Location = New System.Drawing.Point(125, 77)
        Me.NoneWordsTextBox.Name = StringTable.Text592()
        Me.NoneWordsTextBox.Size = New System.Drawing.Size(309, 21)
        Me.NoneWordsTextBox.TabIndex = 7
        '
        'AdvancedFilterImages
        '
        Me.AdvancedFilterImages.ImageStream = CType(resources.GetObject(StringTable.Text593()), System.Windows.Forms.ImageListStreamer)
        Me.AdvancedFilterImages.TransparentColor = System.Drawing.Color.Fuchsia
        Me.AdvancedFilterImages.Images.SetKeyName(0, "")
        Me.AdvancedFilterImages.Images.SetKeyName(1, "")
        Me.AdvancedFilterImages.Images.SetKeyName(2, "")
        Me.AdvancedFilterImages.Images.SetKeyName(3, "")
        Me.AdvancedFilterImages.Images.SetKeyName(4, "")
        Me.AdvancedFilterImages.Images.SetKeyName(5, "")
        '
        'KeywordPanel
        '
        Me.KeywordPanel.Controls.Add(Me.AllWordsLabel)
        Me.KeywordPanel.Controls.Add(Me.NoneWordsTextBox)
        Me.KeywordPanel.Controls.Add(Me.AnyKeywordsTextBox)
        Me.KeywordPanel.Controls.Add(Me.AnyWordsLabel)
        Me.KeywordPanel.Controls.Add(Me.AllKeywordsTextBox)
        Me.KeywordPanel.Controls.Add(Me.NoneWordsLabel)
        Me.KeywordPanel.Controls.Add(Me.ExactPhraseTextBox)
        Me.KeywordPanel.Controls.Add(Me.ExactPhraseLabel)
        Me.KeywordPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.KeywordPanel.Location = New System.Drawing.Point(0, 37)
        Me.KeywordPanel.Name = StringTable.Text594()
        Me.KeywordPanel.Size = New System.Drawing.Size(446, 104)
        Me.KeywordPanel.TabIndex = 1
        '
        'ResultTypePanel
        '
        Me.ResultTypePanel.Controls.Add(Me.ScopeTextBox)
        Me.ResultTypePanel.Controls.Add(Me.ResultTypeLabel)
        Me.ResultTypePanel.Controls.Add(Me.ScopeLabel)
        Me.ResultTypePanel.Controls.Add(Me.ResultTypeComboBox)
        Me.ResultTypePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ResultTypePanel.Location = New System.Drawing.Point(0, 141)
        Me.ResultTypePanel.Name = StringTable.Text595()
        Me.ResultTypePanel.Size = New System.Drawing.Size(446, 57)
        Me.ResultTypePanel.TabIndex = 2
        '
        'ScopeTextBox
        '
        Me.ScopeTextBox.Location = New System.Drawing.Point(125, 29)
        Me.ScopeTextBox.Name = StringTable.Text596()
        Me.ScopeTextBox.Size = New System.Drawing.Size(309, 21)
        Me.ScopeTextBox.TabIndex = 3
        '
        'ResultTypeLabel
        '
        Me.ResultTypeLabel.AutoSize = True
        Me.ResultTypeLabel.Location = New System.Drawing.Point(12, 6)
        Me.ResultTypeLabel.Name = StringTable.Text597()
        Me.ResultTypeLabel.Size = New System.Drawing.Size(68, 13)
        Me.ResultTypeLabel.TabIndex = 0
        Me.ResultTypeLabel.Text = StringTable.Text598()
        '
        'ScopeLabel
        '
        Me.ScopeLabel.AutoSize = True
        Me.ScopeLabel.Location = New System.Drawing.Point(12, 31)
        Me.ScopeLabel.Name = StringTable.Text599()
        Me.ScopeLabel.Size = New System.Drawing.Size(40, 13)
        Me.ScopeLabel.TabIndex = 2
        Me.ScopeLabel.Text = StringTable.Text600()
        '
        'ResultTypeComboBox
        '
        Me.ResultTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ResultTypeComboBox.FormattingEnabled = True
        Me.ResultTypeComboBox.Items.AddRange(New Object() {StringTable.Text506(), StringTable.Text507(), StringTable.Text508(), StringTable.Text509(), StringTable.Text510(), StringTable.ResultTypeItem5(), StringTable.ResultTypeItem6(), StringTable.Text511(), StringTable.ResultTypeItem8(), StringTable.ResultTypeItem9(), StringTable.Text512(), StringTable.Text513(), StringTable.Text514(), StringTable.Text515(), StringTable.Text516(), StringTable.Text517(), StringTable.Text518(), StringTable.Text519(), StringTable.Text520(), StringTable.ResultTypeItem19(), StringTable.Text521(), StringTable.ResultTypeItem21()})
        Me.ResultTypeComboBox.Location = New System.Drawing.Point(125, 3)
        Me.ResultTypeComboBox.Name = StringTable.Text601()
        Me.ResultTypeComboBox.Size = New System.Drawing.Size(309, 21)
        Me.ResultTypeComboBox.TabIndex = 1
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.OkButton)
        Me.ButtonPanel.Controls.Add(Me.CloseButton)
        Me.ButtonPanel.Controls.Add(Me.SearchTunerButton)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 434)
        Me.ButtonPanel.Name = StringTable.Text408()
        Me.ButtonPanel.Size = New System.Drawing.Size(446, 36)
        Me.ButtonPanel.TabIndex = 4
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(281, 4)
        Me.OkButton.Name = StringTable.Text602()
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = StringTable.Text603()
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(362, 4)
        Me.CloseButton.Name = StringTable.Text407()
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = StringTable.Text604()
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'SearchTunerButton
        '
        Me.SearchTunerButton.Location = New System.Drawing.Point(14, 6)
        Me.SearchTunerButton.Name = StringTable.Text605()
        Me.SearchTunerButton.Size = New System.Drawing.Size(109, 23)
        Me.SearchTunerButton.TabIndex = 3
        Me.SearchTunerButton.Text = StringTable.Text606()
        Me.SearchTunerButton.UseVisualStyleBackColor = True
        '
        'ValueDatePicker
        '
        Me.ValueDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.ValueDatePicker.Location = New System.Drawing.Point(125, 75)
        Me.ValueDatePicker.Name = StringTable.Text607()
        Me.ValueDatePicker.Size = New System.Drawing.Size(218, 21)
        Me.ValueDatePicker.TabIndex = 9
        '
        'ValueTextBox
        '
        Me.ValueTextBox.Location = New System.Drawing.Point(125, 75)
        Me.ValueTextBox.Name = StringTable.Text608()
        Me.ValueTextBox.Size = New System.Drawing.Size(218, 21)
        Me.ValueTextBox.TabIndex = 5
        '
        'AddPropertyButton
        '
        Me.AddPropertyButton.Location = New System.Drawing.Point(347, 74)
        Me.AddPropertyButton.Name = StringTable.Text609()
        Me.AddPropertyButton.Size = New System.Drawing.Size(65, 23)
        Me.AddPropertyButton.TabIndex = 11
        Me.AddPropertyButton.Text = StringTable.Text458()
        Me.AddPropertyButton.UseVisualStyleBackColor = True
        '
        'AddManagedButton
        '
        Me.AddManagedButton.Location = New System.Drawing.Point(347, 23)
        Me.AddManagedButton.Name = StringTable.Text610()
        Me.AddManagedButton.Size = New System.Drawing.Size(30, 23)
        Me.AddManagedButton.TabIndex = 2
        Me.AddManagedButton.Text = StringTable.Text611()
        Me.AddManagedButton.UseVisualStyleBackColor = True
        '
        'AndFilterOption
        '
        Me.AndFilterOption.AutoSize = True
        Me.AndFilterOption.Location = New System.Drawing.Point(349, 51)
        Me.AndFilterOption.Name = StringTable.Text612()
        Me.AndFilterOption.Size = New System.Drawing.Size(44, 17)
        Me.AndFilterOption.TabIndex = 6
        Me.AndFilterOption.Text = StringTable.Text320()
        Me.AndFilterOption.UseVisualStyleBackColor = True
        '
        'OrFilterOption
        '
        Me.OrFilterOption.AutoSize = True
        Me.OrFilterOption.Location = New System.Drawing.Point(399, 51)
        Me.OrFilterOption.Name = StringTable.Text613()
        Me.OrFilterOption.Size = New System.Drawing.Size(37, 17)
        Me.OrFilterOption.TabIndex = 7
        Me.OrFilterOption.Text = StringTable.Text319()
        Me.OrFilterOption.UseVisualStyleBackColor = True
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Location = New System.Drawing.Point(11, 79)
        Me.ValueLabel.Name = StringTable.Text614()
        Me.ValueLabel.Size = New System.Drawing.Size(37, 13)
        Me.ValueLabel.TabIndex = 8
        Me.ValueLabel.Text = StringTable.Text615()
        '
        'OperatorLabel
        '
        Me.OperatorLabel.AutoSize = True
        Me.OperatorLabel.Location = New System.Drawing.Point(11, 53)
        Me.OperatorLabel.Name = StringTable.Text616()
        Me.OperatorLabel.Size = New System.Drawing.Size(55, 13)
        Me.OperatorLabel.TabIndex = 3
        Me.OperatorLabel.Text = StringTable.Text617()
        '
        'PropertiesLabel
        '
        Me.PropertiesLabel.AutoSize = True
        Me.PropertiesLabel.Location = New System.Drawing.Point(12, 27)
        Me.PropertiesLabel.Name = StringTable.Text618()
        Me.PropertiesLabel.Size = New System.Drawing.Size(60, 13)
        Me.PropertiesLabel.TabIndex = 0
        Me.PropertiesLabel.Text = StringTable.Text405()
        '
        'RulesList
        '
        Me.RulesList.FormattingEnabled = True
        Me.RulesList.IntegralHeight = False
        Me.RulesList.Location = New System.Drawing.Point(16, 22)
        Me.RulesList.Name = StringTable.Text619()
        Me.RulesList.Size = New System.Drawing.Size(385, 104)
        Me.RulesList.TabIndex = 2
        '
        'OperatorComboBox
        '
        Me.OperatorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OperatorComboBox.FormattingEnabled = True
        Me.OperatorComboBox.Location = New System.Drawing.Point(125, 50)
        Me.OperatorComboBox.Name = StringTable.Text620()
        Me.OperatorComboBox.Size = New System.Drawing.Size(122, 21)
        Me.OperatorComboBox.TabIndex = 4
        '
        'PropertiesComboBox
        '
        Me.PropertiesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PropertiesComboBox.FormattingEnabled = True
        Me.PropertiesComboBox.Location = New System.Drawing.Point(125, 24)
        Me.PropertiesComboBox.Name = StringTable.Text621()
        Me.PropertiesComboBox.Size = New System.Drawing.Size(218, 21)
        Me.PropertiesComboBox.TabIndex = 1
        '
        'CriteriaPanel
        '
        Me.CriteriaPanel.Controls.Add(Me.OrFilterOption)
        Me.CriteriaPanel.Controls.Add(Me.RulesPanel)
        Me.CriteriaPanel.Controls.Add(Me.AndFilterOption)
        Me.CriteriaPanel.Controls.Add(Me.LogicalOperatorLabel)
        Me.CriteriaPanel.Controls.Add(Me.ValueDatePicker)
        Me.CriteriaPanel.Controls.Add(Me.AddPropertyButton)
        Me.CriteriaPanel.Controls.Add(Me.ValueTextBox)
        Me.CriteriaPanel.Controls.Add(Me.AddManagedButton)
        Me.CriteriaPanel.Controls.Add(Me.NarrowSearchLabel)
        Me.CriteriaPanel.Controls.Add(Me.PropertiesLabel)
        Me.CriteriaPanel.Controls.Add(Me.PropertiesComboBox)
        Me.CriteriaPanel.Controls.Add(Me.ValueLabel)
        Me.CriteriaPanel.Controls.Add(Me.OperatorLabel)
        Me.CriteriaPanel.Controls.Add(Me.OperatorComboBox)
        Me.CriteriaPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.CriteriaPanel.Location = New System.Drawing.Point(0, 198)
        Me.CriteriaPanel.Name = StringTable.Text392()
        Me.CriteriaPanel.Size = New System.Drawing.Size(446, 236)
        Me.CriteriaPanel.TabIndex = 3
        '
        'RulesPanel
        '
        Me.RulesPanel.Controls.Add(Me.SectionLabel)
        Me.RulesPanel.Controls.Add(Me.RulesButtonPanel)
        Me.RulesPanel.Controls.Add(Me.RulesList)
        Me.RulesPanel.Location = New System.Drawing.Point(0, 104)
        Me.RulesPanel.Name = StringTable.Text404()
        Me.RulesPanel.Size = New System.Drawing.Size(446, 130)
        Me.RulesPanel.TabIndex = 12
        '
        'SectionLabel
        '
        Me.SectionLabel.AutoSize = True
        Me.SectionLabel.Font = New System.Drawing.Font(StringTable.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SectionLabel.Location = New System.Drawing.Point(13, 5)
        Me.SectionLabel.Name = StringTable.Text342()
        Me.SectionLabel.Size = New System.Drawing.Size(128, 13)
        Me.SectionLabel.TabIndex = 1
        Me.SectionLabel.Text = StringTable.Text622()
        '
        'RulesButtonPanel
        '
        Me.RulesButtonPanel.Controls.Add(Me.RemoveAllButton)
        Me.RulesButtonPanel.Controls.Add(Me.RemoveButton)
        Me.RulesButtonPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.RulesButtonPanel.Location = New System.Drawing.Point(404, 0)
        Me.RulesButtonPanel.Name = StringTable.Text414()
        Me.RulesButtonPanel.Size = New System.Drawing.Size(42, 130)
        Me.RulesButtonPanel.TabIndex = 3
        '
        'RemoveAllButton
        '
        Me.RemoveAllButton.ImageIndex = 5
        Me.RemoveAllButton.ImageList = Me.AdvancedFilterImages
        Me.RemoveAllButton.Location = New System.Drawing.Point(4, 48)
        Me.RemoveAllButton.Name = StringTable.Text623()
        Me.RemoveAllButton.Size = New System.Drawing.Size(29, 23)
        Me.RemoveAllButton.TabIndex = 0
        Me.RemoveAllButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.ImageIndex = 3
        Me.RemoveButton.ImageList = Me.AdvancedFilterImages
        Me.RemoveButton.Location = New System.Drawing.Point(3, 22)
        Me.RemoveButton.Name = StringTable.Text624()
        Me.RemoveButton.Size = New System.Drawing.Size(30, 23)
        Me.RemoveButton.TabIndex = 1
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'LogicalOperatorLabel
        '
        Me.LogicalOperatorLabel.AutoSize = True
        Me.LogicalOperatorLabel.Location = New System.Drawing.Point(257, 53)
        Me.LogicalOperatorLabel.Name = StringTable.Text625()
        Me.LogicalOperatorLabel.Size = New System.Drawing.Size(88, 13)
        Me.LogicalOperatorLabel.TabIndex = 5
        Me.LogicalOperatorLabel.Text = StringTable.Text626()
        '
        'NarrowSearchLabel
        '
        Me.NarrowSearchLabel.AutoSize = True
        Me.NarrowSearchLabel.Font = New System.Drawing.Font(StringTable.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NarrowSearchLabel.Location = New System.Drawing.Point(11, 3)
        Me.NarrowSearchLabel.Name = StringTable.Text627()
        Me.NarrowSearchLabel.Size = New System.Drawing.Size(88, 13)
        Me.NarrowSearchLabel.TabIndex = 1
        Me.NarrowSearchLabel.Text = StringTable.Text628()
        '
        'AdvancedSearchForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(446, 471)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.CriteriaPanel)
        Me.Controls.Add(Me.ResultTypePanel)
        Me.Controls.Add(Me.KeywordPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Font = New System.Drawing.Font(StringTable.FontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.Text474()
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.Text472()
        Me.HeaderPanel.ResumeLayout(False)
        Me.UserContextMenu.ResumeLayout(False)
        Me.KeywordPanel.ResumeLayout(False)
        Me.KeywordPanel.PerformLayout()
        Me.ResultTypePanel.ResumeLayout(False)
        Me.ResultTypePanel.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.CriteriaPanel.ResumeLayout(False)
        Me.CriteriaPanel.PerformLayout()
        Me.RulesPanel.ResumeLayout(False)
        Me.RulesPanel.PerformLayout()
        Me.RulesButtonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents UserContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FirstMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllWordsLabel As System.Windows.Forms.Label
    Friend WithEvents AnyWordsLabel As System.Windows.Forms.Label
    Friend WithEvents ExactPhraseLabel As System.Windows.Forms.Label
    Friend WithEvents NoneWordsLabel As System.Windows.Forms.Label
    Friend WithEvents AllKeywordsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AnyKeywordsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ExactPhraseTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NoneWordsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AdvancedFilterImages As System.Windows.Forms.ImageList
    Friend WithEvents KeywordPanel As System.Windows.Forms.Panel
    Friend WithEvents ResultTypePanel As System.Windows.Forms.Panel
    Friend WithEvents ScopeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ScopeLabel As System.Windows.Forms.Label
    Friend WithEvents ResultTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ResultTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents RulesList As System.Windows.Forms.ListBox
    Friend WithEvents OperatorComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PropertiesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CriteriaPanel As System.Windows.Forms.Panel
    Friend WithEvents AddPropertyButton As System.Windows.Forms.Button
    Friend WithEvents AddManagedButton As System.Windows.Forms.Button
    Friend WithEvents AndFilterOption As System.Windows.Forms.RadioButton
    Friend WithEvents OrFilterOption As System.Windows.Forms.RadioButton
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents OperatorLabel As System.Windows.Forms.Label
    Friend WithEvents PropertiesLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTunerButton As System.Windows.Forms.Button
    Friend WithEvents ValueDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents ValueTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NarrowSearchLabel As System.Windows.Forms.Label
    Friend WithEvents LogicalOperatorLabel As System.Windows.Forms.Label
    Friend WithEvents RulesPanel As System.Windows.Forms.Panel
    Friend WithEvents RulesButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents RemoveAllButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents SectionLabel As System.Windows.Forms.Label
End Class
