Imports Contracts

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Cleaner.Tests")>

Namespace App.Installer

''' <summary>
''' Starts the cleanup wizard.
''' </summary>
Friend Module Program
    <STAThread()>
    Friend Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New CleanerWizard())
    End Sub
End Module

''' <summary>
''' The wizard window: shows the welcome, options and progress pages in turn, with one set of
''' option settings, and enables its buttons from the current page.
''' </summary>
Friend Class CleanerWizard
    Inherits Form
    Implements IRefreshable

#Region "Declarations"
    Friend WithEvents Navigator As New WizardNavigator()
    Friend ReadOnly Progress As ProgressPage
    Private m_workStarted As Boolean
    Private ReadOnly TitleLabel As New Label()
    Private ReadOnly DescriptionLabel As New Label()
    Private ReadOnly PagePanel As New Panel()
    Friend WithEvents BackButton As New Button()
    Friend WithEvents NextButton As New Button()
    Friend WithEvents FinishButton As New Button()
    Friend WithEvents CloseButton As New Button()
#End Region

#Region "Initiation"
    Friend Sub New()
        Dim settings As New OptionSettings()
        Progress = New ProgressPage("Completion", settings, Me)
        Navigator.Add(New FolderPage("Welcome", settings))
        Navigator.Add(New OptionsPage(PageText.PageName(), settings))
        Navigator.Add(Progress)
        InitializeComponent()
        ShowPage()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' Scaled with the font like the pages, so they fit in their panel.
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Text = "XPlicaTaskCleaner"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.ClientSize = New Size(594, 350)
        TitleLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
        TitleLabel.SetBounds(6, 6, 582, 20)
        DescriptionLabel.SetBounds(6, 28, 582, 20)
        PagePanel.SetBounds(6, 52, 582, 247)
        Dim buttons() As Button = {BackButton, NextButton, FinishButton, CloseButton}
        Dim captions() As String = {"< Back", "Next >", "Finish", "Cancel"}
        For i As Integer = 0 To buttons.Length - 1
            buttons(i).Text = captions(i)
            buttons(i).SetBounds(270 + i * 80, 312, 75, 25)
        Next
        Me.Controls.AddRange(New Control() {TitleLabel, DescriptionLabel, PagePanel, BackButton, NextButton, FinishButton, CloseButton})
        Me.ResumeLayout(False)
    End Sub
#End Region

#Region "Pages"
    ''' <summary>
    ''' Shows the navigator's current page and its buttons.
    ''' </summary>
    Private Sub ShowPage()
        Dim page As WizardPage = Navigator.Current
        PagePanel.Controls.Clear()
        PagePanel.Controls.Add(page)
        TitleLabel.Text = page.Title
        DescriptionLabel.Text = page.Description
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        Dim view As IWizardView = CType(Navigator.Current, IWizardView)
        BackButton.Enabled = view.SupportsBack
        NextButton.Enabled = view.SupportsNext
        FinishButton.Enabled = view.SupportsFinish
        CloseButton.Enabled = view.SupportsCancel
    End Sub

    ''' <summary>
    ''' Reads the buttons of the current page again; the progress page calls it from its worker thread.
    ''' </summary>
    Private Sub RefreshButtons() Implements IRefreshable.Refresh
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf UpdateButtons))
        Else
            UpdateButtons()
        End If
    End Sub

    Private Sub Navigator_InvalidateRequested(ByVal sender As Object, ByVal e As EventArgs) Handles Navigator.InvalidateRequested
        UpdateButtons()
    End Sub
#End Region

#Region "Buttons"
    Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
        If CType(Navigator.Current, IWizardView).ValidateOnBack AndAlso Not Navigator.Current.Validate() Then Return
        Navigator.MovePrevious()
        ShowPage()
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click
        If Not Navigator.Current.Validate() Then Return
        Navigator.Current.Save()
        Navigator.MoveNext()
        ShowPage()
    End Sub

    ''' <summary>
    ''' The first Finish on the progress page starts the cleanup; any other Finish closes the wizard.
    ''' </summary>
    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FinishButton.Click
        If Navigator.Current Is Progress AndAlso Not m_workStarted Then
            m_workStarted = True
            Progress.StartWork()
        Else
            Close()
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
#End Region

End Class

End Namespace
