Imports System.Collections.Concurrent
Imports System.Text.RegularExpressions

Public Class DopplerTests
    ''' <summary>
    ''' The radio stand-in on COM5 in the working folder, where the programs open "5", and what
    ''' it has printed. With echo, it sends each CI-V frame back ahead of its reply.
    ''' </summary>
    Private Class Radio
        Implements IDisposable
        ''' <summary>
        ''' Filled by the output handler on another thread while WaitFor polls it on the test
        ''' thread, hence the concurrent queue; its first line is the stub's start-up line, which
        ''' Commands leaves out.
        ''' </summary>
        ReadOnly Printed As New ConcurrentQueue(Of String)
        ReadOnly Process As Process

        Sub New(Optional transmitting As Boolean = False, Optional echo As Boolean = False)
            Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "radio")
            ' The flags become the stub's arguments: transmitting and echo give "-t -e COM5",
            ' neither gives "COM5". Output is redirected, which needs UseShellExecute off.
            Process = Process.Start(New ProcessStartInfo(program, If(transmitting, "-t ", "") & If(echo, "-e ", "") & "COM5") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            AddHandler Process.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then Printed.Enqueue(e.Data)
            Process.BeginOutputReadLine()
            ' Waits up to 5 s for the first printed line. The Using blocks make the stub before
            ' the form, so the stub is running before any form is made or clicked.
            WaitFor(Function() Printed.Any(), 5)
        End Sub

        ''' <summary>The commands received, after waiting until count of them match pattern.</summary>
        Function Commands(count As Integer, pattern As String) As String()
            ' Counts matching lines across everything printed and gives up after 15 s without
            ' failing, leaving the caller's asserts to catch a shortfall; Commands(2, "Hz")
            ' returns once two tuning lines have come.
            WaitFor(Function() Printed.Where(Function(line) Regex.IsMatch(line, pattern)).Count() >= count, 15)
            ' Returns every line after the start-up line, not only the matching ones, so status
            ' queries and other frames come back in order with the tunings.
            Return Printed.Skip(1).ToArray()
        End Function

        Sub Dispose() Implements IDisposable.Dispose
            ' Ends the stub and removes the COM5 file in the working folder. The Using blocks list
            ' the stub first, so the form is disposed before this runs.
            Process.Kill()
            File.Delete("COM5")
        End Sub
    End Class

    Private Shared Function Hz(command As String) As Double
        ' Takes the digits before " Hz" in a printed line, so "... 145803412 Hz" gives 145803412.
        ' A line with no such number leaves the group empty and Double.Parse throws.
        Return Double.Parse(Regex.Match(command, "(\d+) Hz").Groups(1).Value)
    End Function

    ''' <summary>Asserts that the frequency is that of the satellite at under 8 km/s.</summary>
    Private Shared Sub AssertDoppler(frequency As Double, command As String)
        ' 8 / 299792.458 is 8 km/s as a fraction of light speed, about 2.67e-5. For 145.8 MHz that
        ' allows about ±3891 Hz, so 145796109 to 145803891.
        Assert.InRange(Hz(command), frequency * (1 - 8 / 299792.458), frequency * (1 + 8 / 299792.458))
    End Sub

    ''' <summary>Save and exit, then the end of the tracking loop that it stops.</summary>
    Private Shared Sub SaveAndExit(form As ISS_Satellite.Form1)
        form.Button3.PerformClick()
        WaitFor(Function() form.Button1.Enabled, 10)
    End Sub

    <Fact>
    Public Sub TrackerTunesTheRadio()
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            form.Button1.PerformClick()
            Dim commands() As String = radio.Commands(1, "Hz")
            ' The labels follow the command, the azimuth and elevation last.
            WaitFor(Function() form.TextBox2.Text <> "", 5)
            ' While tracking, Button1 and Button3 must both be off;
            ' APortThatCannotBeOpenedStartsNothing checks that both come back on when a start
            ' fails.
            Assert.False(form.Button1.Enabled OrElse form.Button3.Enabled)
            Assert.Matches("^FA\d{9};", commands(0))
            AssertDoppler(145800000.0, commands(0))
            Assert.Matches("^ドップラーシフト後の周波数： 145\.\d{6} MHz$", form.Label1.Text)
            Assert.Matches("^-?\d+\.\d$", form.TextBox2.Text)
            form.Button2.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub SatelliteTunesUplinkAndDownlink()
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of ISS_Satellite.Form1)())
            form.Button1.PerformClick()
            Dim commands() As String = radio.Commands(2, "Hz")
            Assert.Matches("^仰角：-?\d+\.\d$", form.Label13.Text)
            ' The FT-991 gets the uplink (VFO "A") as FB and the downlink as FA.
            Assert.Matches("^FB\d{9};", commands(0))
            AssertDoppler(145990000.0, commands(0))
            Assert.Matches("^FA\d{9};", commands(1))
            AssertDoppler(437800000.0, commands(1))
            SaveAndExit(form)
        End Using
    End Sub

    ''' <summary>
    ''' One pattern per expected line, in order. The plain-text row expects a single tuning; the
    ''' CI-V row expects a frame with no frequency, then the tuning frame, whose printed line goes
    ''' on to the frequency.
    ''' </summary>
    <Theory>
    <InlineData(False, "^FB\d{9};")>
    <InlineData(True, "^FE FE A2 E0 07 01 FD", "^FE FE A2 E0 00 (.. ){5}FD +frequency")>
    Public Sub TrackerSendsInTheRadiosForm(icom As Boolean, ParamArray expected() As String)
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            form.RadioButton2.Checked = icom
            form.RadioButton4.Checked = True
            form.Button1.PerformClick()
            Dim commands() As String = radio.Commands(1, "Hz")
            ' Zip stops at the shorter array, so only the first expected.Length lines are matched
            ' and lines from later rounds are ignored.
            Assert.All(expected.Zip(commands, Function(pattern, command) (pattern, command)), Sub(c) Assert.Matches(c.pattern, c.command))
            ' The tuning is the last expected line: commands(0) for plain text, commands(1) for
            ' CI-V.
            AssertDoppler(145800000.0, commands(expected.Length - 1))
            form.Button2.PerformClick()
        End Using
    End Sub

    ''' <summary>
    ''' radioNumber picks RadioButton2 to 4 in GroupBox1. In row 4 a TX/RX status query comes before
    ''' each tuning, and the stub answers 00, so both tunings still go out.
    ''' </summary>
    <Theory>
    <InlineData(2, "^FA\d{9};", "^FB\d{9};")>
    <InlineData(3, "^FE FE A2 E0 07 D0 FD", "^FE FE A2 E0 00 (.. ){5}FD", "^FE FE A2 E0 07 D1 FD", "^FE FE A2 E0 00 (.. ){5}FD")>
    <InlineData(4, "^FE FE 88 E0 1C 00 FD +TX/RX status asked, answered 00", "^FE FE 88 E0 25 01 (.. ){5}FD", "^FE FE 88 E0 1C 00 FD", "^FE FE 88 E0 25 00 (.. ){5}FD")>
    Public Sub SatelliteSendsInTheRadiosForm(radioNumber As Integer, ParamArray expected() As String)
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of ISS_Satellite.Form1)())
            form.GroupBox1.Controls.OfType(Of RadioButton).Single(Function(button) button.Name = $"RadioButton{radioNumber}").Checked = True
            form.Button1.PerformClick()
            Dim commands() As String = radio.Commands(2, "Hz")
            Assert.All(expected.Zip(commands, Function(pattern, command) (pattern, command)), Sub(c) Assert.Matches(c.pattern, c.command))
            ' Only lines ending in " Hz" are tunings. They sit at places 0 and 1 in row 2 but at 1
            ' and 3 in rows 3 and 4, so they are filtered rather than indexed.
            Dim tunings = commands.Where(Function(command) command.EndsWith(" Hz")).ToArray()
            AssertDoppler(145990000.0, tunings(0))
            AssertDoppler(437800000.0, tunings(1))
            SaveAndExit(form)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub TheIC7100IsNotRetunedWhileTransmitting(echo As Boolean)
        NewDataFolder()
        Using radio As New Radio(transmitting:=True, echo:=echo), form = FilledIn(Shown(Of ISS_Satellite.Form1)())
            ' RadioButton4 is the radio whose frames ask the TX/RX status before tuning, as in row
            ' 4 of the theory above.
            form.RadioButton4.Checked = True
            form.Button1.PerformClick()
            Dim commands() As String = radio.Commands(2, "status asked")
            ' Expects exactly two lines, both status queries answered 01; any tuning sent while
            ' the radio is transmitting would add a line here.
            Assert.Equal(2, commands.Length)
            Assert.All(commands, Sub(command) Assert.EndsWith("answered 01", command))
            SaveAndExit(form)
        End Using
    End Sub

    <Fact>
    Public Sub AFailedTrackingLetsThePortGo()
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of ISS_Satellite.Form1)())
            ' Keeps only the first TLE line (IssTle joins the two with CRLF), so tracking fails.
            ' The test then expects one error dialog, Button1 back on and the port closed.
            form.TextBox1.Text = form.TextBox1.Text.Split({vbCrLf}, StringSplitOptions.None)(0)
            form.Button1.PerformClick()
            Assert.StartsWith("エラー発生", Answered.Single())
            Assert.True(form.Button1.Enabled)
            Assert.False(CType(PrivateField(form, "serialPort"), IO.Ports.SerialPort).IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheTrackerWindowStopsTracking()
        NewDataFolder()
        Using radio As New Radio(), form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            form.Button1.PerformClick()
            ' Waits up to 15 s for the azimuth and elevation output, so the loop is known to be
            ' running when the window closes.
            WaitFor(Function() form.TextBox2.Text <> "", 15)
            form.Close()
            Dim tracking As Threading.Thread = PrivateField(form, "trackingThread")
            WaitFor(Function() Not tracking.IsAlive, 7)
            Assert.False(tracking.IsAlive)
            Assert.Empty(Answered)
            Assert.False(CType(PrivateField(form, "serialPort"), IO.Ports.SerialPort).IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub APortThatCannotBeOpenedStartsNothing()
        NewDataFolder()
        Using form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            form.TextBox7.Text = "COM99"
            form.Button1.PerformClick()
            Assert.StartsWith("シリアルポートを開けません", Answered.Single())
            Assert.True(form.Button1.Enabled AndAlso form.Button3.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TheSatelliteChecksItsInput()
        Dim cases = {
            ("TextBox1", "", "衛星の２ライン軌道要素を貼り付けてください。"),
            ("TextBox2", "361", "経度は 0 〜 360 の範囲で入力してください。"),
            ("TextBox2", "abc", "経度は 0 〜 360 の範囲で入力してください。"),
            ("TextBox3", "91", "北緯は0～90の範囲で入力ください。"),
            ("TextBox4", "", "標高はゼロ以上を指定してください。"),
            ("TextBox4", "5001", "標高はゼロ以上、5000m以下を指定してください。"),
            ("TextBox5", "144.99", "送信周波数を正しく入力ください。"),
            ("TextBox6", "440.01", "受信周波数を正しく入力ください。"),
            ("TextBox7", "COM0", "COM番号を正しく入力してください。（例：12 または COM12）"),
            ("ComboBox1", "", "ボーレートを正しく選択ください。")}
        Using form = Shown(Of ISS_Satellite.Form1)()
            For Each wrong In cases
                ' FilledIn refills every box each time, so only the box named by the case is wrong
                ' on that click.
                FilledIn(form).Controls.Find(wrong.Item1, True).Single().Text = wrong.Item2
                ' In the baud case the selection is cleared as well, so no rate is chosen.
                If wrong.Item1 = "ComboBox1" Then form.ComboBox1.SelectedIndex = -1
                form.Button1.PerformClick()
                Assert.Equal(wrong.Item3, Answered.Last())
                Assert.True(form.Button1.Enabled)
            Next
            Assert.Equal(cases.Length, Answered.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ABoxThatHoldsNoNumberIsReported()
        NewDataFolder()
        Using tracker = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            tracker.TextBox5.Text = "abc"
            ' TextBox5 is the tracker's height. Button1 reports it with the message that names
            ' frequency; the pass button, Button3, uses the message without it.
            tracker.Button1.PerformClick()
            Assert.Equal("経度・緯度・標高・周波数を正しく入力してください。", Answered.Last())
            tracker.Button3.PerformClick()
            Assert.Equal("経度・緯度・標高を正しく入力してください。", Answered.Last())
            Assert.True(tracker.Button1.Enabled)
        End Using
        Using satellite = FilledIn(Shown(Of ISS_Satellite.Form1)())
            satellite.TextBox4.Text = "abc"
            satellite.Button2.PerformClick()
            Assert.Equal("経度・北緯・標高を正しく入力してください。", Answered.Last())
        End Using
    End Sub

    <Fact>
    Public Sub FrequenciesAreSentAsFiveBcdBytes()
        Using tracker As New SGP4Wrapp.Form1(), satellite As New ISS_Satellite.Form1()
            Dim bcd() As Byte = {&H13, &H34, &H80, &H45, &H1}
            ' Both programs must turn the same frequency, fraction included, into the same five
            ' bytes. The forms are made but not shown, since the private method is called
            ' directly.
            Assert.Equal(bcd, CallPrivate(tracker, "ConvertFrequencyToBCD", 145803412.6))
            Assert.Equal(bcd, CallPrivate(satellite, "ConvertFrequencyToBCD", 145803412.6))
        End Using
    End Sub

    <Fact>
    Public Sub UplinkAndDownlinkShiftOppositeWays()
        Using tracker As New SGP4Wrapp.Form1(), satellite As New ISS_Satellite.Form1()
            ' Receding at 5 km/s: the downlink falls, so the uplink must rise to meet the satellite.
            Assert.True(satellite.CalculateDopplerUplink(145990000.0, 5) > 145990000.0)
            Assert.True(satellite.CalculateDopplerDownShift(437800000.0, 5) < 437800000.0)
            Assert.True(tracker.CalculateDopplerShift(145800000.0, 5) < 145800000.0)
            Assert.True(satellite.CalculateDopplerUplink(145990000.0, -5) < 145990000.0)
            Assert.True(satellite.CalculateDopplerDownShift(437800000.0, -5) > 437800000.0)
        End Using
    End Sub
End Class
