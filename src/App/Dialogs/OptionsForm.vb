Imports System.Configuration

Namespace Global.Pelvera.XPlica.UIManagement

    ''' <summary>
    ''' The program's options: the data folder that holds the tasks, the records and the run history.
    ''' OK uses the folder at once and writes it to the program's configuration file as the setting
    ''' that <see cref="TaskDatabase"/> reads at the next start.
    ''' </summary>
    Public Class OptionsForm
        Inherits System.Windows.Forms.Form

        ''' <param name="allowChanges">False shows the options read-only.</param>
        Public Sub New(ByVal allowChanges As Boolean)
            InitializeComponent()
            DataFolderTextBox.Text = TaskDatabase.DataFolder
            DataFolderTextBox.ReadOnly = Not allowChanges
            OkButton.Enabled = allowChanges
        End Sub

        Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
            Dim folder As String = DataFolderTextBox.Text.Trim()
            If folder.Length = 0 Then Return
            Try
                Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                config.AppSettings.Settings.Remove(TaskDatabase.DataFolderSetting)
                config.AppSettings.Settings.Add(TaskDatabase.DataFolderSetting, folder)
                config.Save(ConfigurationSaveMode.Modified)
                ConfigurationManager.RefreshSection("appSettings")
            Catch ex As ConfigurationErrorsException
                Logging.LogManager.GetInstance().WriteToLog("OptionsForm", "OnOkClick", ex.Message)
            End Try
            TaskDatabase.DataFolder = folder
            DialogResult = DialogResult.OK
        End Sub

#Region "Layout"
        Friend WithEvents DataFolderTextBox As TextBox
        Friend WithEvents OkButton As Button

        Private Sub InitializeComponent()
            DataFolderTextBox = New TextBox With {.Location = New Point(12, 32), .Width = 380}
            OkButton = New Button With {.Text = "OK"}
            Controls.AddRange(New Control() {New Label With {.Text = "Data folder (tasks, records and run history)", .Location = New Point(12, 12), .AutoSize = True}, DataFolderTextBox})
            Dialogs.DialogLayout.Apply(Me, "Options", New Size(404, 100), OkButton)
        End Sub
#End Region

    End Class

End Namespace
