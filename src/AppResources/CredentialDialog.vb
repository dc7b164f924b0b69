Imports System.Net

''' <summary>
''' The logon prompt of a run: each side (primary for the site, secondary for the proxy) takes
''' either a user name with its password or the key of a stored credential.
''' </summary>
Public Class CredentialDialog

#Region "Prefill"
    Public Sub SetUser(ByVal userName As String)
        SetSide(PrimaryUserOption, PrimaryUserBox, userName)
    End Sub

    Public Sub SetKey(ByVal key As String)
        SetSide(PrimaryKeyOption, PrimaryKeyBox, key)
    End Sub

    Public Sub SetSecondaryUser(ByVal userName As String)
        SetSide(SecondaryUserOption, SecondaryUserBox, userName)
    End Sub

    Public Sub SetSecondaryKey(ByVal key As String)
        SetSide(SecondaryKeyOption, SecondaryKeyBox, key)
    End Sub

    Private Shared Sub SetSide(ByVal sideOption As RadioButton, ByVal valueBox As Control, ByVal value As String)
        sideOption.Checked = True
        valueBox.Text = value
    End Sub
#End Region

#Region "Result"
    Public Function PrimaryCredential() As ICredentials
        Return BuildCredential(PrimaryKeyOption.Checked, PrimaryKeyBox.Text, PrimaryUserBox.Text, PrimaryPasswordBox.Text)
    End Function

    Public Function SecondaryCredential() As ICredentials
        Return BuildCredential(SecondaryKeyOption.Checked, SecondaryKeyBox.Text, SecondaryUserBox.Text, SecondaryPasswordBox.Text)
    End Function

    ''' <summary>
    ''' A key side gives the stored credential of that key; a user side gives the user and
    ''' password, split into domain and user when the name holds a domain.
    ''' </summary>
    Private Shared Function BuildCredential(ByVal useKey As Boolean, ByVal key As String, ByVal fullName As String, ByVal password As String) As ICredentials
        If useKey Then
            Return Support.CredentialFactory.FromKey(key)
        End If
        Dim userName As String = Nothing
        Dim domain As String = Nothing
        If Support.AppSettings.TrySplitUserName(fullName, userName, domain) Then
            Return New NetworkCredential(userName, password, domain)
        End If
        Return New NetworkCredential(fullName, password)
    End Function
#End Region

    Private Sub OnOptionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrimaryUserOption.CheckedChanged, SecondaryUserOption.CheckedChanged
        PrimaryUserBox.Enabled = PrimaryUserOption.Checked
        PrimaryPasswordBox.Enabled = PrimaryUserOption.Checked
        PrimaryKeyBox.Enabled = Not PrimaryUserOption.Checked
        SecondaryUserBox.Enabled = SecondaryUserOption.Checked
        SecondaryPasswordBox.Enabled = SecondaryUserOption.Checked
        SecondaryKeyBox.Enabled = Not SecondaryUserOption.Checked
    End Sub

    Private Sub OnDialogLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The key lists offer the keys of the credentials stored for scheduled tasks.
        For Each key As String In Pelvera.Office.Application.WindowsManagement.StoredCredential.EnumScheduleTasksCredential()
            PrimaryKeyBox.Items.Add(key)
            SecondaryKeyBox.Items.Add(key)
        Next
        OnOptionChanged(Me, EventArgs.Empty)
    End Sub

End Class
