Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public bitmap_offscreen_target_small As System.Drawing.Bitmap

    ''' <summary>
    ''' Hides the controls of every screen one by one, since callers show single controls again and
    ''' a hidden panel would bring back whatever it held. It also ends what belongs to one visit:
    ''' locate and modify mode, a pending capture save, and the titles and picture the route and
    ''' track computer leave (Label14 marks that screen). True shows the main screen and also ends a
    ''' visit that came from the map; False keeps Map_invoke for screens opened from a map tap.
    ''' </summary>
    Public Sub Hide_All(ByVal show_main As Boolean)
        Panel1.Visible = False : Panel2.Visible = False : Panel3.Visible = False
        Grey_panel_pic.Visible = False : Grey_panel_pic_small.Visible = False
        DigitCompass_base.Visible = False : OK_DigitCompass.Visible = False : Zoom_Compass.Visible = False
        Compass_big.Visible = False : Map_Base.Visible = False : Map_Ok.Visible = False
        About_screen.Visible = False : Terra_About.Visible = False : Direction_indicator.Visible = False
        OK_Target.Visible = False : OK_View.Visible = False : OK_Add.Visible = False : OK_Getpos.Visible = False
        Cancel.Visible = False : Cancel_Save.Visible = False : Cancel_View.Visible = False : Save.Visible = False
        Find_butt.Visible = False : Locate_butt.Visible = False : Pos_view_back.Visible = False : Track_OK.Visible = False
        Track_show_butt.Visible = False : Route_show_butt.Visible = False
        TreeView1.Visible = False : Select_fb.Visible = False : Label29.Visible = False
        ListView1.Visible = False : ComboBox2.Visible = False : ComboBox3.Visible = False : ComboBox4.Visible = False
        TextBox2.Visible = False : TextBox3.Visible = False : TextBox4.Visible = False : TextBox5.Visible = False
        TextBox6.Visible = False : TextBox7.Visible = False : TextBox8.Visible = False : TextBox9.Visible = False
        TextBox12.Visible = False
        Label1.Visible = False : Label2.Visible = False : Label3.Visible = False : Label4.Visible = False
        Label5.Visible = False : Label6.Visible = False : Label7.Visible = False : Label8.Visible = False
        Label9.Visible = False : Label10.Visible = False : Label11.Visible = False : Label12.Visible = False
        Label13.Visible = False : Label14.Visible = False : Label15.Visible = False : Label16.Visible = False
        Label17.Visible = False : Label25.Visible = False : Label26.Visible = False : Label27.Visible = False
        Label28.Visible = False

        isLocate = False
        isModify = False
        saveGetPos = False
        Grey_panel_pic.Image = Bitmap_original_tc
        Label12.Text = Language(142)
        Label14.Text = Language(107)

        Main_menu.Visible = show_main
        If show_main Then
            Map_invoke = False
            ' The data strip under the main screen; the large map hides it.
            PictureBox1.Visible = True
            Start_butt.Visible = Not GPS_Active
            Stop_butt.Visible = GPS_Active
        End If
    End Sub

    ''' <summary>
    ''' Fills ListView1 with the points of active_wp_type (0 marks, 1 geocaches, 2 partners, 3 track
    ''' points, 4 route points), filtered or shown as active_wp_subtype picks in ComboBox3. Column 0
    ''' holds the index into the point array, which the list handlers read back. The list ends
    ''' visible at l_top / l_height.
    ''' </summary>
    Public Sub ListView1_upload()
        Dim i As Integer
        ListView1.BeginUpdate()
        ListView1.Items.Clear()
        Select Case active_wp_type
            Case 0
                If Not is_waypoints_loaded Then
                    Parse_My_waypoints_from_gpx(ProgressBar1)
                    is_waypoints_loaded = True
                End If
                ' Subtype k shows only marks of type Icon_type(k - 1); 0 shows all.
                For i = 1 To m_max
                    If active_wp_subtype = 0 OrElse M_positions(i).type = Icon_type(active_wp_subtype - 1) Then
                        ListView1.Items.Add(New ListViewItem(New String() {i.ToString, M_positions(i).name, M_positions(i).desc}))
                    End If
                Next
            Case 1
                ' Subtype 0 shows name and description, 1 the description alone.
                For i = 1 To g_max
                    If active_wp_subtype = 0 Then
                        ListView1.Items.Add(New ListViewItem(New String() {i.ToString, G_positions(i).name, G_positions(i).desc}))
                    Else
                        ListView1.Items.Add(New ListViewItem(New String() {i.ToString, G_positions(i).desc}))
                    End If
                Next
            Case 2
                For i = 1 To p_max
                    ListView1.Items.Add(New ListViewItem(New String() {i.ToString, P_positions(i).name}))
                Next
            Case 3
                ' Track points have no name, so they are named as everywhere else in the code.
                For i = 1 To t_max
                    ListView1.Items.Add(New ListViewItem(New String() {i.ToString, Language(171) & " (" & i.ToString & ")", TS_to_Date(T_positions(i).rec_date, True)}))
                Next
            Case 4
                For i = 1 To r_max
                    If active_wp_subtype = 0 Then
                        ListView1.Items.Add(New ListViewItem(New String() {i.ToString, R_positions(i).name, R_positions(i).desc}))
                    Else
                        ListView1.Items.Add(New ListViewItem(New String() {i.ToString, R_positions(i).desc}))
                    End If
                Next
        End Select
        ListView1.EndUpdate()
        ListView1.Height = l_height * is_PDA_VGA
        ListView1.Top = l_top * is_PDA_VGA
        ListView1.Visible = True
    End Sub

    ''' <summary>
    ''' Redraws the live GPS data on the strip PictureBox1: fix and sample count, position in the
    ''' Datum_f format, altitude, speed and heading in Unit, and a signal bar for each of the 12
    ''' satellites. It changes no visibility.
    ''' </summary>
    Public Sub Display_Data()
        Dim gr As Graphics
        Dim data_font, data_font_bold As Font
        Dim data_brush, sat_brush As SolidBrush
        Dim lat_text, lon_text, move_text As String
        Dim speed_now As Double
        Dim i, snr As Integer

        ' Without any valid data the position is shown as not available.
        If GPS_Valid_Data > 0 Then
            If Datum_f = 0 Then
                lat_text = Long_Format(GPS_Lat, 1, 0) : lon_text = Long_Format(GPS_Lon, 2, 0)
            ElseIf Datum_f = 1 Then
                lat_text = Short_Format(GPS_Lat, 1, 0) : lon_text = Short_Format(GPS_Lon, 2, 0)
            Else
                lat_text = Short_Format_Deg(GPS_Lat, 1, 0) : lon_text = Short_Format_Deg(GPS_Lon, 2, 0)
            End If
        Else
            lat_text = Language(90) : lon_text = Language(90)
        End If
        ' As in Display_rc, the speed is 0 while there is no fix.
        If GPS_Fix <> Language(89) Then speed_now = GPS_Speed
        If Unit = 0 Then
            move_text = Math.Round(GPS_Alt, 1).ToString + " m   " + Math.Round(speed_now, 1).ToString + " km/h"
        ElseIf Unit = 1 Then
            move_text = Math.Round(GPS_Alt * 3.2808399, 1).ToString + " ft   " + Math.Round(speed_now / 1.6, 1).ToString + " mph"
        Else
            move_text = Math.Round(GPS_Alt * 3.2808399, 1).ToString + " ft   " + Math.Round(speed_now / 1.852, 1).ToString + " knot"
        End If
        move_text = move_text & "   " & GPS_Direction & "°"

        If Not bitmap_offscreen Is Nothing Then
            bitmap_offscreen.Dispose()
        End If
        bitmap_offscreen = New Bitmap(Bitmap_original)
        gr = Graphics.FromImage(bitmap_offscreen)
        data_font = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
        data_font_bold = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
        data_brush = New SolidBrush(Color.DarkBlue)
        Try
            gr.DrawString(GPS_Fix & "   (" & Number_of_data.ToString & ")", data_font, data_brush, 5 * is_PDA_VGA, 2 * is_PDA_VGA)
            gr.DrawString(Language(158) & ": " & lat_text, data_font_bold, data_brush, 5 * is_PDA_VGA, 14 * is_PDA_VGA)
            gr.DrawString(Language(159) & ": " & lon_text, data_font_bold, data_brush, 5 * is_PDA_VGA, 28 * is_PDA_VGA)
            gr.DrawString(move_text, data_font, data_brush, 5 * is_PDA_VGA, 44 * is_PDA_VGA)
            ' Bars stand on y = 92 and grow 3 units for every 5 dB, up to 50 dB. Satellites in
            ' view without signal get an empty frame.
            For i = 1 To 12
                If GPS_SV_ID(i) <> "" Then
                    snr = Math.Min(Val(GPS_SV_SNR(i)), 50)
                    If snr > 0 Then sat_brush = New SolidBrush(Color_Sat_active) Else sat_brush = New SolidBrush(Color_Sat_view)
                    gr.DrawRectangle(New Pen(Color_Sat_base), (5 + (i - 1) * 19) * is_PDA_VGA, 62 * is_PDA_VGA, 15 * is_PDA_VGA, 30 * is_PDA_VGA)
                    gr.FillRectangle(sat_brush, (5 + (i - 1) * 19) * is_PDA_VGA, CInt((92 - snr * 0.6) * is_PDA_VGA), 15 * is_PDA_VGA, CInt(snr * 0.6 * is_PDA_VGA))
                    gr.DrawString(GPS_SV_ID(i), data_font, data_brush, (5 + (i - 1) * 19) * is_PDA_VGA, 93 * is_PDA_VGA)
                End If
            Next
        Catch ex As Exception
        Finally
            PictureBox1.Image = bitmap_offscreen
        End Try
    End Sub

    ''' <summary>
    ''' The small compass. Display_Target_Big does the work (averaging, bearing, distance, arrival
    ''' time, turn indicator); its dial is fitted here into the small compass background.
    ''' </summary>
    Public Sub Display_Target()
        Dim g As Graphics
        Dim fit As Double
        Display_Target_Big()
        If Not bitmap_offscreen_target_small Is Nothing Then
            bitmap_offscreen_target_small.Dispose()
        End If
        bitmap_offscreen_target_small = New Bitmap(Bitmap_original_target)
        g = Graphics.FromImage(bitmap_offscreen_target_small)
        fit = Math.Min(bitmap_offscreen_target_small.Width / bitmap_offscreen_target.Width, bitmap_offscreen_target_small.Height / bitmap_offscreen_target.Height)
        g.DrawImage(bitmap_offscreen_target, CInt((bitmap_offscreen_target_small.Width - bitmap_offscreen_target.Width * fit) / 2), CInt((bitmap_offscreen_target_small.Height - bitmap_offscreen_target.Height * fit) / 2), CInt(bitmap_offscreen_target.Width * fit), CInt(bitmap_offscreen_target.Height * fit))
        g.Dispose()
        DigitCompass_base.Image = bitmap_offscreen_target_small
    End Sub

    ''' <summary>
    ''' The track computer, twin of Display_rc: current speed, track length, average speed and the
    ''' time between the first and last track point, drawn on a fresh copy of Grey_panel_pic.
    ''' </summary>
    Public Sub Display_tc()
        Dim Ext_Pen1, Ext_Pen3 As System.Drawing.SolidBrush
        Dim C_Font1, C_Font2 As Font
        Dim gr As Graphics
        Dim act_speed, av_speed, track_lgt, track_time As String
        Dim speed_now As Double
        Dim track_seconds As Long

        ' Speeds are km/h. Track_length is in metres under Unit 0 and in feet otherwise.
        If GPS_Fix <> Language(89) Then speed_now = GPS_Speed
        If Unit = 0 Then
            act_speed = Math.Round(speed_now, 1).ToString + " km/h"
            av_speed = Math.Round(Average_speed, 1).ToString + " km/h"
            If Track_length < 1000 Then
                track_lgt = Math.Round(Track_length, 2).ToString + " m"
            Else
                track_lgt = Math.Round(Track_length / 1000, 2).ToString + " km"
            End If
        ElseIf Unit = 1 Then
            act_speed = Math.Round(speed_now / 1.6, 1).ToString + " mph"
            av_speed = Math.Round(Average_speed / 1.6, 1).ToString + " mph"
            If Track_length < 5280 Then
                track_lgt = Math.Round(Track_length, 2).ToString + " ft"
            Else
                track_lgt = Math.Round(Track_length / 5280, 2).ToString + " mile"
            End If
        Else
            act_speed = Math.Round(speed_now / 1.852, 1).ToString + " knot"
            av_speed = Math.Round(Average_speed / 1.852, 1).ToString + " knot"
            If Track_length < 6076 Then
                track_lgt = Math.Round(Track_length, 2).ToString + " ft"
            Else
                track_lgt = Math.Round(Track_length / 6076, 2).ToString + " n.mile"
            End If
        End If
        ' rec_date is in seconds; e.g. 3725 s shows as 1:02:05.
        If t_max > 1 Then
            track_seconds = Math.Abs(T_positions(t_max).rec_date - T_positions(1).rec_date)
            track_time = (track_seconds \ 3600).ToString & ":" & Format((track_seconds Mod 3600) \ 60, "00") & ":" & Format(track_seconds Mod 60, "00")
        Else
            track_time = "--:--:--"
        End If

        If Not bitmap_offscreen_tc Is Nothing Then
            bitmap_offscreen_tc.Dispose()
        End If
        bitmap_offscreen_tc = New Bitmap(Bitmap_original_tc)
        gr = Graphics.FromImage(bitmap_offscreen_tc)
        C_Font1 = New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)
        C_Font2 = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
        Ext_Pen1 = New System.Drawing.SolidBrush(System.Drawing.Color.DarkBlue)
        Ext_Pen3 = New System.Drawing.SolidBrush(System.Drawing.Color.LightSteelBlue)
        gr.FillRectangle(Ext_Pen3, 15 * is_PDA_VGA, 95 * is_PDA_VGA, 210 * is_PDA_VGA, 135 * is_PDA_VGA)
        gr.DrawString(Language(168) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 50 * is_PDA_VGA)
        gr.DrawString(Language(201) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 100 * is_PDA_VGA)
        gr.DrawString(Language(202) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 145 * is_PDA_VGA)
        gr.DrawString(Language(213) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 190 * is_PDA_VGA)
        gr.DrawString(act_speed, C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 61 * is_PDA_VGA)
        gr.DrawString(track_lgt, C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 111 * is_PDA_VGA)
        gr.DrawString(av_speed, C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 156 * is_PDA_VGA)
        gr.DrawString(track_time, C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 201 * is_PDA_VGA)
        Grey_panel_pic.Image = bitmap_offscreen_tc
    End Sub

    ''' <summary>
    ''' Shows the parts of the map screen its callers do not: the data strip or the enlarge button
    ''' for the small view (Map_view_size 0), the shrink button for the large one, and the button
    ''' row, each toggle showing the mode it switches to. Map_UP_Click / Map_DOWN_Click keep the
    ''' map size and row position in step with Map_view_size, so nothing moves here.
    ''' </summary>
    Public Sub Display_map_frame()
        PictureBox1.Visible = (Map_view_size = 0)
        Map_Down.Visible = (Map_view_size = 0)
        Map_UP.Visible = (Map_view_size = 1)
        Map_Zoom_in.Visible = True
        Map_Zoom_out.Visible = True
        Map_pan.Visible = (Map_tap_mode <> 4)
        Map_tap.Visible = (Map_tap_mode = 4)
        Area_add.Visible = (Area_calc_status = 0)
        Area_Rec.Visible = (Area_calc_status <> 0)
        Area_End.Visible = (Area_calc_status <> 0)
        Butt_3D.Visible = (is_map_perspective = 0)
        Butt_2D.Visible = (is_map_perspective = 1)
    End Sub

    ''' <summary>
    ''' Shows and lays out the coordinate boxes for Datum_f: latitude in TextBox3/4/5 and longitude
    ''' in TextBox8/7/6 as degrees, minutes, seconds (0), degrees and minutes (1) or degrees (any
    ''' other value). The text of the shown boxes is kept; hidden boxes are set to "0" because the
    ''' readers add all six.
    ''' </summary>
    Public Sub Redraw_pos_box()
        Dim deg_w, min_w As Integer
        If Datum_f = 0 Then
            deg_w = 30 : min_w = 30
        ElseIf Datum_f = 1 Then
            deg_w = 30 : min_w = 72
        Else
            deg_w = 104 : min_w = 0
        End If
        TextBox3.Width = deg_w * is_PDA_VGA : TextBox8.Width = deg_w * is_PDA_VGA
        TextBox4.Left = TextBox3.Left + TextBox3.Width + 2 * is_PDA_VGA : TextBox7.Left = TextBox8.Left + TextBox8.Width + 2 * is_PDA_VGA
        TextBox4.Width = min_w * is_PDA_VGA : TextBox7.Width = min_w * is_PDA_VGA
        TextBox5.Left = TextBox4.Left + TextBox4.Width + 2 * is_PDA_VGA : TextBox6.Left = TextBox7.Left + TextBox7.Width + 2 * is_PDA_VGA
        TextBox5.Width = 40 * is_PDA_VGA : TextBox6.Width = 40 * is_PDA_VGA
        TextBox3.Visible = True : TextBox8.Visible = True
        TextBox4.Visible = (Datum_f <= 1) : TextBox7.Visible = (Datum_f <= 1)
        TextBox5.Visible = (Datum_f = 0) : TextBox6.Visible = (Datum_f = 0)
        If Datum_f > 1 Then
            TextBox4.Text = "0" : TextBox7.Text = "0"
        End If
        If Datum_f > 0 Then
            TextBox5.Text = "0" : TextBox6.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Writes the registration state on a copy of the picture (the About screen): demo, Geo edition
    ''' or registered with the key, and the device ID. The bottom strip is cleared first, so a later
    ''' call replaces the text.
    ''' </summary>
    Public Sub Reg_Info(ByVal pic As PictureBox)
        Dim reg_bitmap As Bitmap
        Dim g As Graphics
        Dim reg_font As New Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold)
        Dim reg_brush As New SolidBrush(Color.DarkBlue)
        Dim reg_text As String
        If pic.Image Is Nothing Then Exit Sub
        If V_mode = 0 Then
            reg_text = "DEMO mode!"
        ElseIf Geo_mode = 1 Then
            reg_text = "Geo: " & regnum_key
        Else
            reg_text = "Reg.: " & regnum_key
        End If
        reg_bitmap = New Bitmap(pic.Image)
        g = Graphics.FromImage(reg_bitmap)
        g.FillRectangle(New SolidBrush(Color.White), 0, reg_bitmap.Height - 30 * is_PDA_VGA, reg_bitmap.Width, 30 * is_PDA_VGA)
        g.DrawString(reg_text, reg_font, reg_brush, 5 * is_PDA_VGA, reg_bitmap.Height - 28 * is_PDA_VGA)
        g.DrawString("ID: " & Dev_ID, reg_font, reg_brush, 5 * is_PDA_VGA, reg_bitmap.Height - 15 * is_PDA_VGA)
        g.Dispose()
        pic.Image = reg_bitmap
    End Sub

    ''' <summary>
    ''' For a tiled .gtm map, loads the gtm_picture_width x gtm_picture_height window with top-left
    ''' (x, y) in unscaled map pixels into MyMap, and sets gtm_px / gtm_py to that corner in drawn
    ''' pixels. The window is kept inside the map. The picture follows the text header, at byte
    ''' N + Len(N) where N is the header's first line.
    ''' </summary>
    Public Sub Load_window(ByVal x As Integer, ByVal y As Integer)
        If map_from_GTM <> 1 Then Exit Sub
        If x > Map_width - gtm_picture_width Then x = Map_width - gtm_picture_width
        If y > Map_height - gtm_picture_height Then y = Map_height - gtm_picture_height
        If x < 0 Then x = 0
        If y < 0 Then y = 0

        Dim sr As New StreamReader(Map_fname)
        Dim data_offset As Integer = CInt(sr.ReadLine())
        sr.Close()
        data_offset = data_offset + CStr(data_offset).Length
        Dim gtm_bytes() As Byte = File.ReadAllBytes(Map_fname)
        Dim whole_map As New Bitmap(New MemoryStream(gtm_bytes, data_offset, gtm_bytes.Length - data_offset))
        Dim map_window As New Bitmap(gtm_picture_width, gtm_picture_height)
        Dim g As Graphics = Graphics.FromImage(map_window)
        g.DrawImage(whole_map, New Rectangle(0, 0, gtm_picture_width, gtm_picture_height), x, y, gtm_picture_width, gtm_picture_height, GraphicsUnit.Pixel)
        g.Dispose()
        whole_map.Dispose()
        If Not MyMap Is Nothing Then
            MyMap.Dispose()
        End If
        MyMap = map_window
        gtm_px = x * Map_scale
        gtm_py = y * Map_scale
    End Sub

    ''' <summary>
    ''' Doubles the layout for a VGA screen: the code places everything at QVGA base values times
    ''' is_PDA_VGA, so every control is scaled and every picture gets a double-size image before
    ''' Form1_Load copies the backgrounds. Fonts stay in points.
    ''' </summary>
    Private Sub Resize_Components()
        If is_PDA_VGA = 1 Then Exit Sub
        Me.Scale(New SizeF(is_PDA_VGA, is_PDA_VGA))
        Dim all_controls As New ArrayList(Controls)
        Dim i As Integer = 0
        Do While i < all_controls.Count
            Dim ctl As Control = all_controls(i)
            all_controls.AddRange(ctl.Controls)
            If TypeOf ctl Is PictureBox AndAlso Not CType(ctl, PictureBox).Image Is Nothing Then
                CType(ctl, PictureBox).Image = New Bitmap(CType(ctl, PictureBox).Image, CType(ctl, PictureBox).Image.Width * is_PDA_VGA, CType(ctl, PictureBox).Image.Height * is_PDA_VGA)
            End If
            i = i + 1
        Loop
    End Sub

    ''' <summary>
    ''' Calibrates a downloaded map from its corners (Set1 top-left, Set2 bottom-right) as
    ''' Map_settings does, but leaves online mode on and writes no .gmi file. The new picture is
    ''' centred in the view, since it was requested around the view or GPS centre.
    ''' </summary>
    Public Sub Terra_Map_settings()
        Pix_x_2_Lon = Math.Abs(Set1_x - Set2_x) / Math.Abs(Set1_lon - Set2_lon)
        Pix_y_2_Lat = Math.Abs(Set1_y - Set2_y) / Math.Abs(Set1_lat - Set2_lat)
        Map_lat_ref = Set1_lat + Set1_y / Pix_y_2_Lat
        Map_lon_ref = Set1_lon - Set1_x / Pix_x_2_Lon
        Map_calibrated = True
        Pix_x_2_Lon = Pix_x_2_Lon * Map_scale
        Pix_y_2_Lat = Pix_y_2_Lat * Map_scale
        cx = Map_Base.Width / 2 - Map_width * Map_scale / 2
        cy = Map_Base.Height / 2 - Map_height * Map_scale / 2
        MenuItem70.Enabled = True
        MenuItem91.Enabled = True
        MenuItem71.Enabled = True
        MenuItem96.Enabled = True
        If Geo_mode = 1 Then
            MenuItem112.Enabled = True
        End If
        MenuItem97.Enabled = True
    End Sub

    ''' <summary>
    ''' Fills Language(0 to 245) from the language file beside the program, line n into Language(n)
    ''' as written. Entries the file does not give stay empty, so a missing file leaves an empty
    ''' but usable table. Then sets the texts that come from it.
    ''' </summary>
    Public Sub Lang_Load()
        Dim sr As StreamReader
        Dim i As Integer
        Dim lang_line As String
        ReDim Language(245)
        For i = 0 To 245
            Language(i) = ""
        Next
        Try
            sr = New StreamReader(GetAppPath() & "\" & Lang_file)
            i = 0
            Do
                lang_line = sr.ReadLine()
                If Not lang_line Is Nothing Then
                    Language(i) = lang_line
                    i = i + 1
                End If
            Loop Until lang_line Is Nothing Or i > 245
            sr.Close()
        Catch
        End Try
        MenuItem85.Text = Language(217)
        MenuItem66.Text = Language(43)
        MenuItem86.Text = "GPS"
        Label12.Text = Language(142)
        Label14.Text = Language(107)
    End Sub

    ''' <summary>
    ''' Mirror of Map_Zoom_in_Click. A real map zooms out down to 1/8 of its size, a blank map while
    ''' a degree keeps at least 2 pixels. When zoomed out below 1, a coarser map covering the view
    ''' centre may be switched to.
    ''' </summary>
    Private Sub Map_Zoom_out_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Map_Zoom_out.Click
        Dim Actual_scale_mode_query_zoomout As Boolean = False
        If Blank_map = 0 And Map_scale > 0.125 Or Blank_map = 1 And Pix_x_2_Lon >= 2 Then
            Map_scale /= 2
            If map_from_GTM = 1 Then
                gtm_px /= 2
                gtm_py /= 2
            End If
            ' Inverse of the zoom-in shift: cx' = cx / 2 + W / 4 keeps the map point at the screen
            ' centre fixed.
            cx = cx / 2 + Me.Map_Base.Size.Width / 4
            cy = cy / 2 + Me.Map_Base.Size.Height / 4

            If Map_calibrated Then
                Try
                    If Blank_map = 0 Then
                        Pix_x_2_Lon = Math.Abs(Set1_x - Set2_x) * Map_scale / Math.Abs(Set1_lon - Set2_lon)
                        Pix_y_2_Lat = Math.Abs(Set1_y - Set2_y) * Map_scale / Math.Abs(Set1_lat - Set2_lat)
                    Else
                        Pix_x_2_Lon = Blank_map_res_x * Map_scale
                        Pix_y_2_Lat = Blank_map_res_y * Map_scale
                    End If
                Catch
                End Try
            End If
            Display_Map()
            Dist_pix /= 2
        Else
            ' When zooming out is refused, a coarser map is taken even if its scale is more than
            ' twice away.
            Actual_scale_mode_query_zoomout = True
        End If

        Dim Backup_map_availability As Boolean = False
        Dim Available_maps_scale_dif As Double = 120000
        Dim Available_maps_list_index As Integer = 0
        Dim Actual_mouse_lon, Actual_mouse_lat As Double

        Actual_mouse_lat = Map_lat_ref - (Me.Map_Base.Size.Height / 2 - cy) / Pix_y_2_Lat
        Actual_mouse_lon = (Me.Map_Base.Size.Width / 2 - cx) / Pix_x_2_Lon + Map_lon_ref

        ' As in zoom-in, but a candidate must be at most as detailed as the current view (or the
        ' centre must lie outside the current map).
        If Map_scale < 1 And Blank_map = 0 Then
            For map_index As Integer = 0 To Available_maps_num - 1
                If Actual_mouse_lat <= Available_maps_lat_max(map_index) And Actual_mouse_lat >= Available_maps_lat_min(map_index) And Actual_mouse_lon <= Available_maps_lon_max(map_index) And Actual_mouse_lon >= Available_maps_lon_min(map_index) Then
                    If Available_maps_scale_dif > Math.Abs(Available_maps_scale(map_index) - Pix_x_2_Lon) Then
                        If Available_maps_scale(map_index) <= Pix_x_2_Lon Or _
                        (Actual_mouse_lon < Map_lon_ref Or _
                         Actual_mouse_lat > Map_lat_ref Or _
                         Actual_mouse_lon > Set1_lon + (MyMap.Width - Set1_x) / (Pix_x_2_Lon / Map_scale) Or _
                         Actual_mouse_lat < Set1_lat - (MyMap.Height - Set1_y) / (Pix_y_2_Lat / Map_scale)) Then
                            If Available_maps_name(map_index) <> Map_fname Then
                                Available_maps_list_index = map_index
                                Available_maps_scale_dif = Math.Abs(Available_maps_scale(map_index) - Pix_x_2_Lon)
                                Backup_map_availability = True
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If Map_calibrated And Backup_map_availability And Auto_select = 1 And (Math.Abs(Pix_x_2_Lon / Available_maps_scale(Available_maps_list_index)) < 2 Or Actual_scale_mode_query_zoomout) And Terra_image_mode = 0 Then
            Map_fname = Available_maps_name(Available_maps_list_index)
            Dim myFile_gmi As StreamReader = Nothing
            Try
                myFile_gmi = New StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi")
                Set1_x = myFile_gmi.ReadLine
                Set1_y = myFile_gmi.ReadLine
                Set2_x = myFile_gmi.ReadLine
                Set2_y = myFile_gmi.ReadLine
                Set1_lon = CDbl(Replace(myFile_gmi.ReadLine, ".", Decimal_digit))
                Set1_lat = CDbl(Replace(myFile_gmi.ReadLine, ".", Decimal_digit))
                Set2_lon = CDbl(Replace(myFile_gmi.ReadLine, ".", Decimal_digit))
                Set2_lat = CDbl(Replace(myFile_gmi.ReadLine, ".", Decimal_digit))
                Map_width = myFile_gmi.ReadLine
                Map_height = myFile_gmi.ReadLine
                myFile_gmi.Close()
                Map_scale = 1
                Map_settings()
            Catch
                If Not myFile_gmi Is Nothing Then myFile_gmi.Close()
            End Try
            ShowMyMap()
            cx = Me.Map_Base.Size.Width / 2 - (Actual_mouse_lon - Map_lon_ref) * Pix_x_2_Lon
            cy = Me.Map_Base.Size.Height / 2 - (Map_lat_ref - Actual_mouse_lat) * Pix_y_2_Lat
            Display_Map()
        End If
    End Sub

    ''' <summary>
    ''' Writes the marks M_positions(1 to m_max) as GPX waypoints (the only waypoint format). ""
    ''' means the own file mypos.gpx beside the program; if it was not read in yet, its marks are
    ''' read first and the marks made since are added after them, so they are not lost. Write
    ''' errors are ignored.
    ''' </summary>
    Public Sub Write_wp_to_gpx(ByVal filename As String, ByVal format As Integer)
        Dim i, kept_max As Integer
        Dim kept() As Position_data
        If filename = "" Then
            filename = GetAppPath() & "\mypos.gpx"
            If Not is_waypoints_loaded Then
                kept_max = m_max
                kept = M_positions.Clone()
                ' A missing file leaves m_max as it was, so it starts from 0 here.
                m_max = 0
                Parse_My_waypoints_from_gpx(ProgressBar1)
                For i = 1 To kept_max
                    If m_max = M_dim_max - 1 Then
                        ReDim Preserve M_positions(M_dim_max + 1)
                        M_dim_max = M_dim_max + 1
                    End If
                    m_max = m_max + 1
                    M_positions(m_max) = kept(i)
                Next
                is_waypoints_loaded = True
            End If
        End If
        Try
            Dim sw As New StreamWriter(filename, False)
            sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            sw.WriteLine("<gpx version=""1.1"" creator=""BrabeNex"" xmlns=""http://www.topografix.com/GPX/1/1"">")
            For i = 1 To m_max
                sw.WriteLine("<wpt lat=""" & M_positions(i).lat.ToString.Replace(Decimal_digit, ".") & """ lon=""" & M_positions(i).lon.ToString.Replace(Decimal_digit, ".") & """>")
                sw.WriteLine("<ele>" & M_positions(i).alt.ToString.Replace(Decimal_digit, ".") & "</ele>")
                sw.WriteLine("<time>" & New DateTime(1970, 1, 1).AddSeconds(M_positions(i).rec_date).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture) & "</time>")
                sw.WriteLine("<name>" & Security.SecurityElement.Escape(M_positions(i).name) & "</name>")
                sw.WriteLine("<desc>" & Security.SecurityElement.Escape(M_positions(i).desc) & "</desc>")
                sw.WriteLine("<type>" & Security.SecurityElement.Escape(M_positions(i).type) & "</type>")
                sw.WriteLine("</wpt>")
            Next
            sw.WriteLine("</gpx>")
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the route R_positions(1 to r_max): format 2 as a .trk text file (one header line, then
    ''' lat;lon;alt;speed;rec_date, read by both route loaders), any other as GPX route points. Write
    ''' errors are ignored.
    ''' </summary>
    Public Sub Write_route_to_gpx(ByVal filename As String, ByVal format As Integer)
        Dim i As Integer
        Try
            Dim sw As New StreamWriter(filename, False)
            If format = 2 Then
                sw.WriteLine("Latitude;Longitude;Altitude-m;Speed-kmph;Date")
                For i = 1 To r_max
                    sw.WriteLine(R_positions(i).lat.ToString.Replace(Decimal_digit, ".") & ";" & R_positions(i).lon.ToString.Replace(Decimal_digit, ".") & ";" & R_positions(i).alt.ToString.Replace(Decimal_digit, ".") & ";" & R_positions(i).speed.ToString.Replace(Decimal_digit, ".") & ";" & R_positions(i).rec_date.ToString)
                Next
            Else
                sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
                sw.WriteLine("<gpx version=""1.1"" creator=""BrabeNex"" xmlns=""http://www.topografix.com/GPX/1/1"">")
                sw.WriteLine("<rte>")
                For i = 1 To r_max
                    sw.WriteLine("<rtept lat=""" & R_positions(i).lat.ToString.Replace(Decimal_digit, ".") & """ lon=""" & R_positions(i).lon.ToString.Replace(Decimal_digit, ".") & """>")
                    sw.WriteLine("<ele>" & R_positions(i).alt.ToString.Replace(Decimal_digit, ".") & "</ele>")
                    sw.WriteLine("<time>" & New DateTime(1970, 1, 1).AddSeconds(R_positions(i).rec_date).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture) & "</time>")
                    sw.WriteLine("<name>" & Security.SecurityElement.Escape(R_positions(i).name) & "</name>")
                    sw.WriteLine("<desc>" & Security.SecurityElement.Escape(R_positions(i).desc) & "</desc>")
                    sw.WriteLine("<type>" & Security.SecurityElement.Escape(R_positions(i).type) & "</type>")
                    sw.WriteLine("<extensions><speed>" & R_positions(i).speed.ToString.Replace(Decimal_digit, ".") & "</speed></extensions>")
                    sw.WriteLine("</rtept>")
                Next
                sw.WriteLine("</rte>")
                sw.WriteLine("</gpx>")
            End If
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads every waypoint of the .loc file at Geocaching_fname into G_positions from index 1 and
    ''' sets g_max to their count, as Parse_GC_waypoints_from_gpx does for GPX: the cache code (the
    ''' id of name) becomes the name, the title in name the description, coord gives lat and lon,
    ''' type the type. Errors end the load without notice, keeping what was read.
    ''' </summary>
    Private Sub Parse_GC_waypoints_from_loc(ByVal PrgBar As System.Windows.Forms.ProgressBar)
        Dim myXmlReader As XmlTextReader = Nothing
        Dim len As Integer
        Dim s_name, s_type, NewResult As Boolean
        Dim fi As FileInfo
        Dim Fsr As StreamReader

        PrgBar.Value = 0
        PrgBar.Visible = True
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Fsr = New StreamReader(Geocaching_fname, System.Text.Encoding.UTF8)
            Dim ReadData As String = Fsr.ReadToEnd
            Fsr.Close()
            ReadData = "<?xml version=""1.0"" encoding=""utf-8""?>" & ReadData.Substring(ReadData.IndexOf(">") + 1)
            myXmlReader = New XmlTextReader(ReadData, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, System.Xml.XmlSpace.Default, System.Text.Encoding.UTF8))
            myXmlReader.XmlResolver = Nothing

            fi = New FileInfo(Geocaching_fname)
            len = fi.Length
            g_max = 0

            If len > 10 Then
                While myXmlReader.Read()
                    Select Case myXmlReader.NodeType
                        Case XmlNodeType.Element
                            If myXmlReader.Name.ToLower = "waypoint" Then
                                If g_max = (G_dim_max - 1) Then
                                    ReDim Preserve G_positions(G_dim_max + 1)
                                    G_dim_max = G_dim_max + 1
                                End If
                                g_max = g_max + 1
                                G_positions(g_max).name = ""
                                G_positions(g_max).alt = 0
                                G_positions(g_max).desc = ""
                                G_positions(g_max).type = ""
                                NewResult = True
                            End If
                            If NewResult Then
                                If myXmlReader.Name.ToLower = "name" Then
                                    ' & "" keeps the name empty, not Nothing, when id is missing.
                                    G_positions(g_max).name = myXmlReader.GetAttribute("id") & ""
                                    s_name = True
                                End If
                                If myXmlReader.Name.ToLower = "coord" Then
                                    G_positions(g_max).lat = CDbl(myXmlReader.GetAttribute("lat").Replace(".", Decimal_digit))
                                    G_positions(g_max).lon = CDbl(myXmlReader.GetAttribute("lon").Replace(".", Decimal_digit))
                                End If
                                If myXmlReader.Name.ToLower = "type" Then
                                    s_type = True
                                End If
                            End If
                        Case XmlNodeType.Text, XmlNodeType.CDATA
                            If NewResult Then
                                If s_name Then
                                    G_positions(g_max).desc = myXmlReader.Value
                                End If
                                If s_type Then
                                    G_positions(g_max).type = myXmlReader.Value
                                End If
                            End If
                        Case XmlNodeType.EndElement
                            If myXmlReader.Name.ToLower = "waypoint" Then
                                NewResult = False
                            End If
                            If myXmlReader.Name.ToLower = "name" Then
                                s_name = False
                            End If
                            If myXmlReader.Name.ToLower = "type" Then
                                s_type = False
                            End If
                    End Select
                    If myXmlReader.LineNumber / (len / 4000) < 100 Then
                        PrgBar.Value = (myXmlReader.LineNumber / (len / 4000))
                    Else
                        PrgBar.Value = 100
                    End If
                End While
            End If
        Catch ex As Exception
        Finally
            If Not (myXmlReader Is Nothing) Then
                myXmlReader.Close()
                PrgBar.Value = 100
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        PrgBar.Visible = False
    End Sub

End Class
