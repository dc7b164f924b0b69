Namespace App.Installer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsPage
    Inherits WizardPage

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.FirstOptionBox = New System.Windows.Forms.CheckBox
        Me.FirstOptionDescription = New System.Windows.Forms.Label
        Me.ThirdOptionBox = New System.Windows.Forms.CheckBox
        Me.SecondOptionBox = New System.Windows.Forms.CheckBox
        ThirdOptionDescription = New System.Windows.Forms.Label
        SecondOptionDescription = New System.Windows.Forms.Label
        FourthOptionBox = New System.Windows.Forms.CheckBox
        FourthOptionDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'FirstOptionBox
        '
        Me.FirstOptionBox.AutoSize = True
        Me.FirstOptionBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FirstOptionBox.Font = New System.Drawing.Font(PageText.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FirstOptionBox.Location = New System.Drawing.Point(15, 3)
        Me.FirstOptionBox.Name = PageText.FirstOptionBoxName()
        Me.FirstOptionBox.Size = New System.Drawing.Size(323, 18)
        Me.FirstOptionBox.TabIndex = 0
        Me.FirstOptionBox.Text = PageText.FirstOptionBoxText()
        Me.FirstOptionBox.UseVisualStyleBackColor = True
        '
        'FirstOptionDescription
        '
        Me.FirstOptionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FirstOptionDescription.Location = New System.Drawing.Point(31, 23)
        Me.FirstOptionDescription.Name = PageText.FirstOptionDescriptionName()
        Me.FirstOptionDescription.Size = New System.Drawing.Size(497, 31)
        Me.FirstOptionDescription.TabIndex = 1
        Me.FirstOptionDescription.Text = PageText.FirstOptionDescriptionText()
        '
        'ThirdOptionBox
        '
        Me.ThirdOptionBox.AutoSize = True
        Me.ThirdOptionBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ThirdOptionBox.Font = New System.Drawing.Font(PageText.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ThirdOptionBox.Location = New System.Drawing.Point(15, 133)
        Me.ThirdOptionBox.Name = PageText.ThirdOptionBoxName()
        Me.ThirdOptionBox.Size = New System.Drawing.Size(200, 18)
        Me.ThirdOptionBox.TabIndex = 4
        Me.ThirdOptionBox.Text = PageText.ThirdOptionBoxText()
        Me.ThirdOptionBox.UseVisualStyleBackColor = True
        '
        'SecondOptionBox
        '
        Me.SecondOptionBox.AutoSize = True
        Me.SecondOptionBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SecondOptionBox.Font = New System.Drawing.Font(PageText.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondOptionBox.Location = New System.Drawing.Point(34, 66)
        Me.SecondOptionBox.Name = PageText.SecondOptionBoxName()
        Me.SecondOptionBox.Size = New System.Drawing.Size(425, 18)
        Me.SecondOptionBox.TabIndex = 2
        Me.SecondOptionBox.Text = PageText.SecondOptionBoxText()
        Me.SecondOptionBox.UseVisualStyleBackColor = True
        '
        'ThirdOptionDescription
        '
        ThirdOptionDescription.AutoSize = True
        ThirdOptionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        ThirdOptionDescription.Location = New System.Drawing.Point(31, 153)
        ThirdOptionDescription.Name = PageText.ThirdOptionDescriptionName()
        ThirdOptionDescription.Size = New System.Drawing.Size(467, 13)
        ThirdOptionDescription.TabIndex = 5
        ThirdOptionDescription.Text = PageText.ThirdOptionDescriptionText()
        '
        'SecondOptionDescription
        '
        SecondOptionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        SecondOptionDescription.Location = New System.Drawing.Point(50, 86)
        SecondOptionDescription.Name = PageText.SecondOptionDescriptionName()
        SecondOptionDescription.Size = New System.Drawing.Size(497, 27)
        SecondOptionDescription.TabIndex = 3
        SecondOptionDescription.Text = PageText.SecondOptionDescriptionText()
        '
        'FourthOptionBox
        '
        FourthOptionBox.AutoSize = True
        FourthOptionBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        FourthOptionBox.Font = New System.Drawing.Font(PageText.FontName(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FourthOptionBox.Location = New System.Drawing.Point(15, 186)
        FourthOptionBox.Name = PageText.FourthOptionBoxName()
        FourthOptionBox.Size = New System.Drawing.Size(182, 18)
        FourthOptionBox.TabIndex = 6
        FourthOptionBox.Text = PageText.FourthOptionBoxText()
        FourthOptionBox.UseVisualStyleBackColor = True
        '
        'FourthOptionDescription
        '
        FourthOptionDescription.AutoSize = True
        FourthOptionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        FourthOptionDescription.Location = New System.Drawing.Point(31, 206)
        FourthOptionDescription.Name = PageText.FourthOptionDescriptionName()
        FourthOptionDescription.Size = New System.Drawing.Size(372, 13)
        FourthOptionDescription.TabIndex = 7
        FourthOptionDescription.Text = PageText.FourthOptionDescriptionText()
        '
        'OptionsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(FourthOptionBox)
        Me.Controls.Add(FourthOptionDescription)
        Me.Controls.Add(Me.FirstOptionBox)
        Me.Controls.Add(Me.FirstOptionDescription)
        Me.Controls.Add(Me.ThirdOptionBox)
        Me.Controls.Add(SecondOptionDescription)
        Me.Controls.Add(Me.SecondOptionBox)
        Me.Controls.Add(ThirdOptionDescription)
        Me.CurrentHelpId = PageText.HelpId()
        Me.Name = PageText.PageName()
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = PageText.PageTitle()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ThirdOptionDescription As System.Windows.Forms.Label
    Friend WithEvents SecondOptionDescription As System.Windows.Forms.Label
    Friend WithEvents FirstOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents FirstOptionDescription As System.Windows.Forms.Label
    Friend WithEvents ThirdOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents SecondOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents FourthOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents FourthOptionDescription As System.Windows.Forms.Label

End Class
End Namespace
