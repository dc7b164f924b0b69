Namespace Proxy
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form
    Implements FormHostContracts.IFormHost, FormHostContracts.IDocumentView, FormHostContracts.IFormLayout, FormHostContracts.IBusyAware, HostContracts.IHostedForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents ListContextMenu As System.Windows.Forms.ContextMenuStrip

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolbarSpacerButton = New System.Windows.Forms.ToolStripButton()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.MainToolbar = New System.Windows.Forms.ToolStrip()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.ToolbarOpenButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSaveButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarNewButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarDeleteButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarRefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSearchButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarExportButton = New System.Windows.Forms.ToolStripButton()
        Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileOpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileSaveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileMenuDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.FileExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenuDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.EditCopyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditPasteDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.EditPasteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewRefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenuDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewZoomMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsOptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenuDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpAboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenuDivider = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpUpdateMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpSupportDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpDocsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.OuterSplitter = New System.Windows.Forms.SplitContainer()
        Me.InnerSplitter = New System.Windows.Forms.SplitContainer()
        Me.DetailSplitter = New System.Windows.Forms.SplitContainer()
        Me.SecondaryToolbar = New System.Windows.Forms.ToolStrip()
        Me.ToolbarTitleLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ToolbarPrintButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarHelpButton = New System.Windows.Forms.ToolStripButton()
        Me.NavigationToolbar = New System.Windows.Forms.ToolStrip()
        Me.NavigationLabel = New System.Windows.Forms.ToolStripLabel()
        Me.FileListView = New System.Windows.Forms.ListView()
        Me.ListToolbar = New System.Windows.Forms.ToolStrip()
        Me.PathToolbar = New System.Windows.Forms.ToolStrip()
        Me.PathLabel = New System.Windows.Forms.ToolStripLabel()
        Me.NotesTextBox = New System.Windows.Forms.RichTextBox()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.FooterLabel = New System.Windows.Forms.ToolStripLabel()
        Me.FooterButton = New System.Windows.Forms.ToolStripButton()
        Me.RecordsGrid = New Dialogs.HistoryGrid()
        Me.LeftPanel = New System.Windows.Forms.Panel()
        Me.RightPanel = New System.Windows.Forms.Panel()
        Me.PreviewBrowser = New System.Windows.Forms.WebBrowser()
        Me.PreviewRefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextButton = New System.Windows.Forms.ToolStripButton()
        Me.ContextCopyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextDeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextRenameMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextFooterDivider = New System.Windows.Forms.ToolStripSeparator()
        Me.TrayMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrayButton = New System.Windows.Forms.ToolStripButton()
        Me.TrayIconButton = New System.Windows.Forms.ToolStripButton()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SizeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SelectedColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PathColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TagColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        Me.ToolbarSpacerButton.Name = "ToolbarSpacerButton"
        Me.ToolbarSpacerButton.Text = "ToolbarSpacerButton"
        Me.MainMenu.Name = "MainMenu"
        Me.MainToolbar.Name = "MainToolbar"
        Me.StatusBar.Name = "StatusBar"
        Me.ToolbarOpenButton.Name = "ToolbarOpenButton"
        Me.ToolbarOpenButton.Text = "ToolbarOpenButton"
        Me.ToolbarSaveButton.Name = "ToolbarSaveButton"
        Me.ToolbarSaveButton.Text = "ToolbarSaveButton"
        Me.ToolbarNewButton.Name = "ToolbarNewButton"
        Me.ToolbarNewButton.Text = "ToolbarNewButton"
        Me.ToolbarDeleteButton.Name = "ToolbarDeleteButton"
        Me.ToolbarDeleteButton.Text = "ToolbarDeleteButton"
        Me.ToolbarRefreshButton.Name = "ToolbarRefreshButton"
        Me.ToolbarRefreshButton.Text = "ToolbarRefreshButton"
        Me.ToolbarSearchButton.Name = "ToolbarSearchButton"
        Me.ToolbarSearchButton.Text = "ToolbarSearchButton"
        Me.ToolbarExportButton.Name = "ToolbarExportButton"
        Me.ToolbarExportButton.Text = "ToolbarExportButton"
        Me.FileMenuItem.Name = "FileMenuItem"
        Me.FileMenuItem.Text = "FileMenuItem"
        Me.FileOpenMenuItem.Name = "FileOpenMenuItem"
        Me.FileOpenMenuItem.Text = "FileOpenMenuItem"
        Me.FileSaveMenuItem.Name = "FileSaveMenuItem"
        Me.FileSaveMenuItem.Text = "FileSaveMenuItem"
        Me.FileMenuDivider.Name = "FileMenuDivider"
        Me.FileExitMenuItem.Name = "FileExitMenuItem"
        Me.FileExitMenuItem.Text = "FileExitMenuItem"
        Me.EditMenuItem.Name = "EditMenuItem"
        Me.EditMenuItem.Text = "EditMenuItem"
        Me.EditMenuDivider.Name = "EditMenuDivider"
        Me.EditCopyMenuItem.Name = "EditCopyMenuItem"
        Me.EditCopyMenuItem.Text = "EditCopyMenuItem"
        Me.EditPasteDivider.Name = "EditPasteDivider"
        Me.EditPasteMenuItem.Name = "EditPasteMenuItem"
        Me.EditPasteMenuItem.Text = "EditPasteMenuItem"
        Me.ViewMenuItem.Name = "ViewMenuItem"
        Me.ViewMenuItem.Text = "ViewMenuItem"
        Me.ViewRefreshMenuItem.Name = "ViewRefreshMenuItem"
        Me.ViewRefreshMenuItem.Text = "ViewRefreshMenuItem"
        Me.ViewMenuDivider.Name = "ViewMenuDivider"
        Me.ViewZoomMenuItem.Name = "ViewZoomMenuItem"
        Me.ViewZoomMenuItem.Text = "ViewZoomMenuItem"
        Me.ToolsMenuItem.Name = "ToolsMenuItem"
        Me.ToolsMenuItem.Text = "ToolsMenuItem"
        Me.ToolsOptionsMenuItem.Name = "ToolsOptionsMenuItem"
        Me.ToolsOptionsMenuItem.Text = "ToolsOptionsMenuItem"
        Me.ToolsMenuDivider.Name = "ToolsMenuDivider"
        Me.HelpMenuItem.Name = "HelpMenuItem"
        Me.HelpMenuItem.Text = "HelpMenuItem"
        Me.HelpAboutMenuItem.Name = "HelpAboutMenuItem"
        Me.HelpAboutMenuItem.Text = "HelpAboutMenuItem"
        Me.HelpMenuDivider.Name = "HelpMenuDivider"
        Me.HelpMenuDivider.Text = "HelpMenuDivider"
        Me.HelpUpdateMenuItem.Name = "HelpUpdateMenuItem"
        Me.HelpUpdateMenuItem.Text = "HelpUpdateMenuItem"
        Me.HelpSupportDivider.Name = "HelpSupportDivider"
        Me.HelpDocsMenuItem.Name = "HelpDocsMenuItem"
        Me.HelpDocsMenuItem.Text = "HelpDocsMenuItem"
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Text = "StatusLabel"
        Me.MainPanel.Name = "MainPanel"
        Me.OuterSplitter.Name = "OuterSplitter"
        Me.InnerSplitter.Name = "InnerSplitter"
        Me.DetailSplitter.Name = "DetailSplitter"
        Me.SecondaryToolbar.Name = "SecondaryToolbar"
        Me.ToolbarTitleLabel.Name = "ToolbarTitleLabel"
        Me.ToolbarTitleLabel.Text = "ToolbarTitleLabel"
        Me.ToolbarPrintButton.Name = "ToolbarPrintButton"
        Me.ToolbarPrintButton.Text = "ToolbarPrintButton"
        Me.ToolbarHelpButton.Name = "ToolbarHelpButton"
        Me.ToolbarHelpButton.Text = "ToolbarHelpButton"
        Me.NavigationToolbar.Name = "NavigationToolbar"
        Me.NavigationLabel.Name = "NavigationLabel"
        Me.NavigationLabel.Text = "NavigationLabel"
        Me.FileListView.Name = "FileListView"
        Me.ListToolbar.Name = "ListToolbar"
        Me.PathToolbar.Name = "PathToolbar"
        Me.PathLabel.Name = "PathLabel"
        Me.PathLabel.Text = "PathLabel"
        Me.NotesTextBox.Name = "NotesTextBox"
        Me.FooterLabel.Name = "FooterLabel"
        Me.FooterLabel.Text = "FooterLabel"
        Me.FooterButton.Name = "FooterButton"
        Me.FooterButton.Text = "FooterButton"
        Me.RecordsGrid.Name = "RecordsGrid"
        Me.LeftPanel.Name = "LeftPanel"
        Me.RightPanel.Name = "RightPanel"
        Me.PreviewBrowser.Name = "PreviewBrowser"
        Me.PreviewRefreshButton.Name = "PreviewRefreshButton"
        Me.PreviewRefreshButton.Text = "PreviewRefreshButton"
        Me.ContextMenuItem.Name = "ContextMenuItem"
        Me.ContextMenuItem.Text = "ContextMenuItem"
        Me.ContextButton.Name = "ContextButton"
        Me.ContextButton.Text = "ContextButton"
        Me.ContextCopyMenuItem.Name = "ContextCopyMenuItem"
        Me.ContextCopyMenuItem.Text = "ContextCopyMenuItem"
        Me.ContextDivider.Name = "ContextDivider"
        Me.ContextDeleteMenuItem.Name = "ContextDeleteMenuItem"
        Me.ContextDeleteMenuItem.Text = "ContextDeleteMenuItem"
        Me.ContextRenameMenuItem.Name = "ContextRenameMenuItem"
        Me.ContextRenameMenuItem.Text = "ContextRenameMenuItem"
        Me.ContextFooterDivider.Name = "ContextFooterDivider"
        Me.TrayMenuItem.Name = "TrayMenuItem"
        Me.TrayMenuItem.Text = "TrayMenuItem"
        Me.TrayButton.Name = "TrayButton"
        Me.TrayButton.Text = "TrayButton"
        Me.TrayIconButton.Name = "TrayIconButton"
        Me.TrayIconButton.Text = "TrayIconButton"
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.HeaderText = "NameColumn"
        Me.SizeColumn.Name = "SizeColumn"
        Me.SizeColumn.HeaderText = "SizeColumn"
        Me.DateColumn.Name = "DateColumn"
        Me.DateColumn.HeaderText = "DateColumn"
        Me.TypeColumn.Name = "TypeColumn"
        Me.TypeColumn.HeaderText = "TypeColumn"
        Me.SelectedColumn.Name = "SelectedColumn"
        Me.SelectedColumn.HeaderText = "SelectedColumn"
        Me.PathColumn.Name = "PathColumn"
        Me.PathColumn.HeaderText = "PathColumn"
        Me.TagColumn.Name = "TagColumn"
        Me.TagColumn.HeaderText = "TagColumn"
        '
        'MainMenu
        '
        Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileOpenMenuItem, Me.FileSaveMenuItem, Me.FileMenuDivider, Me.FileExitMenuItem})
        Me.EditMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditCopyMenuItem, Me.EditPasteDivider, Me.EditPasteMenuItem, Me.EditMenuDivider})
        Me.ViewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewRefreshMenuItem, Me.ViewMenuDivider, Me.ViewZoomMenuItem})
        Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsOptionsMenuItem, Me.ToolsMenuDivider})
        Me.HelpMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpDocsMenuItem, Me.HelpSupportDivider, Me.HelpUpdateMenuItem, Me.HelpMenuDivider, Me.HelpAboutMenuItem})
        Me.HelpMenuDivider.Enabled = False
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.EditMenuItem, Me.ViewMenuItem, Me.ToolsMenuItem, Me.HelpMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Size = New System.Drawing.Size(900, 24)
        '
        'MainToolbar
        '
        Me.MainToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarNewButton, Me.ToolbarOpenButton, Me.ToolbarSaveButton, Me.ToolbarDeleteButton, Me.ToolbarSpacerButton, Me.ToolbarRefreshButton, Me.ToolbarSearchButton, Me.ToolbarExportButton})
        Me.MainToolbar.Location = New System.Drawing.Point(0, 24)
        Me.MainToolbar.Size = New System.Drawing.Size(900, 25)
        Me.ToolbarSpacerButton.Enabled = False
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.StatusBar.Location = New System.Drawing.Point(0, 578)
        Me.StatusBar.Size = New System.Drawing.Size(900, 22)
        Me.StatusLabel.Text = String.Empty
        '
        'ListContextMenu
        '
        Me.ListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuItem, Me.ContextCopyMenuItem, Me.ContextDivider, Me.ContextDeleteMenuItem, Me.ContextRenameMenuItem, Me.ContextFooterDivider, Me.TrayMenuItem})
        Me.ListContextMenu.Name = "ListContextMenu"
        '
        'SmallImageList, LargeImageList: image 0 for a task file, image 1 for a folder
        '
        Me.SmallImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.SmallImageList.Images.AddRange(New System.Drawing.Image() {New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16)})
        Me.LargeImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageList.Images.AddRange(New System.Drawing.Image() {New System.Drawing.Bitmap(32, 32), New System.Drawing.Bitmap(32, 32)})
        '
        'LeftPanel: navigation bar, file list and list toolbar
        '
        Me.NavigationToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NavigationLabel})
        Me.NavigationToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FileListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileListView.View = System.Windows.Forms.View.List
        Me.FileListView.MultiSelect = False
        Me.FileListView.HideSelection = False
        Me.FileListView.SmallImageList = Me.SmallImageList
        Me.FileListView.LargeImageList = Me.LargeImageList
        Me.FileListView.ContextMenuStrip = Me.ListContextMenu
        Me.ListToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextButton, Me.TrayButton, Me.TrayIconButton})
        Me.ListToolbar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LeftPanel.Controls.Add(Me.FileListView)
        Me.LeftPanel.Controls.Add(Me.NavigationToolbar)
        Me.LeftPanel.Controls.Add(Me.ListToolbar)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftPanel.Padding = New System.Windows.Forms.Padding(1)
        '
        'RecordsGrid: the run-history tree, with the title bar above it
        '
        Me.SecondaryToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarTitleLabel, Me.ToolbarPrintButton, Me.ToolbarHelpButton})
        Me.SecondaryToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectedColumn.ReadOnly = True
        Me.RecordsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.SizeColumn, Me.DateColumn, Me.TypeColumn, Me.SelectedColumn, Me.PathColumn, Me.TagColumn})
        Me.RecordsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecordsGrid.AllowUserToAddRows = False
        Me.RecordsGrid.AllowUserToDeleteRows = False
        Me.RecordsGrid.ReadOnly = True
        Me.RecordsGrid.MultiSelect = False
        Me.RecordsGrid.RowHeadersVisible = False
        Me.RecordsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'RightPanel: path bar and notes; the preview and its footer bar below
        '
        Me.PathToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PathLabel})
        Me.PathToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.NotesTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NotesTextBox.ReadOnly = True
        Me.RightPanel.Controls.Add(Me.NotesTextBox)
        Me.RightPanel.Controls.Add(Me.PathToolbar)
        Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPanel.Padding = New System.Windows.Forms.Padding(1)
        Me.PreviewBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewBrowser.Visible = False
        Me.ToolbarSpacerButton.Visible = False
        '
        'Splitters: list | (history / (notes | preview))
        '
        Me.DetailSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailSplitter.Panel1.Controls.Add(Me.RightPanel)
        Me.DetailSplitter.Panel2.Controls.Add(Me.PreviewBrowser)
        Me.DetailSplitter.Panel2Collapsed = True
        Me.InnerSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.InnerSplitter.Panel1.Controls.Add(Me.RecordsGrid)
        Me.InnerSplitter.Panel1.Controls.Add(Me.SecondaryToolbar)
        Me.InnerSplitter.Panel2.Controls.Add(Me.DetailSplitter)
        Me.OuterSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplitter.Panel1.Controls.Add(Me.LeftPanel)
        Me.OuterSplitter.Panel2.Controls.Add(Me.InnerSplitter)
        Me.MainPanel.Controls.Add(Me.OuterSplitter)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FooterLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PreviewRefreshButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PathToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreviewRefreshButton, Me.FooterButton, Me.FooterLabel})
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 5000
        Me.RefreshTimer.Enabled = True
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.MainToolbar)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.StatusBar)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "MainForm"
        Me.Text = "MainForm"
        '
        'Handlers
        '
        AddHandler Me.Load, AddressOf Me.OnRefreshTick
        AddHandler Me.FileOpenMenuItem.Click, AddressOf Me.OnFileOpenClick
        AddHandler Me.PreviewRefreshButton.Click, AddressOf Me.OnPreviewRefreshClick
        AddHandler Me.FileExitMenuItem.Click, Sub() Me.Close()
        AddHandler Me.FileListView.MouseDown, AddressOf Me.OnListMouseDown
        AddHandler Me.FileListView.Click, AddressOf Me.OnOpenItemClick
        AddHandler Me.FileListView.KeyDown, AddressOf Me.OnOpenItemKeyDown
        AddHandler Me.FileListView.DoubleClick, AddressOf Me.OnConfirmClick
        AddHandler Me.ToolbarOpenButton.MouseDown, AddressOf Me.OnListMouseDown
        AddHandler Me.ToolbarOpenButton.Click, AddressOf Me.OnOpenItemClick
        AddHandler Me.ToolbarSaveButton.MouseDown, AddressOf Me.TrackLeftButtonDown
        AddHandler Me.ToolbarSaveButton.Click, AddressOf Me.OnConfirmClick
        AddHandler Me.MainToolbar.KeyDown, AddressOf Me.OnEnterKeyDown
        AddHandler Me.ToolbarDeleteButton.Click, AddressOf Me.OnDeleteClick
        AddHandler Me.ContextDeleteMenuItem.Click, AddressOf Me.OnDeleteClick
        AddHandler Me.ToolbarExportButton.Click, AddressOf Me.OnExportClick
        AddHandler Me.ToolbarRefreshButton.Click, AddressOf Me.OnRefreshTick
        AddHandler Me.ViewRefreshMenuItem.Click, AddressOf Me.OnRefreshTick
        AddHandler Me.RefreshTimer.Tick, AddressOf Me.OnRefreshTick
        AddHandler Me.HelpAboutMenuItem.Click, AddressOf Me.OnShowAboutClick
        AddHandler Me.RecordsGrid.MouseDown, AddressOf Me.OnRecordMouseDown
        AddHandler Me.RecordsGrid.KeyDown, AddressOf Me.OnRecordEnterKeyDown
        AddHandler Me.RecordsGrid.CellClick, AddressOf Me.OnCellClick
        AddHandler Me.RecordsGrid.CurrentCellChanged, AddressOf Me.OnCurrentRowChanged
        AddHandler Me.RecordsGrid.SelectionChanged, AddressOf Me.OnSelectionChanged
        AddHandler Me.RecordsGrid.RowSelected, AddressOf Me.OnRowSelected
        AddHandler Me.RecordsGrid.GridResized, AddressOf Me.OnGridResize
        AddHandler Me.LeftPanel.Paint, AddressOf Me.PaintLeftPanelBorder
        AddHandler Me.RightPanel.Paint, AddressOf Me.PaintRightPanelBorder
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub


End Class
End Namespace
