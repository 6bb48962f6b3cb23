' Handles the main form's menu and timer events for routes and NMEA replay. A trk file's points
' are appended to the route array R_positions, and a gpx file is passed to
' Parse_routepoints_from_gpx; the trk loader keeps the filled count r_max and the capacity
' R_dim_max in step, and the route list and map are redrawn afterwards. Replay reads a whole NMEA
' file into NMEA_logged_string. Timer8 then hands it out in 600-character slices, splits each
' slice into sentences for the Add_Sentence_ routines, and carries an unfinished sentence to the
' next tick. Starting, pausing with MenuItem173, and stopping with MenuItem174 or at end of file
' each set NMEA_active, the timers and the sentence pointers together.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Highest index the trk loader may fill in R_positions. When r_max reaches one below it, the
    ''' array is grown and this value is raised by one.
    ''' </summary>
    Public R_dim_max As Object
    ''' <summary>
    ''' Tail of the previous Timer8 slice that starts at its last "$" but has no "*" yet. It is put
    ''' in front of the next slice, so a sentence cut at a 600-character boundary is parsed whole.
    ''' </summary>
    Public From_Last_Logged_Sentence As String
    ''' <summary>
    ''' Unread part of the replay file. Timer8 removes up to 600 characters from its front on each
    ''' tick and ends the replay when it is empty.
    ''' </summary>
    Public NMEA_logged_string As String

    ' language

