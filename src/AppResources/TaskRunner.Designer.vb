<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskRunner
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.RunProgress = New System.Windows.Forms.ProgressBar()
        Me.CloseRunnerButton = New System.Windows.Forms.Button()
        Me.Worker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoEllipsis = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 12)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(420, 40)
        '
        'RunProgress
        '
        Me.RunProgress.Location = New System.Drawing.Point(12, 58)
        Me.RunProgress.Name = "RunProgress"
        Me.RunProgress.Size = New System.Drawing.Size(420, 20)
        '
        'CloseRunnerButton
        '
        Me.CloseRunnerButton.Enabled = False
        Me.CloseRunnerButton.Location = New System.Drawing.Point(357, 88)
        Me.CloseRunnerButton.Name = "CloseRunnerButton"
        Me.CloseRunnerButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseRunnerButton.Text = "Close"
        '
        'Worker
        '
        Me.Worker.WorkerReportsProgress = True
        '
        'TaskRunner
        '
        Me.ClientSize = New System.Drawing.Size(444, 121)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.RunProgress)
        Me.Controls.Add(Me.CloseRunnerButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "TaskRunner"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents RunProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents CloseRunnerButton As System.Windows.Forms.Button
    Friend WithEvents Worker As System.ComponentModel.BackgroundWorker
End Class
