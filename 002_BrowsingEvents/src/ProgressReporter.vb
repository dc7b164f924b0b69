''' <summary>
''' Runs a named process for a form: Run raises ExecuteProcess on the calling thread and returns
''' once the handler has finished, then clears the busy state the handler set.
''' </summary>
Public Class ProgressReporter

#Region " Fields "
    Private ReadOnly _cancellable As Boolean
    Private _owner As Form
    Private _statusText As String = String.Empty
    Private _percent As Integer
#End Region

    Public Event ExecuteProcess(ByVal sender As Object, ByVal e As ProgressEventArgs)

    ''' <param name="cancellable">Whether the run may be cancelled; the dialogs pass False.</param>
    Public Sub New(ByVal cancellable As Boolean)
        _cancellable = cancellable
    End Sub

    ''' <summary>
    ''' Raises ExecuteProcess for processName and returns after the handler has finished.
    ''' </summary>
    Public Sub Run(ByVal owner As Form, ByVal processName As String, ByVal node As TreeNode)
        _owner = owner
        Try
            RaiseEvent ExecuteProcess(Me, New ProgressEventArgs(processName, node))
        Finally
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the wait cursor on the owner form while busy.
    ''' </summary>
    Public Sub SetBusy(ByVal busy As Boolean)
        If _owner IsNot Nothing Then
            _owner.Cursor = If(busy, Cursors.WaitCursor, Cursors.Default)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the status text and percentage of the running process.
    ''' </summary>
    Public Sub UpdateStatus(ByVal statusText As String, ByVal percent As Integer)
        _statusText = statusText
        _percent = percent
    End Sub

End Class

''' <summary>
''' The process a ProgressReporter runs: its name and the tree node it works on.
''' </summary>
Public Class ProgressEventArgs
    Inherits EventArgs

    Private ReadOnly _processName As String
    Private ReadOnly _node As TreeNode

    Public Sub New(ByVal processName As String, ByVal node As TreeNode)
        _processName = processName
        _node = node
    End Sub

    Public Function GetProcessName() As String
        Return _processName
    End Function

End Class
