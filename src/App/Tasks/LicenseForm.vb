Imports System.IO
Imports App.Proxy
Imports Gauges
Imports FormHostContracts
Imports Logging
Imports Licensing

Namespace Tasks
Friend Class LicenseForm

#Region "Constructors"

    ''' <summary>
    ''' InitializeComponent must run first because LoadLicenseInfo writes straight into the
    ''' designer-created controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LoadLicenseInfo()
    End Sub

    Public Sub New(ByVal boolCheck As Boolean)

        ' Chaining to the parameterless constructor builds and fills every control before the
        ' close button is restyled; boolCheck itself is never read.
        MyClass.New()

        ' Only a non-expired product gets the bold close button with the replacement caption; an
        ' expired one keeps the designer defaults.
        If Not ProductInfo.IsExpired Then
            CloseButton.Text = StringTable.LoadString654()
            CloseButton.Font = New Font(Me.Font, FontStyle.Bold)
        Else
            Return
        End If
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Failures while filling the header labels are logged, not rethrown, and the Finally block
    ''' still renders the license summary.
    ''' </summary>
    Public Sub LoadLicenseInfo()
        Try
            ' set various texts and labels
            'FORM CAPTION

            Me.Text = StringTable.LoadString257() & ProductInfo.ProductTitle
            'PRODUCT + VERSION INFORMATION
            ProductBannerLabel.Text = ProductInfo.ProductName & ProductInfo.GetVersion() & StringTable.LoadString650() & ProductInfo.EditionName
            'CopyRight Text
            CopyRightLabel.Text = StringTable.LoadString651()

            ProgramFilesBox.Text = TaskDatabase.GetProgramFilesPath()
            ProgramDataBox.Text = TaskDatabase.GetProgramDataPath()

        Catch ex As Exception
            EventLogger.GetInstance().WriteToLog(StringTable.LoadString652(), StringTable.LoadString653(), ex.Message)
        Finally
            ShowAction()
        End Try
    End Sub

    ''' <summary>
    ''' Each run is appended by setting SelectionFont and SelectionColor and then assigning
    ''' SelectedText. The caret follows the inserted text, so successive assignments build the text
    ''' in order, each with its own style.
    ''' </summary>
    Private Sub ShowAction()
        Dim strLicenseDetails As String = ""

        Dim ff As Font = LicenseAgreementButton.Font
        ' The bold emphasis font and the normal font (ff) both derive from
        ' LicenseAgreementButton's font, so runs switch between ftBold and ff.
        Dim ftBold As New Font(ff, FontStyle.Bold)

        Dim strText As String

        Try
            LicenseTextBox.Text = ""
            ' Branch order matters: a missing or blank type wins first, then expiry for any type,
            ' then the three paid types, then trial. If no branch matches, the box stays empty and
            ' the upgrade button keeps its previous caption and Tag.
            If (ProductInfo.LicenseType Is Nothing) OrElse ProductInfo.LicenseType.Trim = "" Then

                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = StringTable.LoadString633()
                LicenseTextBox.SelectedText = StringTable.LoadString634()

            ElseIf ProductInfo.IsExpired Then

                LicenseTextBox.Text = ""
                strText = StringTable.LoadString635() & ProductInfo.LicensedProduct & StringTable.LoadString636()
                LicenseTextBox.SelectionFont = ftBold
                LicenseTextBox.SelectionColor = Color.Red
                LicenseTextBox.SelectedText = strText

                strText = StringTable.LoadString637()
                strText += StringTable.LoadString638()
                LicenseTextBox.SelectionFont = ff
                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = strText

            ElseIf (ProductInfo.LicenseType = StringTable.LoadString238() Or ProductInfo.LicenseType = StringTable.LoadString239() Or ProductInfo.LicenseType = StringTable.LoadSerialLicenseType()) Then

                ' Of the three paid types, only the serial type prints the serial number and
                ' license key highlighted in red; the other two start directly with the details
                ' line.
                If (ProductInfo.LicenseType = StringTable.LoadSerialLicenseType()) Then
                    LicenseTextBox.SelectionFont = ftBold
                    LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                    LicenseTextBox.SelectedText = StringTable.LoadString639()
                    LicenseTextBox.SelectionColor = Color.Red
                    LicenseTextBox.SelectedText = ProductInfo.SerialNumber
                    LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                    LicenseTextBox.SelectedText = StringTable.LoadString640()
                    LicenseTextBox.SelectionColor = Color.Red
                    LicenseTextBox.SelectedText = ProductInfo.LicenseKey
                    LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                    LicenseTextBox.SelectedText = StringTable.LoadString641()
                End If

                strLicenseDetails = StringTable.LoadString478() & ProductInfo.LicensedProduct & StringTable.LoadString642() & ProductInfo.LicenseCount & StringTable.LoadDetailsSeparator() & ProductInfo.LicenseEdition

                ' The serial type gets the same upgrade caption as the trial branch; the other two
                ' paid types get a different one.
                UpgradeButton.Text = IIf(ProductInfo.LicenseType = StringTable.LoadSerialLicenseType(), StringTable.LoadString643(), StringTable.LoadString644())
                ' The Tag holds the target that UpgradeButton_Click passes to Process.Start.
                UpgradeButton.Tag = StringTable.LoadString645()
                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = strLicenseDetails

            ElseIf ProductInfo.LicenseType = StringTable.LoadTrialLicenseType() Then

                LicenseTextBox.SelectionFont = ftBold
                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = StringTable.LoadString639()
                LicenseTextBox.SelectionColor = Color.Red
                LicenseTextBox.SelectedText = ProductInfo.SerialNumber
                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = StringTable.LoadString640()
                LicenseTextBox.SelectionColor = Color.Red
                LicenseTextBox.SelectedText = ProductInfo.LicenseKey
                LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
                LicenseTextBox.SelectedText = StringTable.LoadString641()

                ' Trial progress is elapsed days and allowed days from TrialInfo, converted to
                ' strings and wrapped in string-table text.
                strLicenseDetails = StringTable.LoadString478() & ProductInfo.LicensedProduct & StringTable.LoadDetailsSeparator() & ProductInfo.LicenseEdition & StringTable.LoadString646() & CType(TrialInfo.GetElapsedDays(), String) & StringTable.LoadString647() & CType(TrialInfo.GetAllowedDays(), String) & StringTable.LoadString648()
                ' No colour is set here, so the details inherit the ControlText colour selected
                ' just before the trailing key text.
                LicenseTextBox.SelectedText = strLicenseDetails
                UpgradeButton.Text = StringTable.LoadString643()
                UpgradeButton.Tag = StringTable.LoadString645()
            End If

            ' The agreement button is enabled only when a file with the string-table name exists
            ' in the startup folder, and this is rechecked on each refresh.
            LicenseAgreementButton.Enabled = File.Exists(Path.Combine(Application.StartupPath, StringTable.LoadString550()))
        Catch ex As Exception
            ' An error is appended in red after any partial output already written, instead of
            ' being logged.
            LicenseTextBox.SelectionColor = Color.FromKnownColor(KnownColor.ControlText)
            LicenseTextBox.SelectedText = StringTable.LoadString649()
            LicenseTextBox.SelectionColor = Color.Red
            LicenseTextBox.SelectedText = ex.Message
        End Try
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub LicenseAgreementButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseAgreementButton.Click
        ' The agreement opens modally, owned by this form.
        Dim agreement As New AgreementForm()
        agreement.LoadAgreement()
        agreement.ShowDialog(Me)
    End Sub

    Private Sub RegisterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterButton.Click
        ' The summary is redrawn only when registration reports success; otherwise the current
        ' display stays.
        If LicenseRegistration.Register(True, True) Then
            ShowAction()
        End If
    End Sub

    Private Sub UpgradeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpgradeButton.Click
        ' This launches through the shell whatever target the last ShowAction stored in the Tag.
        Process.Start(UpgradeButton.Tag)
    End Sub

#End Region

End Class
End Namespace
