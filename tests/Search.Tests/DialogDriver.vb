Imports System.Reflection

' Forms are driven from one thread at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the dialogs as a user would: a forms timer runs on the UI thread inside the modal loop
''' of a dialog or message box and answers it.
''' </summary>
Friend NotInheritable Class DialogDriver

    ''' <summary>
    ''' Hands the first visible open form that matches to the action, once. If none shows within
    ''' 30 seconds, the open modal windows are closed, so that the test fails instead of hanging.
    ''' </summary>
    Friend Shared Sub WhenShown(ByVal match As Func(Of Form, Boolean), ByVal action As Action(Of Form))
        Dim timer As New Timer() With {.Interval = 50}
        Dim deadline As Date = Date.Now.AddSeconds(30)
        AddHandler timer.Tick,
            Sub()
                Dim shown As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso match(f))
                If shown IsNot Nothing Then
                    timer.Stop()
                    action(shown)
                ElseIf Date.Now > deadline Then
                    timer.Stop()
                    For Each modal As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                        modal.Close()
                    Next
                End If
            End Sub
        timer.Start()
    End Sub

    Friend Shared Sub WhenShown(Of T As Form)(ByVal action As Action(Of T))
        WhenShown(Function(f) TypeOf f Is T, Sub(f) action(CType(f, T)))
    End Sub

    ''' <summary>Closes the next message box; the returned function gives its text.</summary>
    Friend Shared Function AnswerMessageBox() As Func(Of String)
        Dim text As String = Nothing
        WhenShown(Function(f) f.GetType().Name = "MessageBoxForm",
                  Sub(f)
                      text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                      f.Close()
                  End Sub)
        Return Function() text
    End Function

    ''' <summary>Commits a combo box choice the way a user's pick does.</summary>
    Friend Shared Sub Pick(ByVal combo As ComboBox, ByVal index As Integer)
        combo.SelectedIndex = index
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, New Object() {EventArgs.Empty})
    End Sub

End Class
