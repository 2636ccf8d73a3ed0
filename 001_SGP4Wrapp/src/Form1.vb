' A Windows Forms tracker drives a ham radio's frequency from satellite orbit predictions made by
' the native SGP4Wrapper library, and writes three-day pass tables. Start reads the TLE, observer
' location and frequency from the form, opens the radio's serial port and starts a worker thread.
' Every 5 seconds that thread asks the library for an ECI position, rotates it into Earth-fixed
' coordinates with GMST, and turns the change in range into a Doppler-corrected frequency. The
' frequency is sent as a text command or as a BCD byte frame, depending on the radio choice.
' Settings persist in a 14-line text file that Form1_Load reads back and SaveSettings writes.
Imports System.IO
Imports System.IO.Ports
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class Form1

    ''' <summary>
    ''' Radio control port, created anew on each Start; both SetRadioFrequency methods write to it
    ''' only while it is open.
    ''' </summary>
    Private serialPort As SerialPort
    ''' <summary>
    ''' Second port whose RTS line follows elevation in TrackSatellite; it is only touched when
    ''' already open.
    ''' </summary>
    Private WithEvents serialPort2 As New SerialPort
    ''' <summary>
    ''' Loop flag shared by the UI thread and the tracking thread; clearing it ends the loop after
    ''' the current 5-second sleep.
    ''' </summary>
    Private running As Boolean = False
    Private prevDistance As Double = -1

    ''' <summary>
    ''' Settings layout by line: 0–1 TLE, 2–6 TextBox3–7, 7 baud index, 8–11 window left, top,
    ''' width, height, 12 radio, 13 VFO.
    ''' </summary>
    Private settingsFile As String = Path.Combine(
    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
    "SGP4Data",
    "settings.txt")

    Private Const OMEGA_E As Double = 7.2921159E-05
    Private trackingThread As Thread
    Private radio As String
    Private vfo As String
    Private line1 As String
    Private line2 As String

    'ネイティブライブラリ関数の宣言
    <DllImport("SGP4Wrapper.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub InitializeTLE(ByVal line1 As String, ByVal line2 As String)
    End Sub

    ''' <summary>
    ''' Declared but not called here; observer position is applied in managed code through
    ''' ConvertGeodeticToECEF instead.
    ''' </summary>
    <DllImport("SGP4Wrapper.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetObserverLocation(ByVal lon As Double, ByVal lat As Double, ByVal alt As Double)
    End Sub

    ''' <summary>
    ''' Needs InitializeTLE first, since the native side keeps the loaded TLE; both callers here
    ''' load it before the first position request.
    ''' </summary>
    <DllImport("SGP4Wrapper.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub ComputeSatellitePosition(ByVal currentTime As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double)
    End Sub

    <DllImport("SGP4Wrapper.dll", SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetTleEpoch() As Double
    End Function

    ''' <summary>
    ''' Defaults come first, so a missing or short settings file still leaves 4800 baud, the first
    ''' radio and VFO A selected.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.Items.Add("4800")
        ComboBox1.Items.Add("9600")
        ComboBox1.Items.Add("19200")
        ComboBox1.Items.Add("38400")
        ComboBox1.SelectedIndex = 0

        RadioButton1.Checked = True
        radio = "FT-991A"
        RadioButton3.Checked = True
        vfo = "A"

        If File.Exists(settingsFile) Then
            Dim lines() As String = File.ReadAllLines(settingsFile)
            ' Each block is applied only when the file has enough lines, so an 8-line file
            ' restores text fields but keeps the default window bounds and radio.
            If lines.Length >= 8 Then

                TextBox1.Text = lines(0) & vbCrLf & lines(1)
                line1 = lines(0)
                line2 = lines(1)
                TextBox3.Text = lines(2)
                TextBox4.Text = lines(3)
                TextBox5.Text = lines(4)
                TextBox6.Text = lines(5)
                TextBox7.Text = lines(6)

                ' Only indexes 0–3 match the four baud entries added above; other values keep
                ' index 0.
                Dim index As Integer = Convert.ToInt32(lines(7))
                If (index >= 0 And index < 4) Then
                    ComboBox1.SelectedIndex = index
                End If
            End If

            If lines.Length >= 12 Then
                Me.Left = Convert.ToInt32(lines(8))
                Me.Top = Convert.ToInt32(lines(9))
                Me.Width = Convert.ToInt32(lines(10))
                Me.Height = Convert.ToInt32(lines(11))
            End If

            If lines.Length >= 14 Then
                radio = lines(12)
                ' Any stored value other than "FT-991A" selects the second radio button, whose
                ' handler then sets radio to "IC-9700".
                If (radio = "FT-991A") Then RadioButton1.Checked = True Else RadioButton2.Checked = True

                vfo = lines(13)
                If (vfo = "A") Then RadioButton3.Checked = True Else RadioButton4.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Start: validates input, opens the radio port with per-radio framing, then hands tracking to
    ''' a worker thread so the form stays responsive.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not (Double.TryParse(TextBox3.Text, Nothing) AndAlso Double.TryParse(TextBox4.Text, Nothing) AndAlso
                Double.TryParse(TextBox5.Text, Nothing) AndAlso Double.TryParse(TextBox6.Text, Nothing)) Then
            MessageBox.Show("経度・緯度・標高・周波数を正しく入力してください。")
            Return
        End If
        Dim Obslongitude As Double = Double.Parse(TextBox3.Text)
        Dim Obslatitude As Double = Double.Parse(TextBox4.Text)
        ' Altitude is entered in metres and frequency in MHz; dividing by 1000 gives km to match
        ' the Earth-radius units, and multiplying by 1e6 gives Hz. For example, 50 becomes 0.05 km
        ' and 145.8 becomes 145800000.
        Dim ObsAltitude As Double = Double.Parse(TextBox5.Text) / 1000
        Dim satFrequency As Double = Double.Parse(TextBox6.Text) * 1000000

        Dim portName As String = TextBox7.Text
        ' A bare number such as "3" becomes "COM3"; a full name like "COM3" is used as typed.
        If IsNumeric(portName) Then
            portName = "COM" & portName
        End If

        Dim baudRate As String = ComboBox1.Text
        Try
            ' The first radio uses two stop bits with RTS raised; the other uses one stop bit and
            ' no handshake. Both get a 500 ms write timeout so a stalled port cannot block the
            ' loop forever.
            If (radio = "FT-991A") Then
                serialPort = New SerialPort(portName, CInt(baudRate), Parity.None, 8, StopBits.Two)
                serialPort.RtsEnable = True
                serialPort.WriteTimeout = 500
                serialPort.Open()
            Else
                serialPort = New SerialPort(portName, CInt(baudRate), Parity.None, 8, StopBits.One)
                serialPort.Handshake = Handshake.None
                serialPort.WriteTimeout = 500
                serialPort.Open()
            End If
        Catch ex As Exception
            MessageBox.Show("シリアルポートを開けません: " & ex.Message)
            Return
        End Try

        running = True

        Button1.Enabled = False
        ' Disabling Button3 keeps pass prediction from reloading the native TLE while the worker
        ' thread is using it.
        Button3.Enabled = False
        ' The first loop pass only records a range, so nothing is sent to the radio until the
        ' second pass about 5 seconds later.
        Label1.Text = "Waite 5 Seconds"

        ' Exceptions on the worker thread are caught here and shown, instead of ending the process
        ' unhandled.
        trackingThread = New Thread(Sub()
                                        Try
                                            TrackSatellite(satFrequency, Obslongitude, Obslatitude, ObsAltitude)
                                        Catch ex As Exception
                                            MessageBox.Show("エラー発生: " & ex.Message)
                                        End Try
                                    End Sub)
        Button2.Focus()
        trackingThread.Start()
    End Sub

    ''' <summary>
    ''' Rotates about the Z axis by GMST. With gmst = π/2, ECI (1, 0, 0) becomes (0, −1, 0); Z is
    ''' unchanged.
    ''' </summary>
    Public Function ConvertECIToECEF(ByVal eciX As Double, ByVal eciY As Double, ByVal eciZ As Double, ByVal gmst As Double) As (Double, Double, Double)
        Dim cosGMST As Double = Cos(gmst)
        Dim sinGMST As Double = Sin(gmst)

        Dim ecefX As Double = eciX * cosGMST + eciY * sinGMST
        Dim ecefY As Double = -eciX * sinGMST + eciY * cosGMST
        Dim ecefZ As Double = eciZ

        Return (ecefX, ecefY, ecefZ)
    End Function

    ''' <summary>
    ''' Straight-line distance in the inputs' units, which are km for both callers here.
    ''' </summary>
    Public Function CalculateDistance(ByVal satECEF As (Double, Double, Double), ByVal obsECEF As (Double, Double, Double)) As Double
        Dim dx As Double = satECEF.Item1 - obsECEF.Item1
        Dim dy As Double = satECEF.Item2 - obsECEF.Item2
        Dim dz As Double = satECEF.Item3 - obsECEF.Item3

        Return Sqrt(dx * dx + dy * dy + dz * dz)
    End Function

    ''' <summary>
    ''' Seconds since 2000-01-01 12:00 UTC, the J2000 epoch.
    ''' </summary>
    Public Function GetElapsedSecondsSinceJ2000() As Double

        Dim j2000Epoch As DateTime = New DateTime(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc)
        Dim nowUtc As DateTime = DateTime.UtcNow
        Dim elapsedSeconds As Double = (nowUtc - j2000Epoch).TotalSeconds
        Return elapsedSeconds
    End Function

    ''' <summary>
    ''' Takes minutes since J2000, so dividing by 1440 gives the day count that the sidereal-angle
    ''' polynomial expects. At 0 minutes the result is 280.46061837°, about 4.895 rad.
    ''' </summary>
    Private Function GetGMST(currentTimeECEF As Double) As Double

        Dim julianDateAtOrigin As Double = 2451545.0

        Dim JD As Double = julianDateAtOrigin + currentTimeECEF / 1440.0
        Dim T As Double = (JD - julianDateAtOrigin) / 36525.0


        Dim GMST As Double = 280.46061837 + 360.98564736629 * (JD - julianDateAtOrigin) + _
                             0.000387933 * T ^ 2 - (T ^ 3) / 38710000.0

        ' VB's Mod on Double keeps the sign of the dividend, so negative angles need the +360 to
        ' land in 0–360.
        GMST = GMST Mod 360
        If GMST < 0 Then GMST += 360

        Dim gmstRadians As Double = GMST * PI / 180.0
        Return gmstRadians
    End Function

    ''' <summary>
    ''' WGS-84 ellipsoid with lon and lat in degrees and alt in km. N is the prime-vertical radius.
    ''' For lat 0, lon 0, alt 0 the result is (6378.137, 0, 0).
    ''' </summary>
    Private Function ConvertGeodeticToECEF(lon As Double, lat As Double, alt As Double) As (Double, Double, Double)
        Dim a As Double = 6378.137
        Dim f As Double = 1 / 298.257223563
        Dim e2 As Double = f * (2 - f)

        Dim latRad As Double = lat * PI / 180
        Dim lonRad As Double = lon * PI / 180

        Dim N As Double = a / Sqrt(1 - e2 * Sin(latRad) ^ 2)
        Dim xECEF As Double = (N * Cos(latRad) + alt * Cos(latRad)) * Cos(lonRad)
        Dim yECEF As Double = (N * Cos(latRad) + alt * Cos(latRad)) * Sin(lonRad)
        Dim zECEF As Double = (N * (1 - e2) + alt) * Sin(latRad)

        Return (xECEF, yECEF, zECEF)
    End Function

    ''' <summary>
    ''' relativeSpeed is in km/s and positive while the range grows, so a receding satellite lowers
    ''' the frequency. For 145.8 MHz at +7 km/s the result is about 145,796,596 Hz.
    ''' </summary>
    Public Function CalculateDopplerShift(ByVal frequency As Double, ByVal relativeSpeed As Double) As Double
        '定数：光の速度（km/s）
        Const speedOfLight As Double = 299792.458

        Dim newFrequency As Double = frequency * (speedOfLight / (speedOfLight + relativeSpeed))
        Return newFrequency
    End Function

    ''' <summary>
    ''' Projects the observer-to-satellite vector onto local east, north and up axes at the
    ''' observer's latitude and longitude.
    ''' </summary>
    Public Function CalculateAzEl(ByVal satECEF As (Double, Double, Double), ByVal obsECEF As (Double, Double, Double), ByVal lat As Double, ByVal lon As Double) As (Double, Double)

        Dim dx As Double = satECEF.Item1 - obsECEF.Item1
        Dim dy As Double = satECEF.Item2 - obsECEF.Item2
        Dim dz As Double = satECEF.Item3 - obsECEF.Item3

        Dim latRad As Double = lat * PI / 180
        Dim lonRad As Double = lon * PI / 180

        '座標変換
        Dim east As Double = -Sin(lonRad) * dx + Cos(lonRad) * dy
        Dim north As Double = -Sin(latRad) * Cos(lonRad) * dx - Sin(latRad) * Sin(lonRad) * dy + Cos(latRad) * dz
        Dim up As Double = Cos(latRad) * Cos(lonRad) * dx + Cos(latRad) * Sin(lonRad) * dy + Sin(latRad) * dz

        '方位角
        Dim azimuth As Double = Atan2(east, north) * 180 / PI
        If azimuth < 0 Then azimuth += 360

        '仰角
        Dim distance As Double = Sqrt(east * east + north * north + up * up)
        ' Elevation is the angle above the local horizontal plane; a zero-length vector would
        ' divide by zero here.
        Dim elevation As Double = Asin(up / distance) * 180 / PI

        Return (azimuth, elevation)
    End Function

    '更新間隔　5秒
    Private Sub TrackSatellite(ByVal satFreq As Double, ByVal lon As Double, ByVal lat As Double, ByVal alt As Double)
        ' TextBox1 must hold the two TLE lines separated by CR LF or a lone LF. Otherwise lines(1) throws.
        Dim lines() As String = CStr(Me.Invoke(New Func(Of String)(Function() TextBox1.Text))).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        line1 = lines(0)
        line2 = lines(1)
        'TLEの初期化
        InitializeTLE(line1, line2)
        ' The epoch value is fetched but the loop below does not use it.
        Dim tleEpoch As Double = GetTleEpoch()

        ' The observer does not move, so its Earth-fixed position is computed once before the
        ' loop.
        Dim obsECEF = ConvertGeodeticToECEF(lon, lat, alt)

        Dim lastDistance As Double = -1
        Dim j2000Epoch As DateTime
        Dim currentTimeECEF As Double
        Dim currentTimeECI As Double
        Dim x As Double, y As Double, z As Double
        Dim gmst As Double
        Dim satECEF As (Double, Double, Double)

        While running
            ' Minutes since J2000 feed GetGMST, while minutes since 1970-01-01 are passed to the
            ' native position call; both come from the current UTC clock.
            j2000Epoch = New DateTime(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc)
            currentTimeECEF = (DateTime.UtcNow - j2000Epoch).TotalDays * 1440
            currentTimeECI = (DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalMinutes

            Dim japanTime As DateTime = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow,
                                     TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
            ' TrackSatellite runs on a worker thread, so label updates go through Invoke, as the read
            ' of TextBox1 above does.
            Me.Invoke(New Action(
                Sub()
                    Label12.Text = japanTime.ToString("yyyy年MM月dd日 HH時mm分ss秒")
                End Sub))

            ' x, y and z are filled by reference with the native library's ECI position.
            ComputeSatellitePosition(currentTimeECI, x, y, z)

            '衛星とグランドステーション間の距離を計算
            gmst = GetGMST(currentTimeECEF)
            satECEF = ConvertECIToECEF(x, y, z, gmst)
            Dim currentDistance As Double = CalculateDistance(satECEF, obsECEF)
            Dim shiftedFrequency As Double = 0.0

            If lastDistance >= 0 Then
                ' 相対速度を算出
                Dim relativeSpeed As Double = (currentDistance - lastDistance) / 5
                shiftedFrequency = CalculateDopplerShift(satFreq, relativeSpeed)

                ' Frequency is sent only from the second pass on, because a previous range is
                ' needed to get a speed.
                If (radio = "FT-991A") Then
                    SetRadioFrequency_991(shiftedFrequency)
                Else
                    SetRadioFrequency_9700(shiftedFrequency)
                End If

                Me.Invoke(New Action(
                          Sub()
                              Label10.Text = $"距離： {currentDistance:F2} km"
                              Dim frequencyMHz As Double = shiftedFrequency / 1000000.0
                              Label1.Text = "ドップラーシフト後の周波数： " & frequencyMHz.ToString("F6") & " MHz"
                          End Sub))

                Dim AzEl = CalculateAzEl(satECEF, obsECEF, lat, lon)
                Dim Az = AzEl.Item1
                Dim El = AzEl.Item2

                ' RTS on the second port is raised while elevation is at least 22° and dropped
                ' below it, and only if that port is open.
                If El >= 22 Then
                    If serialPort2.IsOpen Then serialPort2.RtsEnable = True
                Else
                    If serialPort2.IsOpen Then serialPort2.RtsEnable = False
                End If

                Me.Invoke(New Action(
                           Sub()
                               TextBox8.Text = Az.ToString("F1")
                               TextBox2.Text = El.ToString("F1")
                           End Sub))
            End If
            ' Kept for the next pass's speed estimate. Since it is local, a restart begins again
            ' with no previous range.
            lastDistance = currentDistance
            Thread.Sleep(5000)
        End While
    End Sub

    ''' <summary>
    ''' Sends a text command: FA targets VFO A and FB targets VFO B, followed by the frequency in Hz
    ''' padded to nine digits. For example, 145796596 Hz gives "FA145796596;". WriteLine adds the
    ''' port's NewLine.
    ''' </summary>
    Private Sub SetRadioFrequency_991(ByVal frequency As Double)

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            Dim command As String
            If vfo = "A" Then
                command = "FA" & frequency.ToString("000000000") & ";"
            Else
                command = "FB" & frequency.ToString("000000000") & ";"
            End If
            Try
                serialPort.WriteLine(command)
            Catch ex As Exception
                ' Write failures are appended to error.log in the working directory and shown. A
                ' message box here blocks the tracking thread until it is dismissed.
                File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends two byte frames, each starting with FE FE, the radio address and the controller
    ''' address, and ending with FD. The first selects VFO A or B with command 07; the second sets
    ''' the frequency with command 00.
    ''' </summary>
    Private Sub SetRadioFrequency_9700(ByVal frequency As Double)

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            Try
                'トランシーバアドレス(９７００)（参考）
                Dim transceiverAddress As Byte = &HA2
                'コントローラアドレス(０)
                Dim controllerAddress As Byte = &HE0

                Dim vfoCommand() As Byte
                If vfo = "A" Then
                    vfoCommand = {&HFE, &HFE, transceiverAddress, controllerAddress, &H7, &H0, &HFD}
                Else
                    vfoCommand = {&HFE, &HFE, transceiverAddress, controllerAddress, &H7, &H1, &HFD}
                End If
                'VFO設定
                serialPort.Write(vfoCommand, 0, vfoCommand.Length)

                Dim frequencyCommand() As Byte = {&HFE, &HFE, transceiverAddress,
                                          controllerAddress, &H0}
                Dim frequencyBcd() As Byte = ConvertFrequencyToBCD(frequency)
                '周波数設定
                Dim command() As Byte = frequencyCommand.Concat(frequencyBcd).Concat(New Byte() {&HFD}).ToArray()
                serialPort.Write(command, 0, command.Length)
            Catch ex As Exception
                File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try
        End If
    End Sub

    '周波数(Hz)をBCD(5バイト)にして返す
    Private Function ConvertFrequencyToBCD(ByVal frequency As Double) As Byte()
        Dim freq As Long = CLng(frequency)
        Dim bcdBytes(4) As Byte

        For i As Integer = 0 To 4
            ' In VB, \ binds tighter than Mod, so this takes the tens digit into the high nibble
            ' and the units digit into the low nibble.
            bcdBytes(i) = CByte(((freq \ 10 Mod 10) << 4) Or (freq Mod 10))
            freq \= 100L
        Next

        Return bcdBytes
    End Function

    '保存終了ボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' The worker sees the flag only after its current sleep ends, so the port may close while
        ' a pass is still running. Writes then fail into the error handlers rather than going out.
        running = False

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            serialPort.Close()
            serialPort.Dispose()
            serialPort = Nothing
        End If

        ' Settings are saved before Close so the window bounds written are those still on screen.
        SaveSettings()
        Me.Close()
    End Sub

    Private Sub SaveSettings()
        ' An index outside 0–3, including −1 when nothing is selected, is stored as 0.
        Dim index As Integer = ComboBox1.SelectedIndex
        Dim indexText As String
        If (index >= 0 And index < 4) Then
            indexText = index.ToString()
        Else
            indexText = "0"
        End If
        ' With no second TLE line, the second settings line is empty.
        Dim tleLines As String() = TextBox1.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        line1 = tleLines(0)
        line2 = tleLines.ElementAtOrDefault(1)

        Dim lines() As String = {line1, line2, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, TextBox7.Text, indexText,
                                 Me.Left.ToString, Me.Top.ToString, Me.Width.ToString, Me.Height.ToString, radio, vfo}

        ' CreateDirectory does nothing if the folder exists, so the first save also works.
        Directory.CreateDirectory(Path.GetDirectoryName(settingsFile))
        File.WriteAllLines(settingsFile, lines)
    End Sub

    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        radio = "FT-991A"
    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        radio = "IC-9700"
    End Sub

    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        vfo = "A"
    End Sub

    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        vfo = "B"
    End Sub

    '軌道予測
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' %LocalAppData%\SGP4Data フォルダを取得
        Dim initialDirPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SGP4Data")
        ' 存在しなければ作成
        If Not Directory.Exists(initialDirPath) Then
            Directory.CreateDirectory(initialDirPath)
        End If

        ' SaveFileDialog の作成と設定
        Dim sfd As New SaveFileDialog()
        sfd.InitialDirectory = initialDirPath  ' デフォルトフォルダの設定
        sfd.Title = "保存先を選択してください"
        sfd.Filter = "テキストファイル (*.txt)|*.txt"
        sfd.FileName = "iss_pass.txt"
        If sfd.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim filePath As String = sfd.FileName

        Dim tleLines As String() = TextBox1.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        ' Both TLE lines are needed for the fixed-column parsing below; a shorter text stops here.
        If tleLines.Length < 2 Then
            MessageBox.Show("衛星の２ライン軌道要素を貼り付けてください。")
            Exit Sub
        End If
        line1 = tleLines(0)
        line2 = tleLines(1)

        '自局緯度経度高度
        If Not (Double.TryParse(TextBox3.Text, Nothing) AndAlso Double.TryParse(TextBox4.Text, Nothing) AndAlso Double.TryParse(TextBox5.Text, Nothing)) Then
            MessageBox.Show("経度・緯度・標高を正しく入力してください。")
            Exit Sub
        End If
        Dim obsLon As Double = Double.Parse(TextBox3.Text)
        Dim obsLat As Double = Double.Parse(TextBox4.Text)
        Dim obsAlt As Double = Double.Parse(TextBox5.Text) / 1000

        Dim meanMotion As Double = Double.Parse(line2.Substring(52, 11), Globalization.CultureInfo.InvariantCulture)
        Dim revAtEpoch As Integer = Integer.Parse(line2.Substring(63, 5))

        Dim epochYear As Integer = Integer.Parse(line1.Substring(18, 2))
        ' Two-digit TLE years below 57 mean the 2000s, so "24" gives 2024 and "98" gives 1998.
        If epochYear < 57 Then
            epochYear += 2000
        Else
            epochYear += 1900
        End If

        Dim epochDayOfYear As Double = Double.Parse(line1.Substring(20, 12), Globalization.CultureInfo.InvariantCulture)
        ' Day-of-year counts from 1, so 1.5 gives January 1 at 12:00 UTC.
        Dim epochTime As DateTime = New DateTime(epochYear, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddDays(epochDayOfYear - 1.0)

        ' TLE ロード
        InitializeTLE(line1, line2)

        '地上局のECEF座標を計算
        Dim obsECEF = ConvertGeodeticToECEF(obsLon, obsLat, obsAlt)

        ' 日本時間（JST）を取得して当日の00:00から3日後の23:59までを予測する
        Dim nowJST As DateTime = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow,
                                  TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))

        '0:00から3日後の23:59をUTCに変換
        Dim startUTC As DateTime = TimeZoneInfo.ConvertTimeToUtc(New DateTime(nowJST.Year, nowJST.Month, nowJST.Day, 0, 0, 0),
                                   TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
        ' The end is the last minute of the third day counting today, which gives 4320 one-minute
        ' samples.
        Dim endUTC As DateTime = startUTC.AddDays(3).AddMinutes(-1)

        Dim currentTimeECI As Double = (startUTC - New DateTime(1970, 1, 1)).TotalMinutes
        Dim currentTimeECI2 As Double = (endUTC - New DateTime(1970, 1, 1)).TotalMinutes

        Dim xEci As Double, yEci As Double, zEci As Double

        Using writer As New StreamWriter(filePath, False, System.Text.Encoding.UTF8)
            Dim risePrevious As Boolean = False
            Dim j2000Epoch As DateTime = New DateTime(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc)

            ' The loop variable advances by 1, so each step is one minute.
            For t As Double = currentTimeECI To currentTimeECI2

                '現在のUTC時刻
                Dim currentUTC As DateTime = New DateTime(1970, 1, 1).AddMinutes(t)
                'UTC時刻をJ2000エポックからの経過分に変換
                Dim currentTimeECEF As Double = (currentUTC - j2000Epoch).TotalDays * 1440.0

                ComputeSatellitePosition(t, xEci, yEci, zEci)
                'GMSTを計算して ECI→ECEF 変換
                Dim gmstRad As Double = GetGMST(currentTimeECEF)
                Dim satECEF = ConvertECIToECEF(xEci, yEci, zEci, gmstRad)
                '地上局との距離、方位角、仰角を計算
                Dim distance As Double = CalculateDistance(satECEF, obsECEF)
                Dim azEl = CalculateAzEl(satECEF, obsECEF, obsLat, obsLon)
                Dim az As Double = azEl.Item1
                Dim el As Double = azEl.Item2

                If el >= 0 Then
                    Dim localTimestamp As String = TimeZoneInfo.ConvertTimeFromUtc(currentUTC, TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time")).ToString("yyyy-MM-dd HH:mm")

                    ' The first minute above the horizon in each pass gets an orbit number:
                    ' revAtEpoch plus whole revolutions since epoch, plus one. For example, 1000
                    ' revolutions, 15.5 per day and 2 days later give 1032.
                    If Not risePrevious Then
                        Dim daysFromEpoch As Double = (currentUTC - epochTime).TotalDays
                        Dim apparentOrbit As Integer = revAtEpoch + CInt(Math.Floor(daysFromEpoch * meanMotion))
                        apparentOrbit += 1
                        writer.WriteLine($"{localTimestamp}  Az={az,6:F1}°  El={el,5:F1}°  Range={distance,7:F1} km  Orbit= {apparentOrbit}")
                    Else
                        writer.WriteLine($"{localTimestamp}  Az={az,6:F1}°  El={el,5:F1}°  Range={distance,7:F1} km")
                    End If
                    risePrevious = True
                ElseIf risePrevious Then
                    writer.WriteLine("")
                    risePrevious = False
                End If
            Next
        End Using

        MessageBox.Show("予測データの出力が完了しました。", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Also runs when Button2 calls Close. serialPort is Nothing by then, so only serialPort2 is
    ''' handled.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the window by its title bar stops tracking as save and exit does.
        running = False
        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then serialPort.Close()
        ' Errors while dropping RTS or closing the second port are ignored so the form can still
        ' close.
        Try
            If serialPort2.IsOpen Then
                serialPort2.RtsEnable = False
                serialPort2.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
