Imports System.Threading

' The forms share one display, one settings folder and one COM5, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a program's form as a user does: shows it, clicks its buttons and answers the dialogs
''' that it opens.
''' </summary>
Module Harness
    ''' <summary>The texts of the dialogs answered since the form was shown.</summary>
    ReadOnly Property Answered As New List(Of String)
    ''' <summary>Answer with each dialog's default button (Enter), else its cancel button (Esc).</summary>
    Property Accept As Boolean
    Private WithEvents Answerer As Windows.Forms.Timer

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
    ''' Shows the form on this thread, as Application.Run would, which runs its Load handler, and
    ''' answers every dialog from then on.
    ''' </summary>
    Function Shown(Of T As {Form, New})() As T
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Answered.Clear()
        Accept = True
        Answerer?.Dispose()
        Answerer = New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
        Dim form As New T()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Sub Answer() Handles Answerer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim button As IButtonControl = If(Accept, dialog.AcceptButton, dialog.CancelButton)
            If dialog.GetType().Assembly Is GetType(Form).Assembly AndAlso button IsNot Nothing Then
                Dim message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Answered.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
                button.PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Handles the form's messages until done() is true or the time is up.</summary>
    Sub WaitFor(done As Func(Of Boolean), seconds As Double)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do Until done() OrElse clock.Elapsed.TotalSeconds > seconds
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>The ISS's elements (revolution 1000, 15.4956 a day) with the epoch given.</summary>
    Function IssTle(epoch As DateTime, Optional bstar As String = " 10270-3") As String
        Dim day As Double = epoch.DayOfYear + epoch.TimeOfDay.TotalDays
        Return $"1 25544U 98067A   {epoch:yy}{day.ToString("000.00000000", Globalization.CultureInfo.InvariantCulture)}  .00016717  00000-0 {bstar} 0  9005" & vbCrLf &
            "2 25544  51.6400 208.9163 0006317  69.9862  25.2906 15.49560066 10001"
    End Function

    ''' <summary>Fills in the ISS as of now, a station in Tokyo, 145.8 MHz and COM 5.</summary>
    Function FilledIn(form As SGP4Wrapp.Form1) As SGP4Wrapp.Form1
        form.TextBox1.Text = IssTle(DateTime.UtcNow)
        form.TextBox3.Text = "139.7"
        form.TextBox4.Text = "35.7"
        form.TextBox5.Text = "40"
        form.TextBox6.Text = "145.8"
        form.TextBox7.Text = "5"
        Return form
    End Function

    ''' <summary>Fills in the ISS as of now, a station in Tokyo, 145.99 / 437.8 MHz and COM 5.</summary>
    Function FilledIn(form As ISS_Satellite.Form1) As ISS_Satellite.Form1
        form.TextBox1.Text = IssTle(DateTime.UtcNow)
        form.TextBox2.Text = "139.7"
        form.TextBox3.Text = "35.7"
        form.TextBox4.Text = "40"
        form.TextBox5.Text = "145.99"
        form.TextBox6.Text = "437.8"
        form.TextBox7.Text = "5"
        Return form
    End Function

    ''' <summary>Calls one of the form's private methods.</summary>
    Function CallPrivate(form As Form, name As String, ParamArray args() As Object) As Object
        Return form.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, args)
    End Function

    ''' <summary>Reads one of the form's private fields.</summary>
    Function PrivateField(form As Form, name As String) As Object
        Return form.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
    End Function
End Module
