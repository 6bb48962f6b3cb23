Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Threading

''' <summary>Rules of the shared helpers (coordinates, distances, time stamps, map rotation), checked through the form's code that relies on them.</summary>
Public Class MathTests

    <Fact>
    Public Sub Each_Fill_Target_layout_is_read_back_by_OK_Target_Click_in_a_comma_culture()
        ' Form1.Language is shared between tests, so the array is created only when no earlier
        ' test made it, and just the two entries the warning reads are set, which makes the
        ' expected message text known.
        If Form1.Language Is Nothing Then Form1.Language = New String(300) {}
        Form1.Language(101) = "Invalid coordinates." : Form1.Language(102) = "Warning"
        ' The culture is saved and replaced with German, whose decimal separator is a comma, so
        ' each fill method must write text that OK_Target_Click parses back under that same
        ' culture; Finally restores the culture even when an assertion fails.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Using form As New Form1()
                form.TextBox3 = New TextBox : form.TextBox4 = New TextBox : form.TextBox5 = New TextBox
                form.TextBox8 = New TextBox : form.TextBox7 = New TextBox : form.TextBox6 = New TextBox
                form.ListView1 = New ListView
                ' The latitude is out of range on purpose: OK_Target_Click then keeps what it parsed in
                ' Target_Lat/Lon and stops at its warning. The longitude needs the "-" on "-0".
                For Each fill As Action(Of Double, Double) In New Action(Of Double, Double)() {AddressOf form.Fill_Target, AddressOf form.Fill_Target_Short, AddressOf form.Fill_Target_Deg}
                    ' Each layout gets the same point, and the round trip must keep both values
                    ' within 0.000002 degrees, as the ranges below check; 100.9999999 must come
                    ' back close to 101.
                    fill(100.9999999, -0.123456)
                    ' Exactly one message is expected, built from Language(101) and Language(102).
                    Assert.Equal({"Invalid coordinates.|Warning"}, Answering(Sub() Invoke(form, "OK_Target_Click", Nothing, EventArgs.Empty)))
                    Assert.InRange(form.Target_Lat, 100.999998, 101.000002)
                    Assert.InRange(form.Target_Lon, -0.123458, -0.123454)
                Next
            End Using
            ' The label rounds once on the total, as Fill_Target does, so the seconds carry.
            Assert.Equal("S 101°00'00,00""", Form1.Long_Format(-100.9999999, 1, 0))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Average_speed_stays_kmh_while_GPS_Distance_gives_metres_or_feet()
        ' Form1.Unit is shared, so Finally puts it back to 0 for the tests that follow.
        Try
            For Each u As Byte In {0, 1, 2}
                Form1.Unit = u
                Using form As New Form1()
                    ' One degree of latitude in an hour.
                    Dim t(2) As Track_data
                    ' The two rec_date values are 3600 apart, so the leg takes one hour.
                    t(1).lat = 47 : t(1).lon = 19 : t(1).rec_date = 1000000000
                    t(2).lat = 48 : t(2).lon = 19 : t(2).rec_date = 1000003600
                    SetField(form, "T_positions", t)
                    form.t_max = 2
                    Invoke(form, "Track_Length_Calc")
                    Invoke(form, "Average_Speed_Calc")
                    ' One degree of latitude is 111194.93 m in unit 0; in units 1 and 2 the length
                    ' is 364812.75, which is 111194.93 / 0.3048, so feet. The speed stays 111.19
                    ' km/h in every unit.
                    Assert.Equal(If(u = 0, 111194.93, 364812.75), form.Track_length, 6)
                    Assert.Equal(111.19, Math.Round(form.Average_speed, 2))
                End Using
            Next
        Finally
            Form1.Unit = 0
        End Try
    End Sub

    <Fact>
    Public Sub Map_settings_calibration_is_catalogued_by_ProcessDirectory_once()
        If Form1.Decimal_digit Is Nothing Then Form1.Decimal_digit = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' A GUID in the folder name keeps runs apart, and the map sits in a subfolder, so
        ' ProcessDirectory has to descend to find it; Finally deletes the whole tree.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "BrabeNexMaps" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub"))
        Try
            Using form As New Form1()
                form.MenuItem3 = New MenuItem : form.MenuItem70 = New MenuItem : form.MenuItem71 = New MenuItem
                form.MenuItem91 = New MenuItem : form.MenuItem96 = New MenuItem : form.MenuItem97 = New MenuItem
                form.MenuItem112 = New MenuItem
                form.Map_fname = IO.Path.Combine(folder, "sub", "city.jpg")
                ' Worked numbers: Set1 and Set2 are 200 px and 2° of longitude apart, so 0.01° per
                ' pixel, which gives 4° across the 400 px width; they are 400 px and 1° of
                ' latitude apart, so 0.0025° per pixel, which gives 0.75° down the 300 px height.
                form.Map_scale = 2 : form.Map_width = 400 : form.Map_height = 300
                form.Set1_x = 100 : form.Set1_y = 200 : form.Set1_lon = 10 : form.Set1_lat = 45
                form.Set2_x = 300 : form.Set2_y = 600 : form.Set2_lon = 12 : form.Set2_lat = 44
                form.Map_settings() ' writes sub/city.gmi
                ' The directory is scanned twice and the count must still be 1, so a second pass
                ' must not add the same map again.
                form.ProcessDirectory(folder)
                form.ProcessDirectory(folder)
                Assert.Equal(1, form.Available_maps_num)
                Assert.Equal(form.Map_fname, form.Available_maps_name(0))
                ' The reference point is the upper-left corner: it gives lon_min and lat_max, and
                ' the spans worked out above give the other two edges.
                Assert.Equal(form.Map_lon_ref, form.Available_maps_lon_min(0), 9)
                Assert.Equal(form.Map_lat_ref, form.Available_maps_lat_max(0), 9)
                Assert.Equal(form.Map_lon_ref + 4, form.Available_maps_lon_max(0), 9)
                Assert.Equal(form.Map_lat_ref - 0.75, form.Available_maps_lat_min(0), 9)
                Assert.Equal(form.Pix_x_2_Lon / 2, form.Available_maps_scale(0), 9)
            End Using
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Rotation_turns_heading_up_about_the_map_centre_and_De_Rotated_undoes_it()
        Using form As New Form1()
            ' A 240 by 268 box puts the centre at (120, 134).
            form.Map_Base = New PictureBox With {.Width = 240, .Height = 268}
            ' With no angle set, points pass through unchanged.
            Assert.Equal(17.0, form.Rotated_x(17, 230))
            Assert.Equal(230.0, form.De_Rotated_y(17, 230))
            form.Map_rotate_angle = 90 ' heading east: east is at the top
            ' At 90°, the point 10 px right of the centre ends up 10 px above it, at (120, 124).
            Assert.Equal(120.0, form.Rotated_x(130, 134), 9)
            Assert.Equal(124.0, form.Rotated_y(130, 134), 9)
            ' For any angle, De_Rotated_x and De_Rotated_y must invert the rotation to nine
            ' decimals.
            form.Map_rotate_angle = 37
            Dim x As Double = form.Rotated_x(17, 230), y As Double = form.Rotated_y(17, 230)
            Assert.Equal(17.0, form.De_Rotated_x(x, y), 9)
            Assert.Equal(230.0, form.De_Rotated_y(x, y), 9)
        End Using
    End Sub

    <Fact>
    Public Sub Time_stamps_are_UTC_epoch_seconds_and_their_text_reads_back()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The date separator of this culture differs from the stamp text, so the checks below show
        ' that the text does not follow the current culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("hu-HU") ' date separator ". "
        Try
            ' The date's wall clock is taken as UTC, not as local time.
            Dim ts As Long = Form1.Date_to_TS(New Date(2006, 7, 13, 15, 38, 35))
            Assert.Equal(1152805115L, ts)
            ' Now is read before UtcNow, so its stamp may lag by up to two seconds but never lead;
            ' a local date must therefore convert to the same instant as UTC.
            Assert.InRange(Form1.Date_to_TS(Now) - Form1.Date_to_TS(Date.UtcNow), -2L, 0L)
            Dim text As String = Form1.TS_to_Date(ts, False)
            Assert.Equal("2006-07-13 15:38:35", text)
            ' As the .trk and GPX readers take date text back, and as Form1.MapOpenAndTap.vb splits it.
            Assert.Equal(ts, Form1.Date_to_TS(Convert.ToDateTime(text)))
            ' True gives local time; only the part after the first space, the time, is compared.
            Dim local As String = Form1.TS_to_Date(ts, True)
            Assert.Equal(New Date(2006, 7, 13, 15, 38, 35, DateTimeKind.Utc).ToLocalTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), local.Substring(local.IndexOf(" ") + 1))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