#Region " Menu Items "

    ''' <summary>
    ''' Loads route points from the file picked in OpenFileDialog6 once the user answers Yes to the
    ''' Language(221) question. r_max is not reset, so trk points follow the ones already stored.
    ''' Any other extension loads nothing but still reaches the map and rc redraws below.
    ''' </summary>
    Private Sub MenuItem161_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem161.Click
        If OpenFileDialog6.ShowDialog() = DialogResult.OK Then
            Dim answer As MsgBoxResult = MsgBox(Language(221), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Language(115))
            If answer = MsgBoxResult.Yes Then
                Dim line As String
                Dim reader As StreamReader = Nothing
                Dim fields() As String
                Dim bearing1, bearing2, segmentDist As Double
                Dim listVisible As Boolean
                ' trk lines are separated by semicolons and hold latitude, longitude, altitude,
                ' speed, then a time stamp given either as a whole number or as date text.
                If OpenFileDialog6.FileName.ToLower().EndsWith("trk") Then
                    Try
                        reader = New StreamReader(OpenFileDialog6.FileName)
                        ' The first line is read and thrown away, so it is never parsed as a
                        ' point, and the second too if the first contains "GPS".
                        line = reader.ReadLine()
                        If line.IndexOf("GPS") > -1 Then line = reader.ReadLine()
                        Do
                            line = reader.ReadLine()
                            If Not line Is Nothing Then
                                fields = line.Split(";"c)
                                ' Clearing sets r_max to 0 and the first point lands in slot 1, so
                                ' r_max > 2 means at least three points are stored. The middle one
                                ' of the last three, slot r_max - 1, may then be dropped before
                                ' the new line is stored.
                                If r_max > 2 Then
                                    ' Initial great-circle bearing in degrees, rounded to whole
                                    ' degrees and within -180..180, from point r_max - 2 to r_max
                                    ' - 1. The negated sine of lon1 - lon2 equals the usual sine
                                    ' of lon2 - lon1. For example, a point due east along the
                                    ' equator gives 90. The next line computes the following leg,
                                    ' r_max - 1 to r_max.
                                    bearing1 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(R_positions(r_max - 2).lon - R_positions(r_max - 1).lon)) * Math.Cos(ToRadians(R_positions(r_max - 1).lat)), Math.Cos(ToRadians(R_positions(r_max - 2).lat)) * Math.Sin(ToRadians(R_positions(r_max - 1).lat)) - Math.Sin(ToRadians(R_positions(r_max - 2).lat)) * Math.Cos(ToRadians(R_positions(r_max - 1).lat)) * Math.Cos(ToRadians(R_positions(r_max - 2).lon - R_positions(r_max - 1).lon))) * 180 / Math.PI, 0)
                                    bearing2 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(R_positions(r_max - 1).lon - R_positions(r_max).lon)) * Math.Cos(ToRadians(R_positions(r_max).lat)), Math.Cos(ToRadians(R_positions(r_max - 1).lat)) * Math.Sin(ToRadians(R_positions(r_max).lat)) - Math.Sin(ToRadians(R_positions(r_max - 1).lat)) * Math.Cos(ToRadians(R_positions(r_max).lat)) * Math.Cos(ToRadians(R_positions(r_max - 1).lon - R_positions(r_max).lon))) * 180 / Math.PI, 0)
                                    ' Only the first of the two legs is measured. When Unit is 1
                                    ' its length is divided by 3.2808399 before being compared
                                    ' with 25.
                                    segmentDist = GPS_Distance(R_positions(r_max - 2).lat, R_positions(r_max - 2).lon, R_positions(r_max - 1).lat, R_positions(r_max - 1).lon)
                                    If Unit = 1 Then
                                        segmentDist = segmentDist / 3.2808399
                                    End If
                                    ' And binds tighter than Or, so this reads as (bearing change
                                    ' under 15 and speed change under 25) or segment under 25. For
                                    ' example, bearings 40 and 52 with speeds 30 and 45 merge. So
                                    ' do any two bearings when the segment is 20 long. The change is
                                    ' taken around the circle, so 179 and -179 are 2 apart.
                                    If Math.Abs(Math.IEEERemainder(bearing1 - bearing2, 360)) < 15 And Math.Abs(R_positions(r_max - 2).speed - R_positions(r_max - 1).speed) < 25 Or segmentDist < 25 Then
                                        ' Merge: the newest point moves into the middle slot,
                                        ' overwriting it, and is renamed for its new index. r_max
                                        ' is not raised, so the line being read then overwrites
                                        ' slot r_max. Example: with points 1..5, point 4 is
                                        ' dropped, point 5 becomes 4, and the new line is stored
                                        ' as 5.
                                        R_positions(r_max - 1) = R_positions(r_max)
                                        R_positions(r_max - 1).name = Language(171) & " (" & (r_max - 1).ToString() & ")"
                                    Else
                                        ' Growth by one slot when r_max is one below R_dim_max.
                                        ' For example, R_dim_max 50 and r_max 49 give an upper
                                        ' bound of 51, R_dim_max 51 and r_max 50, so slot r_max
                                        ' exists before it is written.
                                        If r_max = R_dim_max - 1 Then
                                            ReDim Preserve R_positions(R_dim_max + 1)
                                            R_dim_max = R_dim_max + 1
                                        End If
                                        r_max = r_max + 1
                                    End If
                                Else
                                    ' Same growth step, taken while fewer than three points are
                                    ' stored.
                                    If r_max = R_dim_max - 1 Then
                                        ReDim Preserve R_positions(R_dim_max + 1)
                                        R_dim_max = R_dim_max + 1
                                    End If
                                    r_max = r_max + 1
                                End If
                                R_positions(r_max).lat = Convert.ToDouble(fields(0).Replace(".", Decimal_digit))
                                R_positions(r_max).lon = Convert.ToDouble(fields(1).Replace(".", Decimal_digit))
                                R_positions(r_max).alt = Convert.ToDouble(fields(2).Replace(".", Decimal_digit))
                                R_positions(r_max).speed = Convert.ToDouble(fields(3).Replace(".", Decimal_digit))
                                ' Each trk point is stored with type "Routepoint", description
                                ' "Trackpoint", and a Language(171) name numbered by its slot.
                                R_positions(r_max).type = "Routepoint"
                                R_positions(r_max).name = Language(171) & " (" & r_max.ToString() & ")"
                                R_positions(r_max).desc = "Trackpoint"
                                ' A whole number is stored as the time stamp as it is. Otherwise
                                ' the field is parsed as a date and converted with Date_to_TS. If
                                ' that also fails, or field 4 is missing, the exception reaches
                                ' the outer Catch.
                                Try
                                    R_positions(r_max).rec_date = Convert.ToInt64(fields(4))
                                Catch ex As Exception
                                    R_positions(r_max).rec_date = Date_to_TS(Convert.ToDateTime(fields(4)))
                                End Try
                            End If
                        Loop While Not line Is Nothing
                        reader.Close()
                    Catch ex As Exception
                        ' A line that fails to parse adds no point: slot r_max, which it was being
                        ' read into, is dropped. The points before it stay, and the error is shown.
                        If Not line Is Nothing Then r_max = r_max - 1
                        If Not reader Is Nothing Then reader.Close()
                        MsgBox(ex.Message)
                    End Try
                    ' The list is reloaded only when active_wp_type is 4, the type whose context
                    ' menu depends on r_max. Its Visible state is saved and restored around
                    ' ListView1_upload.
                    If active_wp_type = 4 Then
                        listVisible = ListView1.Visible
                        ListView1_upload()
                        ListView1.Visible = listVisible
                    End If
                End If
                If OpenFileDialog6.FileName.ToLower().EndsWith("gpx") Then
                    ' Parsing of gpx files is left entirely to Parse_routepoints_from_gpx, which
                    ' is given ProgressBar2 and the value 1.
                    Parse_routepoints_from_gpx(ProgressBar2, OpenFileDialog6.FileName, 1)
                    If active_wp_type = 4 Then
                        listVisible = ListView1.Visible
                        ListView1_upload()
                        ListView1.Visible = listVisible
                    End If
                End If
                If Map_Base.Visible Then
                    Display_Map()
                End If
                ' Display_rc runs only while Label14's caption is Language(218) and Language(200)
                ' joined by a space.
                If Label14.Text = Language(218) & " " & Language(200) Then
                    Display_rc()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the 1-second track interval: all interval items are unchecked and this one is
    ''' checked, Timer2 is set to 1000 ms and Tr_interval to 0. With more than two track points, the
    ''' user may then run Track_simplify.
    ''' </summary>
    Private Sub MenuItem162_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem162.Click
        track_int_menu_clear()
        MenuItem162.Checked = True
        Timer2.Interval = 1000
        Tr_interval = 0
        If t_max > 2 Then
            Dim answer As MsgBoxResult = MsgBox(Language(225), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Language(115))
            If answer = MsgBoxResult.Yes Then
                Track_simplify()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every track-interval menu item so that the caller can check exactly one.
    ''' </summary>
    Public Sub track_int_menu_clear()
        MenuItem162.Checked = False
        MenuItem80.Checked = False
        MenuItem81.Checked = False
        MenuItem82.Checked = False
        MenuItem87.Checked = False
        MenuItem88.Checked = False
        MenuItem89.Checked = False
        MenuItem90.Checked = False
    End Sub

    ''' <summary>
    ''' Clears the route by setting r_max to 0. The entries of R_positions are left in place and are
    ''' overwritten from slot 1 by the next trk load.
    ''' </summary>
    Private Sub MenuItem163_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem163.Click
        Dim answer As MsgBoxResult = MsgBox(Language(221), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Language(115))
        If answer = MsgBoxResult.Yes Then
            r_max = 0
            If active_wp_type = 4 Then
                Dim listVisible As Boolean = ListView1.Visible
                ListView1_upload()
                ListView1.Visible = listVisible
            End If
            If Map_Base.Visible Then
                Display_Map()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the add-point panel for both MenuItem147 and MenuItem164, the second of which appears
    ''' on the type-4 context menu. All seven coordinate boxes start at 0. They are filled from the
    ''' current position only when GPS_Active is set and there is either data or a fix other than
    ''' Language(89), the text every reset in this file assigns to GPS_Fix.
    ''' </summary>
    Private Sub MenuItem147_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem147.Click, MenuItem164.Click
        Get_pos_in_progress = False
        Hide_All(False)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Label12.Text = Language(219)
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"
        Redraw_pos_box()
        If (GPS_Fix <> Language(89) Or Number_of_data > 0) And GPS_Active Then
            ' With fewer than three data items, the raw GPS_Lat, GPS_Lon and GPS_Alt replace the
            ' Pos_*_Valid values before the boxes are filled.
            If Number_of_data < 3 Then
                Pos_Lat_Valid = GPS_Lat
                Pos_Lon_Valid = GPS_Lon
                Pos_Alt_Valid = GPS_Alt
            End If
            ' Datum_f picks the coordinate format: 0 uses Fill_Target, 1 uses Fill_Target_Short,
            ' and any other value uses Fill_Target_Deg.
            If Datum_f = 0 Then
                Fill_Target(Pos_Lat_Valid, Pos_Lon_Valid)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Pos_Lat_Valid, Pos_Lon_Valid)
            Else
                Fill_Target_Deg(Pos_Lat_Valid, Pos_Lon_Valid)
            End If
        End If
        If Unit = 0 Then
            Label13.Text = "m"
        Else
            Label13.Text = "ft"
        End If
        If Unit = 0 Then
            ' Altitude is shown as it is when Unit is 0; otherwise it is multiplied by 3.2808399,
            ' so 100 becomes 328.08. This matches the unit set in Label13 above.
            TextBox9.Text = Math.Round(Pos_Alt_Valid, 2).ToString()
        Else
            TextBox9.Text = Math.Round(Pos_Alt_Valid * 3.2808399, 2).ToString()
        End If
        Label13.Visible = True
        Label12.Visible = True
        Label1.Visible = True
        Label2.Visible = True
        Label3.Visible = True
        Label4.Visible = True
        Label25.Visible = True
        Label27.Visible = True
        ComboBox4.SelectedIndex = 0
        ComboBox4.Visible = True
        TextBox12.Visible = True
        TextBox2.Visible = True
        TextBox9.Visible = True
        OK_Add.Visible = True
        Cancel.Visible = True
        Add_Mod_type = 1
    End Sub

    ''' <summary>
    ''' Starts a replay of the NMEA file chosen in OpenFileDialog7. The whole file is read at once,
    ''' and then position, distance, sentence pointers and first sentence slots are reset so the
    ''' replay starts from an empty state. GPS_StartRead runs and Timer1, Timer6 and Timer8 are
    ''' enabled, after which Timer8 feeds the text. An empty nmea_log_filename marks the run as a
    ''' replay for the messages shown in MenuItem173 and MenuItem174.
    ''' </summary>
    Private Sub MenuItem172_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem172.Click
        If OpenFileDialog7.ShowDialog() = DialogResult.OK Then
            nmea_replay_filename = OpenFileDialog7.FileName
            nmea_log_filename = ""
            NMEA_active = True
            MenuItem173.Text = "Stop"
            MenuItem173.Enabled = True
            Try
                Dim reader As New StreamReader(nmea_replay_filename)
                NMEA_logged_string = reader.ReadToEnd()
                reader.Close()
                MsgBox("NMEA " & Language(224) & ": " & Language(20))
                Number_of_data = 0
                Pos_Lat_Valid = 0
                Pos_Lon_Valid = 0
                Pos_Alt_Valid = 0
                Dist = 0
                GPRMC_poi = -1
                GPGGA_poi = -1
                GPGSA_poi = -1
                GPGSV_poi = -1
                GPVTG_poi = -1
                GPRMC_Sentence(0) = ""
                GPGGA_Sentence(0) = ""
                GPGSA_Sentence(0) = ""
                GPGSV_Sentence(0) = ""
                GPVTG_Sentence(0) = ""
                GPS_Fix = Language(89)
                GPS_StartRead()
                Stop_butt.Visible = True
                Start_butt.Visible = False
                Timer1.Enabled = True
                Timer6.Enabled = True
                Timer8.Enabled = True
            Catch ex As Exception
                ' The file could not be read: no replay runs, so it is not left active.
                NMEA_active = False
                MenuItem173.Text = "Start"
                MenuItem173.Enabled = False
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Pauses or resumes without touching the timers. Timer8 does nothing while NMEA_active is
    ''' False, so NMEA_logged_string keeps its place. An empty nmea_log_filename selects the
    ''' Language(224) message, and any other value selects Language(245).
    ''' </summary>
    Private Sub MenuItem173_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem173.Click
        If NMEA_active Then
            If nmea_log_filename = "" Then
                MsgBox("NMEA " & Language(224) & ": " & Language(26))
            Else
                MsgBox("NMEA " & Language(245) & ": " & Language(26))
            End If
            NMEA_active = False
            MenuItem173.Text = "Start"
        Else
            If nmea_log_filename = "" Then
                MsgBox("NMEA " & Language(224) & ": " & Language(20))
            Else
                MsgBox("NMEA " & Language(245) & ": " & Language(20))
            End If
            NMEA_active = True
            MenuItem173.Text = "Stop"
        End If
    End Sub

    ''' <summary>
    ''' Feeds replay text to the sentence routines, but only while NMEA_active is set and a replay
    ''' file name is present.
    ''' </summary>
    Private Sub Timer8_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer8.Tick
        If NMEA_active And nmea_replay_filename <> "" Then
            Dim chunk As String = ""
            If NMEA_logged_string.Length > 0 Then
                ' Each tick feeds at most 600 characters, uppercased, after the unfinished
                ' sentence the previous tick left in From_Last_Logged_Sentence.
                If NMEA_logged_string.Length >= 600 Then
                    chunk = From_Last_Logged_Sentence & NMEA_logged_string.Substring(0, 600).ToUpper()
                    NMEA_logged_string = NMEA_logged_string.Substring(600)
                Else
                    chunk = From_Last_Logged_Sentence & NMEA_logged_string.Substring(0, NMEA_logged_string.Length).ToUpper()
                    NMEA_logged_string = ""
                End If
            Else
                ' End of replay. This is the same stop as MenuItem174, except that the file names,
                ' From_Last_Logged_Sentence and MenuItem173's Enabled state are kept. chunk stays
                ' empty, so nothing below is parsed.
                NMEA_logged_string = ""
                Timer8.Enabled = False
                MsgBox("NMEA " & Language(224) & ": " & Language(26))
                NMEA_active = False
                MenuItem173.Text = "Start"
                Timer1.Enabled = False
                Timer6.Enabled = False
                GPS_StopRead()
                Start_butt.Visible = True
                Stop_butt.Visible = False
                GPRMC_poi = -1
                GPGGA_poi = -1
                GPGSA_poi = -1
                GPGSV_poi = -1
                GPVTG_poi = -1
                GPRMC_Sentence(0) = ""
                GPGGA_Sentence(0) = ""
                GPGSA_Sentence(0) = ""
                GPGSV_Sentence(0) = ""
                GPVTG_Sentence(0) = ""
                GPS_Fix = Language(89)
            End If
            Dim sentence As String
            Dim rest As String = ""
            If chunk.Length > 0 Then
                ' Each of the five sentence types scans the whole chunk on its own. A sentence
                ' runs from its tag to the next "$" or the chunk end, and is handed over without
                ' its "$" only if it holds a "*". The scan then drops everything up to the
                ' sentence end. Example: in "$GPRMC,A*00$GPGGA,1*00", the GPRMC pass sends
                ' "GPRMC,A*00", and the remaining "$GPGGA,1*00" has no GPRMC, which ends the loop.
                If chunk.IndexOf("GPRMC") > -1 Then
                    rest = chunk
                    ' A remainder shorter than 10 characters ends the scan even if it still
                    ' contains the tag.
                    Do While rest.Length >= 10 And rest.IndexOf("GPRMC") > -1
                        sentence = rest.Substring(rest.IndexOf("GPRMC"))
                        ' Testing IndexOf > 0 is enough because the sentence begins with the tag,
                        ' so a "$" can only appear after it.
                        If sentence.IndexOf("$") > 0 Then
                            sentence = sentence.Substring(0, sentence.IndexOf("$"))
                        End If
                        If sentence.IndexOf("*") > -1 Then
                            Add_Sentence_GPRMC(sentence)
                        End If
                        rest = rest.Remove(0, rest.IndexOf("GPRMC") + sentence.Length)
                    Loop
                End If
                If chunk.IndexOf("GPGGA") > -1 Then
                    rest = chunk
                    Do While rest.Length >= 10 And rest.IndexOf("GPGGA") > -1
                        sentence = rest.Substring(rest.IndexOf("GPGGA"))
                        If sentence.IndexOf("$") > 0 Then
                            sentence = sentence.Substring(0, sentence.IndexOf("$"))
                        End If
                        If sentence.IndexOf("*") > -1 Then
                            Add_Sentence_GPGGA(sentence)
                        End If
                        rest = rest.Remove(0, rest.IndexOf("GPGGA") + sentence.Length)
                    Loop
                End If
                If chunk.IndexOf("GPGSA") > -1 Then
                    rest = chunk
                    Do While rest.Length >= 10 And rest.IndexOf("GPGSA") > -1
                        sentence = rest.Substring(rest.IndexOf("GPGSA"))
                        If sentence.IndexOf("$") > 0 Then
                            sentence = sentence.Substring(0, sentence.IndexOf("$"))
                        End If
                        If sentence.IndexOf("*") > -1 Then
                            Add_Sentence_GPGSA(sentence)
                        End If
                        rest = rest.Remove(0, rest.IndexOf("GPGSA") + sentence.Length)
                    Loop
                End If
                If chunk.IndexOf("GPGSV") > -1 Then
                    rest = chunk
                    Do While rest.Length >= 10 And rest.IndexOf("GPGSV") > -1
                        sentence = rest.Substring(rest.IndexOf("GPGSV"))
                        If sentence.IndexOf("$") > 0 Then
                            sentence = sentence.Substring(0, sentence.IndexOf("$"))
                        End If
                        If sentence.IndexOf("*") > -1 Then
                            Add_Sentence_GPGSV(sentence)
                        End If
                        rest = rest.Remove(0, rest.IndexOf("GPGSV") + sentence.Length)
                    Loop
                End If
                If chunk.IndexOf("GPVTG") > -1 Then
                    rest = chunk
                    Do While rest.Length >= 10 And rest.IndexOf("GPVTG") > -1
                        sentence = rest.Substring(rest.IndexOf("GPVTG"))
                        If sentence.IndexOf("$") > 0 Then
                            sentence = sentence.Substring(0, sentence.IndexOf("$"))
                        End If
                        If sentence.IndexOf("*") > -1 Then
                            Add_Sentence_GPVTG(sentence)
                        End If
                        rest = rest.Remove(0, rest.IndexOf("GPVTG") + sentence.Length)
                    Loop
                End If
                ' As in objParser_SentenceReceived, only a last sentence without its "*" is kept.
                If chunk.LastIndexOf("$") > -1 And chunk.IndexOf("*", chunk.LastIndexOf("$") + 1) = -1 Then
                    ' Example: a chunk ending in "$GPRMC,12" keeps that text, which the GPRMC pass
                    ' above skipped for lacking a "*", and the next tick puts it in front of its
                    ' new slice.
                    From_Last_Logged_Sentence = chunk.Remove(0, chunk.LastIndexOf("$"))
                Else
                    From_Last_Logged_Sentence = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops replay or logging completely. The timers are turned off, GPS_StopRead runs, both file
    ''' names, the unread text and the carried tail are cleared, and MenuItem173 is disabled until
    ''' MenuItem172 enables it again. The stop message appears only if the run was active.
    ''' </summary>
    Private Sub MenuItem174_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem174.Click
        Timer8.Enabled = False
        Timer1.Enabled = False
        Timer6.Enabled = False
        If NMEA_active Then
            If nmea_log_filename = "" Then
                MsgBox("NMEA " & Language(224) & ": " & Language(26))
            Else
                MsgBox("NMEA " & Language(245) & ": " & Language(26))
            End If
        End If
        GPS_StopRead()
        NMEA_active = False
        MenuItem173.Text = "Start"
        MenuItem173.Enabled = False
        nmea_log_filename = ""
        nmea_replay_filename = ""
        NMEA_logged_string = ""
        From_Last_Logged_Sentence = ""
        Start_butt.Visible = True
        Stop_butt.Visible = False
        GPRMC_poi = -1
        GPGGA_poi = -1
        GPGSA_poi = -1
        GPGSV_poi = -1
        GPVTG_poi = -1
        GPRMC_Sentence(0) = ""
        GPGGA_Sentence(0) = ""
        GPGSA_Sentence(0) = ""
        GPGSV_Sentence(0) = ""
        GPVTG_Sentence(0) = ""
        GPS_Fix = Language(89)
    End Sub

    ''' <summary>
    ''' Rebuilds the context menu on each popup from active_wp_type (0 to 4) and the matching count:
    ''' m_max, g_max, p_max, t_max or r_max. For types 0 and 4 the first item is offered even when
    ''' the list is empty; the others appear only when it holds entries.
    ''' </summary>
    Private Sub ContextMenu3_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu3.Popup
        ContextMenu3.MenuItems.Clear()
        If active_wp_type = 0 Then
            ContextMenu3.MenuItems.Add(MenuItem157)
            If m_max > 0 Then
                ContextMenu3.MenuItems.Add(MenuItem175)
                ContextMenu3.MenuItems.Add(MenuItem176)
                ContextMenu3.MenuItems.Add(MenuItem177)
            End If
        End If
        If active_wp_type = 1 And g_max > 0 Then
            ContextMenu3.MenuItems.Add(MenuItem177)
            ContextMenu3.MenuItems.Add(MenuItem62)
        End If
        If active_wp_type = 2 And p_max > 0 Then
            ContextMenu3.MenuItems.Add(MenuItem177)
        End If
        If active_wp_type = 3 And t_max > 0 Then
            ContextMenu3.MenuItems.Add(MenuItem176)
            ContextMenu3.MenuItems.Add(MenuItem177)
            ContextMenu3.MenuItems.Add(MenuItem62)
        End If
        If active_wp_type = 4 Then
            ContextMenu3.MenuItems.Add(MenuItem164)
            If r_max > 0 Then
                ContextMenu3.MenuItems.Add(MenuItem175)
                ContextMenu3.MenuItems.Add(MenuItem176)
                ContextMenu3.MenuItems.Add(MenuItem62)
                ContextMenu3.MenuItems.Add(MenuItem178)
                ContextMenu3.MenuItems.Add(MenuItem179)
                ContextMenu3.MenuItems.Add(MenuItem180)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Menu version of the Modify button, passing this item's sender and event arguments through.
    ''' </summary>
    Private Sub MenuItem175_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem175.Click
        Modify_butt_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Menu version of the Delete button, passing this item's sender and event arguments through.
    ''' </summary>
    Private Sub MenuItem176_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem176.Click
        Del_butt_Click(sender, e)
    End Sub

#End Region

End Class
