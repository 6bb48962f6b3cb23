Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports GpsToolsNETcf

''' <summary>
''' The GPS jobs: reading the receiver, finding its port, capturing a position, the compass, the
''' track, following a route, and logging and replaying NMEA. Sentences reach the form as the
''' parser hands them on (objParser_SentenceReceived); one test feeds a real pseudo-terminal.
''' </summary>
Public Class GpsTests
    Implements IDisposable

    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ' 48°07.038'N 11°31.000'E, 545.4 m, 22.4 knots on course 84.4, 23 March 1994 12:35:19 UTC.
    Private Shared ReadOnly Munich As String = Fix("123519", "4807.038", "01131.000", "022.4", "545.4")

    ''' <summary>No test reaches a real serial device: COM1..COM10 lead nowhere unless a test says so.</summary>
    Public Sub New()
        For n As Integer = 1 To 10
            Environment.SetEnvironmentVariable("BRABENEX_COM" & n, "/nonexistent/com" & n)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For n As Integer = 1 To 10
            Environment.SetEnvironmentVariable("BRABENEX_COM" & n, Nothing)
        Next
    End Sub

    ''' <summary>"$" body "*" checksum (XOR of the body's characters) and a line end.</summary>
    Private Shared Function Nmea(ByVal body As String) As String
        Dim sum As Integer = 0
        For Each c As Char In body
            sum = sum Xor AscW(c)
        Next
        Return "$" & body & "*" & sum.ToString("X2") & vbCrLf
    End Function

    ''' <summary>The RMC and GGA sentences of one northern, eastern fix on 23 March 1994.</summary>
    Private Shared Function Fix(ByVal time As String, ByVal lat As String, ByVal lon As String, ByVal knots As String, ByVal alt As String) As String
        Return Nmea("GPRMC," & time & ",A," & lat & ",N," & lon & ",E," & knots & ",084.4,230394,003.1,W") &
            Nmea("GPGGA," & time & "," & lat & ",N," & lon & ",E,1,08,0.9," & alt & ",M,46.9,M,,")
    End Function

    ''' <summary>Text from the receiver, as the parser hands it to the form.</summary>
    Private Shared Sub Receive(ByVal form As Form1, ByVal text As String)
        Invoke(form, "objParser_SentenceReceived", New NmeaSentence(text))
    End Sub

    Private Shared Sub Tick(ByVal form As Form1, ByVal timer As String)
        Invoke(form, timer & "_Tick", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>A fix received and decoded by the GPS loop, then offered to the track recorder.</summary>
    Private Shared Sub Drive(ByVal form As Form1, ByVal fix_text As String)
        Receive(form, fix_text)
        Tick(form, "Timer1")
        Tick(form, "Timer2")
    End Sub

    Private Shared Function Prompts(ByVal shown As List(Of String)) As String()
        Return shown.Select(Function(s) s.Split("|"c)(0)).ToArray()
    End Function

    <Fact>
    Public Sub Sentences_from_the_receiver_port_end_as_latitude_longitude_and_speed_on_the_position_screen()
        ' TempFile("") serves as a folder name here. The folder holds only the two links socat
        ' makes, and it is removed together with them at the end.
        Dim folder As String = TempFile("")
        Directory.CreateDirectory(folder)
        Dim socat As Process = Nothing
        Try
            ' socat joins two raw pseudo-terminals without echo and links them as gps and feed in
            ' the folder. Bytes written to feed can then be read from gps, as if a receiver had
            ' sent them.
            socat = Process.Start(New ProcessStartInfo("socat", "-d -d pty,raw,echo=0,link=" & folder & "/gps pty,raw,echo=0,link=" & folder & "/feed") With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim until As Date = Now.AddSeconds(10)
            ' And binds tighter than Or, so the loop ends when both links exist or after ten
            ' seconds, whichever comes first. If socat never made the links, the asserts after it
            ' fail.
            Do Until File.Exists(folder & "/gps") And File.Exists(folder & "/feed") Or Now > until
                Thread.Sleep(50)
            Loop
            Using form As Form1 = Ui.Start()
                ' The port Form1_Load chose (COM1 without BrabeNex.ini) is the receiver end of the pair.
                Environment.SetEnvironmentVariable("BRABENEX_COM" & form.Port, folder & "/gps")
                ' Start_butt is offered while the port is closed. After the click the parser's
                ' port is enabled and Stop_butt takes its place.
                Assert.True(form.Start_butt.Visible)
                Click(form.Start_butt)
                Assert.True(form.objParser.PortEnabled)
                Assert.True(form.Stop_butt.Visible)
                ' The feed end is opened only after Start, so the form is already reading the gps
                ' end when the two sentences arrive there.
                Using feed As New FileStream(folder & "/feed", FileMode.Open, FileAccess.Write)
                    Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(Munich)
                    feed.Write(bytes, 0, bytes.Length)
                End Using
                until = Now.AddSeconds(10)
                ' Polls for up to ten seconds. Application.DoEvents lets queued form work run on
                ' this thread between sleeps, and GPS_Valid_Data above 0 marks the first decoded
                ' fix.
                Do Until form.GPS_Valid_Data > 0 Or Now > until
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
                ' 4807.038 is 48 degrees plus 7.038/60, which is 48.1173. 01131.000 is 11 + 31/60,
                ' which is 11.516667 to six places.
                Assert.Equal(48.1173, Form1.GPS_Lat, 6)
                Assert.Equal(11.516667, Form1.GPS_Lon, 6)
                ' Speed is kept in km/h: 22.4 knots × 1.852 = 41.4848. The course keeps its text
                ' but loses the leading zero of "084.4".
                Assert.Equal(22.4 * 1.852, form.GPS_Speed, 6)
                Assert.Equal("84.4", form.GPS_Direction)
                Assert.NotEqual(Form1.Language(89), form.GPS_Fix)
                ' The position screen: latitude, longitude and altitude as text.
                form.MenuItem67.PerformClick()
                ' Decimal minutes are split into minutes and seconds: 7.038' is 7' plus 0.038 × 60
                ' = 2.28", and 31.000' gives 31'00.00".
                Assert.Equal("N 48°07'02.28""", form.Label5.Text)
                Assert.Equal("E 11°31'00.00""", form.Label6.Text)
                Assert.Equal("545.4 m", form.Label7.Text)
                Click(form.Cancel_View)
                ' Stop closes the port and brings Start_butt back.
                Click(form.Stop_butt)
                Assert.False(form.objParser.PortEnabled)
                Assert.True(form.Start_butt.Visible)
            End Using
        Finally
            ' Runs even when an assert fails. socat is killed if it is still running and given up
            ' to five seconds to exit before the folder and its links are deleted.
            If socat IsNot Nothing Then
                If Not socat.HasExited Then socat.Kill()
                socat.WaitForExit(5000)
                socat.Dispose()
            End If
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub The_port_scan_stops_at_the_first_port_that_brings_a_position()
        Using form As Form1 = Ui.Start()
            ' MenuItem139 starts the scan. Each Timer7 tick moves on one port and ten percent of
            ' the bar, so the first tick leaves COM2 being tried at 10.
            form.MenuItem139.PerformClick()
            Assert.True(form.ProgressBar2.Visible)
            Tick(form, "Timer7")
            Assert.Equal(10, form.ProgressBar2.Value)
            Assert.Equal(2, form.objParser.ComPort)
            ' Text arriving while COM2 is tried counts as that port answering. On the next tick
            ' the scan reports port 2 with message 235 and stops.
            Receive(form, Munich)
            Dim shown As List(Of String) = Answering(Sub() Tick(form, "Timer7"))
            Assert.Equal({Form1.Language(235) & "2.|" & Form1.Language(236)}, shown)
            ' The found port becomes the form's port at 4800 baud, and its menu entry MenuItem10
            ' is checked instead of MenuItem9, the entry for port 1.
            Assert.Equal(2, form.Port)
            Assert.Equal("4800", form.BRate)
            Assert.True(form.MenuItem10.Checked)
            Assert.False(form.MenuItem9.Checked)
            Assert.False(form.ProgressBar2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub When_no_port_answers_the_scan_says_so_and_keeps_COM1()
        Using form As Form1 = Ui.Start()
            form.MenuItem139.PerformClick()
            ' Nine ticks step the port from 1 up to 10 with nothing received.
            For n As Integer = 1 To 9
                Tick(form, "Timer7")
            Next
            Assert.Equal(10, form.objParser.ComPort)
            ' The tenth tick finds no port left and shows message 237, and the form falls back to
            ' port 1 with MenuItem9 checked.
            Dim shown As List(Of String) = Answering(Sub() Tick(form, "Timer7"))
            Assert.Equal({Form1.Language(237) & "|" & Form1.Language(238)}, shown)
            Assert.Equal(1, form.Port)
            Assert.True(form.MenuItem9.Checked)
            Assert.False(form.ProgressBar2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub A_captured_position_is_the_mean_of_the_fixes_and_Save_stores_it_as_a_waypoint()
        ' Save writes mypos.gpx beside the program. Its old text is kept and the file removed so
        ' the test reads only what this Save wrote, and the old text is restored in Finally.
        Dim own As String = Path.Combine(Form1.GetAppPath(), "mypos.gpx")
        Dim kept As String = If(File.Exists(own), File.ReadAllText(own), Nothing)
        File.Delete(own)
        Try
            Using form As Form1 = Ui.Start()
                form.MenuItem95.PerformClick()
                Assert.True(form.OK_Getpos.Visible)
                ' Three fixes at 07.000', 07.060' and 07.120' average to 07.060', which is 07'
                ' 03.60" because 0.06 × 60 = 3.6. Their altitudes 100, 110 and 120 average to 110,
                ' and Label10 shows the count 3.
                Drive(form, Fix("120000", "4807.000", "01131.000", "000.0", "100"))
                Drive(form, Fix("120001", "4807.060", "01131.000", "000.0", "110"))
                Drive(form, Fix("120002", "4807.120", "01131.000", "000.0", "120"))
                Click(form.OK_Getpos)
                Assert.Equal("N 48°07'03.60""", form.Label5.Text)
                Assert.Equal("E 11°31'00.00""", form.Label6.Text)
                Assert.Equal("110 m", form.Label7.Text)
                Assert.Equal("3", form.Label10.Text)
                ' The first Save only opens TextBox2 for a name; the second stores the waypoint.
                Click(form.Save)
                Assert.True(form.TextBox2.Visible)
                form.TextBox2.Text = "Summit"
                Click(form.Save)
                ' Field reads the private array. Index 1 holds the first waypoint, matching m_max
                ' = 1, and its type defaults to ComboBox4's first entry.
                Dim marks() As Position_data = Field(form, "M_positions")
                Assert.Equal(1, form.m_max)
                Assert.Equal(48 + 7.06 / 60, marks(1).lat, 9)
                Assert.Equal(110, marks(1).alt, 9)
                Assert.Equal("Summit", marks(1).name)
                Assert.Equal(form.ComboBox4.Items(0), marks(1).type)
                Dim written As String = File.ReadAllText(own)
                Assert.Contains("<name>Summit</name>", written)
                ' The waypoint's time is that of the last averaged fix, 12:00:02, not that of the
                ' first.
                Assert.Contains("<time>1994-03-23T12:00:02Z</time>", written)
                Assert.True(form.Main_menu.Visible)
            End Using
        Finally
            File.Delete(own)
            If kept IsNot Nothing Then File.WriteAllText(own, kept)
        End Try
    End Sub

    <Fact>
    Public Sub A_capture_of_fewer_than_three_fixes_shows_no_position_and_offers_no_Save()
        Using form As Form1 = Ui.Start()
            form.MenuItem95.PerformClick()
            ' With two fixes the capture gives no position and both labels show Language(90). The
            ' test above gives one with three, so three is the fewest that count.
            Drive(form, Fix("120000", "4807.000", "01131.000", "000.0", "100"))
            Drive(form, Fix("120001", "4807.060", "01131.000", "000.0", "110"))
            Click(form.OK_Getpos)
            Assert.Equal(Form1.Language(90), form.Label5.Text)
            Assert.Equal(Form1.Language(90), form.Label7.Text)
            Assert.Equal("2", form.Label10.Text)
            Assert.False(form.Save.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub The_compass_points_at_the_typed_target_and_Zoom_Compass_opens_the_big_one()
        Using form As Form1 = Ui.Start()
            ' A target out of range, typed after the main screen's navigate zone: the warning, and
            ' the entry stays open instead of the compass.
            Invoke(form, "Main_menu_MouseDown", form.Main_menu, New MouseEventArgs(MouseButtons.Left, 1, 50 * form.is_PDA_VGA, 100 * form.is_PDA_VGA, 0))
            ' TextBox3 holds the target's latitude degrees, so 95 lies beyond 90. OK_Target
            ' answers with message 101 and keeps the entry open.
            form.TextBox3.Text = "95"
            Assert.Equal({Form1.Language(101) & "|" & Form1.Language(102)}, Answering(Sub() Click(form.OK_Target)))
            Assert.True(form.OK_Target.Visible)
            Assert.False(form.DigitCompass_base.Visible)
            ' With no valid target, the compass item MenuItem37 refuses with message 108 and does
            ' not open.
            Dim shown As List(Of String) = Answering(Sub() form.MenuItem37.PerformClick())
            Assert.Equal({Form1.Language(108) & "|" & Form1.Language(102)}, shown)
            ' Target 48°10'00"N 11°35'00"E, north-east of the fix.
            form.MenuItem36.PerformClick()
            ' TextBox3, 4 and 5 take degrees, minutes and seconds of latitude; TextBox8, 7 and 6
            ' take those of longitude.
            form.TextBox3.Text = "48" : form.TextBox4.Text = "10" : form.TextBox5.Text = "0"
            form.TextBox8.Text = "11" : form.TextBox7.Text = "35" : form.TextBox6.Text = "0"
            Click(form.OK_Target)
            form.MenuItem37.PerformClick()
            Assert.True(form.DigitCompass_base.Visible)
            Receive(form, Munich)
            Tick(form, "Timer1")
            ' From 48.1173N 11.516667E the target lies 0.0494° north, about 5.49 km, and 0.0667°
            ' east, about 4.96 km at this latitude, which gives a bearing near 42°. Your_Dir is
            ' the course 84.4 as a whole number. Both values are Short.
            Assert.Equal(42S, form.Target_Dir)
            Assert.Equal(84S, form.Your_Dir)

            Click(form.Zoom_Compass)
            Assert.True(form.Compass_big.Visible)
            Assert.False(form.Panel3.Visible)
            Assert.True(form.Pos_view_back.Visible)
            ' Only the reference is kept, so NotSame passes once Timer1 has put a new Image object
            ' in place, whatever its pixels are.
            Dim before As Image = form.Compass_big.Image
            Receive(form, Fix("123520", "4807.100", "01131.100", "022.4", "545.4"))
            Tick(form, "Timer1")
            Assert.NotSame(before, form.Compass_big.Image)

            ' A click on the big compass goes back to the panel with the small compass.
            Click(form.Compass_big)
            Assert.False(form.Compass_big.Visible)
            Assert.True(form.Panel3.Visible)
            Assert.True(form.DigitCompass_base.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub After_an_hour_without_fixes_the_track_is_saved_to_My_Documents_and_a_new_one_starts()
        ' This is an absolute folder at the root of the file system. Whether it existed and which
        ' files it held are noted, so the cleanup removes only files this test made.
        Dim docs As String = "/My Documents"
        Dim had_docs As Boolean = Directory.Exists(docs)
        Directory.CreateDirectory(docs)
        Dim old_files() As String = Directory.GetFiles(docs)
        Try
            Using form As Form1 = Ui.Start()
                Click(form.Start_butt)
                ' Two fixes a minute apart are both kept, so t_max is 2.
                Drive(form, Fix("120000", "4807.000", "01131.000", "010.0", "500"))
                Drive(form, Fix("120100", "4807.500", "01131.000", "010.0", "510"))
                Assert.Equal(2, form.t_max)
                ' This fix comes 89 minutes after the last one, more than an hour. The track so
                ' far goes to a file, and a new track begins with this fix alone.
                Drive(form, Fix("133000", "4808.000", "01131.000", "010.0", "520"))
                Dim saved() As String = Directory.GetFiles(docs).Except(old_files).ToArray()
                Assert.Single(saved)
                Assert.Matches("Track_\d{4}_\d\d_\d\d_\d\d-\d\d-\d\d\.trk$", saved(0))
                ' 10 knots × 1.852 gives the 18.52 km/h column. The last column of the two fixes
                ' differs by 60, the minute between them, and the 13:30 fix is not in the file.
                Assert.Equal({"GPS Tracklog (Auto Interval)- Generated by BrabeNex 3.5",
                              "Latitude;Longitude;Altitude-m;Speed-kmph;Date",
                              (48 + 7 / 60).ToString(Inv) & ";" & (11 + 31 / 60).ToString(Inv) & ";500;18.52;764424000",
                              (48 + 7.5 / 60).ToString(Inv) & ";" & (11 + 31 / 60).ToString(Inv) & ";510;18.52;764424060"},
                             File.ReadAllLines(saved(0)))
                ' After the save, the new track holds only the third fix, 48°08', which is 48 +
                ' 8/60.
                Dim track() As Track_data = Field(form, "T_positions")
                Assert.Equal(1, form.t_max)
                Assert.Equal(48 + 8 / 60, track(1).lat, 9)
            End Using
        Finally
            ' Only files not listed before the test are deleted, and the folder itself only if the
            ' test created it.
            For Each made As String In Directory.GetFiles(docs).Except(old_files)
                File.Delete(made)
            Next
            If Not had_docs Then Directory.Delete(docs)
        End Try
    End Sub

    <Fact>
    Public Sub In_the_demo_the_track_keeps_ten_moving_fixes()
        Using form As Form1 = Ui.Start()
            Click(form.Start_butt)
            ' Northward in a zigzag, so that no middle point is thinned out.
            For i As Integer = 0 To 11
                ' Fix i is taken at 12:00 plus i seconds and lies 07 + 0.06i minutes north, so i =
                ' 1 gives "4807.060". The longitude alternates between 31.000' and 31.060'. Twelve
                ' fixes go in and t_max ends at 10.
                Drive(form, Fix("1200" & i.ToString("00"), (4807 + i * 0.06).ToString("0000.000", Inv),
                                If(i Mod 2 = 0, "01131.000", "01131.060"), "010.0", "500"))
            Next
            Assert.Equal(10, form.t_max)
        End Using
    End Sub

    ''' <summary>The route page as Display_rc draws it, showing the four given texts.</summary>
    Private Shared Function Route_page(ByVal form As Form1, ByVal texts() As String) As Bitmap
        ' The page is drawn on a copy of Bitmap_original_tc, so the original is not drawn on. v
        ' scales every coordinate for VGA screens.
        Dim page As New Bitmap(form.Bitmap_original_tc)
        Dim v As Integer = form.is_PDA_VGA
        Dim titles() As Integer = {168, 203, 234, 233}
        Dim rows() As Integer = {50, 100, 145, 190}
        Using g As Graphics = Graphics.FromImage(page), small As New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold),
              big As New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)
            ' Every font, colour and coordinate counts here, since Same compares the result pixel
            ' by pixel with what the form drew.
            g.FillRectangle(New SolidBrush(Color.LightSteelBlue), 15 * v, 95 * v, 210 * v, 135 * v)
            For i As Integer = 0 To 3
                g.DrawString(Form1.Language(titles(i)) & ":", small, New SolidBrush(Color.DarkBlue), 20 * v, rows(i) * v)
            Next
            For i As Integer = 0 To 3
                ' Each value sits 11 units below its title, in the larger font, at x 55.
                g.DrawString(texts(i), big, New SolidBrush(Color.DarkBlue), 55 * v, (rows(i) + 11) * v)
            Next
        End Using
        Return page
    End Function

    ''' <summary>
    ''' a must be a Bitmap, or CType throws. Only b's width and height are walked, and the first
    ''' differing pixel returns False.
    ''' </summary>
    Private Shared Function Same(ByVal a As Image, ByVal b As Bitmap) As Boolean
        Dim shown As Bitmap = CType(a, Bitmap)
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                If shown.GetPixel(x, y) <> b.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    <Fact>
    Public Sub Following_a_route_shows_the_turn_at_the_target_point_the_distance_left_and_the_arrival()
        ' A east to B, then north to C: a left turn at B.
        Dim route As String = TempFile(".gpx")
        ' A to B runs due east, 19.00 to 19.01E; B to C runs due north, 47.50 to 47.51N.
        File.WriteAllText(route, "<?xml version=""1.0""?><gpx><rte><rtept lat=""47.50"" lon=""19.00""><name>A</name></rtept>" &
            "<rtept lat=""47.50"" lon=""19.01""><name>B</name></rtept><rtept lat=""47.51"" lon=""19.01""><name>C</name></rtept></rte></gpx>")
        Try
            Using form As Form1 = Ui.Start()
                ' MenuItem145 loads the route from the file given to the dialog and reports
                ' Language(221). r_max counts the three points.
                Assert.Equal({Form1.Language(221)}, Prompts(Answering(Sub() form.MenuItem145.PerformClick(), route)))
                Assert.Equal(3, form.r_max)
                form.MenuItem36.PerformClick()
                form.ComboBox2.SelectedIndex = 4
                ' With ComboBox2 at index 4, item 1 of ListView1 is B, and it becomes target type
                ' 2 with id 2.
                form.ListView1.Items(1).Selected = True
                Click(form.OK_Target)
                Assert.Equal(2, form.Target_type)
                Assert.Equal(2, form.Map_target_id)
                form.MenuItem37.PerformClick()
                ' Eastward towards B at about 36 km/h, one minute apart, so the track has an average.
                Drive(form, Fix("120000", "4730.000", "01858.800", "019.4", "100"))
                ' 18°58.800' to 18°59.280' is 0.008° east, about 0.60 km at 47.5N in one minute,
                ' so the track average comes out near 36 km/h. The current speed is 19.4 knots ×
                ' 1.852 = 35.9 km/h.
                Drive(form, Fix("120100", "4730.000", "01859.280", "019.4", "100"))
                Assert.True(form.Average_speed > 30)
                Assert.True(form.Direction_indicator.Visible)
                ' Heading for B, the indicator shows the turn towards C as picture index 6.
                Assert.Equal(6, form.Direction_indicator_index)

                ' Left: 1652.73 m to B and 1111.95 m from B to C, at the mean of the current
                ' speed and the track average.
                form.MenuItem57.PerformClick()
                ' The distance left runs to B and on to C: 1652.73 + 1111.95 = 2764.68 m, shown as
                ' "2.76 km".
                Dim left As Double = 1652.73 + 1111.95
                Dim shows As Boolean = False
                ' The arrival shown depends on the clock second in which it was computed. Two
                ' neighbouring seconds are therefore tried, and either match passes.
                For Each moment As Date In {Now, Now.AddSeconds(1)}
                    ' The arrival is now plus the distance left divided by the mean of the two
                    ' speeds in m/s, where km/h ÷ 3.6 gives m/s. At about 36 km/h that is near 10
                    ' m/s, so about 277 s.
                    Dim arrival As String = moment.AddSeconds(Math.Round(left / ((form.GPS_Speed / 3.6 + form.Average_speed / 3.6) / 2))).ToString("HH:mm:ss")
                    shows = shows Or Same(form.Grey_panel_pic.Image, Route_page(form, {"35.9 km/h", "1.86 km", "2.76 km", arrival}))
                Next
                Assert.True(shows)
            End Using
        Finally
            File.Delete(route)
        End Try
    End Sub

    <Fact>
    Public Sub Logging_appends_each_received_sentence_to_the_chosen_file_until_paused()
        Dim log As String = TempFile(".txt")
        Try
            Using form As Form1 = Ui.Start()
                ' MenuItem138 asks for a file, takes the log path, and reports Language(20) after
                ' Language(245).
                Dim shown As List(Of String) = Answering(Sub() form.MenuItem138.PerformClick(), log)
                Assert.Equal({"NMEA " & Form1.Language(245) & ": " & Form1.Language(20)}, Prompts(shown))
                Receive(form, Munich)
                ' Blank lines are dropped before comparing, so only the sentences count.
                Dim logged() As String = File.ReadAllLines(log).Where(Function(l) l <> "").ToArray()
                Assert.Equal(Munich.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries), logged)
                ' The next chunk logs its own sentences, and the last one of the first chunk not again.
                Dim second As String = Fix("123521", "4807.200", "01131.200", "022.4", "545.4")
                ' The second chunk's RMC and GGA follow Munich's two lines, each written once.
                Receive(form, second)
                logged = File.ReadAllLines(log).Where(Function(l) l <> "").ToArray()
                Assert.Equal((Munich & second).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries), logged)
                ' MenuItem173 pauses logging with Language(26). After that, a received fix leaves
                ' the file unchanged.
                shown = Answering(Sub() form.MenuItem173.PerformClick())
                Assert.Equal({"NMEA " & Form1.Language(245) & ": " & Form1.Language(26)}, Prompts(shown))
                Receive(form, Fix("123520", "4807.100", "01131.100", "022.4", "545.4"))
                Assert.Equal(logged, File.ReadAllLines(log).Where(Function(l) l <> "").ToArray())
            End Using
        Finally
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub A_replayed_log_is_decoded_like_live_data_which_it_shuts_out_until_it_ends()
        Dim log As String = TempFile(".txt")
        ' The first 600 characters a tick feeds end inside the GPRMC sentence.
        File.WriteAllText(log, New String(" "c, 560) & Munich)
        Try
            Using form As Form1 = Ui.Start()
                ' MenuItem172 replays the chosen log. The port stays closed and Stop_butt is
                ' shown.
                Dim shown As List(Of String) = Answering(Sub() form.MenuItem172.PerformClick(), log)
                Assert.Equal({"NMEA " & Form1.Language(224) & ": " & Form1.Language(20)}, Prompts(shown))
                Assert.False(form.objParser.PortEnabled)
                Assert.True(form.Stop_butt.Visible)
                ' A live fix during replay is not taken in, so GPRMC_poi stays -1.
                Receive(form, Fix("123520", "0000.000", "00000.000", "000.0", "0"))
                Assert.Equal(-1, form.GPRMC_poi)
                ' The 560 spaces put the first "$" at position 560, so the first 600-character
                ' chunk ends inside GPRMC. The second tick completes it, after which
                ' From_Last_Sentence holds no leftover.
                Tick(form, "Timer8")
                Tick(form, "Timer8")
                Assert.Equal("", form.From_Last_Sentence)
                Tick(form, "Timer1")
                ' Timer1 decodes the replayed text as it would live data, with the altitude 545.4
                ' taken from the GGA.
                Assert.Equal(48.1173, Form1.GPS_Lat, 6)
                Assert.Equal(11.516667, Form1.GPS_Lon, 6)
                Assert.Equal(22.4 * 1.852, form.GPS_Speed, 6)
                Assert.Equal(545.4, form.GPS_Alt, 6)
                ' A third tick finds the file at its end. It shows Language(224) with
                ' Language(26), stops Timer1 and brings Start_butt back.
                shown = Answering(Sub() Tick(form, "Timer8"))
                Assert.Equal({"NMEA " & Form1.Language(224) & ": " & Form1.Language(26)}, Prompts(shown))
                Assert.False(form.Timer1.Enabled)
                Assert.True(form.Start_butt.Visible)
            End Using
            ' A log of one sentence: the chunk's only "$" is its first character.
            File.WriteAllText(log, Nmea("GPRMC,123600,A,4807.500,N,01131.500,E,010.0,084.4,230394,003.1,W"))
            Using form As Form1 = Ui.Start()
                Answering(Sub() form.MenuItem172.PerformClick(), log)
                Tick(form, "Timer8")
                ' A single tick takes the whole sentence, so nothing is carried over.
                Assert.Equal("", form.From_Last_Logged_Sentence)
                Tick(form, "Timer1")
                ' 4807.500 is 48 + 7.5/60 = 48.125, and 01131.500 is 11 + 31.5/60 = 11.525.
                Assert.Equal(48.125, Form1.GPS_Lat, 6)
                Assert.Equal(11.525, Form1.GPS_Lon, 6)
            End Using
        Finally
            File.Delete(log)
        End Try
    End Sub

End Class
