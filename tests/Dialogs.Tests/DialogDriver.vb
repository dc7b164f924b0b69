''' <summary>
''' Answers the program's modal dialogs as a user would: a forms timer runs on the UI thread inside
''' the dialog's modal loop and hands the dialog to a step once it is shown.
''' </summary>
Friend NotInheritable Class DialogDriver

    ''' <summary>Runs the step on the next shown dialog of type T, once.</summary>
    Friend Shared Sub WhenShown(Of T As Form)(ByVal stepAction As Action(Of T))
        Dim timer As New Timer() With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                If shown IsNot Nothing Then
                    timer.Stop()
                    stepAction(shown)
                End If
            End Sub
        timer.Start()
    End Sub

    ''' <summary>A main window on a fresh data folder, shown so that its menu items are joined.</summary>
    Friend Shared Function OpenMainWindow() As App.Proxy.MainForm
        TaskDatabase.DataFolder = Path.Combine(Path.GetTempPath(), "dialogs-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(TaskDatabase.DataFolder)
        Dim window As New App.Proxy.MainForm()
        window.Show()
        Application.DoEvents()
        Return window
    End Function

End Class
