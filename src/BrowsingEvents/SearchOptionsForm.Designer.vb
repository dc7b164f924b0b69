<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchOptionsForm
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
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ScopePanel = New System.Windows.Forms.Panel
        Me.ScopeLabel = New System.Windows.Forms.Label
        Me.SearchCurrentSiteAndItsSubsiteOption = New System.Windows.Forms.RadioButton
        Me.AllContentIndexOption = New System.Windows.Forms.RadioButton
        Me.TrimDuplicatesCheckBox = New System.Windows.Forms.CheckBox
        Me.IncludeStemmingCheckBox = New System.Windows.Forms.CheckBox
        Me.IncludeRelevanceResultsCheckBox = New System.Windows.Forms.CheckBox
        Me.OptionsPanel = New System.Windows.Forms.Panel
        Me.OptionsLabel = New System.Windows.Forms.Label
        Me.OKButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ResultsPanel = New System.Windows.Forms.Panel
        Me.AllResultsRadioButton = New System.Windows.Forms.RadioButton
        Me.ItemsRadioButton = New System.Windows.Forms.RadioButton
        Me.ResultsLabel = New System.Windows.Forms.Label
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.KeywordQueryOption = New System.Windows.Forms.CheckBox
        Me.HeaderPanel.SuspendLayout()
        Me.ScopePanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.ResultsPanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.DescriptionLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(392, 44)
        Me.HeaderPanel.TabIndex = 0
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 7)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(381, 29)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Searching using Microsoft Office SharePoint Server Search service provides more " & _
            "more efficient and optimized results."
        '
        'ScopePanel
        '
        Me.ScopePanel.Controls.Add(Me.ScopeLabel)
        Me.ScopePanel.Controls.Add(Me.SearchCurrentSiteAndItsSubsiteOption)
        Me.ScopePanel.Controls.Add(Me.AllContentIndexOption)
        Me.ScopePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScopePanel.Location = New System.Drawing.Point(0, 44)
        Me.ScopePanel.Name = "Panel2"
        Me.ScopePanel.Size = New System.Drawing.Size(392, 48)
        Me.ScopePanel.TabIndex = 1
        '
        'ScopeLabel
        '
        Me.ScopeLabel.AutoSize = True
        Me.ScopeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScopeLabel.Location = New System.Drawing.Point(12, 8)
        Me.ScopeLabel.Name = "Label1"
        Me.ScopeLabel.Size = New System.Drawing.Size(82, 13)
        Me.ScopeLabel.TabIndex = 8
        Me.ScopeLabel.Text = "Search scope:"
        '
        'SearchCurrentSiteAndItsSubsiteOption
        '
        Me.SearchCurrentSiteAndItsSubsiteOption.AutoSize = True
        Me.SearchCurrentSiteAndItsSubsiteOption.Checked = True
        Me.SearchCurrentSiteAndItsSubsiteOption.Location = New System.Drawing.Point(101, 26)
        Me.SearchCurrentSiteAndItsSubsiteOption.Name = "SearchCurrentSiteAndItsSubsiteOption"
        Me.SearchCurrentSiteAndItsSubsiteOption.Size = New System.Drawing.Size(272, 17)
        Me.SearchCurrentSiteAndItsSubsiteOption.TabIndex = 7
        Me.SearchCurrentSiteAndItsSubsiteOption.TabStop = True
        Me.SearchCurrentSiteAndItsSubsiteOption.Text = "Searching the current site and its subsites"
        Me.SearchCurrentSiteAndItsSubsiteOption.UseVisualStyleBackColor = True
        '
        'AllContentIndexOption
        '
        Me.AllContentIndexOption.AutoSize = True
        Me.AllContentIndexOption.Location = New System.Drawing.Point(101, 6)
        Me.AllContentIndexOption.Name = "AllContentIndexOption"
        Me.AllContentIndexOption.Size = New System.Drawing.Size(204, 17)
        Me.AllContentIndexOption.TabIndex = 6
        Me.AllContentIndexOption.Text = "Searches across all content indexes"
        Me.AllContentIndexOption.UseVisualStyleBackColor = True
        '
        'TrimDuplicatesCheckBox
        '
        Me.TrimDuplicatesCheckBox.AutoSize = True
        Me.TrimDuplicatesCheckBox.Checked = True
        Me.TrimDuplicatesCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TrimDuplicatesCheckBox.Location = New System.Drawing.Point(101, 10)
        Me.TrimDuplicatesCheckBox.Name = "TrimDuplicatesCheckBox"
        Me.TrimDuplicatesCheckBox.Size = New System.Drawing.Size(162, 17)
        Me.TrimDuplicatesCheckBox.TabIndex = 4
        Me.TrimDuplicatesCheckBox.Text = "Remove duplicate results"
        Me.TrimDuplicatesCheckBox.UseVisualStyleBackColor = True
        '
        'IncludeStemmingCheckBox
        '
        Me.IncludeStemmingCheckBox.AutoSize = True
        Me.IncludeStemmingCheckBox.Location = New System.Drawing.Point(101, 32)
        Me.IncludeStemmingCheckBox.Name = "IncludeStemmingCheckBox"
        Me.IncludeStemmingCheckBox.Size = New System.Drawing.Size(144, 17)
        Me.IncludeStemmingCheckBox.TabIndex = 5
        Me.IncludeStemmingCheckBox.Text = "Include variations of keywords"
        Me.IncludeStemmingCheckBox.UseVisualStyleBackColor = True
        '
        'IncludeRelevanceResultsCheckBox
        '
        Me.IncludeRelevanceResultsCheckBox.AutoSize = True
        Me.IncludeRelevanceResultsCheckBox.Checked = True
        Me.IncludeRelevanceResultsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludeRelevanceResultsCheckBox.Location = New System.Drawing.Point(101, 54)
        Me.IncludeRelevanceResultsCheckBox.Name = "IncludeRelevanceResultsCheckBox"
        Me.IncludeRelevanceResultsCheckBox.Size = New System.Drawing.Size(169, 17)
        Me.IncludeRelevanceResultsCheckBox.TabIndex = 3
        Me.IncludeRelevanceResultsCheckBox.Text = "More highly relevant results"
        Me.IncludeRelevanceResultsCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.OptionsLabel)
        Me.OptionsPanel.Controls.Add(Me.TrimDuplicatesCheckBox)
        Me.OptionsPanel.Controls.Add(Me.IncludeStemmingCheckBox)
        Me.OptionsPanel.Controls.Add(Me.IncludeRelevanceResultsCheckBox)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 92)
        Me.OptionsPanel.Name = "Panel3"
        Me.OptionsPanel.Size = New System.Drawing.Size(392, 74)
        Me.OptionsPanel.TabIndex = 2
        '
        'OptionsLabel
        '
        Me.OptionsLabel.AutoSize = True
        Me.OptionsLabel.Location = New System.Drawing.Point(12, 10)
        Me.OptionsLabel.Name = "Label2"
        Me.OptionsLabel.Size = New System.Drawing.Size(60, 13)
        Me.OptionsLabel.TabIndex = 7
        Me.OptionsLabel.Text = "Refinement:"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(229, 8)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 9
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(305, 8)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 10
        Me.CloseButton.Text = "Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ResultsPanel
        '
        Me.ResultsPanel.Controls.Add(Me.AllResultsRadioButton)
        Me.ResultsPanel.Controls.Add(Me.ItemsRadioButton)
        Me.ResultsPanel.Controls.Add(Me.ResultsLabel)
        Me.ResultsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ResultsPanel.Location = New System.Drawing.Point(0, 166)
        Me.ResultsPanel.Name = "Panel4"
        Me.ResultsPanel.Size = New System.Drawing.Size(392, 53)
        Me.ResultsPanel.TabIndex = 4
        '
        'AllResultsRadioButton
        '
        Me.AllResultsRadioButton.AutoSize = True
        Me.AllResultsRadioButton.Location = New System.Drawing.Point(101, 31)
        Me.AllResultsRadioButton.Name = "AllResultsRadioButton"
        Me.AllResultsRadioButton.Size = New System.Drawing.Size(110, 17)
        Me.AllResultsRadioButton.TabIndex = 6
        Me.AllResultsRadioButton.Text = "All search results"
        Me.AllResultsRadioButton.UseVisualStyleBackColor = True
        '
        'ItemsRadioButton
        '
        Me.ItemsRadioButton.AutoSize = True
        Me.ItemsRadioButton.Checked = True
        Me.ItemsRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ItemsRadioButton.Location = New System.Drawing.Point(101, 10)
        Me.ItemsRadioButton.Name = "ItemsRadioButton"
        Me.ItemsRadioButton.Size = New System.Drawing.Size(226, 17)
        Me.ItemsRadioButton.TabIndex = 5
        Me.ItemsRadioButton.TabStop = True
        Me.ItemsRadioButton.Text = "Items matching all of my keywords"
        Me.ItemsRadioButton.UseVisualStyleBackColor = True
        '
        'ResultsLabel
        '
        Me.ResultsLabel.AutoSize = True
        Me.ResultsLabel.Location = New System.Drawing.Point(12, 10)
        Me.ResultsLabel.Name = "Label3"
        Me.ResultsLabel.Size = New System.Drawing.Size(79, 13)
        Me.ResultsLabel.TabIndex = 6
        Me.ResultsLabel.Text = "Display results:"
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.KeywordQueryOption)
        Me.ButtonPanel.Controls.Add(Me.CloseButton)
        Me.ButtonPanel.Controls.Add(Me.OKButton)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 219)
        Me.ButtonPanel.Name = "Panel5"
        Me.ButtonPanel.Size = New System.Drawing.Size(392, 38)
        Me.ButtonPanel.TabIndex = 5
        '
        'KeywordQueryOption
        '
        Me.KeywordQueryOption.Checked = True
        Me.KeywordQueryOption.CheckState = System.Windows.Forms.CheckState.Checked
        Me.KeywordQueryOption.Location = New System.Drawing.Point(12, 8)
        Me.KeywordQueryOption.Name = "KeywordQueryOption"
        Me.KeywordQueryOption.Size = New System.Drawing.Size(32, 17)
        Me.KeywordQueryOption.TabIndex = 9
        Me.KeywordQueryOption.Text = "*"
        Me.KeywordQueryOption.UseVisualStyleBackColor = True
        Me.KeywordQueryOption.Visible = False
        '
        'SearchOptionsForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(392, 257)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.ResultsPanel)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.ScopePanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SearchOptionsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Search Options"
        Me.HeaderPanel.ResumeLayout(False)
        Me.ScopePanel.ResumeLayout(False)
        Me.ScopePanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ResultsPanel.ResumeLayout(False)
        Me.ResultsPanel.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ScopePanel As System.Windows.Forms.Panel
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents IncludeRelevanceResultsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TrimDuplicatesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents IncludeStemmingCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents SearchCurrentSiteAndItsSubsiteOption As System.Windows.Forms.RadioButton
    Friend WithEvents AllContentIndexOption As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeLabel As System.Windows.Forms.Label
    Friend WithEvents ResultsPanel As System.Windows.Forms.Panel
    Friend WithEvents OptionsLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents ItemsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AllResultsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ResultsLabel As System.Windows.Forms.Label
    Friend WithEvents KeywordQueryOption As System.Windows.Forms.CheckBox
End Class
