Namespace Pelvera.XPlica

    ''' <summary>
    ''' The history of one task run, written by the runner into the shared history store of
    ''' <see cref="TaskDatabase"/>; the main window reads the same table.
    ''' </summary>
    Public Class TaskHistoryBase
        Inherits TaskDatabase
        Implements IDisposable

        Public ReadOnly Property TaskName As String
        Public ReadOnly Property TaskId As String
        ''' <summary>The run's own history file in its run folder.</summary>
        Public ReadOnly Property RunFilePath As String

        Public Sub New(ByVal taskName As String, ByVal taskId As String, ByVal runFilePath As String)
            Me.TaskName = taskName
            Me.TaskId = taskId
            Me.RunFilePath = runFilePath
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            GetConnection().Dispose()
        End Sub

    End Class

End Namespace
