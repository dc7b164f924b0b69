Namespace Global.Pelvera.XPlica.UIManagement

    ''' <summary>Information about this installation: product, version, folders and the system it runs on.</summary>
    Public Class InfoForm
        Inherits System.Windows.Forms.Form

        Friend WithEvents InfoTextBox As TextBox

        Public Sub New()
            ' TabStop False keeps focus out of the read-only text, so the dialog's Close button
            ' receives it.
            InfoTextBox = New TextBox With {.Multiline = True, .ReadOnly = True, .TabStop = False, .ScrollBars = ScrollBars.Vertical, .Location = New Point(12, 12), .Size = New Size(436, 170)}
            Controls.Add(InfoTextBox)
            ' With no OK button, DialogLayout adds one Close button, which is both the accept and
            ' the cancel button; for the 460x230 client area it sits at (373, 195).
            Dialogs.DialogLayout.Apply(Me, "Information", New Size(460, 230))
            ' Each line joins a label with its value; the product line joins the long name and the
            ' version directly, with no separator between them.
            InfoTextBox.Lines = New String() {
                "Product: " & Support.ProductInfo.ProductLongName & Support.ProductInfo.GetVersion(),
                "Program folder: " & TaskDatabase.GetProgramFilesPath(),
                "Data folder: " & TaskDatabase.GetProgramDataPath(),
                "Tasks folder: " & TaskDatabase.GetTasksDirectory(),
                "Records folder: " & TaskDatabase.GetRecordsDirectory(),
                "Operating system: " & Environment.OSVersion.ToString(),
                "Runtime: " & Environment.Version.ToString(),
                "Machine: " & Environment.MachineName}
        End Sub

    End Class

End Namespace
