<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CredentialDialog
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
        Me.PrimaryGroup = New System.Windows.Forms.GroupBox()
        Me.PrimaryUserOption = New System.Windows.Forms.RadioButton()
        Me.PrimaryUserBox = New System.Windows.Forms.TextBox()
        Me.PrimaryPasswordBox = New System.Windows.Forms.TextBox()
        Me.PrimaryKeyOption = New System.Windows.Forms.RadioButton()
        Me.PrimaryKeyBox = New System.Windows.Forms.ComboBox()
        Me.SecondaryGroup = New System.Windows.Forms.GroupBox()
        Me.SecondaryUserOption = New System.Windows.Forms.RadioButton()
        Me.SecondaryUserBox = New System.Windows.Forms.TextBox()
        Me.SecondaryPasswordBox = New System.Windows.Forms.TextBox()
        Me.SecondaryKeyOption = New System.Windows.Forms.RadioButton()
        Me.SecondaryKeyBox = New System.Windows.Forms.ComboBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelDialogButton = New System.Windows.Forms.Button()
        Me.PrimaryGroup.SuspendLayout()
        Me.SecondaryGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrimaryGroup
        '
        Me.PrimaryGroup.Controls.Add(Me.PrimaryUserOption)
        Me.PrimaryGroup.Controls.Add(Me.PrimaryUserBox)
        Me.PrimaryGroup.Controls.Add(Me.PrimaryPasswordBox)
        Me.PrimaryGroup.Controls.Add(Me.PrimaryKeyOption)
        Me.PrimaryGroup.Controls.Add(Me.PrimaryKeyBox)
        Me.PrimaryGroup.Location = New System.Drawing.Point(12, 12)
        Me.PrimaryGroup.Name = "PrimaryGroup"
        Me.PrimaryGroup.Size = New System.Drawing.Size(360, 110)
        Me.PrimaryGroup.Text = "Site"
        '
        'PrimaryUserOption
        '
        Me.PrimaryUserOption.Checked = True
        Me.PrimaryUserOption.Location = New System.Drawing.Point(10, 20)
        Me.PrimaryUserOption.Name = "PrimaryUserOption"
        Me.PrimaryUserOption.Size = New System.Drawing.Size(90, 20)
        Me.PrimaryUserOption.Text = "User"
        '
        'PrimaryUserBox
        '
        Me.PrimaryUserBox.Location = New System.Drawing.Point(110, 20)
        Me.PrimaryUserBox.Name = "PrimaryUserBox"
        Me.PrimaryUserBox.Size = New System.Drawing.Size(240, 20)
        '
        'PrimaryPasswordBox
        '
        Me.PrimaryPasswordBox.Location = New System.Drawing.Point(110, 46)
        Me.PrimaryPasswordBox.Name = "PrimaryPasswordBox"
        Me.PrimaryPasswordBox.Size = New System.Drawing.Size(240, 20)
        Me.PrimaryPasswordBox.UseSystemPasswordChar = True
        '
        'PrimaryKeyOption
        '
        Me.PrimaryKeyOption.Location = New System.Drawing.Point(10, 76)
        Me.PrimaryKeyOption.Name = "PrimaryKeyOption"
        Me.PrimaryKeyOption.Size = New System.Drawing.Size(90, 20)
        Me.PrimaryKeyOption.Text = "Stored key"
        '
        'PrimaryKeyBox
        '
        Me.PrimaryKeyBox.Location = New System.Drawing.Point(110, 76)
        Me.PrimaryKeyBox.Name = "PrimaryKeyBox"
        Me.PrimaryKeyBox.Size = New System.Drawing.Size(240, 21)
        '
        'SecondaryGroup
        '
        Me.SecondaryGroup.Controls.Add(Me.SecondaryUserOption)
        Me.SecondaryGroup.Controls.Add(Me.SecondaryUserBox)
        Me.SecondaryGroup.Controls.Add(Me.SecondaryPasswordBox)
        Me.SecondaryGroup.Controls.Add(Me.SecondaryKeyOption)
        Me.SecondaryGroup.Controls.Add(Me.SecondaryKeyBox)
        Me.SecondaryGroup.Location = New System.Drawing.Point(12, 130)
        Me.SecondaryGroup.Name = "SecondaryGroup"
        Me.SecondaryGroup.Size = New System.Drawing.Size(360, 110)
        Me.SecondaryGroup.Text = "Proxy"
        '
        'SecondaryUserOption
        '
        Me.SecondaryUserOption.Checked = True
        Me.SecondaryUserOption.Location = New System.Drawing.Point(10, 20)
        Me.SecondaryUserOption.Name = "SecondaryUserOption"
        Me.SecondaryUserOption.Size = New System.Drawing.Size(90, 20)
        Me.SecondaryUserOption.Text = "User"
        '
        'SecondaryUserBox
        '
        Me.SecondaryUserBox.Location = New System.Drawing.Point(110, 20)
        Me.SecondaryUserBox.Name = "SecondaryUserBox"
        Me.SecondaryUserBox.Size = New System.Drawing.Size(240, 20)
        '
        'SecondaryPasswordBox
        '
        Me.SecondaryPasswordBox.Location = New System.Drawing.Point(110, 46)
        Me.SecondaryPasswordBox.Name = "SecondaryPasswordBox"
        Me.SecondaryPasswordBox.Size = New System.Drawing.Size(240, 20)
        Me.SecondaryPasswordBox.UseSystemPasswordChar = True
        '
        'SecondaryKeyOption
        '
        Me.SecondaryKeyOption.Location = New System.Drawing.Point(10, 76)
        Me.SecondaryKeyOption.Name = "SecondaryKeyOption"
        Me.SecondaryKeyOption.Size = New System.Drawing.Size(90, 20)
        Me.SecondaryKeyOption.Text = "Stored key"
        '
        'SecondaryKeyBox
        '
        Me.SecondaryKeyBox.Location = New System.Drawing.Point(110, 76)
        Me.SecondaryKeyBox.Name = "SecondaryKeyBox"
        Me.SecondaryKeyBox.Size = New System.Drawing.Size(240, 21)
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(216, 250)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.Text = "OK"
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Location = New System.Drawing.Point(297, 250)
        Me.CancelDialogButton.Name = "CancelDialogButton"
        Me.CancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelDialogButton.Text = "Cancel"
        '
        'CredentialDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(384, 285)
        Me.Controls.Add(Me.PrimaryGroup)
        Me.Controls.Add(Me.SecondaryGroup)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelDialogButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CredentialDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.PrimaryGroup.ResumeLayout(False)
        Me.PrimaryGroup.PerformLayout()
        Me.SecondaryGroup.ResumeLayout(False)
        Me.SecondaryGroup.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PrimaryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PrimaryUserOption As System.Windows.Forms.RadioButton
    Friend WithEvents PrimaryUserBox As System.Windows.Forms.TextBox
    Friend WithEvents PrimaryPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PrimaryKeyOption As System.Windows.Forms.RadioButton
    Friend WithEvents PrimaryKeyBox As System.Windows.Forms.ComboBox
    Friend WithEvents SecondaryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SecondaryUserOption As System.Windows.Forms.RadioButton
    Friend WithEvents SecondaryUserBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondaryPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondaryKeyOption As System.Windows.Forms.RadioButton
    Friend WithEvents SecondaryKeyBox As System.Windows.Forms.ComboBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
End Class
