Imports System.IO

Namespace Global.Licensing

    ''' <summary>Shows the licence agreement: the agreement file beside the program.</summary>
    Public Class AgreementForm
        Inherits System.Windows.Forms.Form

        Friend WithEvents AgreementTextBox As RichTextBox

        Public Sub New()
            AgreementTextBox = New RichTextBox With {.ReadOnly = True, .Location = New Point(12, 12), .Size = New Size(536, 330)}
            Controls.Add(AgreementTextBox)
            Dialogs.DialogLayout.Apply(Me, "Licence agreement", New Size(560, 390))
        End Sub

        ''' <summary>Loads the agreement file (rich text, its name from the string table) from the program's folder.</summary>
        Public Sub LoadAgreement()
            AgreementTextBox.LoadFile(Path.Combine(Application.StartupPath, App.Proxy.StringTable.LoadString550()), RichTextBoxStreamType.RichText)
        End Sub

    End Class

End Namespace
