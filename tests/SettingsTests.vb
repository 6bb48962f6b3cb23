Imports System.IO
Imports System.Drawing

''' <summary>
''' Settings restored at start (BrabeNex.ini, wp_types.txt), partners, units, coordinate format,
''' averaging, track log switch, language, help and About.
''' </summary>
Public Class SettingsTests

    ' BrabeNex.ini as the load code reads it, one value per line: the built-in defaults.
    Private Shared ReadOnly Defaults() As String = {"1", "4800", "1", "0", "0", "0", "Please open first...", "1", "1", "",
        "-15000", "-15000", "0", "1", "1", "1", "1", "1", "language_eng.txt", "0", "0", "0", "0", "1", "2", "1", "0", "0",
        "1", "1", "1", "1", "/", "0", "0", "1"}

    ''' <summary>Runs action with the given files beside the program; what was there before comes back after.</summary>
    Private Shared Sub With_app_files(ByVal files As Dictionary(Of String, String), ByVal action As Action)
        ' Bytes of files already there are kept, so that Finally can write them back; files that
        ' did not exist are deleted afterwards.
        Dim saved As New Dictionary(Of String, Byte())
        For Each name As String In files.Keys
            ' GetAppPath is where the start-up code reads these files from.
            Dim file_path As String = Path.Combine(Form1.GetAppPath(), name)
            If File.Exists(file_path) Then saved(name) = File.ReadAllBytes(file_path)
            File.WriteAllText(file_path, files(name))
        Next
        Try
            ' Finally restores the files even when an assertion inside the action fails.
            action()
        Finally
            For Each name As String In files.Keys
                Dim file_path As String = Path.Combine(Form1.GetAppPath(), name)
                If saved.ContainsKey(name) Then File.WriteAllBytes(file_path, saved(name)) Else File.Delete(file_path)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Ini takes pairs of a one-based line number and its new text, and applies them to a copy of
    ''' Defaults, so the shared array never changes; for example, Ini(4, "2") replaces the fourth
    ''' value. An odd count of arguments fails at changes(i + 1).
    ''' </summary>
    Private Shared Function Ini(ByVal ParamArray changes() As Object) As String
        Dim lines() As String = CType(Defaults.Clone(), String())
        For i As Integer = 0 To changes.Length - 1 Step 2
            lines(CInt(changes(i)) - 1) = CStr(changes(i + 1))
        Next
        ' One value per line, with LF endings and a final LF.
        Return String.Join(vbLf, lines) & vbLf
    End Function

    ''' <summary>A GPRMC fix from the receiver, decoded by the GPS loop.</summary>
    Private Shared Sub Fix(ByVal form As Form1, ByVal lat As String, ByVal knots As String)
        ' Only the latitude, in ddmm.mmm north, and the speed in knots vary; the time, the status
        ' A, the east longitude and the course 90.0 are fixed.
        form.Add_Sentence_GPRMC("GPRMC,120000,A," & lat & ",N,01903.000,E," & knots & ",90.0,150624,,*00")
        ' Calling Timer1_Tick directly processes the added sentence at once, without waiting for
        ' the timer.
        Invoke(form, "Timer1_Tick", Nothing, EventArgs.Empty)
    End Sub

#Region "Start and restore settings"

    <Fact>
    Public Sub Start_restores_the_saved_settings_and_waypoint_types()
        Dim map_folder As String = Path.GetTempPath()
        Dim files As New Dictionary(Of String, String) From {
            {"BrabeNex.ini", Ini(4, "2", 6, "2", 16, "0", 19, "language_dan.txt", 21, "3", 25, "4", 26, "0", 33, map_folder)},
            {"wp_types.txt", "Cache" & vbLf & "Summit" & vbLf}}
        With_app_files(files,
            Sub()
                Using form As Form1 = Ui.Start()
                    Try
                        Assert.True(form.MenuItem58.Checked) ' ft / n.mile / knot
                        Assert.False(form.MenuItem33.Checked)
                        Assert.True(form.MenuItem68.Checked) ' degrees
                        Assert.False(form.MenuItem56.Checked) ' averaging off
                        Assert.False(form.MenuItem143.Checked) ' track log off
                        Assert.True(form.MenuItem82.Checked)
                        Assert.Equal(5000, form.Timer2.Interval)
                        Assert.True(form.MenuItem135.Checked)
                        Assert.Equal(60000, form.Timer3.Interval)
                        Assert.True(form.MenuItem167.Checked)
                        Assert.False(form.MenuItem7.Checked)
                        Assert.Equal("Kort", form.MenuItem66.Text)
                        Assert.Equal(New Object() {"Cache", "Summit"}, form.ComboBox4.Items.Cast(Of Object).ToArray())
                        ' Clicking MenuItem166 shows the restored map folder in Label29.
                        form.MenuItem166.PerformClick()
                        Assert.Equal(map_folder, form.Label29.Text)
                    Finally
                        ' The language texts live in the shared Form1.Language, so English is
                        ' reloaded for the later tests, which expect English text.
                        form.Lang_file = "language_eng.txt"
                        form.Lang_Load()
                    End Try
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub One_unreadable_ini_value_brings_back_every_default_and_no_type_file_the_default_types()
        ' Line 4 (Unit 2) is read before the bad line 18 (Map_scale), yet falls back too.
        With_app_files(New Dictionary(Of String, String) From {{"BrabeNex.ini", Ini(4, "2", 18, "big")}},
            Sub()
                Using form As Form1 = Ui.Start()
                    ' One bad value makes every setting fall back: metres, English and a Timer2
                    ' interval of 1000 ms.
                    Assert.True(form.MenuItem33.Checked)
                    Assert.False(form.MenuItem58.Checked)
                    Assert.True(form.MenuItem7.Checked)
                    Assert.Equal(1000, form.Timer2.Interval)
                    ' No wp_types.txt is written here, and the list must hold these six types in
                    ' this order.
                    Assert.Equal(New Object() {"Waypoint", "Geocache", "Trackpoint", "Routepoint", "Home", "Hotel"}, form.ComboBox4.Items.Cast(Of Object).ToArray())
                End Using
            End Sub)
    End Sub

#End Region

#Region "Partners"

    <Fact>
    Public Sub Partners_held_in_P_positions_are_listed_and_shown_with_speed_and_heading()
        Using form As Form1 = Ui.Start()
            ' Arrays are references, so editing the elements returned by Field changes the
            ' partners the form itself shows.
            Dim partners() As Partner_data = CType(Field(form, "P_positions"), Partner_data())
            partners(1).name = "Anna" : partners(1).lat = 47.5 : partners(1).lon = 19.05
            partners(1).alt = 120 : partners(1).speed = 18.52 : partners(1).heading = 90
            ' One partner, held at index 1.
            form.p_max = 1
            form.MenuItem31.PerformClick()
            form.ComboBox2.SelectedIndex = 2 ' Partners
            Assert.Equal("Anna", form.ListView1.Items(0).SubItems(1).Text)
            form.ListView1.Items(0).Selected = True
            Click(form.OK_View)
            Assert.Equal("Anna", form.Label10.Text)
            Assert.Equal("120 m", form.Label7.Text)
            ' 18.52 km/h is 10 knots; ToString gives the current culture's decimal separator.
            Assert.Equal((18.52).ToString() & " km/h", form.Label26.Text)
            Assert.Equal("90°", form.Label28.Text)
            ' Edit on a partner shows the speed and heading that Label25 and Label27 then name.
            Click(form.Pos_view_back)
            ' The values change after the first view, and Modify must show the new ones, so it
            ' reads the array at click time.
            partners(1).speed = 37.04 : partners(1).heading = 180
            form.ListView1.Items(0).Selected = True
            Invoke(form, "Modify_butt_Click", Nothing, EventArgs.Empty)
            Assert.Equal({Form1.Language(168) & ":", Form1.Language(166) & ":"}, {form.Label25.Text, form.Label27.Text})
            ' Speed and heading are shown, and ComboBox4, which holds waypoint types, is hidden
            ' for a partner.
            Assert.Equal({True, True, False}, {form.Label26.Visible, form.Label28.Visible, form.ComboBox4.Visible})
            Assert.Equal((37.04).ToString() & " km/h", form.Label26.Text)
            Assert.Equal("180°", form.Label28.Text)
        End Using
    End Sub

#End Region

#Region "Units, coordinate format, averaging"

    <Fact>
    Public Sub Each_coordinate_format_rewrites_the_target_boxes_and_the_position_screen_shown()
        Using form As Form1 = Ui.Start()
            form.MenuItem36.PerformClick()
            ' 47°30'36" is 47.51°, and -19°3'0" is -19.05°, since the sign on the degrees covers
            ' the whole value.
            form.TextBox3.Text = "47" : form.TextBox4.Text = "30" : form.TextBox5.Text = "36"
            form.TextBox8.Text = "-19" : form.TextBox7.Text = "3" : form.TextBox6.Text = "0"
            form.MenuItem68.PerformClick()
            Assert.True(form.MenuItem68.Checked)
            Assert.False(form.MenuItem48.Checked)
            Assert.Equal((47.51).ToString(), form.TextBox3.Text)
            Assert.Equal((-19.05).ToString(), form.TextBox8.Text)
            Assert.False(form.TextBox4.Visible)
            form.MenuItem49.PerformClick()
            ' In degrees and minutes, 0.51° is 30.6'.
            Assert.Equal("47 " & (30.6).ToString(), form.TextBox3.Text & " " & form.TextBox4.Text)
            Assert.Equal("-19 3", form.TextBox8.Text & " " & form.TextBox7.Text)
            Assert.False(form.TextBox5.Visible)
            form.MenuItem48.PerformClick()
            ' Going back to degrees, minutes and seconds restores the text first typed.
            Assert.Equal("47 30 36 -19 3 0", String.Join(" ", form.TextBox3.Text, form.TextBox4.Text, form.TextBox5.Text, form.TextBox8.Text, form.TextBox7.Text, form.TextBox6.Text))
            Assert.True(form.TextBox5.Visible)
            ' The open position screen follows the format too.
            Fix(form, "4730.600", "0")
            form.MenuItem67.PerformClick()
            form.MenuItem68.PerformClick()
            Assert.Equal(Form1.Short_Format_Deg(47.51, 1, 0), form.Label5.Text)
            form.MenuItem48.PerformClick()
            Assert.Equal(Form1.Long_Format(47.51, 1, 0), form.Label5.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Units_convert_the_altitude_typed_only_between_metres_and_feet()
        Using form As Form1 = Ui.Start()
            form.MenuItem65.PerformClick() ' add a waypoint
            Assert.Equal("m", form.Label13.Text)
            form.TextBox9.Text = "100"
            form.MenuItem34.PerformClick()
            Assert.Equal("ft", form.Label13.Text)
            ' 100 m is 100 / 0.3048 = 328.08399 ft.
            Assert.Equal(328.08399, CDbl(form.TextBox9.Text), 6)
            form.MenuItem58.PerformClick() ' feet already: no second conversion
            Assert.Equal(328.08399, CDbl(form.TextBox9.Text), 6)
            Assert.True(form.MenuItem58.Checked)
            Assert.False(form.MenuItem34.Checked)
            form.MenuItem33.PerformClick()
            Assert.Equal("m", form.Label13.Text)
            ' Switching back to metres turns the feet text into 100 again.
            Assert.Equal(100, CDbl(form.TextBox9.Text), 6)
        End Using
    End Sub

    <Fact>
    Public Sub Averaging_takes_the_mean_of_fixes_while_standing_and_stops_when_switched_off()
        Using form As Form1 = Ui.Start()
            form.GPS_Active = True
            Fix(form, "4700.000", "0.0")
            Fix(form, "4701.000", "0.0")
            ' Two standing fixes at 47°00' and 47°01' average to 47°00.5'.
            Assert.Equal(2, form.Number_of_data)
            Assert.Equal(47 + 0.5 / 60, form.Pos_Lat_Valid, 9)
            Fix(form, "4702.000", "5.0") ' moving: not averaged
            Assert.Equal(2, form.Number_of_data)
            form.MenuItem56.PerformClick()
            Assert.False(form.MenuItem56.Checked)
            Fix(form, "4703.000", "0.0")
            Assert.Equal(2, form.Number_of_data)
            ' Pos_Lat_Valid still holds the earlier mean rather than the 47°03' fix.
            Assert.Equal(47 + 0.5 / 60, form.Pos_Lat_Valid, 9)
        End Using
    End Sub

    <Fact>
    Public Sub Track_log_switched_off_records_no_point()
        Using form As Form1 = Ui.Start()
            form.GPS_Active = True
            ' At 10 knots the fix is moving, so only the log switch decides whether Timer2 records
            ' it.
            Fix(form, "4700.000", "10.0")
            form.MenuItem143.PerformClick()
            Assert.False(form.MenuItem143.Checked)
            Invoke(form, "Timer2_Tick", Nothing, EventArgs.Empty)
            Assert.Equal(0, form.t_max)
            form.MenuItem143.PerformClick()
            Invoke(form, "Timer2_Tick", Nothing, EventArgs.Empty)
            ' With the log on again, one tick records the first point.
            Assert.Equal(1, form.t_max)
        End Using
    End Sub

#End Region

#Region "Language"

    <Fact>
    Public Sub Danish_reloads_the_texts_and_keeps_no_fix_meaning_no_fix()
        Using form As Form1 = Ui.Start()
            Try
                Assert.True(form.MenuItem7.Checked)
                Assert.Equal("Map", form.MenuItem66.Text)
                form.MenuItem167.PerformClick()
                Assert.True(form.MenuItem167.Checked)
                Assert.False(form.MenuItem7.Checked)
                Assert.Equal("Kort", form.MenuItem66.Text)
                Assert.Equal("Mål", form.Label14.Text)
                ' GPS_Fix is reloaded in Danish too, so "no fix" keeps its meaning in the new
                ' language.
                Assert.Equal("Intet fix", Field(form, "GPS_Fix"))
                form.MenuItem31.PerformClick()
                Assert.Equal("Punktliste", form.Label12.Text)
            Finally
                ' Finally switches back to English, because the texts are shared with the other
                ' tests.
                form.MenuItem7.PerformClick()
            End Try
            Assert.True(form.MenuItem7.Checked)
            Assert.False(form.MenuItem167.Checked)
            Assert.Equal("Map", form.MenuItem66.Text)
        End Using
    End Sub

#End Region

#Region "Help and About"

    <Fact>
    Public Sub About_shows_the_registration_state_and_a_tap_returns_to_the_main_screen()
        Using form As Form1 = Ui.Start()
            form.MenuItem42.PerformClick()
            Assert.True(form.About_screen.Visible)
            Assert.False(form.Main_menu.Visible)
            ' Reg_Info wrote "DEMO mode!" and the ID in dark blue on the white bottom strip.
            Dim about As Bitmap = CType(form.About_screen.Image, Bitmap)
            Dim inked As Integer = 0
            For x As Integer = 0 To about.Width - 1
                ' The bottom 30 rows are scanned, counting pixels whose blue exceeds red by more
                ' than 40; over 50 of them means text was drawn, and a white bottom-right pixel
                ' shows the strip itself.
                For y As Integer = about.Height - 30 To about.Height - 1
                    Dim c As Color = about.GetPixel(x, y)
                    If c.B > c.R + 40 Then inked += 1
                Next
            Next
            Assert.True(inked > 50, inked.ToString())
            Assert.Equal(Color.White.ToArgb(), about.GetPixel(about.Width - 1, about.Height - 1).ToArgb())
            Click(form.About_screen)
            Assert.False(form.About_screen.Visible)
            Assert.True(form.Main_menu.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Help_asks_the_browser_for_help_htm_beside_the_program()
        ' A stand-in "iexplore.exe" first on PATH notes what it was asked to open, so no real
        ' browser starts.
        Dim folder As String = Ui.TempFile("")
        Dim noted As String = Path.Combine(folder, "opened.txt")
        Dim old_path As String = Environment.GetEnvironmentVariable("PATH")
        Directory.CreateDirectory(folder)
        ' The script writes its arguments into opened.txt, with no newline.
        File.WriteAllText(Path.Combine(folder, "iexplore.exe"), "#!/bin/sh" & vbLf & "printf '%s' ""$@"" > '" & noted & "'" & vbLf)
        ' WaitForExit makes sure the script is executable before the form can run it.
        Diagnostics.Process.Start("chmod", "+x '" & Path.Combine(folder, "iexplore.exe") & "'").WaitForExit()
        ' The folder goes first, with the ":" separator, so this script is found before any other
        ' of that name.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & old_path)
        Try
            Using form As Form1 = Ui.Start()
                form.MenuItem46.PerformClick()
                ' The browser starts as a separate process, so this polls for up to 100 × 50 ms =
                ' 5 s.
                For i As Integer = 1 To 100
                    If File.Exists(noted) AndAlso File.ReadAllText(noted) <> "" Then Exit For
                    Threading.Thread.Sleep(50)
                Next
                Dim opened As String = File.ReadAllText(noted).TrimEnd()
                Assert.Equal(Path.Combine(Form1.GetAppPath(), "help.htm"), opened)
                Assert.True(File.Exists(opened))
            End Using
        Finally
            ' PATH is restored and the folder removed even when the test fails.
            Environment.SetEnvironmentVariable("PATH", old_path)
            Directory.Delete(folder, True)
        End Try
    End Sub

#End Region

End Class
