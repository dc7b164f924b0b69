Namespace Pelvera.XPlica

    ''' <summary>
    ''' The history of one task run, written by the runner into the shared history store of
    ''' <see cref="TaskDatabase"/>; the main window reads the same table.
    ''' </summary>
    Public Class TaskHistoryBase
        Inherits TaskDatabase
        Implements IDisposable

        ''' <summary>The run's rows carry its task and id themselves and go to the shared store, not to a file of the run.</summary>
        Public Sub New(ByVal taskName As String, ByVal taskId As String, ByVal runFilePath As String)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            GetConnection().Dispose()
        End Sub

    End Class

End Namespace
