' A task-type picker dialog whose result is the Tag string of the chosen radio button. Bulk, Files
' and Batch share one handler that stores the checked button's Tag in taskType, enables the bulk
' sub-option panel only for Bulk, and unchecks the previously chosen button by hand. When the
' stored value is the bulk-migration value, SelectedTaskType returns the Tag of the checked
' sub-option instead. Hover handlers build multi-line tooltips, and each sub-option change
' rewrites the bulk description label. The constructor starts tracking from FilesOption and, for
' one evaluation licence type, disables the site-collection sub-option.
Option Strict On
Option Explicit On
Imports App.Proxy

Namespace Tasks
Public Class TaskTypeDialog

    Private optionToolTip As New ToolTip()
    Private lastOption As RadioButton = Nothing
    Private isUpdating As Boolean = False

    ''' <summary>
    ''' This default is returned until a tagged top-level option is checked.
    ''' </summary>
    Private taskType As String = "BulkLauncher/ExportBrowseOption"
    Public ReadOnly Property SelectedTaskType() As String
        Get
            ' Only the bulk-migration value is replaced by a sub-option's Tag. If none of the
            ' first three sub-options is checked, the result falls through to FolderOption's Tag.
            If Not taskType = "BulkLauncher/BulkMigrationOption" Then
                Return taskType
            Else
                If SiteCollectionOption.Checked Then
                    Return CType(SiteCollectionOption.Tag, String)
                ElseIf SiteOption.Checked Then
                    Return CType(SiteOption.Tag, String)
                ElseIf ListOption.Checked Then
                    Return CType(ListOption.Tag, String)
                Else
                    Return CType(FolderOption.Tag, String)
                End If
            End If
        End Get
    End Property

    Private Sub TaskOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BulkOption.CheckedChanged, FilesOption.CheckedChanged, BatchOption.CheckedChanged
        BulkOptionsPanel.Enabled = BulkOption.Checked
        Dim selectedOption As RadioButton = CType(sender, RadioButton)
        ' Unchecking lastOption below raises this handler again for that button. While isUpdating
        ' is set, that second call leaves taskType alone, so it keeps the newly chosen Tag.
        If Not selectedOption.Tag Is Nothing And Not isUpdating Then
            taskType = CType(selectedOption.Tag, String)
        End If

        If Not lastOption Is Nothing Then
            ' In the nested call, sender still equals lastOption because the swap happens only
            ' after the uncheck. So that call does nothing here and does not recurse.
            If Not selectedOption.Equals(lastOption) Then
                isUpdating = True
                lastOption.Checked = False
                lastOption = selectedOption
                isUpdating = False
            End If
        End If
    End Sub
    
    Private Sub SiteCollectionOption_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles SiteCollectionOption.MouseHover
        ' Clearing first means only this option's text stays on the tooltip.
        optionToolTip.RemoveAll()
        optionToolTip.SetToolTip(SiteCollectionOption, _TOKEN_ToolTip_Site7 & Environment.NewLine & _TOKEN_ToolTip_Site3)
    End Sub

    Private Sub SiteOption_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles SiteOption.MouseHover
        optionToolTip.RemoveAll()
        optionToolTip.SetToolTip(SiteOption, _TOKEN_ToolTip_Site4 & Environment.NewLine & _TOKEN_SiteDoc2 & Environment.NewLine & _TOKEN_ToolTip_Site5)
    End Sub

    Private Sub FolderOption_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles FolderOption.MouseHover
        optionToolTip.RemoveAll()
        optionToolTip.SetToolTip(FolderOption, _TOKEN_SubSite35 & Environment.NewLine & _TOKEN_ToolTip_Folder1 & Environment.NewLine & _TOKEN_ToolTip_Site3)
    End Sub

    Private Sub ListOption_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles ListOption.MouseHover
        optionToolTip.RemoveAll()
        optionToolTip.SetToolTip(ListOption, _TOKEN_ToolTip_Folder4 & Environment.NewLine & _TOKEN_ToolTip_List1 & Environment.NewLine & StringTable.LoadString498() & Environment.NewLine & _TOKEN_ToolTip_List2)
    End Sub

    Private Sub ImportFilesDescLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportFilesDescLabel.Click
        ' Clicking the description label checks the radio button, which runs the shared selection
        ' handler.
        FilesOption.Checked = True
    End Sub

    Private Sub BatchDescLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BatchDescLabel.Click
        BatchOption.Checked = True
    End Sub

    Private Sub BulkDescLabel_Click(ByVal sender As Object, ByVal e As EventArgs)
        BulkOption.Checked = True
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' This must follow InitializeComponent so the control exists. From then on lastOption is
        ' never Nothing, so the uncheck logic runs on every later selection.
        lastOption = FilesOption
        ' Setting SiteOption.Checked gives the bulk sub-options a checked choice other than the
        ' disabled site-collection button.
        If Gauges.Licensing.EvalType = CType(1, Pelvera.Windows.Application.Usage.EvalTypeEnum) Then
            SiteCollectionOption.Enabled = False
            SiteOption.Checked = True
        End If
    End Sub

    Private Sub SiteOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SiteOption.CheckedChanged
        BulkDescriptionLabel.Text = String.Empty
        ' The format string gets Environment.NewLine as its argument, so any {0} in it becomes a
        ' line break.
        BulkDescriptionLabel.Text = String.Format(_TOKEN_BulkLauncher_SiteBulk, Environment.NewLine)
    End Sub

    Private Sub ListOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListOption.CheckedChanged
        BulkDescriptionLabel.Text = String.Empty
        BulkDescriptionLabel.Text = String.Format(_TOKEN_BulkLauncher_ListBulk, Environment.NewLine)
    End Sub

    Private Sub FolderOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FolderOption.CheckedChanged
        BulkDescriptionLabel.Text = String.Empty
        BulkDescriptionLabel.Text = String.Format(_TOKEN_BulkLauncher_FolderBulk, Environment.NewLine)
    End Sub

    Private Sub SiteCollectionOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SiteCollectionOption.CheckedChanged
        BulkDescriptionLabel.Text = String.Empty
        BulkDescriptionLabel.Text = String.Format(_TOKEN_BulkLauncher_SiteCollBulk, Environment.NewLine)
    End Sub

End Class
End Namespace
