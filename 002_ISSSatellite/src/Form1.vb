' Computes a satellite's position from its two-line elements, writes a three-day pass table to a
' text file, and steers a serial-connected transceiver to correct for Doppler shift. A native SGP4
' wrapper is loaded with the TLE and then sampled for ECI positions at times given in minutes
' since 1970. Each sample is rotated to ECEF with GMST and compared with the observer's ECEF point
' to get range, azimuth and elevation. While tracking, the change in range between samples gives a
' radial speed, which scales the uplink and downlink frequencies. These are sent as text commands
' or as CI-V byte frames, chosen by the radio field, over a port that Button1_Click opens before
' TrackSatellite runs.
Imports System.IO.Ports
Imports System.Text

Public Class Form1
    ''' <summary>
    ''' Transceiver port, created and opened in Button1_Click with settings for each radio; the
    ''' SetRadioFrequency_* routines send nothing while it is Nothing or closed.
    ''' </summary>
    Private serialPort As SerialPort
    ''' <summary>
    ''' Touched only when the form closes, where RTS is dropped and the port is closed if it is
    ''' open.
    ''' </summary>
    Private WithEvents serialPort2 As New SerialPort
    ''' <summary>
    ''' Loop flag for TrackSatellite: set True only after the port opens in Button1_Click, and
    ''' cleared by Button3_Click; the loop sees the change only at its next test, after any pending
    ''' delays.
    ''' </summary>
    Private running As Boolean = False
    Private prevDistance As Double = -1 ' 初期値は -1（最初のループ判定用）
    ''' <summary>
    ''' Settings path under the user's local application data; SaveSettings creates the folder, and
    ''' Form1_Load reads the file only if it exists.
    ''' </summary>
    Private settingsFile As String = System.IO.Path.Combine(
    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
    "ISS_SatelliteData",
    "settings.txt")
    Const OMEGA_E As Double = 7.2921159E-05
    ''' <summary>
    ''' Model name that picks the serial settings in Button1_Click and the command format in
    ''' TrackSatellite; values other than FT-991, FTX-1 and IC-7100 take the IC-9700 path there.
    ''' </summary>
    Dim radio As String = "FT-991"
    ''' <summary>
    ''' Target VFO, "A" or "B"; TrackSatellite sets it before each send, so the uplink goes out with
    ''' "A" and the downlink with "B".
    ''' </summary>
    Dim vfo As String = "A"
    ''' <summary>
    ''' TLE lines last parsed from TextBox1; Button2_Click, SaveSettings and TrackSatellite each
    ''' rewrite them before use.
    ''' </summary>
    Private line1 As String
    Private line2 As String

    ''' <summary>
    ''' Native SGP4 entry points with cdecl calling, and strings use the default ANSI marshalling.
    ''' The pass table and the tracking loop both call InitializeTLE before they sample positions.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("SGP4Wrapper.dll", EntryPoint:="InitializeTLE", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub InitializeTLE(line1 As String, line2 As String)
    End Sub

    <System.Runtime.InteropServices.DllImport("SGP4Wrapper.dll", EntryPoint:="SetObserverLocation", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub SetObserverLocation(lon As Double, lat As Double, alt As Double)
    End Sub

    ''' <summary>
    ''' Fills x, y and z with the ECI position for the given time; callers pass minutes since 1970
    ''' UTC and treat the results as kilometres, which matches the km ellipsoid in
    ''' ConvertGeodeticToECEF.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("SGP4Wrapper.dll", EntryPoint:="ComputeSatellitePosition", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub ComputeSatellitePosition(currentTime As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double)
    End Sub

    <System.Runtime.InteropServices.DllImport("SGP4Wrapper.dll", EntryPoint:="GetTleEpoch", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError:=True)>
    Public Shared Function GetTleEpoch() As Double
    End Function

    ''' <summary>
    ''' Sets defaults first, then overlays what the settings file holds, in three tiers by line
    ''' count: at least 8 lines for TLE, site, frequencies, port and baud index, 13 for window
    ''' geometry, and 15 for radio and VFO.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("4800")
        ComboBox1.Items.Add("9600")
        ComboBox1.Items.Add("19200")
        ComboBox1.Items.Add("38400")
        ' Index 0..3 maps to 4800, 9600, 19200 and 38400; SaveSettings stores this index, not the
        ' rate.
        ComboBox1.SelectedIndex = 0
        RadioButton1.Checked = True
        radio = "FT-991"
        vfo = "A"

        If System.IO.File.Exists(settingsFile) Then

            Dim lines As String() = System.IO.File.ReadAllLines(settingsFile)

            ' 通常の設定項目（0〜7）
            If lines.Length >= 8 Then
                ' The two stored TLE lines are joined back with CRLF, so the split in
                ' Button2_Click, SaveSettings and TrackSatellite yields them again.
                TextBox1.Text = lines(0) & vbCrLf & lines(1)
                line1 = lines(0)
                line2 = lines(1)
                TextBox2.Text = lines(2)
                TextBox3.Text = lines(3)
                TextBox4.Text = lines(4)
                TextBox5.Text = lines(5)
                TextBox6.Text = lines(6)
                TextBox7.Text = lines(7)
                ' ComboBox のインデックスは lines(8) に保存（0〜3が有効な値であること）
                Dim index As Integer = Convert.ToInt32(lines(8))
                ' An index outside 0..3 keeps the 4800 default set above.
                If index >= 0 And index < 4 Then
                    ComboBox1.SelectedIndex = index
                End If
            End If

            ' フォームの位置/サイズ（拡張設定）は lines(9)〜lines(12) に存在する
            If lines.Length >= 13 Then
                ' Restores the Left, Top, Width and Height that SaveSettings wrote on exit.
                Me.Left = Convert.ToInt32(lines(9))
                Me.Top = Convert.ToInt32(lines(10))
                Me.Width = Convert.ToInt32(lines(11))
                Me.Height = Convert.ToInt32(lines(12))
            End If

            If lines.Length >= 15 Then
                radio = lines(13)
                ' An unknown model name selects RadioButton4, and its CheckedChanged handler then
                ' sets radio to IC-7100.
                If radio = "FT-991" Then
                    RadioButton1.Checked = True
                ElseIf radio = "FTX-1" Then
                    RadioButton2.Checked = True
                ElseIf radio = "IC-9700" Then
                    RadioButton3.Checked = True
                Else
                    RadioButton4.Checked = True
                End If
                vfo = lines(14)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Packs the frequency in Hz into five bytes of packed BCD, lowest digit pair first, as the
    ''' CI-V routines append it. Example: 145123450 gives 50 34 12 45 01. Only ten digits fit, so
    ''' higher digits are dropped. Math.Round rounds halves to even.
    ''' </summary>
    Private Function ConvertFrequencyToBCD(frequency As Double) As Byte()
        Dim freq As Long = Math.Round(frequency) ' 整数化（Hz単位）
        Dim bcd(4) As Byte ' 5バイトに固定

        For i As Integer = 0 To 4
            ' The high nibble is the tens digit and the low nibble is the units digit of the
            ' current pair, so each byte stays at or below 0x99.
            bcd(i) = CByte(((freq \ 10) Mod 10) << 4 Or (freq Mod 10)) ' 2桁ずつBCD変換
            freq \= 100 ' 2桁ずつシフト
        Next

        Return bcd
    End Function
    ''' <summary>
    ''' Rotates the observer-to-satellite vector into local east/north/up using the given latitude
    ''' and longitude. It then takes azimuth clockwise from north and elevation above the local
    ''' horizontal. Both points must be in the same ECEF frame and units.
    ''' </summary>
    Public Function CalculateAzEl(
        satECEF As (X As Double, Y As Double, Z As Double),
        obsECEF As (X As Double, Y As Double, Z As Double),
        lat As Double, lon As Double) As (Azimuth As Double, Elevation As Double)

        ' ECEF差分ベクトル
        Dim dx As Double = satECEF.X - obsECEF.X
        Dim dy As Double = satECEF.Y - obsECEF.Y
        Dim dz As Double = satECEF.Z - obsECEF.Z

        ' ENU座標系への変換（簡易版）
        Dim phi As Double = lat * Math.PI / 180.0
        Dim theta As Double = lon * Math.PI / 180.0

        ' Rows of the ECEF-to-ENU rotation; with lat=0 and lon=0, east is +Y, north is +Z and up
        ' is +X.
        Dim east As Double = -Math.Sin(theta) * dx + Math.Cos(theta) * dy
        Dim north As Double = -Math.Sin(phi) * Math.Cos(theta) * dx - Math.Sin(phi) * Math.Sin(theta) * dy + Math.Cos(phi) * dz
        Dim up As Double = Math.Cos(phi) * Math.Cos(theta) * dx + Math.Cos(phi) * Math.Sin(theta) * dy + Math.Sin(phi) * dz

        ' 方位角（Azimuth）
        Dim az As Double = Math.Atan2(east, north) * 180.0 / Math.PI
        ' Atan2 returns -180..180 and negatives are lifted to 0..360; for example, east=-1 and
        ' north=0 gives -90 and then 270.
        If az < 0 Then az += 360

        ' 仰角（Elevation）
        Dim rho As Double = Math.Sqrt(east * east + north * north + up * up)
        ' Elevation is the angle of the up component within the full range; negative values mean
        ' below the horizon, which Button2_Click uses to split passes.
        Dim el As Double = Math.Asin(up / rho) * 180.0 / Math.PI

        Return (az, el)
    End Function
    ''' <summary>
    ''' Sends a text command of two letters, nine zero-padded Hz digits and a semicolon; for
    ''' example, 145900000 Hz with vfo "A" gives FB145900000;. WriteLine appends the port's NewLine.
    ''' A write failure, including the 500 ms write timeout set in Button1_Click, is appended to
    ''' error.log in the working directory and shown in a message box.
    ''' </summary>
    Private Sub SetRadioFrequency_991(frequency As Double)
        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            Dim freqCommand As String

            If vfo = "A" Then
                ' The "000000000" format rounds the Double to whole Hz; a value of ten or more
                ' digits prints wider than nine.
                freqCommand = "FB" & frequency.ToString("000000000") & ";" ' 9桁の周波数を設定
            Else
                freqCommand = "FA" & frequency.ToString("000000000") & ";" ' 9桁の周波数を設定
            End If

            Try
                ' 無線機に周波数を送信
                serialPort.WriteLine(freqCommand)
            Catch ex As Exception
                ' ログファイルにエラー情報を書き込み
                System.IO.File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Uses the same text format as the FT-991 routine, but here vfo "A" maps to FA and "B" maps to
    ''' FB.
    ''' </summary>
    Private Sub SetRadioFrequency_FTX_1(frequency As Double)

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then


            Dim freqCommand As String

            If vfo = "A" Then
                freqCommand = "FA" & frequency.ToString("000000000") & ";" ' 9桁の周波数を設定
            Else
                freqCommand = "FB" & frequency.ToString("000000000") & ";" ' 9桁の周波数を設定
            End If

            Try
                ' 無線機に周波数を送信
                serialPort.WriteLine(freqCommand)
            Catch ex As Exception
                ' ログファイルにエラー情報を書き込み
                System.IO.File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Builds one 12-byte frame and writes it in a single call: two FE bytes, TransceiverAddress,
    ''' ControllerAddress, 25, the VFO byte (01 for A, 00 for B), five BCD frequency bytes and FD.
    ''' </summary>
    Private Sub SetRadioFrequency_7100(frequency As Double)
        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            Try
                Dim TransceiverAddress As Byte = &H88
                Dim VFOAddressA As Byte = &H1
                Dim VFOAddressB As Byte = &H0
                Dim ControllerAddress As Byte = &HE0
                Dim prefix As Byte()
                ' ① プレフィックス作成時に直接配列作成
                If vfo = "A" Then
                    ' Example: 145900000 Hz on VFO A gives FE FE 88 E0 25 01 00 00 90 45 01 FD.
                    prefix = {&HFE, &HFE, TransceiverAddress, ControllerAddress, &H25, VFOAddressA}
                Else
                    prefix = {&HFE, &HFE, TransceiverAddress, ControllerAddress, &H25, VFOAddressB}
                End If

                ' ② BCD変換後の配列取得
                Dim bcdData() As Byte = ConvertFrequencyToBCD(frequency)

                ' ③ 配列結合
                Dim command() As Byte = prefix.Concat(bcdData).Concat(New Byte() {&HFD}).ToArray()

                ' ④ 送信
                serialPort.Write(command, 0, command.Length)
            Catch ex As Exception
                System.IO.File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sends two frames to address A2. The first is a 7-byte frame with 07 and the VFO byte (D0 for
    ''' A, D1 for B). After 300 ms it sends command byte 00 with the BCD frequency and FD. The
    ''' frequency frame carries no VFO byte of its own; only the first frame carries it.
    ''' </summary>
    Private Async Function SetRadioFrequency_9700(frequency As Double) As Task

        'Task型は「非同期処理の完了報告」。使うための4ステップ
        '（１）天気予報のオブジェクトを宣言する Task型　変数
        '（２）非同期処理を呼び出した後にAwaitで待つ
        '（３）終わればTask型は完了したよ、と戻り値を返す
        '　　　（４）（２）の一連の処理おする

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            Try
                Dim TransceiverAddress As Byte = &HA2
                Dim VFOAddressA As Byte = &HD0
                Dim VFOAddressB As Byte = &HD1
                Dim ControllerAddress As Byte = &HE0
                Dim prefix As Byte()

                If vfo = "A" Then
                    prefix = {254, 254, TransceiverAddress, ControllerAddress, &H7, VFOAddressA, 253}
                Else
                    prefix = {254, 254, TransceiverAddress, ControllerAddress, &H7, VFOAddressB, 253}
                End If

                serialPort.Write(prefix, 0, prefix.Length)
                ' Awaited so that the UI thread stays free during the gap between the two frames.
                Await Task.Delay(300)

                ' ② BCD変換後の配列取得
                Dim bcdData() As Byte = ConvertFrequencyToBCD(frequency)
                Dim frequencyCommand() As Byte = {254, 254, TransceiverAddress, ControllerAddress, &H0}
                ' ③ 配列結合
                Dim command() As Byte = frequencyCommand.Concat(bcdData).Concat(New Byte() {&HFD}).ToArray()

                ' ④ 送信
                serialPort.Write(command, 0, command.Length)

            Catch ex As Exception
                ' ログファイルにエラー情報を書き込み
                System.IO.File.AppendAllText("error.log", DateTime.Now.ToString() & " - " & ex.ToString() & Environment.NewLine)
                MessageBox.Show("エラーが発生しました: " & ex.Message)
            End Try

        End If

    End Function
    ''' <summary>
    ''' Asks address 88 for TxRx status, then polls the receive buffer about every 5 ms for up to
    ''' 150 ms. Returns True only for a valid 01 reply; a 00 reply, no reply or a timeout gives
    ''' False, so callers go on to set the frequency. Each poll consumes whatever bytes are
    ''' buffered.
    ''' </summary>
    Private Async Function IsTransmittingAsync() As Task(Of Boolean)
        ' ① コマンド送信（Read Meter TxRx Status）
        Dim cmdTxRx() As Byte = {&HFE, &HFE, &H88, &HE0, &H1C, &H0, &HFD}
        serialPort.Write(cmdTxRx, 0, cmdTxRx.Length)

        ' ② 応答を150msの間ポーリング（約5ms間隔）
        Dim timeoutMs As Integer = 150  ' 0ms～150msの範囲でポーリングする
        Dim sw = Stopwatch.StartNew()


        While sw.ElapsedMilliseconds < timeoutMs
            Dim response As String = ReadCivResponse()
            If response <> "" Then
                Select Case response
                    Case "01" : Return True   ' 送信中
                    Case "00" : Return False  ' 受信中
                    Case Else
                        MessageBox.Show("不明な数値" & response)
                        Return False
                End Select
            End If

            ' バッファが空のため、少し待機
            Await System.Threading.Tasks.Task.Delay(5)
        End While

        ' タイムアウト時はFalseを返す
        Return False
    End Function

    ''' <summary>
    ''' Scales the transmitted frequency by c/(c+v) with c in km/s, so v must be in km/s and is
    ''' positive while the range grows. Example: 435 MHz at v=-7 km/s (closing) gives about
    ''' 435.010157 MHz.
    ''' </summary>
    Public Function CalculateDopplerDownShift(frequency As Double, relativeSpeed As Double) As Double
        Return frequency * (299792.458 / (299792.458 + relativeSpeed))
    End Function
    ''' <summary>
    ''' Scales the target frequency by (c+v)/c, the inverse of the downlink factor. Example: 145.9
    ''' MHz at v=-7 km/s gives about 145.896593 MHz, which is lower while the satellite approaches.
    ''' </summary>
    Public Function CalculateDopplerUplink(fTarget As Double, relativeSpeed As Double) As Double
        Return fTarget * ((299792.458 + relativeSpeed) / 299792.458)
    End Function

    ''' <summary>
    ''' Straight-line range in the units of the inputs (km here); it is used for display and, as
    ''' successive samples, for the radial speed in TrackSatellite.
    ''' </summary>
    Public Function CalculateDistance(
        satECEF As (X As Double, Y As Double, Z As Double),
        obsECEF As (X As Double, Y As Double, Z As Double)) As Double

        Dim dx As Double = satECEF.X - obsECEF.X
        Dim dy As Double = satECEF.Y - obsECEF.Y
        Dim dz As Double = satECEF.Z - obsECEF.Z

        Return Math.Sqrt(dx * dx + dy * dy + dz * dz)
    End Function
    ''' <summary>
    ''' Rotates about the Z axis by -gmst and leaves Z unchanged; gmst must be in radians, as
    ''' GetGMST returns it. Example: gmst=π/2 turns ECI (1,0,0) into ECEF (0,-1,0).
    ''' </summary>
    Public Function ConvertECIToECEF(eciX As Double, eciY As Double, eciZ As Double, gmst As Double) As (x As Double, y As Double, z As Double)
        Dim cosGmst = Math.Cos(gmst)
        Dim sinGmst = Math.Sin(gmst)

        Dim ecefX = eciX * cosGmst + eciY * sinGmst
        Dim ecefY = -eciX * sinGmst + eciY * cosGmst
        Dim ecefZ = eciZ

        Return (ecefX, ecefY, ecefZ)
    End Function


    ''' <summary>
    ''' Takes minutes since J2000.0, converts them to a Julian date, applies the sidereal polynomial
    ''' in days and centuries, wraps the result to 0..360 degrees and returns radians. At 0 minutes
    ''' the angle is 280.46061837 degrees, about 4.895 rad.
    ''' </summary>
    Private Function GetGMST(currentTimeECEF As Double) As Double
        ' currentTimeECEF：J2000.0からの経過時間[分]
        ' JD2000.0基準 = JD 2451545.0

        ' ① ユリウス日
        Dim jd = 2451545.0 + currentTimeECEF / 1440.0
        ' ※ currentTimeECEFは分単位

        Dim t = (jd - 2451545.0) / 36525.0  ' 世紀単位の経過時間

        ' ② GMST角度（deg）を計算（2000年基準）
        Dim gmstDeg = 280.46061837 + 360.98564736629 * (jd - 2451545.0) _
                  + 0.000387933 * t ^ 2 - t ^ 3 / 38710000.0

        ' VB Mod keeps the sign of the dividend, so a time before J2000.0 can leave a negative
        ' angle; the next line lifts it into 0..360.
        gmstDeg = gmstDeg Mod 360.0
        If gmstDeg < 0 Then gmstDeg += 360.0

        ' ③ ラジアン変換
        Return gmstDeg * Math.PI / 180.0
    End Function

    ''' <summary>
    ''' Uses the WGS-84 ellipsoid in kilometres, where N is the prime-vertical radius at the
    ''' latitude; alt must already be in km, and both callers divide metres by 1000. Example: lat 0,
    ''' lon 0, alt 0 gives (6378.137, 0, 0). A longitude in 0..360 gives the same point as its
    ''' -180..180 equivalent.
    ''' </summary>
    Private Function ConvertGeodeticToECEF(lon As Double, lat As Double, alt As Double) As (x As Double, y As Double, z As Double)
        Const a As Double = 6378.137
        Const f As Double = 1 / 298.257223563
        Dim e2 = f * (2 - f)

        Dim latRad = lat * Math.PI / 180.0
        Dim lonRad = lon * Math.PI / 180.0

        Dim N = a / Math.Sqrt(1 - e2 * Math.Sin(latRad) ^ 2)
        Dim x = (N * Math.Cos(latRad) + alt * Math.Cos(latRad)) * Math.Cos(lonRad)
        Dim y = (N * Math.Cos(latRad) + alt * Math.Cos(latRad)) * Math.Sin(lonRad)
        Dim z = (N * (1 - e2) + alt) * Math.Sin(latRad)

        Return (x, y, z)
    End Function
    ''' <summary>
    ''' Reads the last two characters as a hex byte and reports only its lowest bit; null or empty
    ''' input gives "". A single character or non-hex text raises an exception from Substring or
    ''' Convert.
    ''' </summary>
    Private Function ParseTxRxStatus(resp As String) As String
        If String.IsNullOrEmpty(resp) Then Return ""
        ' Meter TxRx Status は 00 で受信中、01 で送信中
        Dim status = Convert.ToByte(resp.Substring(resp.Length - 2, 2), 16)
        Return If((status And &H1) <> 0, "01", "00")
    End Function

    ''' <summary>
    ''' CI-V コマンドを送信し、応答を待たずに即返却（受信は ReadCivResponse() を別途呼び出し）
    ''' </summary>
    Private Sub SendCivCommand(cmd As Byte, param As Byte)
        ' フレーム構築： FE FE 88 E0 [cmd] [param] FD
        Dim frame As Byte() = {&HFE, &HFE, &H88, &HE0, cmd, param, &HFD}
        ' The frame is always 7 bytes, sent to address 88 from E0, and serialPort must already be
        ' open.
        serialPort.Write(frame, 0, frame.Length)
    End Sub

    ''' <summary>
    ''' 読み込んだ生バイト列を CI‑V フレームとして解析し、TxRxステータス（"00"/"01"）を返す
    ''' </summary>
    Private Function ParseTxRxStatus(resp As Byte()) As String
        ' 最低限のフレーム長チェック
        If resp Is Nothing OrElse resp.Length < 8 Then
            Return ""
        End If

        ' 応答フレームの先頭を探す（要求のエコーや前の応答の残りを読み飛ばす）
        Dim start As Integer = 0
        ' Needs at least 8 bytes. The scan stops at the first offset whose bytes 0, 2 and 4 are
        ' FE, E0 and 1C, or where only 8 bytes remain, so exactly 8 bytes are taken. Example: a
        ' 7-byte echo FE FE 88 E0 1C 00 FD followed by the reply FE FE E0 88 1C 00 01 FD stops at
        ' offset 7 and returns "01".
        Do While start + 8 < resp.Length AndAlso Not (resp(start) = &HFE AndAlso resp(start + 2) = &HE0 AndAlso resp(start + 4) = &H1C)
            start += 1
        Loop
        resp = resp.Skip(start).Take(8).ToArray()

        ' CI‑Vフレーム検証
        ' [0]=FE, [1]=FE, [2]=E0, [3]=88, [4]=1C, [5]=00, [6]=データ, 最後=FD
        If resp(0) <> &HFE OrElse resp(1) <> &HFE OrElse
           resp(2) <> &HE0 OrElse resp(3) <> &H88 OrElse
           resp(4) <> &H1C OrElse resp(5) <> &H0 OrElse
           resp(resp.Length - 1) <> &HFD Then
            ' The reply carries the addresses as E0 then 88, so an echo of the request, which
            ' starts FE FE 88 E0, is not taken for it.
            Return ""
        End If

        ' ステータスバイト取得（00/01 以外は無効）
        Dim stateByte As Byte = resp(6)
        ' Only 00 and 01 are accepted; any other data byte gives "", and IsTransmittingAsync keeps
        ' polling.
        If stateByte <> &H0 AndAlso stateByte <> &H1 Then
            Return ""
        End If

        ' 0x00=受信中, 0x01=送信中 を 文字列で返却
        Return If((stateByte And 1) <> 0, "01", "00")
    End Function
    ''' <summary>
    ''' シリアルバッファに溜まっている応答を読み取り、TxRxステータスを返す
    ''' </summary>
    Private Function ReadCivResponse() As String
        ' シリアルバッファに溜まっている分を読み取る
        If serialPort Is Nothing OrElse serialPort.BytesToRead = 0 Then
            ' An empty result means nothing was buffered, and IsTransmittingAsync treats it as a
            ' cue to keep waiting.
            Return ""
        End If
        ' Everything buffered is read in one call. ParseTxRxStatus looks for the reply among the
        ' bytes read.
        Dim buffer(serialPort.BytesToRead - 1) As Byte
        serialPort.Read(buffer, 0, buffer.Length)
        Return ParseTxRxStatus(buffer)
    End Function
    ''' <summary>
    ''' Accepts a bare positive number, or a COM prefix in any case followed by one, and returns the
    ''' name with an upper-case prefix. For example, " 12 " and "com12" both give COM12, while
    ''' "COM0", "0" and "abc" give Nothing, which Button1_Click reports.
    ''' </summary>
    Private Function ValidateComPort(input As String) As String
        Dim trimmedInput As String = input.Trim()

        If IsNumeric(trimmedInput) Then
            If Val(trimmedInput) > 0 Then
                Return "COM" & trimmedInput
            Else
                Return Nothing
            End If
        End If

        If trimmedInput.ToUpper().StartsWith("COM") Then
            Dim portPart As String = trimmedInput.Substring(3)
            If IsNumeric(portPart) AndAlso Val(portPart) > 0 Then
                Return "COM" & portPart
            Else
                Return Nothing
            End If
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Writes a pass table for three JST calendar days at one-minute steps. Each minute with
    ''' elevation of 0 or more gives a line with JST time, azimuth, elevation and range, and a blank
    ''' line closes each pass. The first minute of a pass also carries an orbit number. It needs two
    ''' TLE lines and numeric site values, and the site is converted once before the loop.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' 保存先ディレクトリと初期パス設定
        Dim defaultDir As String = System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "SGP4Data"
        )

        ' The dialog starts in this folder, which is created if absent and is separate from the
        ' settings folder.
        If Not System.IO.Directory.Exists(defaultDir) Then
            System.IO.Directory.CreateDirectory(defaultDir)
        End If

        ' SaveFileDialog を表示
        Dim dialog As New SaveFileDialog()
        dialog.InitialDirectory = defaultDir
        dialog.Title = "保存先を選択してください"
        dialog.Filter = "テキストファイル (*.txt)|*.txt"
        dialog.FileName = "iss_pass.txt"

        If dialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim outputPath As String = dialog.FileName 'ファイル出力

        Dim tleLines As String() = TextBox1.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        If tleLines.Length < 2 Then
            MessageBox.Show("衛星の２ライン軌道要素を貼り付けてください。")
            Exit Sub
        End If
        line1 = tleLines(0)
        line2 = tleLines(1).Trim()
        If Not (Double.TryParse(TextBox2.Text, Nothing) AndAlso Double.TryParse(TextBox3.Text, Nothing) AndAlso Double.TryParse(TextBox4.Text, Nothing)) Then
            MessageBox.Show("経度・北緯・標高を正しく入力してください。")
            Exit Sub
        End If
        Dim lon As Double = Double.Parse(TextBox2.Text)
        Dim lat As Double = Double.Parse(TextBox3.Text)
        Dim alt As Double = Double.Parse(TextBox4.Text) / 1000 ' m → km

        Dim meanMotionRevPerDay As Double = Double.Parse(line2.Substring(52, 11), Globalization.CultureInfo.InvariantCulture)
        Dim revNumAtEpoch As Integer = Integer.Parse(line2.Substring(63, 5)) 'TLE line2の、Revolution numberを取得

        Dim year As Integer = Integer.Parse(line1.Substring(18, 2))
        ' Two-digit years below 57 map into the 2000s, and all others into the 1900s.
        If year < 57 Then year += 2000 Else year += 1900 '年の取得をゲット

        Dim epochDay As Double = Double.Parse(line1.Substring(20, 12), Globalization.CultureInfo.InvariantCulture)
        ' Epoch day 1.0 is the start of the year's first day, hence the minus one; the fraction
        ' adds the time of day.
        Dim epochTime As DateTime = New DateTime(year, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddDays(epochDay - 1)

        ' TLE初期化
        InitializeTLE(line1, line2)

        ' ❶ 観測地点をECEF座標に変換
        Dim obsECEF = ConvertGeodeticToECEF(lon, lat, alt)

        ' ❷ 当日0時JST ～ 3日後0時JST の1分前までを分単位で計算
        Dim jstNow = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow, TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
        ' Midnight of today in JST is converted to UTC, and the end is three days later less one
        ' minute, which gives 4320 samples. Minutes since 1970 go to the SGP4 wrapper, while
        ' minutes since J2000.0 go to GetGMST.
        Dim jstMidnight = New DateTime(jstNow.Year, jstNow.Month, jstNow.Day, 0, 0, 0)
        Dim utcStart = TimeZoneInfo.ConvertTimeToUtc(jstMidnight, TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
        Dim utcEnd = utcStart.AddDays(3).AddMinutes(-1)

        ' 分単位に変換（SGP4に渡すため）
        Dim startUtcMinutes As Double = (utcStart - New DateTime(1970, 1, 1)).TotalMinutes
        Dim endUtcMinutes As Double = (utcEnd - New DateTime(1970, 1, 1)).TotalMinutes

        ' ---- 衛星位置を計算 ----
        Using writer As New IO.StreamWriter(outputPath, False, Encoding.UTF8)
            Dim withinPass As Boolean = False
            Dim j2000Epoch As DateTime = New DateTime(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc) ' J2000.0エポック（固定）

            ' Steps by one minute; the start is a whole minute because it comes from a midnight.
            For t As Double = startUtcMinutes To endUtcMinutes
                Dim targetUtc As DateTime = New DateTime(1970, 1, 1).AddMinutes(t)
                ' J2000.0からの経過分
                Dim currentTimeECEF As Double = (targetUtc - j2000Epoch).TotalDays * 1440.0

                ' 衛星位置取得（ECI）
                Dim eciX, eciY, eciZ As Double
                ComputeSatellitePosition(t, eciX, eciY, eciZ)
                ' ECEF変換し、距離、方位角、仰角計算
                Dim gmst As Double = GetGMST(currentTimeECEF)
                Dim satECEF = ConvertECIToECEF(eciX, eciY, eciZ, gmst)
                Dim distance = CalculateDistance(satECEF, obsECEF)
                Dim azEl = CalculateAzEl(satECEF, obsECEF, lat, lon)
                Dim azimuth As Double = azEl.Azimuth
                Dim elevation As Double = azEl.Elevation
                ' 通過情報の出力（VBA準拠）
                If elevation >= 0 Then
                    Dim jstTime As String = TimeZoneInfo.ConvertTimeFromUtc(targetUtc, TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time")).ToString("yyyy-MM-dd HH:mm")

                    ' The orbit number is the revolution at epoch, plus whole revolutions elapsed,
                    ' plus one. Example: 1000 at epoch, 15.5 rev/day, 2 days later gives 1000 +
                    ' floor(31) + 1 = 1032.
                    If Not withinPass Then

                        Dim daysSinceEpoch As Double = (targetUtc - epochTime).TotalDays
                        Dim orbitNumber As Integer = revNumAtEpoch + CInt(Math.Floor(daysSinceEpoch * meanMotionRevPerDay))

                        orbitNumber += 1
                        writer.WriteLine($"{jstTime}  Az={azimuth,6:F1}°  El={elevation,5:F1}°  Range={distance,7:F1} km  Orbit= {orbitNumber}")
                    Else
                        writer.WriteLine($"{jstTime}  Az={azimuth,6:F1}°  El={elevation,5:F1}°  Range={distance,7:F1} km")
                    End If
                    withinPass = True
                Else
                    ' Only the first minute below the horizon after a pass writes the blank
                    ' separator.
                    If withinPass Then
                        writer.WriteLine("")
                        withinPass = False
                    End If
                End If
            Next
        End Using

        MessageBox.Show("予測データの出力が完了しました。", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
    ''' <summary>
    ''' Writes the 15-line layout that Form1_Load reads: TLE lines, longitude, latitude, altitude,
    ''' uplink and downlink MHz, COM text, baud index, Left, Top, Width, Height, radio and VFO. An
    ''' out-of-range baud index is saved as 0, and WriteAllLines replaces any existing file.
    ''' </summary>
    Private Sub SaveSettings()

        Dim index As Integer = ComboBox1.SelectedIndex
        Dim indexText As String
        If index >= 0 And index < 4 Then
            indexText = index.ToString()
        Else
            indexText = "0"
        End If

        ' ファイルが存在しない場合は作成、存在する場合は上書き
        Dim tleLines As String() = TextBox1.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        ' With only one line in TextBox1, line2 is saved empty, and the file still has 15 lines.
        line1 = tleLines(0)
        line2 = If(tleLines.Length > 1, tleLines(1).Trim(), "")

        Dim settings As String() = {
    line1,
    line2,
    TextBox2.Text,
    TextBox3.Text,
    TextBox4.Text,
    TextBox5.Text,
    TextBox6.Text,
    TextBox7.Text,
    indexText,
    Me.Left.ToString(),
    Me.Top.ToString(),
    Me.Width.ToString(),
    Me.Height.ToString(),
    radio,
    "A"
}

        ' 設定フォルダが存在しない場合は作成
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(settingsFile))

        IO.File.WriteAllLines(settingsFile, settings)

    End Sub
    ''' <summary>
    ''' Stops the tracking loop, closes and releases the port, saves settings and closes the form;
    ''' settings are saved even when no port was open. Once serialPort is Nothing, the
    ''' SetRadioFrequency_* routines send nothing.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' 終了処理：まずは running を False にして、非同期ループを停止する
        running = False

        ' serialPort.IsOpen のプロパティを利用してシリアルポートが開いているかチェック

        If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then
            ' シリアルポートをクローズ
            serialPort.Close()

            ' serialPort.Dispose() を利用してシリアルポートを開放
            serialPort.Dispose()
            serialPort = Nothing
        End If

        ' 現在の各設定値をファイルに保存
        SaveSettings()

        ' フォームを閉じる
        Me.Close()
    End Sub
    ''' <summary>
    ''' Drops RTS and closes the second port if it is open; any error here is ignored so that
    ''' closing continues.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try
            If serialPort2.IsOpen Then
                serialPort2.RtsEnable = False
                serialPort2.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each radio button handler only updates radio; Button1_Click and TrackSatellite read it when
    ''' they run.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        radio = "FT-991"
    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        radio = "FTX-1"
    End Sub

    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        radio = "IC-9700"
    End Sub

    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        radio = "IC-7100"
    End Sub

    ''' <summary>
    ''' Real-time loop: each pass samples the satellite at the current time and shows JST time,
    ''' range, azimuth and elevation. From the second pass on, it derives radial speed from the
    ''' change in range, sends the uplink to VFO A, waits 2.5 s, then sends the downlink to VFO B.
    ''' Every pass ends with another 2.5 s wait. It throws if TextBox1 holds fewer than two lines,
    ''' and Button1_Click catches that.
    ''' </summary>
    Private Async Function TrackSatellite(satUpFreq As Double, satFreq As Double, lon As Double, lat As Double, alt As Double) As Task
        'SGP4計算結果として、現時刻の衛星座標(ECI座標系）が得られる
        'ECI座標系から観測点からの方位角、仰角を求めるために、地球中心・地球と共に回転するECEF座標系に変換する必要がある
        'この衛星座標変換関数がConvertECIToECEF（）である

        Dim lines As String() = TextBox1.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        line1 = lines(0).Trim()
        line2 = lines(1).Trim()
        InitializeTLE(line1, line2)
        Dim tleEpoch As Double = GetTleEpoch()

        ' ② 観測点ECEF座標系への変換
        Dim obsECEF = ConvertGeodeticToECEF(lon, lat, alt)
        ' The value -1 marks that there is no earlier sample, so the first pass only records the
        ' range.
        Dim prevDistance As Double = -1  ' 初期化

        Dim dopplerFrequencyUP As Double

        ' velocityの求め方：単位秒毎の到達距離がvelocity(km/ｓ）であるため、５秒間の到達距離÷５ でvelocity（ｋｍ/sec)を求める
        Do While running

            ' 5秒間間隔
            Dim j2000Epoch As New DateTime(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc)
            ' Two time bases from the clock: minutes since J2000.0 for GMST, and minutes since
            ' 1970 for the SGP4 wrapper.
            Dim currentTimeECEF As Double = (DateTime.UtcNow - j2000Epoch).TotalDays * 1440.0
            Dim currentTime_SGP4 As Double = (DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalMinutes

            ' 現在時刻（日本時間）を表示
            Dim jstNow As DateTime = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow, TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
            Label2.Text = jstNow.ToString("yyyy年MM月dd日 HH時mm分ss秒")

            ' 衛星位置取得（ECI）
            Dim eciX, eciY, eciZ As Double
            ComputeSatellitePosition(currentTime_SGP4, eciX, eciY, eciZ)
            ' ③ 衛星の現在時刻のGMSTを計算
            Dim gmst As Double = GetGMST(currentTimeECEF)

            ' ④ ECI → ECEF 変換
            Dim satECEF = ConvertECIToECEF(eciX, eciY, eciZ, gmst)

            ' ECEF座標にして距離を計算
            Dim distance = CalculateDistance(satECEF, obsECEF)
            Label14.Text = $"距離： {distance:F2} km"

            ' 細かく方位角、仰角を計算
            Dim azEl = CalculateAzEl(satECEF, obsECEF, lat, lon)
            Label12.Text = $"方位：{azEl.Azimuth:F1}"
            Label13.Text = $"仰角：{azEl.Elevation:F1}"
            ' 距離差から相対速度（変化量）計算（km）
            If prevDistance >= 0 Then

                ' The range change divided by 5 s gives km/s, positive while the satellite moves
                ' away; for example, 7070 km followed by 7035 km gives -7 km/s.
                Dim velocity = ((distance - prevDistance) / 5) ' 5秒ごとの距離差

                ' 5秒間隔
                dopplerFrequencyUP = CalculateDopplerUplink(satUpFreq, velocity)
                ' ドップラー周波数を表示
                Me.Label8.Text = "ドップラー周波数： " & (dopplerFrequencyUP / 1000000).ToString("F6")

                ' vfo is set before each send because the send routines read it to pick the VFO.
                vfo = "A"
                If radio = "FT-991" Then
                    SetRadioFrequency_991(dopplerFrequencyUP)
                ElseIf radio = "FTX-1" Then
                    SetRadioFrequency_FTX_1(dopplerFrequencyUP)
                ElseIf radio = "IC-7100" Then
                    ' On the IC-7100 the frequency is left alone while the rig reports
                    ' transmitting; a missing or unclear reply counts as not transmitting.
                    Dim isTransmitting As Boolean = Await IsTransmittingAsync()
                    If Not isTransmitting Then
                        SetRadioFrequency_7100(dopplerFrequencyUP)
                    End If
                Else
                    ' Every radio other than FT-991, FTX-1 and IC-7100 takes the IC-9700 path.
                    Await SetRadioFrequency_9700(dopplerFrequencyUP)
                End If

                Await System.Threading.Tasks.Task.Delay(2500) ' ← 2.5秒待つ

                Dim dopplerFrequencyDw As Double = CalculateDopplerDownShift(satFreq, velocity)

                vfo = "B"
                If radio = "FT-991" Then
                    SetRadioFrequency_991(dopplerFrequencyDw)
                ElseIf radio = "FTX-1" Then
                    SetRadioFrequency_FTX_1(dopplerFrequencyDw)
                ElseIf radio = "IC-7100" Then
                    Dim isTransmitting As Boolean = Await IsTransmittingAsync()
                    If Not isTransmitting Then
                        SetRadioFrequency_7100(dopplerFrequencyDw)
                    End If
                Else
                    Await SetRadioFrequency_9700(dopplerFrequencyDw)
                End If

                Me.Label9.Text = "ドップラー周波数： " & (dopplerFrequencyDw / 1000000).ToString("F6")

            End If

            ' Stored after the sends, so the next difference spans this pass's waits.
            prevDistance = distance
            Await System.Threading.Tasks.Task.Delay(2500) ' ← 2.5秒待つ

        Loop
    End Function


    ''' <summary>
    ''' Checks each input before touching the port and stops at the first bad field with a message:
    ''' longitude 0..360, latitude 0..90, altitude 0..5000 m, uplink 145..146 MHz, downlink 430..440
    ''' MHz, a COM name and a baud rate. It then opens the port for the selected radio and awaits
    ''' TrackSatellite, with Button1 disabled until the loop ends.
    ''' </summary>
    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MessageBox.Show("衛星の２ライン軌道要素を貼り付けてください。")
            Return
        End If

        If Not Double.TryParse(TextBox2.Text, Nothing) Then
            MessageBox.Show("経度は 0 〜 360 の範囲で入力してください。")
            Return
        End If

        Dim lon As Double = Double.Parse(TextBox2.Text)

        If lon < 0 Or lon > 360 Then
            MessageBox.Show("経度は 0 〜 360 の範囲で入力してください。")
            Return
        End If

        If Not Double.TryParse(TextBox3.Text, Nothing) Then
            MessageBox.Show("北緯は0～90の範囲で入力ください。")
            Return
        End If

        Dim lat As Double = Double.Parse(TextBox3.Text)
        If lat < 0 Or lat > 90 Then
            MessageBox.Show("北緯は0～90の範囲で入力ください。")
            Return
        End If

        If Not Double.TryParse(TextBox4.Text, Nothing) Then
            MessageBox.Show("標高はゼロ以上を指定してください。")
            Return
        End If

        Dim alt As Double = Double.Parse(TextBox4.Text)
        ' From here on, altitude is in km to match ConvertGeodeticToECEF, so the 5000 m limit
        ' becomes 5.
        alt /= 1000
        If alt < 0 Or alt > 5 Then
            MessageBox.Show("標高はゼロ以上、5000m以下を指定してください。")
            Return
        End If

        If Not Double.TryParse(TextBox5.Text, Nothing) Then
            MessageBox.Show("送信周波数を正しく入力ください。")
            Return
        End If

        Dim satUpFreq As Double = Double.Parse(TextBox5.Text)
        ' MHz entries become Hz, the unit all send routines format; for example, 145.9 becomes
        ' 145900000.
        satUpFreq *= 1000000


        If satUpFreq < 145000000 Or satUpFreq > 146000000 Then
            MessageBox.Show("送信周波数を正しく入力ください。")
            Return
        End If

        If Not Double.TryParse(TextBox6.Text, Nothing) Then
            MessageBox.Show("受信周波数を正しく入力ください。")
            Return
        End If

        Dim satFreq As Double = Double.Parse(TextBox6.Text)
        satFreq *= 1000000

        If satFreq < 430000000 Or satFreq > 440000000 Then
            MessageBox.Show("受信周波数を正しく入力ください。")
            Return
        End If
        If TextBox7.Text = "" Then
            MessageBox.Show("COM番号を正しく入力してください。（例：12 または COM12）")
            Return
        End If

        Dim portName As String = ValidateComPort(TextBox7.Text)
        If portName Is Nothing Then
            MessageBox.Show("COM番号を正しく入力してください。（例：12 または COM12）")
            Return
        End If

        Dim baudRate As String = ComboBox1.Text
        If baudRate = "" Then
            MessageBox.Show("ボーレートを正しく選択ください。")
            Return
        End If
        Try
            ' シリアルポートの設定は、Form_Loadまたはイニシャライズで行うのが一般的です。
            If radio = "FT-991" Then
                ' FT-991 opens with two stop bits and RTS raised, FTX-1 with one stop bit and RTS,
                ' and the rest with one stop bit and no handshake. Every branch sets a 500 ms
                ' write timeout, which the send routines' Try blocks catch.
                serialPort = New SerialPort(portName, CInt(baudRate), IO.Ports.Parity.None, 8, IO.Ports.StopBits.Two)
                serialPort.RtsEnable = True
                serialPort.WriteTimeout = 500
                serialPort.Open()
            ElseIf radio = "FTX-1" Then
                serialPort = New SerialPort(portName, CInt(baudRate), Parity.None, 8, StopBits.One)
                serialPort.RtsEnable = True
                serialPort.WriteTimeout = 500
                serialPort.Open()
            Else
                ' IC-7100 / IC-9700 の場合
                serialPort = New SerialPort(portName, CInt(baudRate), IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)

                ' handshake と timeout を設定
                serialPort.Handshake = IO.Ports.Handshake.None
                serialPort.WriteTimeout = 500

                ' ポートを開く
                serialPort.Open()
            End If

        Catch ex As Exception
            MessageBox.Show("シリアルポートを開けません: " & ex.Message)
            Return
        End Try

        ' Set only after the port opened, so a failed open never starts the loop.
        running = True
        Me.Button1.Enabled = False

        Try
            '並行処理
            Await TrackSatellite(satUpFreq, satFreq, lon, lat, alt)

        Catch ex As Exception
            ' The loop has ended, so the port is let go for the next start.
            If serialPort IsNot Nothing AndAlso serialPort.IsOpen Then serialPort.Close()
            MessageBox.Show("エラー発生: " & ex.Message)

        Finally
            ' ループ終了後にボタンを再度有効化
            Me.Button1.Enabled = True

        End Try
    End Sub
End Class
