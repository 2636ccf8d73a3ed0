' The forms share one display and one settings folder, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a program's form as a user does: shows it, clicks its buttons and answers the dialogs
''' that it opens.
''' </summary>
Module Harness
    ''' <summary>
    ''' Points LocalApplicationData (XDG_DATA_HOME under Mono) at a new temporary folder, so that
    ''' no real settings are touched. Call it before the form is made: the form reads it then.
    ''' </summary>
    Function NewDataFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", folder)
        Return folder
    End Function

    ''' <summary>
    ''' Shows the form, which runs its Load handler, and closes it when the test is done.
    ''' </summary>
    Function Shown(Of T As {Form, New})() As T
        Dim form As New T()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Clicks a button with every dialog the form opens answered by its default button (Enter),
    ''' or by its cancel button (Esc) when accept is False. Returns the texts of the message boxes
    ''' that were answered.
    ''' </summary>
    Function Click(button As Button, Optional accept As Boolean = True) As List(Of String)
        Dim messages As New List(Of String)
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    Dim answer As IButtonControl = If(accept, dialog.AcceptButton, dialog.CancelButton)
                    If dialog IsNot button.FindForm() AndAlso answer IsNot Nothing Then
                        messages.Add(MessageText(dialog))
                        answer.PerformClick()
                    End If
                Next
            End Sub
        answerer.Start()
        button.PerformClick()
        answerer.Stop()
        Return messages
    End Function

    ''' <summary>Calls one of the form's private methods.</summary>
    Function CallPrivate(form As Form, name As String, ParamArray args() As Object) As Object
        Return form.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, args)
    End Function

    Private Function MessageText(dialog As Form) As String
        Dim field = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, dialog.Text, CStr(field.GetValue(dialog)))
    End Function
End Module
