Namespace Global.Dialogs

    ''' <summary>The frame the program's small dialogs share: fixed border, centred, with OK and Cancel or a Close button.</summary>
    Friend NotInheritable Class DialogLayout

        ''' <summary>
        ''' Sets the dialog frame and adds the buttons at the bottom right: <paramref name="okButton"/>
        ''' (when given) beside a Cancel button, else a single Close button.
        ''' </summary>
        Public Shared Sub Apply(ByVal form As Form, ByVal title As String, ByVal size As Size, Optional ByVal okButton As Button = Nothing)
            form.ClientSize = size
            Dim closeButton As New Button With {.Text = If(okButton Is Nothing, "Close", "Cancel"), .DialogResult = DialogResult.Cancel,
                                                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .Location = New Point(size.Width - 87, size.Height - 35)}
            form.Controls.Add(closeButton)
            If okButton IsNot Nothing Then
                okButton.Anchor = closeButton.Anchor
                okButton.Location = New Point(closeButton.Left - 81, closeButton.Top)
                form.Controls.Add(okButton)
                form.AcceptButton = okButton
            Else
                form.AcceptButton = closeButton
            End If
            form.CancelButton = closeButton
            form.FormBorderStyle = FormBorderStyle.FixedDialog
            form.MaximizeBox = False
            form.MinimizeBox = False
            form.ShowInTaskbar = False
            form.StartPosition = FormStartPosition.CenterParent
            form.Text = title
        End Sub

    End Class

End Namespace
