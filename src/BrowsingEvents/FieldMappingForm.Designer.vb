Imports TextResources

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldMappingForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.FieldNameLabel = New System.Windows.Forms.Label
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FieldTypeComboBox = New System.Windows.Forms.ComboBox
        Me.MappingGrid = New System.Windows.Forms.DataGridView
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FieldTypeLabel = New System.Windows.Forms.Label
        Me.FieldNameTextBox = New System.Windows.Forms.TextBox
        CType(Me.MappingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RemoveButton
        '
        Me.RemoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveButton.Location = New System.Drawing.Point(278, 61)
        Me.RemoveButton.Name = StringTable.Text624()
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 11
        Me.RemoveButton.Text = StringTable.Text636()
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(197, 61)
        Me.AddButton.Name = StringTable.Text457()
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 10
        Me.AddButton.Text = StringTable.Text458()
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(278, 209)
        Me.CloseButton.Name = StringTable.Text407()
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 14
        Me.CloseButton.Text = "Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(197, 209)
        Me.OkButton.Name = StringTable.Text406()
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 12
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'FieldNameLabel
        '
        Me.FieldNameLabel.AutoSize = True
        Me.FieldNameLabel.Location = New System.Drawing.Point(7, 11)
        Me.FieldNameLabel.Name = StringTable.Text340()
        Me.FieldNameLabel.Size = New System.Drawing.Size(38, 13)
        Me.FieldNameLabel.TabIndex = 7
        Me.FieldNameLabel.Text = StringTable.Text637()
        '
        'TypeColumn
        '
        Me.TypeColumn.HeaderText = StringTable.Text638()
        Me.TypeColumn.Name = StringTable.Text639()
        Me.TypeColumn.ReadOnly = True
        Me.TypeColumn.Width = 170
        '
        'FieldTypeComboBox
        '
        Me.FieldTypeComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FieldTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FieldTypeComboBox.FormattingEnabled = True
        Me.FieldTypeComboBox.Items.AddRange(New Object() {StringTable.Text303(), StringTable.Text302(), StringTable.Text480(), StringTable.Text476()})
        Me.FieldTypeComboBox.Location = New System.Drawing.Point(76, 34)
        Me.FieldTypeComboBox.Name = StringTable.Text640()
        Me.FieldTypeComboBox.Size = New System.Drawing.Size(277, 21)
        Me.FieldTypeComboBox.Sorted = True
        Me.FieldTypeComboBox.TabIndex = 8
        '
        'MappingGrid
        '
        Me.MappingGrid.AllowUserToAddRows = False
        Me.MappingGrid.AllowUserToDeleteRows = False
        Me.MappingGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MappingGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MappingGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.TypeColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.MenuBar
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MappingGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.MappingGrid.Location = New System.Drawing.Point(10, 91)
        Me.MappingGrid.MultiSelect = False
        Me.MappingGrid.Name = StringTable.Text641()
        Me.MappingGrid.ReadOnly = True
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.MenuBar
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MappingGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.MappingGrid.RowHeadersVisible = False
        Me.MappingGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MappingGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.MappingGrid.Size = New System.Drawing.Size(343, 109)
        Me.MappingGrid.TabIndex = 13
        '
        'NameColumn
        '
        Me.NameColumn.HeaderText = StringTable.Text642()
        Me.NameColumn.Name = StringTable.Text643()
        Me.NameColumn.ReadOnly = True
        Me.NameColumn.Width = 170
        '
        'FieldTypeLabel
        '
        Me.FieldTypeLabel.AutoSize = True
        Me.FieldTypeLabel.Location = New System.Drawing.Point(7, 37)
        Me.FieldTypeLabel.Name = "Label2"
        Me.FieldTypeLabel.Size = New System.Drawing.Size(35, 13)
        Me.FieldTypeLabel.TabIndex = 9
        Me.FieldTypeLabel.Text = StringTable.Text644()
        '
        'FieldNameTextBox
        '
        Me.FieldNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FieldNameTextBox.Location = New System.Drawing.Point(76, 8)
        Me.FieldNameTextBox.Name = StringTable.Text645()
        Me.FieldNameTextBox.Size = New System.Drawing.Size(277, 21)
        Me.FieldNameTextBox.TabIndex = 6
        '
        'FieldMappingForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(360, 240)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.FieldNameLabel)
        Me.Controls.Add(Me.FieldTypeComboBox)
        Me.Controls.Add(Me.MappingGrid)
        Me.Controls.Add(Me.FieldTypeLabel)
        Me.Controls.Add(Me.FieldNameTextBox)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.Text646()
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.Text629()
        CType(Me.MappingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents FieldNameLabel As System.Windows.Forms.Label
    Friend WithEvents TypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FieldTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MappingGrid As System.Windows.Forms.DataGridView
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FieldTypeLabel As System.Windows.Forms.Label
    Friend WithEvents FieldNameTextBox As System.Windows.Forms.TextBox

End Class
