Namespace Global.Pelvera.XPlica.UIManagement

    ''' <summary>
    ''' Edits the HTTP proxy settings and saves them, on OK, to the settings file that the main
    ''' window reads back when it opens this dialog again.
    ''' </summary>
    Public Class ProxySettingsForm
        Inherits System.Windows.Forms.Form

#Region "Constructors"
        ''' <summary>
        ''' The dialog starts from a new HttpProxySettings, so it shows that type's default values.
        ''' </summary>
        Public Sub New()
            Me.New(New HttpProxySettings())
        End Sub

        Public Sub New(ByVal settings As HttpProxySettings)
            InitializeComponent()
            UseProxyCheckBox.Checked = settings.UseProxy
            AddressTextBox.Text = settings.Address
            ' The port is clamped to the box's range of 1 to 65535 before it is assigned, because
            ' a NumericUpDown throws for a value outside that range; for example, 0 shows as 1 and
            ' 70000 shows as 65535.
            PortBox.Value = Math.Max(PortBox.Minimum, Math.Min(PortBox.Maximum, settings.Port))
            BypassLocalCheckBox.Checked = settings.BypassOnLocal
        End Sub
#End Region

#Region "Settings"
        ''' <summary>The settings file: the proxy settings file name in the settings folder.</summary>
        Public Shared Function GetSettingsFilePath() As String
            ' The file name is appended by plain concatenation, so the path is only correct when
            ' GetSettingsFolder ends with a separator.
            Return TaskDatabase.GetSettingsFolder() & App.Proxy.StringTable.LoadString022()
        End Function

        ''' <summary>The settings as the dialog shows them.</summary>
        Public Function GetSettings() As HttpProxySettings
            ' The address is trimmed, and the port comes from the clamped box value.
            Return New HttpProxySettings With {.UseProxy = UseProxyCheckBox.Checked, .Address = AddressTextBox.Text.Trim(),
                                               .Port = CInt(PortBox.Value), .BypassOnLocal = BypassLocalCheckBox.Checked}
        End Function

        Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
            ' OK is the accept button but has no DialogResult of its own, so the dialog closes
            ' only when the write reports success; on failure it stays open with the entered
            ' values.
            If SettingsSerializer(Of HttpProxySettings).WriteToBinary(GetSettingsFilePath(), GetSettings()) Then
                DialogResult = DialogResult.OK
            End If
        End Sub
#End Region

#Region "Layout"
        Friend WithEvents UseProxyCheckBox As CheckBox
        Friend WithEvents AddressTextBox As TextBox
        Friend WithEvents PortBox As NumericUpDown
        Friend WithEvents BypassLocalCheckBox As CheckBox
        Friend WithEvents OkButton As Button

        Private Sub InitializeComponent()
            UseProxyCheckBox = New CheckBox With {.Text = "Use a proxy server", .Location = New Point(12, 12), .AutoSize = True}
            AddressTextBox = New TextBox With {.Location = New Point(80, 40), .Width = 260}
            PortBox = New NumericUpDown With {.Location = New Point(80, 68), .Width = 80, .Minimum = 1, .Maximum = System.Net.IPEndPoint.MaxPort}
            BypassLocalCheckBox = New CheckBox With {.Text = "Bypass the proxy for local addresses", .Location = New Point(12, 98), .AutoSize = True}
            OkButton = New Button With {.Text = "OK"}
            Controls.AddRange(New Control() {UseProxyCheckBox, New Label With {.Text = "Address", .Location = New Point(12, 43), .AutoSize = True},
                                             AddressTextBox, New Label With {.Text = "Port", .Location = New Point(12, 71), .AutoSize = True},
                                             PortBox, BypassLocalCheckBox})
            Dialogs.DialogLayout.Apply(Me, "HTTP proxy settings", New Size(352, 167), OkButton)
        End Sub
#End Region

    End Class

End Namespace
