Imports App.Proxy
Imports App.Tasks
Imports Pelvera.XPlica.UIManagement
Imports Pelvera.XPlica.Exporting.Model

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test opens its own main window on a fresh data folder and answers the dialog from a timer
''' step that runs inside that dialog's modal loop.
''' </summary>
Public Class SettingsDialogTests

    Private Shared Function ShowProxySettings(ByVal window As MainForm, ByVal stepAction As Action(Of ProxySettingsForm)) As HttpProxySettings
        ' Set inside the step, before it changes anything, so it holds the settings the dialog
        ' loaded; it stays Nothing if the dialog never shows.
        Dim shown As HttpProxySettings = Nothing
        DialogDriver.WhenShown(Of ProxySettingsForm)(Sub(d)
                                                         shown = d.GetSettings()
                                                         stepAction(d)
                                                     End Sub)
        ' The click blocks in the dialog's modal loop until the step closes it, so shown is set by
        ' the time it returns.
        window.ToolsProxyMenuItem.PerformClick()
        Return shown
    End Function

    <Fact>
    Public Sub ProxySettingsAreSavedAndShownAgain()
        Using window As MainForm = DialogDriver.OpenMainWindow()
            ShowProxySettings(window, Sub(d)
                                          d.UseProxyCheckBox.Checked = True
                                          d.AddressTextBox.Text = "127.0.0.1"
                                          d.PortBox.Value = 3128
                                          d.OkButton.PerformClick()
                                      End Sub)
            ' The second opening only closes, so what it captured was read back from what OK
            ' saved.
            Dim shown As HttpProxySettings = ShowProxySettings(window, Sub(d) d.Close())
            Assert.True(shown.UseProxy)
            Assert.Equal("127.0.0.1", shown.Address)
            Assert.Equal(3128, shown.Port)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableSettingsFileOpensTheDialogWithDefaults()
        Using window As MainForm = DialogDriver.OpenMainWindow()
            ' Overwrites the settings file with text that is not settings; the dialog must open
            ' with defaults rather than fail.
            File.WriteAllText(ProxySettingsForm.GetSettingsFilePath(), "not settings")
            Dim shown As HttpProxySettings = ShowProxySettings(window, Sub(d) d.Close())
            Assert.False(shown.UseProxy)
            Assert.Equal(String.Empty, shown.Address)
        End Using
    End Sub

    <Fact>
    Public Sub InformationAboutAndOptionsOpenFromTheirMenuItems()
        Using window As MainForm = DialogDriver.OpenMainWindow()
            Dim info As String = Nothing, about As String = Nothing, folder As String = Nothing
            ' Registered before each click, because the click blocks until the dialog closes; each
            ' timer stops after its first hit.
            DialogDriver.WhenShown(Of InfoForm)(Sub(d)
                                                    info = d.InfoTextBox.Text
                                                    d.Close()
                                                End Sub)
            window.HelpDocsMenuItem.PerformClick()
            DialogDriver.WhenShown(Of Dialogs.AboutDialog)(Sub(d)
                                                               about = d.ProductLabel.Text
                                                               d.Close()
                                                           End Sub)
            window.HelpAboutMenuItem.PerformClick()
            DialogDriver.WhenShown(Of OptionsForm)(Sub(d)
                                                       folder = d.DataFolderTextBox.Text
                                                       d.Close()
                                                   End Sub)
            window.ToolsOptionsMenuItem.PerformClick()
            Assert.Contains(TaskDatabase.DataFolder, info)
            Assert.StartsWith(Support.ProductInfo.ProductLongName, about)
            Assert.Equal(TaskDatabase.DataFolder, folder)
        End Using
    End Sub

End Class

