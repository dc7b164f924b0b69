Namespace Tasks
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskTypeDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskTypeDialog))
        Me.BannerLabel = New System.Windows.Forms.Label()
        Me.CancelDialogButton = New System.Windows.Forms.Button()
        Me.BannerPanel = New System.Windows.Forms.Panel()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.ContainerPanel = New System.Windows.Forms.Panel()
        Me.TaskOptionPanel = New System.Windows.Forms.Panel()
        Me.FooterGroup = New System.Windows.Forms.GroupBox()
        Me.OptionsGroup = New System.Windows.Forms.GroupBox()
        Me.AdvancedLabel = New System.Windows.Forms.Label()
        Me.BulkOption = New System.Windows.Forms.RadioButton()
        Me.BatchDescLabel = New System.Windows.Forms.Label()
        Me.FilesOption = New System.Windows.Forms.RadioButton()
        Me.BulkOptionsPanel = New System.Windows.Forms.Panel()
        Me.BulkDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeadingLabel = New System.Windows.Forms.Label()
        Me.SiteOption = New System.Windows.Forms.RadioButton()
        Me.ListOption = New System.Windows.Forms.RadioButton()
        Me.SiteCollectionOption = New System.Windows.Forms.RadioButton()
        Me.FolderOption = New System.Windows.Forms.RadioButton()
        Me.ImportFilesDescLabel = New System.Windows.Forms.Label()
        Me.BatchOption = New System.Windows.Forms.RadioButton()
        Me.TaskTypeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.BannerPanel.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
        Me.ContainerPanel.SuspendLayout()
        Me.TaskOptionPanel.SuspendLayout()
        Me.OptionsGroup.SuspendLayout()
        Me.BulkOptionsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BannerLabel
        '
        Me.BannerLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BannerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerLabel.Location = New System.Drawing.Point(0, 0)
        Me.BannerLabel.Name = "BannerLabel"
        Me.BannerLabel.Size = New System.Drawing.Size(459, 31)
        Me.BannerLabel.TabIndex = 0
        Me.BannerLabel.Text = "Choose what you want to do."
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelDialogButton.Location = New System.Drawing.Point(384, 5)
        Me.CancelDialogButton.Name = "cmdCancel"
        Me.CancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelDialogButton.TabIndex = 3
        Me.CancelDialogButton.Text = "Cancel"
        '
        'BannerPanel
        '
        Me.BannerPanel.Controls.Add(Me.BannerLabel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(5, 5)
        Me.BannerPanel.Name = "BannerPanel"
        Me.BannerPanel.Size = New System.Drawing.Size(459, 31)
        Me.BannerPanel.TabIndex = 45
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OKButton.Location = New System.Drawing.Point(304, 5)
        Me.OKButton.Name = "cmdOK"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 2
        Me.OKButton.Text = "Next >"
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.CancelDialogButton)
        Me.ActionPanel.Controls.Add(Me.OKButton)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ActionPanel.Location = New System.Drawing.Point(5, 365)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(459, 32)
        Me.ActionPanel.TabIndex = 43
        '
        'ContainerPanel
        '
        Me.ContainerPanel.Controls.Add(Me.TaskOptionPanel)
        Me.ContainerPanel.Controls.Add(Me.BannerPanel)
        Me.ContainerPanel.Controls.Add(Me.ActionPanel)
        Me.ContainerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContainerPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContainerPanel.Name = "ContainerPanel"
        Me.ContainerPanel.Padding = New System.Windows.Forms.Padding(5)
        Me.ContainerPanel.Size = New System.Drawing.Size(469, 402)
        Me.ContainerPanel.TabIndex = 1
        '
        'TaskOptionPanel
        '
        Me.TaskOptionPanel.Controls.Add(Me.FooterGroup)
        Me.TaskOptionPanel.Controls.Add(Me.AdvancedLabel)
        Me.TaskOptionPanel.Controls.Add(Me.OptionsGroup)
        Me.TaskOptionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TaskOptionPanel.Location = New System.Drawing.Point(5, 36)
        Me.TaskOptionPanel.Name = "TaskOptionPanel"
        Me.TaskOptionPanel.Size = New System.Drawing.Size(459, 329)
        Me.TaskOptionPanel.TabIndex = 46
        '
        'FooterGroup
        '
        Me.FooterGroup.Location = New System.Drawing.Point(5, 341)
        Me.FooterGroup.Name = "GroupBox2"
        Me.FooterGroup.Size = New System.Drawing.Size(449, 10)
        Me.FooterGroup.TabIndex = 13
        Me.FooterGroup.TabStop = False
        '
        'OptionsGroup
        '
        Me.OptionsGroup.Controls.Add(Me.NoteLabel)
        Me.OptionsGroup.Controls.Add(Me.BulkOption)
        Me.OptionsGroup.Controls.Add(Me.BatchDescLabel)
        Me.OptionsGroup.Controls.Add(Me.FilesOption)
        Me.OptionsGroup.Controls.Add(Me.BulkOptionsPanel)
        Me.OptionsGroup.Controls.Add(Me.ImportFilesDescLabel)
        Me.OptionsGroup.Controls.Add(Me.BatchOption)
        Me.OptionsGroup.Location = New System.Drawing.Point(5, 1)
        Me.OptionsGroup.Name = "GroupBox1"
        Me.OptionsGroup.Size = New System.Drawing.Size(449, 345)
        Me.OptionsGroup.TabIndex = 2
        Me.OptionsGroup.TabStop = False
        '
        'AdvancedLabel
        '
        Me.AdvancedLabel.AutoSize = True
        Me.AdvancedLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdvancedLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.AdvancedLabel.Location = New System.Drawing.Point(496, 132)
        Me.AdvancedLabel.Name = "Advanced"
        Me.AdvancedLabel.Size = New System.Drawing.Size(63, 13)
        Me.AdvancedLabel.TabIndex = 12
        Me.AdvancedLabel.Text = "Advanced"
        '
        'BulkOption
        '
        Me.BulkOption.AutoSize = True
        Me.BulkOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BulkOption.Location = New System.Drawing.Point(8, 127)
        Me.BulkOption.Name = "BulkMigrationOption"
        Me.BulkOption.Size = New System.Drawing.Size(284, 17)
        Me.BulkOption.TabIndex = 4
        Me.BulkOption.TabStop = True
        Me.BulkOption.Tag = "BulkLauncher/BulkMigrationOption"
        Me.BulkOption.Text = "XPlica Bulk Migration: Organize one or more instances of XPlica task sessions to " & _
            "run in parallel." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.BulkOption.UseVisualStyleBackColor = True
        '
        'BatchDescLabel
        '
        Me.BatchDescLabel.Location = New System.Drawing.Point(25, 93)
        Me.BatchDescLabel.Name = "BatchImportDescLabel"
        Me.BatchDescLabel.Size = New System.Drawing.Size(416, 31)
        Me.BatchDescLabel.TabIndex = 3
        Me.BatchDescLabel.Text = Global.App.Proxy.StringTable.LoadString511()
        '
        'FilesOption
        '
        Me.FilesOption.AutoSize = True
        Me.FilesOption.Checked = True
        Me.FilesOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilesOption.Location = New System.Drawing.Point(8, 16)
        Me.FilesOption.Name = "ExportBrowseOption"
        Me.FilesOption.Size = New System.Drawing.Size(345, 17)
        Me.FilesOption.TabIndex = 0
        Me.FilesOption.TabStop = True
        Me.FilesOption.Tag = "BulkLauncher/ExportBrowseOption"
        Me.FilesOption.Text = "List of task files: With a simple text file, add paths to multiple task files to " & _
            "run all of these tasks serially."
        Me.FilesOption.UseVisualStyleBackColor = True
        '
        'BulkOptionsPanel
        '
        Me.BulkOptionsPanel.Controls.Add(Me.BulkDescriptionLabel)
        Me.BulkOptionsPanel.Controls.Add(Me.HeadingLabel)
        Me.BulkOptionsPanel.Controls.Add(Me.SiteOption)
        Me.BulkOptionsPanel.Controls.Add(Me.ListOption)
        Me.BulkOptionsPanel.Controls.Add(Me.SiteCollectionOption)
        Me.BulkOptionsPanel.Controls.Add(Me.FolderOption)
        Me.BulkOptionsPanel.Enabled = False
        Me.BulkOptionsPanel.Location = New System.Drawing.Point(6, 167)
        Me.BulkOptionsPanel.Name = "Panel3"
        Me.BulkOptionsPanel.Size = New System.Drawing.Size(435, 159)
        Me.BulkOptionsPanel.TabIndex = 11
        '
        'BulkDescriptionLabel
        '
        Me.BulkDescriptionLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BulkDescriptionLabel.Location = New System.Drawing.Point(22, 25)
        Me.BulkDescriptionLabel.Name = "lblBulkDescription"
        Me.BulkDescriptionLabel.Size = New System.Drawing.Size(413, 132)
        Me.BulkDescriptionLabel.TabIndex = 2
        Me.BulkDescriptionLabel.Text = resources.GetString("lblBulkDescription.Text")
        '
        'HeadingLabel
        '
        Me.HeadingLabel.AutoSize = True
        Me.HeadingLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeadingLabel.Location = New System.Drawing.Point(19, 3)
        Me.HeadingLabel.Name = "Label1"
        Me.HeadingLabel.Size = New System.Drawing.Size(48, 13)
        Me.HeadingLabel.TabIndex = 13
        Me.HeadingLabel.Text = "Execute:"
        '
        'SiteOption
        '
        Me.SiteOption.AutoSize = True
        Me.SiteOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SiteOption.Location = New System.Drawing.Point(176, 3)
        Me.SiteOption.Name = "SiteOption"
        Me.SiteOption.Size = New System.Drawing.Size(53, 17)
        Me.SiteOption.TabIndex = 12
        Me.SiteOption.Tag = "SiteBulk"
        Me.SiteOption.Text = "Sites"
        Me.SiteOption.UseVisualStyleBackColor = True
        '
        'ListOption
        '
        Me.ListOption.AutoSize = True
        Me.ListOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListOption.Location = New System.Drawing.Point(235, 3)
        Me.ListOption.Name = "ListOption"
        Me.ListOption.Size = New System.Drawing.Size(90, 17)
        Me.ListOption.TabIndex = 10
        Me.ListOption.Tag = "ListBulk"
        Me.ListOption.Text = "Document lists"
        Me.ListOption.UseVisualStyleBackColor = True
        '
        'SiteCollectionOption
        '
        Me.SiteCollectionOption.AutoSize = True
        Me.SiteCollectionOption.Checked = True
        Me.SiteCollectionOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SiteCollectionOption.Location = New System.Drawing.Point(73, 3)
        Me.SiteCollectionOption.Name = "SiteCollOption"
        Me.SiteCollectionOption.Size = New System.Drawing.Size(97, 17)
        Me.SiteCollectionOption.TabIndex = 11
        Me.SiteCollectionOption.TabStop = True
        Me.SiteCollectionOption.Tag = "SiteCollBulk"
        Me.SiteCollectionOption.Text = "Site collections"
        Me.SiteCollectionOption.UseVisualStyleBackColor = True
        '
        'FolderOption
        '
        Me.FolderOption.AutoSize = True
        Me.FolderOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FolderOption.Location = New System.Drawing.Point(331, 3)
        Me.FolderOption.Name = "FolderOption"
        Me.FolderOption.Size = New System.Drawing.Size(59, 17)
        Me.FolderOption.TabIndex = 5
        Me.FolderOption.Tag = "FolderBulk"
        Me.FolderOption.Text = "Folders"
        Me.FolderOption.UseVisualStyleBackColor = True
        '
        'ImportFilesDescLabel
        '
        Me.ImportFilesDescLabel.Location = New System.Drawing.Point(25, 36)
        Me.ImportFilesDescLabel.Name = "ImportFilesAndMetadataDescLabel"
        Me.ImportFilesDescLabel.Size = New System.Drawing.Size(418, 41)
        Me.ImportFilesDescLabel.TabIndex = 1
        Me.ImportFilesDescLabel.Text = "Perform bulk migration tasks with multiple instances of XPlica sessions using mul" & _
            "tiple XPlica.xp task files."
        '
        'BatchOption
        '
        Me.BatchOption.AutoSize = True
        Me.BatchOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BatchOption.Location = New System.Drawing.Point(8, 74)
        Me.BatchOption.Name = "ExportBatchOption"
        Me.BatchOption.Size = New System.Drawing.Size(421, 17)
        Me.BatchOption.TabIndex = 2
        Me.BatchOption.TabStop = True
        Me.BatchOption.Tag = "BulkLauncher/ExportBatchOption"
        Me.BatchOption.Text = "List of task sessions: Create a CSV file..."
        Me.BatchOption.UseVisualStyleBackColor = True
        '
        'TaskTypeImageList
        '
        Me.TaskTypeImageList.ImageStream = CType(resources.GetObject("TaskTypeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TaskTypeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TaskTypeImageList.Images.SetKeyName(0, "")
        Me.TaskTypeImageList.Images.SetKeyName(1, "")
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(25, 147)
        Me.NoteLabel.Name = "Label2"
        Me.NoteLabel.Size = New System.Drawing.Size(350, 13)
        Me.NoteLabel.TabIndex = 13
        Me.NoteLabel.Text = "Use when performing large operations, repetitive tasks, or when executing multiple" & _
            " export operations which save task sessions."
        '
        'TaskTypeDialog
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(469, 402)
        Me.Controls.Add(Me.ContainerPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BulkLauncher"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Bulk Launcher"
        Me.BannerPanel.ResumeLayout(False)
        Me.ActionPanel.ResumeLayout(False)
        Me.ContainerPanel.ResumeLayout(False)
        Me.TaskOptionPanel.ResumeLayout(False)
        Me.TaskOptionPanel.PerformLayout()
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        Me.BulkOptionsPanel.ResumeLayout(False)
        Me.BulkOptionsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BannerLabel As System.Windows.Forms.Label
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents BannerPanel As System.Windows.Forms.Panel
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents ContainerPanel As System.Windows.Forms.Panel
    Friend WithEvents TaskTypeImageList As System.Windows.Forms.ImageList
    Friend WithEvents TaskOptionPanel As System.Windows.Forms.Panel
    Friend WithEvents ImportFilesDescLabel As System.Windows.Forms.Label
    Friend WithEvents FilesOption As System.Windows.Forms.RadioButton
    Friend WithEvents BatchDescLabel As System.Windows.Forms.Label
    Friend WithEvents BatchOption As System.Windows.Forms.RadioButton
    Friend WithEvents BulkOption As System.Windows.Forms.RadioButton
    Friend WithEvents BulkOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents SiteOption As System.Windows.Forms.RadioButton
    Friend WithEvents ListOption As System.Windows.Forms.RadioButton
    Friend WithEvents SiteCollectionOption As System.Windows.Forms.RadioButton
    Friend WithEvents FolderOption As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedLabel As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel As System.Windows.Forms.Label
    Friend WithEvents FooterGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BulkDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label

End Class
End Namespace
