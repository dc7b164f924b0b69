''' <summary>
''' Runs a named process for a form: Run raises ExecuteProcess on the calling thread and returns
''' once the handler has finished, then clears the busy state the handler set.
''' </summary>
Public Class ProgressReporter

#Region " Fields "
    Private _owner As Form
#End Region

    Public Event ExecuteProcess(ByVal sender As Object, ByVal e As ProgressEventArgs)

    ''' <param name="cancellable">Whether the run may be cancelled; the dialogs pass False and
    ''' nothing offers a cancel.</param>
    Public Sub New(ByVal cancellable As Boolean)
    End Sub

    ''' <summary>
    ''' Raises ExecuteProcess for processName and returns after the handler has finished.
    ''' </summary>
    Public Sub Run(ByVal owner As Form, ByVal processName As String, ByVal node As TreeNode)
        _owner = owner
        Try
            RaiseEvent ExecuteProcess(Me, New ProgressEventArgs(processName))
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
    ''' The status of the running process; the dialogs show none, so nothing keeps it.
    ''' </summary>
    Public Sub UpdateStatus(ByVal statusText As String, ByVal percent As Integer)
    End Sub

End Class

''' <summary>
''' The process a ProgressReporter runs, by its name.
''' </summary>
Public Class ProgressEventArgs
    Inherits EventArgs

    Private ReadOnly _processName As String

    Public Sub New(ByVal processName As String)
        _processName = processName
    End Sub

    Public Function GetProcessName() As String
        Return _processName
    End Function

End Class