Public Class LicenseDialogTests

    <Fact>
    Public Sub LicenceDialogShowsUnregisteredAndRegisterIsRefused()
        Using window As MainForm = DialogDriver.OpenMainWindow()
            ' Points the licence gate at a licence file name under the settings folder before the
            ' dialog reads the licence state.
            Support.LicenseGate.Initialize(TaskDatabase.GetSettingsFolder() & Support.LicenseGate.LicenseFileName)
            ' agreementEnabled starts True and the texts start as Nothing, so the assertions fail
            ' if the step never ran.
            Dim before As String = Nothing, after As String = Nothing, agreementEnabled As Boolean = True
            DialogDriver.WhenShown(Of LicenseForm)(Sub(d)
                                                       before = d.LicenseTextBox.Text
                                                       agreementEnabled = d.LicenseAgreementButton.Enabled
                                                       ' Register is clicked with no licence entered; the
                                                       ' text read afterwards must be unchanged.
                                                       d.RegisterButton.PerformClick()
                                                       after = d.LicenseTextBox.Text
                                                       d.Close()
                                                   End Sub)
            window.HelpUpdateMenuItem.PerformClick()
            ' The unregistered text is the two table strings joined.
            Assert.Equal(StringTable.LoadString633() & StringTable.LoadString634(), before)
            Assert.Equal(before, after)
            Assert.False(agreementEnabled)
            ' The refused registration leaves the program unlicensed.
            Assert.False(Support.LicenseGate.IsLicensed())
        End Using
    End Sub

    <Fact>
    Public Sub AgreementOpensWhenItsFileIsBesideTheProgram()
        ' The agreement file name comes from the string table and sits beside the program; Finally
        ' removes it even when an assertion fails.
        Dim agreementPath As String = Path.Combine(Application.StartupPath, StringTable.LoadString550())
        ' A minimal RTF document; the agreement box shows its plain text, which is trimmed before
        ' comparison.
        File.WriteAllText(agreementPath, "{\rtf1 Agreement for a test\par}")
        Try
            Using window As MainForm = DialogDriver.OpenMainWindow()
                Dim agreement As String = Nothing
                DialogDriver.WhenShown(Of LicenseForm)(Sub(d)
                                                           ' Registered inside the licence step, before the
                                                           ' agreement button is clicked, because that click
                                                           ' blocks in the agreement dialog's own modal loop
                                                           ' until this inner step closes it; then the licence
                                                           ' dialog is closed.
                                                           DialogDriver.WhenShown(Of Licensing.AgreementForm)(Sub(a)
                                                                                                                  agreement = a.AgreementTextBox.Text
                                                                                                                  a.Close()
                                                                                                              End Sub)
                                                           d.LicenseAgreementButton.PerformClick()
                                                           d.Close()
                                                       End Sub)
                window.HelpUpdateMenuItem.PerformClick()
                Assert.Equal("Agreement for a test", agreement.Trim())
            End Using
        Finally
            File.Delete(agreementPath)
        End Try
    End Sub

    <Fact>
    Public Sub ALicenceFileWithoutActivationLicensesNothing()
        Dim licensePath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".lic")
        ' Licence type, serial, key, a far expiry and evaluation type, but nothing that activates
        ' it.
        File.WriteAllLines(licensePath, {"LicenseType=" & StringTable.LoadSerialLicenseType(), "SerialNumber=1", "LicenseKey=2", "Expires=2999-01-01", "EvalType=0"})
        Try
            Support.LicenseGate.Initialize(licensePath)
            Assert.False(Support.LicenseGate.IsLicensed())
            ' No licence type is taken from the unactivated file.
            Assert.Null(Support.ProductInfo.LicenseType)
        Finally
            File.Delete(licensePath)
        End Try
    End Sub

End Class

Public Class TaskTypeTests

    <Fact>
    Public Sub NewTaskRecordsTheChosenTypeAndIsListed()
        Using window As MainForm = DialogDriver.OpenMainWindow()
            DialogDriver.WhenShown(Of TaskTypeDialog)(Sub(d)
                                                          ' Checking Bulk and then List records the type as
                                                          ' "ListBulk".
                                                          d.BulkOption.Checked = True
                                                          d.ListOption.Checked = True
                                                          d.OKButton.PerformClick()
                                                      End Sub)
            ' The new button blocks until the step confirms the dialog; the task it creates is
            ' read back from its task file as "Task 1".
            window.ToolbarNewButton.PerformClick()
            Assert.Equal("ListBulk", TaskSettings.CreateInstance("Task 1", Pelvera.XPlica.TaskBase.TaskFileName).TaskType)
            Assert.Contains(window.FileListView.Items.Cast(Of ListViewItem)(), Function(item) item.Text = "Task 1")
        End Using
    End Sub

    <Fact>
    Public Sub BulkLevelsGoWithTheBulkOptionAndTheLastOptionCounts()
        ' Shown without a main window; before any change the type follows the browse option.
        Using d As New TaskTypeDialog()
            d.Show()
            Assert.Equal("BulkLauncher/ExportBrowseOption", d.SelectedTaskType)
            Assert.False(d.BulkOptionsPanel.Enabled)
            ' Bulk enables its levels panel and clears Files, giving "SiteCollBulk".
            d.BulkOption.Checked = True
            Assert.True(d.BulkOptionsPanel.Enabled)
            Assert.False(d.FilesOption.Checked)
            Assert.Equal("SiteCollBulk", d.SelectedTaskType)
            ' Choosing Batch clears Bulk and disables the panel again; the last option chosen sets
            ' the type.
            d.BatchOption.Checked = True
            Assert.False(d.BulkOption.Checked)
            Assert.False(d.BulkOptionsPanel.Enabled)
            Assert.Equal("BulkLauncher/ExportBatchOption", d.SelectedTaskType)
        End Using
    End Sub

    <Fact>
    Public Sub RestrictedEvaluationWithholdsSiteCollections()
        ' The evaluation type is shared state; Finally sets it back to None for later tests, and
        ' the assembly attribute keeps tests from running in parallel while it is Restricted.
        Gauges.Licensing.EvalType = Pelvera.Windows.Application.Usage.EvalTypeEnum.Restricted
        Try
            Using d As New TaskTypeDialog()
                d.Show()
                d.BulkOption.Checked = True
                ' Under a restricted evaluation the site-collection level is off, so Bulk gives
                ' "SiteBulk" rather than "SiteCollBulk".
                Assert.False(d.SiteCollectionOption.Enabled)
                Assert.Equal("SiteBulk", d.SelectedTaskType)
            End Using
        Finally
            Gauges.Licensing.EvalType = Pelvera.Windows.Application.Usage.EvalTypeEnum.None
        End Try
    End Sub

End Class
