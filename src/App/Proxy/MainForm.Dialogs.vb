Imports System.IO
Imports Pelvera.XPlica.Exporting.Model

Namespace Proxy

    Partial Public Class MainForm

        ''' <summary>The Tools menu's entry for the HTTP proxy settings, placed after its divider.</summary>
        Friend WithEvents ToolsProxyMenuItem As New ToolStripMenuItem("ToolsProxyMenuItem")

#Region "Dialog commands"
        ''' <summary>
        ''' Joins the settings, information and licence menu items and the New command to their dialogs.
        ''' </summary>
        Private Sub OnDialogCommandsLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ToolsMenuItem.DropDownItems.Add(ToolsProxyMenuItem)
            AddHandler ToolsProxyMenuItem.Click, AddressOf ShowProxySettings
            AddHandler ToolsOptionsMenuItem.Click, AddressOf ShowOptionsDialog
            AddHandler HelpDocsMenuItem.Click, AddressOf ShowInfoDialog
            AddHandler HelpUpdateMenuItem.Click, AddressOf OnShowLicenseClick
            AddHandler ToolbarNewButton.Click, AddressOf OnNewTaskClick
        End Sub

        Private Sub OnShowLicenseClick(ByVal sender As Object, ByVal e As EventArgs)
            Using licenseForm As New App.Tasks.LicenseForm()
                licenseForm.ShowDialog(Me)
            End Using
        End Sub

        ''' <summary>
        ''' Asks for the type of the new task, writes the task file with that type into a new task
        ''' folder and lists the task.
        ''' </summary>
        Private Sub OnNewTaskClick(ByVal sender As Object, ByVal e As EventArgs)
            Using chooser As New App.Tasks.TaskTypeDialog()
                If chooser.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim task As New TaskSettings()
                Dim number As Integer = 1
                Do While Directory.Exists(Pelvera.XPlica.TaskBase.GetTaskDirectory("Task " & number))
                    number += 1
                Loop
                task.Name = "Task " & number
                task.TaskType = chooser.SelectedTaskType
                task.Save()
            End Using
            LoadTaskDirectories()
        End Sub
#End Region

    End Class

End Namespace
