Namespace App.Installer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressPage
    Inherits Wizard.WizardPage

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.StatusProgress = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(3, 9)
        Me.StatusLabel.Name = "lblInitState"
        Me.StatusLabel.Size = New System.Drawing.Size(576, 29)
        Me.StatusLabel.TabIndex = 0
        Me.StatusLabel.Text = "Select the Task if you want to stop task execution"
        '
        'StatusProgress
        '
        Me.StatusProgress.Location = New System.Drawing.Point(6, 41)
        Me.StatusProgress.MarqueeAnimationSpeed = 30
        Me.StatusProgress.Name = "pbProgress"
        Me.StatusProgress.Size = New System.Drawing.Size(571, 19)
        Me.StatusProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.StatusProgress.TabIndex = 1
        Me.StatusProgress.Visible = False
        '
        'ProgressPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusProgress)
        Me.Controls.Add(Me.StatusLabel)
        Me.Description = "Select the Task if you want to stop task execution"
        Me.Name = "BackupstartCompletionView"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Completion"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents StatusProgress As System.Windows.Forms.ProgressBar
End Class
End Namespace
