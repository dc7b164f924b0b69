Imports App.Proxy

Namespace Global.Dialogs

    ''' <summary>Shows the rows of an exported table.</summary>
    Public Class ProgressDialog
        Inherits Form

        Private ReadOnly _grid As New DataGridView()

        Public Sub New(ByVal title As String)
            Text = title
            Size = New Size(640, 400)
            StartPosition = FormStartPosition.CenterParent
            _grid.Dock = DockStyle.Fill
            _grid.ReadOnly = True
            _grid.AllowUserToAddRows = False
            Controls.Add(_grid)
        End Sub

        Public Sub SetData(ByVal table As DataTable)
            _grid.DataSource = table
        End Sub

        ''' <summary>Marks the dialog stopped: its caption shows the stopped status.</summary>
        Public Sub SetStopped(ByVal stopped As Boolean)
            If stopped Then Text = StringTable.StoppedStatus()
        End Sub

    End Class

End Namespace
