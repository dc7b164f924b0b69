Imports App.Proxy

Namespace Global.TaskExecution

    ''' <summary>The window a command of <see cref="TaskRunner"/> runs for.</summary>
    Public Interface ITaskHost
        ''' <summary>The task the command acts on; empty when none is selected.</summary>
        Function GetTaskName() As String
        ''' <summary>Hands the exported history table back to the window (Nothing when there is no data).</summary>
        Sub SetExportData(ByVal table As DataTable)
    End Interface

    ''' <summary>A status the runner reports.</summary>
    Public Class StatusChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _status As String

        Public Sub New(ByVal status As String)
            _status = status
        End Sub

        Public Function GetStatus() As String
            Return _status
        End Function

        ''' <summary>A handler's wish to cancel; no command of the runner can be cancelled, so it is not kept.</summary>
        Public Sub SetCancel(ByVal cancel As Boolean)
        End Sub
    End Class

    ''' <summary>
    ''' Runs the window's commands and reports their progress and status through
    ''' <see cref="StatusChanged"/>. It shows nothing itself.
    ''' </summary>
    Public Class TaskRunner

        Public Event StatusChanged(ByVal sender As Object, ByVal e As StatusChangedEventArgs)

        ''' <summary>Leaving the busy state reports the stopped status.</summary>
        Public Sub SetBusy(ByVal busy As Boolean)
            If Not busy Then ReportProgress(StringTable.StoppedStatus())
        End Sub

        Public Sub ReportProgress(ByVal status As String)
            ReportProgress(status, 0)
        End Sub

        Public Sub ReportProgress(ByVal status As String, ByVal percent As Integer)
            RaiseEvent StatusChanged(Me, New StatusChangedEventArgs(status))
        End Sub

        ''' <summary>
        ''' Runs a command for the host and returns when it is done. The export command hands the
        ''' host the history rows of its task.
        ''' </summary>
        Public Sub Execute(ByVal host As ITaskHost, ByVal command As String, ByVal argument As Object)
            SetBusy(True)
            Try
                If command = StringTable.ExportCommand() Then
                    Dim taskName As String = host.GetTaskName()
                    If String.IsNullOrEmpty(taskName) Then
                        host.SetExportData(Nothing)
                        Return
                    End If
                    ReportProgress(StringTable.LoadingStatus())
                    Dim database As New TaskDatabase()
                    Using database.GetConnection()
                        Dim view As New DataView(database.GetHistory(), StringTable.TaskFilterPrefix() & App.Helpers.FilterHelper.EscapeValue(taskName), StringTable.HistorySortOrder(), DataViewRowState.CurrentRows)
                        host.SetExportData(view.ToTable())
                    End Using
                End If
            Finally
                SetBusy(False)
            End Try
        End Sub

    End Class

End Namespace
