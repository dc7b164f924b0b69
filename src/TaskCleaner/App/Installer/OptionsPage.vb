' A wizard page that shows four task check boxes and writes the user's choices into an
' OptionSettings object passed to its constructor. The Navigator's neighbouring view names decide
' which buttons the page offers. Validate rejects the page unless at least one box is checked.
' Save copies each box into its settings field and always hands on to the base Save. Checking the
' first box forces the second on and locks it.
Namespace App.Installer

Friend Class OptionsPage
    Implements IWizardView

    Private ReadOnly optionSettings As OptionSettings

    Friend Sub New(ByVal viewName As String, ByVal settings As OptionSettings)
        MyBase.New(viewName)

        optionSettings = settings

        InitializeComponent()
    End Sub

#Region " Wizard view "
    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardView.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardView.SupportsFinish
        Get
            ' An empty next-view name marks the last page, so Finish and Next are never offered
            ' together.
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardView.SupportsBack
        Get
            Return Navigator.PreviousViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardView.SupportsNext
        Get
            Return Navigator.NextViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardView.ValidateOnBack
        Get
            ' Going back does not require Validate to pass, so the user can leave with no box
            ' checked.
            Return False
        End Get
    End Property

    Public Overrides Function Validate() As Boolean
        ' Any single box is enough, for example only the fourth checked still passes.
        If SecondOptionBox.Checked Or ThirdOptionBox.Checked Or FirstOptionBox.Checked Or FourthOptionBox.Checked Then
            Return True
        End If

        MessageBox.Show("Select atleast one task that needs to be cleaned.", "XPlicaTaskCleaner", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    Public Overrides Sub Save()
        Try
            ' The settings fields do not follow box order; keep each box paired with its field.
            ' First (locks Second on) deletes the log files, which the work does only with Second's folders.
            optionSettings.flongCleanUpActions = SecondOptionBox.Checked
            optionSettings.flongDelFoldLog = ThirdOptionBox.Checked
            optionSettings.fchkDeleteTemporaryFiles = FirstOptionBox.Checked
            optionSettings.fscheduleTaskList = FourthOptionBox.Checked
        Catch ex As System.Exception
            ' A failed copy is only logged, and fields assigned before the failure keep their new
            ' values.
            LoggerHost.Logging.Instance().WriteToLog(Me.[Name], "Save", ex.Message)
        Finally
            ' Finally runs the base Save whether or not the copy failed.
            MyBase.Save()
        End Try
    End Sub
#End Region

#Region " Event handlers "
    Private Sub OptionBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles FirstOptionBox.CheckedChanged, SecondOptionBox.CheckedChanged, ThirdOptionBox.CheckedChanged, FourthOptionBox.CheckedChanged
        If FirstOptionBox.Checked Then
            ' When this changes Second's state it raises this handler again, which takes the same
            ' branch once more.
            SecondOptionBox.Checked = True
            SecondOptionBox.Enabled = False
            SecondOptionDescription.Enabled = False
        Else
            SecondOptionBox.Enabled = True
            SecondOptionDescription.Enabled = True
        End If
        IsDirty = True
    End Sub
#End Region

End Class
End Namespace
