' Handlers that open the proxy, options and info dialogs modally and dispose each one once it
' closes, plus two click handlers that both call BrowseListItems with the same first string and
' different second strings. The proxy dialog is prefilled only when a settings file exists in the
' task database's settings folder and reads back as a non-null value. A small tag structure pairs
' a name with a path and starts its status text empty.
Imports System.IO
Imports Pelvera.XPlica
Imports Pelvera.XPlica.UIManagement
Imports Pelvera.Windows.Application
Imports FormHostContracts
Imports Gauges

Namespace Proxy
    Partial Public Class MainForm
        Inherits System.Windows.Forms.Form
        Implements IFormHost, IDocumentView, IFormLayout, IBusyAware, Observers.IRootView
#Region "Library Settings"


        ''' <summary>
        '''     Shows the HTTP proxy settings dialog, filled with the saved settings when they exist.
        ''' </summary>
        Private Sub ShowProxySettings(ByVal sender As Object, ByVal e As EventArgs)
            Dim frmHttpProxySettings As New ProxySettingsForm()
            If File.Exists(TaskDatabase.GetSettingsFolder() & StringTable.LoadString022()) Then
                ' The path is built the same way as in the existence check, so both refer to the
                ' same file.
                Dim httpproxy As HttpProxySettings = SettingsSerializer(Of HttpProxySettings).ReadFromBinary(TaskDatabase.GetSettingsFolder() & StringTable.LoadString022())

                If httpproxy IsNot Nothing Then
                    ' The blank form created at the start is disposed before it is replaced, so
                    ' only one form is left to show and dispose.
                    frmHttpProxySettings.Dispose()
                    frmHttpProxySettings = New ProxySettingsForm(httpproxy)
                End If
            End If
            frmHttpProxySettings.ShowDialog(Me)
            frmHttpProxySettings.Dispose()
        End Sub


        Private Sub ShowOptionsDialog(ByVal sender As Object, ByVal e As EventArgs)
            Dim optionsForm As New OptionsForm(True)
            optionsForm.ShowDialog(Me)
            optionsForm.Dispose()
        End Sub


        Private Sub ShowInfoDialog(ByVal sender As Object, ByVal e As EventArgs)
            Dim frmInfo As New InfoForm()
            ' Unlike the other dialogs, this one is shown without passing the main form as owner.
            frmInfo.ShowDialog()
            frmInfo.Dispose()
        End Sub
#End Region

        Private Sub OnFileOpenClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.BrowseListItems(StringTable.LoadString019(), StringTable.LoadString021())
        End Sub

        Private Sub OnPreviewRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.BrowseListItems(StringTable.LoadString019(), StringTable.LoadString020())
        End Sub

        Partial Private Structure ListItemTag
            Public Sub New(ByVal name As String, ByVal path As String)
                itemName = name
                itemValue = path
                statusText = String.Empty
            End Sub
        End Structure
    End Class
End Namespace
