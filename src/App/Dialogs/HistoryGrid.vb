Imports System.Collections.ObjectModel

Namespace Global.Dialogs

    Public Class RowSelectedEventArgs
        Inherits EventArgs
    End Class

    Public Class GridResizedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' A grid that shows records as a tree: each <see cref="RecordRow"/> keeps its child rows, which
    ''' the grid shows indented right below it.
    ''' </summary>
    Public Class HistoryGrid
        Inherits DataGridView

        Private ReadOnly _rows As RecordRows

        ''' <summary>Raised when a row is double-clicked.</summary>
        Public Event RowSelected(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
        ''' <summary>Raised when the grid changes size.</summary>
        Public Event GridResized(ByVal sender As Object, ByVal e As GridResizedEventArgs)

        Public Sub New()
            _rows = New RecordRows(Me, Nothing)
        End Sub

        ''' <summary>The top-level records.</summary>
        Public Function GetRows() As RecordRows
            Return _rows
        End Function

        ''' <summary>The record of the current row, or Nothing.</summary>
        Public Function GetSelectedRecord() As RecordRow
            If CurrentRow Is Nothing Then Return Nothing
            Return TryCast(Rows(CurrentRow.Index), RecordRow)
        End Function

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex >= 0 Then RaiseEvent RowSelected(Me, New RowSelectedEventArgs())
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            RaiseEvent GridResized(Me, New GridResizedEventArgs())
        End Sub

    End Class

    ''' <summary>A record of the tree grid with its child records.</summary>
    Public Class RecordRow
        Inherits DataGridViewRow

        Private _children As RecordRows
        Friend Property Level As Integer

        ''' <summary>The child records; adding one shows it below this record.</summary>
        Public Function GetRows() As RecordRows
            If _children Is Nothing Then _children = New RecordRows(TryCast(DataGridView, HistoryGrid), Me)
            Return _children
        End Function

        ''' <summary>The number of grid rows this record's descendants take.</summary>
        Friend Function CountShown() As Integer
            Dim count As Integer = 0
            If _children IsNot Nothing Then
                For Each child As RecordRow In _children
                    count += 1 + child.CountShown()
                Next
            End If
            Return count
        End Function

        Public Overrides Function Clone() As Object
            Dim copy As RecordRow = CType(MyBase.Clone(), RecordRow)
            copy.Level = Level
            Return copy
        End Function
    End Class

    ''' <summary>The records under one parent (or the top level), kept in step with the grid's rows.</summary>
    Public Class RecordRows
        Inherits Collection(Of RecordRow)

        Private ReadOnly _grid As HistoryGrid
        Private ReadOnly _parent As RecordRow

        Friend Sub New(ByVal grid As HistoryGrid, ByVal parent As RecordRow)
            _grid = grid
            _parent = parent
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RecordRow)
            Dim position As Integer = If(_parent Is Nothing, 0, _parent.Index + 1)
            For i As Integer = 0 To index - 1
                position += 1 + Me(i).CountShown()
            Next
            MyBase.InsertItem(index, item)
            item.Level = If(_parent Is Nothing, 0, _parent.Level + 1)
            _grid.Rows.Insert(position, item)
            If item.Cells.Count > 0 Then item.Cells(0).Style.Padding = New Padding(item.Level * 16, 0, 0, 0)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim item As RecordRow = Me(index)
            item.GetRows().Clear()
            If item.Index >= 0 Then _grid.Rows.Remove(item)
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For i As Integer = Count - 1 To 0 Step -1
                RemoveItem(i)
            Next
        End Sub
    End Class

    ''' <summary>Holds and resumes the layout of a control while it is filled.</summary>
    Public NotInheritable Class GridNativeMethods
        Public Shared Sub BeginUpdate(ByVal control As Control)
            control.SuspendLayout()
        End Sub

        Public Shared Sub EndUpdate(ByVal handle As IntPtr)
            Dim control As Control = Control.FromHandle(handle)
            If control IsNot Nothing Then control.ResumeLayout()
        End Sub
    End Class

End Namespace
