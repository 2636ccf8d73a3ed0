Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Runs each form's pass prediction on the harness's ISS elements and checks the written file; the
''' last tests call the forms' orbit maths directly.
''' </summary>
Public Class PassTests
    ''' <summary>
    ''' Matches one pass row: local time to the minute, azimuth, elevation (sign allowed), range in
    ''' km and, on the pass's first row, the orbit number in group 6.
    ''' </summary>
    Shared ReadOnly Row As New Regex("^(\d{4}-\d\d-\d\d \d\d:\d\d)  Az= *([\d.]+)°  El= *(-?[\d.]+)°  Range= *([\d.]+) km(  Orbit= (\d+))?$")

    ''' <summary>Puts the TLE in the filled-in form, then clicks "通過時刻" and saves.</summary>
    Private Shared Function Predict(button As Button, tle As TextBox, folder As String, elements As String) As String
        tle.Text = elements
        button.PerformClick()
        ' Accept is still true, so the save dialog took its default button, and the completion
        ' message must be the last dialog answered. Passes from both programs are read under
        ' SGP4Data.
        Assert.Equal("予測データの出力が完了しました。", Answered.Last())
        Return Path.Combine(folder, "SGP4Data", "iss_pass.txt")
    End Function

    ''' <summary>
    ''' Checks the passes of an ISS-like orbit seen from Tokyo: each lasts minutes, its rows a
    ''' minute apart, above the horizon at low-orbit ranges, and opens with its orbit number.
    ''' </summary>
    Private Shared Sub AssertIssPasses(file As String, epoch As DateTime)
        ' Passes are separated by a blank line, and the file must hold 9 to 30 of them.
        Dim passes = IO.File.ReadAllText(file).Split({Environment.NewLine & Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.InRange(passes.Length, 9, 30)
        ' This is midnight of today's local date; every pass must start within the three days
        ' after it.
        Dim start As DateTime = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow, TimeZoneInfo.Local).Date
        For Each pass In passes
            Dim rows = pass.Trim().Split({Environment.NewLine}, StringSplitOptions.None).Select(Function(line) Row.Match(line)).ToArray()
            Assert.All(rows, Sub(r) Assert.True(r.Success))
            ' Rows come one a minute, so a pass may run to at most 12 minutes of rows.
            Assert.InRange(rows.Length, 1, 12)
            Dim times = rows.Select(Function(r) DateTime.ParseExact(r.Groups(1).Value, "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)).ToArray()
            Assert.InRange(times(0), start, start.AddDays(3))
            ' Pairs each time with the one before it, so three rows give two gaps, each exactly
            ' one minute.
            Assert.All(times.Skip(1).Zip(times, Function(a, b) (a - b).TotalMinutes), Sub(gap) Assert.Equal(1.0, gap))
            Assert.All(rows, Sub(r) Assert.InRange(Double.Parse(r.Groups(3).Value, CultureInfo.InvariantCulture), 0.0, 90.0))
            Assert.All(rows, Sub(r) Assert.InRange(Double.Parse(r.Groups(4).Value, CultureInfo.InvariantCulture), 400.0, 2500.0))
            Assert.All(rows.Skip(1), Sub(r) Assert.False(r.Groups(6).Success))
            ' Row times less 9 hours are taken as UTC. Days since the epoch times 15.49560066 a
            ' day gives the revolutions flown: 2 days gives 30.99, so the orbit printed must be
            ' 1000 + 30 + 1 = 1031.
            Dim revolutions As Double = (times(0).AddHours(-9) - epoch).TotalDays * 15.49560066
            Assert.Equal(1000 + CInt(Math.Floor(revolutions)) + 1, Integer.Parse(rows(0).Groups(6).Value))
        Next
    End Sub

    Private Shared Sub AssertTrackerPasses(epoch As DateTime, elements As String)
        Dim folder As String = NewDataFolder()
        Using form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            AssertIssPasses(Predict(form.Button3, form.TextBox1, folder, elements), epoch)
        End Using
    End Sub

    <Fact>
    Public Sub TrackerPredictsThePasses()
        Dim epoch As DateTime = DateTime.UtcNow
        AssertTrackerPasses(epoch, IssTle(epoch))
    End Sub

    <Fact>
    Public Sub SatellitePredictsThePasses()
        Dim folder As String = NewDataFolder()
        Dim epoch As DateTime = DateTime.UtcNow
        Using form = FilledIn(Shown(Of ISS_Satellite.Form1)())
            AssertIssPasses(Predict(form.Button2, form.TextBox1, folder, IssTle(epoch)), epoch)
        End Using
    End Sub

    <Fact>
    Public Sub EpochYearsFrom57To99AreInThe1900s()
        ' Without drag (B* = 0) the orbit keeps its height for the decades since.
        Dim epoch As New DateTime(1999, 12, 16, 12, 0, 0)
        ' The year field reads "99", and the orbit numbers asserted count revolutions from 1999,
        ' so the epoch must be read in that year.
        AssertTrackerPasses(epoch, IssTle(epoch, " 00000-0"))
    End Sub

    <Fact>
    Public Sub TleLinesTypedWithALoneLfArePredictedAndSaved()
        ' Mono holds a typed Enter in the box as a lone LF.
        Dim lines() As String = IssTle(DateTime.UtcNow).Split({vbCrLf}, StringSplitOptions.None)
        Dim typed As String = String.Join(vbLf, lines)
        Dim folder As String = NewDataFolder()
        Using tracker = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            Dim passes As String = Predict(tracker.Button3, tracker.TextBox1, folder, typed)
            Assert.NotEmpty(IO.File.ReadAllText(passes))
            ' Else the next save dialog asks whether to replace it.
            IO.File.Delete(passes)
            ' Button2 saves and closes the tracker; Button3 does the same for the satellite form
            ' below.
            tracker.Button2.PerformClick()
        End Using
        Using satellite = FilledIn(Shown(Of ISS_Satellite.Form1)())
            Assert.NotEmpty(IO.File.ReadAllText(Predict(satellite.Button2, satellite.TextBox1, folder, typed)))
            satellite.Button3.PerformClick()
        End Using
        For Each program In {"SGP4Data", "ISS_SatelliteData"}
            ' Each settings file must hold the two TLE lines on separate lines, followed by
            ' longitude and latitude, although the box held them joined by LF.
            Assert.Equal({lines(0), lines(1), "139.7", "35.7"}, IO.File.ReadAllLines(Path.Combine(folder, program, "settings.txt")).Take(4))
        Next
    End Sub

    <Fact>
    Public Sub PassesAskForBothTleLines()
        NewDataFolder()
        Dim line1 As String = IssTle(DateTime.UtcNow).Split({vbCrLf}, StringSplitOptions.None)(0)
        Using tracker = FilledIn(Shown(Of SGP4Wrapp.Form1)()), satellite = FilledIn(Shown(Of ISS_Satellite.Form1)())
            ' The tracker's pass button is Button3 and the satellite's is Button2; FindForm
            ' reaches each button's own TextBox1.
            For Each button In {tracker.Button3, satellite.Button2}
                button.FindForm().Controls.Find("TextBox1", True).Single().Text = line1
                button.PerformClick()
                Assert.Equal("衛星の２ライン軌道要素を貼り付けてください。", Answered.Last())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CancellingTheSaveDialogWritesNothing()
        Dim folder As String = NewDataFolder()
        Using form = FilledIn(Shown(Of SGP4Wrapp.Form1)())
            ' Esc closes the save dialog. It is then the only dialog answered, so no completion
            ' message follows.
            Accept = False
            form.Button3.PerformClick()
            Assert.Single(Answered)
        End Using
        ' GetFiles throws if the folder is missing, so this check also needs SGP4Data to exist.
        Assert.Empty(Directory.GetFiles(Path.Combine(folder, "SGP4Data")))
    End Sub

    <Fact>
    Public Sub GmstAtJ2000()
        Using tracker As New SGP4Wrapp.Form1(), satellite As New ISS_Satellite.Form1()
            ' Checks GetGMST(0) in radians, to 12 decimals, against 280.46061837° times π/180.
            Assert.Equal(280.46061837 * Math.PI / 180, CDbl(CallPrivate(tracker, "GetGMST", 0.0)), 12)
            Assert.Equal(280.46061837 * Math.PI / 180, CDbl(CallPrivate(satellite, "GetGMST", 0.0)), 12)
        End Using
    End Sub

    <Fact>
    Public Sub AzimuthAndElevationOverheadAndOnTheHorizon()
        ' A station at 0°N 0°E; up is +X, east +Y and north +Z.
        Dim station = (6378.137, 0.0, 0.0)
        Using tracker As New SGP4Wrapp.Form1(), satellite As New ISS_Satellite.Form1()
            ' A satellite 400 km straight up gives elevation 90 (Item2; the satellite form names
            ' it Elevation).
            Assert.Equal(90.0, tracker.CalculateAzEl((6778.137, 0.0, 0.0), station, 0, 0).Item2, 9)
            ' A point 500 km along +Y (east) at the station's height is due east on the horizon,
            ' exactly (90, 0); along +Z (north) it gives (0, 0).
            Assert.Equal((90.0, 0.0), tracker.CalculateAzEl((6378.137, 500.0, 0.0), station, 0, 0))
            Assert.Equal(90.0, satellite.CalculateAzEl((6778.137, 0.0, 0.0), station, 0, 0).Elevation, 9)
            Assert.Equal((0.0, 0.0), satellite.CalculateAzEl((6378.137, 0.0, 500.0), station, 0, 0))
        End Using
    End Sub

    <Fact>
    Public Sub EciToEcefTurnsByGmst()
        ' Ninety degrees of the earth's turn puts the inertial X axis at -Y on the earth.
        Using tracker As New SGP4Wrapp.Form1(), satellite As New ISS_Satellite.Form1()
            Dim turned = tracker.ConvertECIToECEF(7000, 0, 100, Math.PI / 2)
            ' cos(π/2) is not exactly zero, so X is rounded, and Z is left untouched by the turn.
            Assert.Equal((0.0, -7000.0, 100.0), (Math.Round(turned.Item1, 9), turned.Item2, turned.Item3))
            Dim turnedBack = satellite.ConvertECIToECEF(0, -7000, 100, -Math.PI / 2)
            Assert.Equal((7000.0, 0.0, 100.0), (turnedBack.x, Math.Round(turnedBack.y, 9), turnedBack.z))
        End Using
    End Sub
End Class
