''' <summary>
''' Writes a settings file into a fresh data folder, then starts a form and checks which boxes, baud
''' rate, bounds and radio buttons it restores, or clicks save-and-exit and reads the file back. The
''' file holds one value a line: the two TLE lines, longitude, latitude, height, the tracker's one
''' frequency or the satellite's two, the COM text, a baud-rate index, left, top, width and height,
''' the radio's name and the VFO letter. WriteSettings must run before Shown, since the form reads
''' the folder when it is made.
''' </summary>
Public Class SettingsTests
    Const Tle1 As String = "1 25544U 98067A   26350.50000000  .00016717  00000-0  10270-3 0  9005"
    Const Tle2 As String = "2 25544  51.6400 208.9163 0006317  69.9862  25.2906 15.49560066 10001"
    ''' <summary>
    ''' The tracker list has fourteen lines. The satellite's list has one more frequency, so its
    ''' later fields sit one place further down.
    ''' </summary>
    Shared ReadOnly TrackerSettings() As String = {Tle1, Tle2, "139.7", "35.6", "40", "145.8", "5", "2", "30", "40", "700", "400", "IC-9700", "B"}
    Shared ReadOnly SatelliteSettings() As String = {Tle1, Tle2, "139.7", "35.6", "40", "145.99", "437.8", "5", "1", "30", "40", "700", "400", "IC-9700", "B"}

    Private Shared Function WriteSettings(folder As String, ParamArray lines() As String) As String
        ' Calls NewDataFolder itself, so every call gets a new folder, and the path of the file
        ' under it is returned.
        Dim file As String = Path.Combine(NewDataFolder(), folder, "settings.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    <Fact>
    Public Sub TrackerStartRestoresTheSettings()
        WriteSettings("SGP4Data", TrackerSettings)
        Using form = Shown(Of SGP4Wrapp.Form1)()
            Assert.Equal("Satellite_Tracker　V1.3.5", form.Text)
            Assert.Equal(Tle1 & vbCrLf & Tle2, form.TextBox1.Text)
            Assert.Equal({"139.7", "35.6", "40", "145.8", "5"}, {form.TextBox3.Text, form.TextBox4.Text, form.TextBox5.Text, form.TextBox6.Text, form.TextBox7.Text})
            ' Index 2 in the tracker's list shows 19200; the satellite's index 1 shows 9600.
            Assert.Equal("19200", form.ComboBox1.Text)
            ' Left, top, width and height come from the four numbers after the baud index.
            Assert.Equal(New Rectangle(30, 40, 700, 400), form.Bounds)
            Assert.True(form.RadioButton2.Checked AndAlso form.RadioButton4.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub TrackerSaveAndExitWritesTheFields()
        Dim file As String = WriteSettings("SGP4Data", TrackerSettings)
        Using form = Shown(Of SGP4Wrapp.Form1)()
            form.TextBox7.Text = "COM7"
            form.RadioButton1.Checked = True
            form.RadioButton3.Checked = True
            form.ComboBox1.SelectedIndex = 3
            form.Button2.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
        ' The COM box is saved as typed ("COM7"), with the new index 3 and the radio and VFO now
        ' chosen.
        Assert.Equal({Tle1, Tle2, "139.7", "35.6", "40", "145.8", "COM7", "3", "30", "40", "700", "400", "FT-991A", "A"}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub TrackerSavesBeforeAnyTleIsGiven()
        Dim file As String = Path.Combine(NewDataFolder(), "SGP4Data", "settings.txt")
        Using form = Shown(Of SGP4Wrapp.Form1)()
            form.Button2.PerformClick()
        End Using
        ' With no settings file the boxes come up empty and the baud index is 0.
        Assert.Equal({"", "", "", "", "", "", "", "0"}, IO.File.ReadAllLines(file).Take(8))
    End Sub

    <Fact>
    Public Sub SatelliteStartRestoresTheSettings()
        WriteSettings("ISS_SatelliteData", SatelliteSettings)
        Using form = Shown(Of ISS_Satellite.Form1)()
            Assert.Equal("ISS_Satellite V1.2.8", form.Text)
            Assert.Equal(Tle1 & vbCrLf & Tle2, form.TextBox1.Text)
            Assert.Equal({"139.7", "35.6", "40", "145.99", "437.8", "5"}, {form.TextBox2.Text, form.TextBox3.Text, form.TextBox4.Text, form.TextBox5.Text, form.TextBox6.Text, form.TextBox7.Text})
            Assert.Equal("9600", form.ComboBox1.Text)
            Assert.Equal(New Rectangle(30, 40, 700, 400), form.Bounds)
            Assert.True(form.RadioButton3.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub SatelliteSaveAndExitWritesTheFields()
        Dim file As String = WriteSettings("ISS_SatelliteData", SatelliteSettings)
        Using form = Shown(Of ISS_Satellite.Form1)()
            form.TextBox4.Text = "120"
            form.RadioButton2.Checked = True
            form.Button3.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
        ' The VFO is always stored as "A".
        Assert.Equal({Tle1, Tle2, "139.7", "35.6", "120", "145.99", "437.8", "5", "1", "30", "40", "700", "400", "FTX-1", "A"}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub AnOutOfRangeBaudIndexIsNotTaken()
        WriteSettings("SGP4Data", Tle1, Tle2, "139.7", "35.6", "40", "145.8", "5", "4")
        Using form = Shown(Of SGP4Wrapp.Form1)()
            ' Index 4 is not used, and the combo shows 4800 instead.
            Assert.Equal("4800", form.ComboBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownRadioFallsToTheLastOne()
        WriteSettings("SGP4Data", Tle1, Tle2, "139.7", "35.6", "40", "145.8", "5", "0", "30", "40", "700", "400", "FT-817", "A")
        Using form = Shown(Of SGP4Wrapp.Form1)()
            Assert.True(form.RadioButton2.Checked)
        End Using
        Dim file As String = WriteSettings("ISS_SatelliteData", Tle1, Tle2, "139.7", "35.6", "40", "145.99", "437.8", "5", "0", "30", "40", "700", "400", "FT-817", "A")
        Using form = Shown(Of ISS_Satellite.Form1)()
            Assert.True(form.RadioButton4.Checked)
            form.Button3.PerformClick()
        End Using
        ' Saving writes the fallback radio's own name in place of the unknown one.
        Assert.Equal("IC-7100", IO.File.ReadAllLines(file)(13))
    End Sub
End Class
