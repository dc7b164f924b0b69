' A dialog for editing field name and type pairs stored in the ScopeEntries of a SearchSettings
' object. When the form is shown, it fills the grid from the entries that have a label. Add either
' appends a row or changes the type of an existing row, after checking the name against a list the
' caller supplies through FieldNames. OK clears the entries and rebuilds them from the grid rows
' in order. FieldNames should be set before Add is used, or no name is blocked.
Imports TextResources
Imports Pelvera.Office.Resources

Public Class FieldMappingForm

    ''' <summary>
    ''' The settings object passed to the constructor, read when the form is shown and overwritten
    ''' on OK.
    ''' </summary>
    Private searchSettings As SearchSettings

#Region " Private Control Variables. "

    ''' <summary>
    ''' Names that Add refuses; it starts empty and is replaced by the FieldNames setter.
    ''' </summary>
    Dim existingFieldNames As New List(Of String)

#End Region

    Sub New(ByVal settings As SearchSettings)

        ' This method is required by the Windows Form Designer.
        Me.InitializeComponent()

        searchSettings = settings
    End Sub

    ''' <summary>
    ''' Compares the trimmed box text to each blocked name, ignoring case under the invariant
    ''' culture, so " Title " matches "title". An empty list gives False.
    ''' </summary>
    Public Function IsFieldNameDuplicate() As Boolean
        Try
            If existingFieldNames.Count > 0 Then
                For Each item As String In existingFieldNames
                    If String.Compare(item, FieldNameTextBox.Text.Trim, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                        Return True
                    End If
                Next

            Else
                Return False

            End If
        Catch exp As Exception

            ResourceManager.GetInstance.WriteToLog(StringTable.Text629(), StringTable.Text635(), exp.Message)
            Return False
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Looks for an exact, case-sensitive match in column 0 of each row. Any exception during the
    ''' scan is logged and the result is False.
    ''' </summary>
    Public Function ContainsFieldName(ByVal item As String, ByVal grid As DataGridView) As Boolean
        Try
            For i As Integer = 0 To grid.Rows.Count - 1
                If (grid.Item(0, i).Value.Equals(item)) Then
                    Return True
                End If
            Next
        Catch exp As Exception
            ResourceManager.GetInstance.WriteToLog(StringTable.Text629(), StringTable.Text634(), exp.Message)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Only the first row whose name equals the trimmed box text exactly gets the new type.
    ''' </summary>
    Public Sub UpdateExistingRow(ByVal grid As DataGridView)

        ' Uses an exact Equals comparison, which is case-sensitive, like the check in
        ' ContainsFieldName.
        For i As Integer = 0 To grid.Rows.Count - 1
            If (grid.Rows.Item(i).Cells(0).Value.Equals(FieldNameTextBox.Text.Trim)) Then
                grid.Rows.Item(i).Cells(1).Value = FieldTypeComboBox.Text
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the current row and moves the selection only when the removed row was the last one.
    ''' </summary>
    Private Sub Remove(ByVal grid As DataGridView)
        Dim selectedRow As DataGridViewRow = grid.CurrentRow
        If selectedRow Is Nothing Then
            Return
        End If

        Dim selectedRowIndex As Integer = selectedRow.Index
        grid.Rows.RemoveAt(selectedRowIndex)
        Dim lastRowIndex As Integer = grid.Rows.GetLastRow(DataGridViewElementStates.None)
        ' For example, with 3 rows, removing index 2 makes the last row index 1, and since 2 > 1,
        ' row 1 is selected. Removing index 0 leaves the selection to the grid.
        Dim shouldSelectRow As Boolean = (lastRowIndex <> -1) AndAlso (selectedRowIndex > lastRowIndex)
        Dim preCondition As Boolean = shouldSelectRow And (lastRowIndex < grid.Rows.Count)
        If preCondition Then
            grid.Rows(lastRowIndex).Selected = True
        End If
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click

        Dim exist As Boolean = False

        Try
            Dim fieldName As String = FieldNameTextBox.Text.Trim
            If Not String.IsNullOrEmpty(fieldName) Then
                ' Blocked names are checked before the grid; a blocked name clears the box and
                ' shows a warning.
                If IsFieldNameDuplicate() = False Then
                    exist = ContainsFieldName(fieldName, MappingGrid)
                    If exist = False Then
                        MappingGrid.Rows.Add(FieldNameTextBox.Text, FieldTypeComboBox.Text)
                        FieldNameTextBox.Text = ""
                        ' Resets the type box to the same default that Shown sets.
                        FieldTypeComboBox.Text = StringTable.Text476()

                        If (MappingGrid.Rows.Count > 0) Then
                            ' Gives the new row the same height that Load applies to rows already
                            ' in the grid.
                            MappingGrid.Rows(MappingGrid.Rows.Count - 1).Height = 18
                        End If
                    Else
                        ' The name is already in the grid, so only its type changes and no row is
                        ' added.
                        UpdateExistingRow(MappingGrid)
                    End If
                    ' Keeps Remove enabled only while the grid has rows, here and after Remove and
                    ' Shown.
                    RemoveButton.Enabled = (MappingGrid.Rows.Count > 0)
                    FieldNameTextBox.Text = ""
                Else
                    FieldNameTextBox.Text = ""
                    MessageBox.Show(StringTable.Text631(), ResourceManager.GetInstance.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(StringTable.Text632(), ResourceManager.GetInstance.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                FieldNameTextBox.Focus()
            End If
        Catch exp As Exception
            ResourceManager.GetInstance.WriteToLog(StringTable.Text629(), StringTable.Text633(), exp.Message)
        End Try

    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveButton.Click
        Remove(MappingGrid)
        RemoveButton.Enabled = (MappingGrid.Rows.Count > 0)
    End Sub

    Private Sub FieldMappingForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If MappingGrid.Rows.Count > 0 Then
            For m As Integer = 0 To MappingGrid.Rows.Count - 1
                MappingGrid.Rows.Item(m).Height = 18
            Next
        End If

    End Sub

    Private Sub FieldMappingForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        FieldTypeComboBox.Text = StringTable.Text476()

        Try

            For Each entry As ScopeEntry In searchSettings.ScopeEntries

                ' Entries with an empty label are left out of the grid, so OK drops them when it
                ' rebuilds the list.
                If Not String.IsNullOrEmpty(entry.Label) Then
                    MappingGrid.Rows.Add(entry.Label, entry.Value)
                End If
            Next

            MappingGrid.Refresh()

            RemoveButton.Enabled = (MappingGrid.Rows.Count > 0)

        Catch exp As Exception
            ResourceManager.GetInstance.WriteToLog(StringTable.Text629(), StringTable.Text630(), exp.Message)
        End Try

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        Dim i As Integer
        Try
            i = 0
            ' Clearing first makes the entries match the grid exactly, including removed rows and
            ' their order.
            searchSettings.ScopeEntries.Clear()
            For i = 0 To MappingGrid.Rows.Count - 1
                searchSettings.ScopeEntries.Add(New ScopeEntry(CStr(MappingGrid.Rows(i).Cells(0).Value), CStr(MappingGrid.Rows(i).Cells(1).Value)))

            Next
        Catch exp As Exception
            ResourceManager.GetInstance.WriteToLog(StringTable.Text629(), StringTable.Text292(), exp.Message)
        End Try
    End Sub

    Private Sub FieldNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldNameTextBox.TextChanged
        ' Any text, even only spaces, enables Add; Add then trims it and warns if nothing is left.
        If FieldNameTextBox.Text = "" Then
            AddButton.Enabled = False
        Else
            AddButton.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Stores the caller's list reference itself, so later changes the caller makes to that list
    ''' affect the duplicate check.
    ''' </summary>
    Public WriteOnly Property FieldNames() As List(Of String)
        Set(ByVal value As List(Of String))
            Me.existingFieldNames = value
        End Set
    End Property

End Class
