' Handles the main menu screen and related menu commands. Main_menu_MouseDown checks which of four
' tap rectangles was hit and runs one action: start averaging a GPS position, open and calibrate a
' map or show the loaded one, enter a target or navigate to it, or browse waypoints. The position
' actions reset shared counters such as Number_of_data and Pos_Lat_Valid, then start GPS reading
' and Timer1. OK_Getpos_Click later reads those averaged values to show the result.
' Hide_All(False) runs before each screen is built, and each action then turns on only the
' controls it needs.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Threading
Imports GpsToolsNETcf
Imports System.Net.Sockets
Imports OpenNETCF.IO.Serial

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

#End Region



    Private Sub Main_menu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Main_menu.MouseDown
        ' Rectangle bounds are in base screen units and are multiplied by is_PDA_VGA. With a
        ' factor of 2, this area spans x 26–274 and y 26–96. The checks are strict and the y
        ' ranges of the four areas do not overlap, so a tap on a border such as y = 48 matches no
        ' area.
        If e.X > 13 * is_PDA_VGA And e.Y > 13 * is_PDA_VGA And e.X < 137 * is_PDA_VGA And e.Y < 48 * is_PDA_VGA Then

            ' Clears the averaging state so the new position is built only from fixes read after
            ' this tap. Save_pos_active and Get_pos_in_progress let the rest of the form know an
            ' acquisition is running.
            Number_of_data = 0
            Pos_Lat_Valid = 0
            Pos_Lon_Valid = 0
            Pos_Alt_Valid = 0
            Dist = 0
            Target_Dir = 0
            Save_pos_active = True
            Get_pos_in_progress = True
            Display_Data()
            Hide_All(False)
            Stop_butt.Visible = False
            Start_butt.Visible = False
            OK_Getpos.Visible = True
            ' GPS reading starts only if it is not already active, so a second tap does not start
            ' a second reader.
            If Not GPS_Active Then
                GPS_StartRead()
            End If
            Timer1.Enabled = True

        End If

        If e.X > 105 * is_PDA_VGA And e.Y > 48 * is_PDA_VGA And e.X < 225 * is_PDA_VGA And e.Y < 82 * is_PDA_VGA Then
            ' The file dialog opens only when no map is loaded: the name is still the placeholder
            ' text, no blank map is in use, and Terra_image_mode is 0. Otherwise the else branch
            ' just shows the current map.
            If Map_fname = "Map name here..." And Blank_map = 0 And Terra_image_mode = 0 Then
                Dim w_gmi As Integer = 0
                map_from_GTM = 0
                If (OpenFileDialog2.ShowDialog() = DialogResult.OK) Then
                    Map_fname = OpenFileDialog2.FileName

                    ' Resets the map offset and disables six map-dependent menu items while the
                    ' new map is loaded and calibrated. The calibration defaults start at scale 1
                    ' and size 0.
                    cx = -15000
                    cy = -15000

                    MenuItem70.Enabled = False
                    MenuItem91.Enabled = False
                    MenuItem71.Enabled = False
                    MenuItem96.Enabled = False
                    MenuItem112.Enabled = False
                    MenuItem97.Enabled = False

                    Map_scale = 1
                    Map_width = 0
                    Map_height = 0

                    ' A file ending in "gtm" holds its own header. The first line is a number,
                    ' then come two calibration points as pixel x/y and lon/lat, then the map
                    ' width and height.
                    If Map_fname.Substring(Map_fname.Length - 3).ToLower = "gtm" Then

                        Dim s1 As System.IO.StreamReader = Nothing
                        Try
                            s1 = New System.IO.StreamReader(Map_fname)
                            Dim header_length As Integer = CInt(s1.ReadLine)
                            header_length = header_length + header_length.ToString.Length

                            Set1_x = CInt(s1.ReadLine)
                            Set1_y = CInt(s1.ReadLine)
                            Set2_x = CInt(s1.ReadLine)
                            Set2_y = CInt(s1.ReadLine)
                            ' Coordinates are stored with "." as the decimal point, which is
                            ' replaced by Decimal_digit before conversion. This lets CDbl parse
                            ' them under a locale that uses another separator.
                            Set1_lon = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set1_lat = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set2_lon = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set2_lat = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Map_width = CInt(s1.ReadLine)
                            Map_height = CInt(s1.ReadLine)

                            s1.Close()
                            ' map_from_GTM becomes 1 only if every header line parsed. If any line
                            ' fails, the flag stays 0 but the map is still set up and shown with
                            ' whatever fields were read.
                            map_from_GTM = 1
                        Catch ex As Exception
                            If Not s1 Is Nothing Then s1.Close()
                        End Try

                        Me.Hide_All(False)
                        Me.MenuItem111.Checked = False

                        Blank_map = 0
                        Me.Map_settings()
                        Me.ShowMyMap()
                    Else
                        ' Other images take their calibration from a sidecar ".gmi" file with the
                        ' same line layout as the gtm header, minus the leading length line.
                        Dim s1 As System.IO.StreamReader = Nothing
                        Try
                            ' The sidecar name replaces everything from the last "." with ".gmi",
                            ' so "map.jpg" becomes "map.gmi".
                            s1 = New System.IO.StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi")
                            Set1_x = CInt(s1.ReadLine)
                            ' w_gmi records that the sidecar opened and its first line parsed. The
                            ' Catch block uses it to tell "no usable sidecar" apart from "sidecar
                            ' broken part way".
                            w_gmi = 1
                            Set1_y = CInt(s1.ReadLine)
                            Set2_x = CInt(s1.ReadLine)
                            Set2_y = CInt(s1.ReadLine)
                            Set1_lon = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set1_lat = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set2_lon = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Set2_lat = CDbl(Replace(s1.ReadLine, ".", Decimal_digit))
                            Map_width = CInt(s1.ReadLine)
                            Map_height = CInt(s1.ReadLine)
                            s1.Close()
                            ' A width of 0 in the sidecar means the size must be read from the
                            ' picture. The old bitmaps are disposed before loading, and the new
                            ' one is disposed right after, since only its size is kept here.
                            If Map_width = 0 Then
                                If Not MyMap Is Nothing Then
                                    MyMap.Dispose()
                                End If

                                If Not map_offscreen Is Nothing Then
                                    map_offscreen.Dispose()
                                End If

                                MyMap = New Bitmap(Map_fname)

                                Map_width = MyMap.Width
                                Map_height = MyMap.Height

                                MyMap.Dispose()
                            End If
                            Me.Map_settings()

                        Catch
                            If Not s1 Is Nothing Then s1.Close()
                            ' Without a usable sidecar, both calibration latitudes are set to 255,
                            ' outside the ±90 range, and the map is marked uncalibrated.
                            If w_gmi = 0 Then
                                Set1_lat = 255
                                Set2_lat = 255

                                Map_calibrated = False
                            Else
                                ' When the sidecar failed after its first line, the image size is
                                ' measured from the picture itself so Map_settings still gets real
                                ' dimensions.
                                If Not MyMap Is Nothing Then
                                    MyMap.Dispose()
                                End If

                                If Not map_offscreen Is Nothing Then
                                    map_offscreen.Dispose()
                                End If

                                ' A picture that does not load is left to ShowMyMap below, which
                                ' hides the map and reports it.
                                Try
                                    MyMap = New Bitmap(Map_fname)

                                    Map_width = MyMap.Width
                                    Map_height = MyMap.Height

                                    MyMap.Dispose()
                                    Me.Map_settings()
                                Catch
                                End Try
                            End If
                        End Try

                        Me.Hide_All(False)
                        Me.MenuItem111.Checked = False

                        Blank_map = 0
                        Me.ShowMyMap()

                    End If
                End If

            Else

                Get_pos_in_progress = False


                Hide_All(False)
                Me.ShowMyMap()
            End If

        End If

        If e.X > 13 * is_PDA_VGA And e.Y > 82 * is_PDA_VGA And e.X < 160 * is_PDA_VGA And e.Y < 118 * is_PDA_VGA Then

            ' With no target yet, opens the target entry panel. With a target already set, the
            ' Else branch opens the compass and starts navigating to it.
            If isTarget = False Then

                Way_Label = ""
                Menu_invoke = True
                Get_pos_in_progress = False
                Hide_All(False)
                Me.Panel1.Visible = True
                Me.Grey_panel_pic.Visible = True
                Me.OK_Target.Visible = True
                Me.Cancel.Visible = True
                Me.Find_butt.Visible = True
                Me.Locate_butt.Visible = True
                Me.Label14.Visible = True
                Me.Label15.Visible = True
                Me.Label16.Visible = True
                Me.Label17.Visible = True
                TextBox3.Text = "0"
                TextBox4.Text = "0"
                TextBox5.Text = "0"
                TextBox6.Text = "0"
                TextBox7.Text = "0"
                TextBox8.Text = "0"
                TextBox9.Text = "0"

                Redraw_pos_box()

                ' ListView geometry for this panel, in base units. It is scaled when the list is
                ' shown, and the waypoint browse screen uses different values.
                l_height = 91
                l_top = 106

                ' active_wp_type of -1 means no waypoint category has been chosen yet. The first
                ' category is selected in that case. Otherwise the list is shown straight away
                ' with this panel's geometry.
                If active_wp_type = -1 Then
                    active_wp_type = 0
                    ComboBox2.SelectedIndex = active_wp_type
                    ComboBox3.SelectedIndex = active_wp_subtype
                Else
                    ListView1.Height = l_height * is_PDA_VGA
                    ListView1.Top = l_top * is_PDA_VGA
                    ListView1.Visible = True
                End If

                ComboBox3.Visible = True
                ComboBox2.Visible = True

                Dim lat_pos_neg As Boolean = False
                Dim lon_pos_neg As Boolean = False

                Try
                    Dim lat_deg, lon_deg, lat_min, lon_min, lat_sec, lon_sec As Double

                    If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = Nothing Then
                        lat_deg = 0
                    Else
                        If TextBox3.Text.Substring(0, 1) = "-" Then
                            lat_pos_neg = True
                        End If
                        lat_deg = Convert.ToDouble(TextBox3.Text)
                    End If

                    If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = Nothing Then
                        lat_min = 0
                    Else
                        lat_min = Convert.ToDouble(TextBox4.Text)
                    End If

                    If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = Nothing Then
                        lat_sec = 0
                    Else
                        lat_sec = Convert.ToDouble(TextBox5.Text)
                    End If

                    If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = Nothing Then
                        lon_deg = 0
                    Else
                        If TextBox8.Text.Substring(0, 1) = "-" Then
                            lon_pos_neg = True
                        End If
                        lon_deg = Convert.ToDouble(TextBox8.Text)
                    End If

                    If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = Nothing Then
                        lon_min = 0
                    Else
                        lon_min = Convert.ToDouble(TextBox7.Text)
                    End If

                    If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = Nothing Then
                        lon_sec = 0
                    Else
                        lon_sec = Convert.ToDouble(TextBox6.Text)
                    End If

                    ' Degrees, minutes and seconds are combined as magnitudes and the sign is
                    ' applied afterwards. For example, 10° 30' 36" gives 10 + 0.5 + 0.01 = 10.51.
                    ' Because the boxes were just set to "0", this path fills in 0, 0.
                    Target_Lat = Abs(lat_deg) + Abs(lat_min) / 60 + Abs(lat_sec) / 3600
                    Target_Lon = Abs(lon_deg) + Abs(lon_min) / 60 + Abs(lon_sec) / 3600

                    If lat_deg < 0 Or lat_pos_neg Then
                        Target_Lat = -1 * Target_Lat
                    End If

                    If lon_deg < 0 Or lon_pos_neg Then
                        Target_Lon = -1 * Target_Lon
                    End If

                    ' Datum_f selects the coordinate display format: 0 is long, 1 is short, and
                    ' any other value is decimal degrees. The same choice is made in
                    ' OK_Getpos_Click and MenuItem70_Click.
                    If Datum_f = 0 Then
                        Fill_Target(Target_Lat, Target_Lon)
                    ElseIf Datum_f = 1 Then
                        Fill_Target_Short(Target_Lat, Target_Lon)
                    Else
                        Fill_Target_Deg(Target_Lat, Target_Lon)
                    End If

                Catch ex As Exception
                End Try

            Else

                Get_pos_in_progress = False

                Hide_All(False)
                Display_Data()
                Me.Panel3.Visible = True
                Me.Grey_panel_pic_small.Visible = True
                Me.DigitCompass_base.Visible = True
                Me.OK_DigitCompass.Visible = True
                Me.Zoom_Compass.Visible = True

                ' Navigation reuses the averaging state, so the counters are reset here just as
                ' when getting a position. Target_read tells the rest of the form that the target
                ' is in use.
                Number_of_data = 0
                Pos_Lat_Valid = 0
                Pos_Lon_Valid = 0
                Pos_Alt_Valid = 0
                Dist = 0
                Target_Dir = 0

                Target_read = True
                ' An unnamed target gets a default label from Language(107).
                If Way_Label.Trim = "" Then
                    Way_Label = Language(107)
                End If

                Display_Target()

                If Not GPS_Active Then
                    GPS_StartRead()
                End If

                Timer1.Enabled = True
            End If

        End If
        ' Opens the waypoint browser. It shares the category and list logic of the target panel
        ' but uses a taller list placed higher on the screen.
        If e.X > 55 * is_PDA_VGA And e.Y > 124 * is_PDA_VGA And e.X < 222 * is_PDA_VGA And e.Y < 161 * is_PDA_VGA Then

            Get_pos_in_progress = False

            Hide_All(False)
            Me.Panel1.Visible = True
            Me.Grey_panel_pic.Visible = True
            Me.Label12.Visible = True
            Me.Cancel_Save.Visible = True
            Me.Find_butt.Visible = True
            Me.Locate_butt.Visible = True

            l_height = 152
            l_top = 47

            OK_View.Visible = True

            If active_wp_type = -1 Then
                active_wp_type = 0
                ComboBox2.SelectedIndex = active_wp_type
                ComboBox3.SelectedIndex = active_wp_subtype
            Else
                ListView1.Height = l_height * is_PDA_VGA
                ListView1.Top = l_top * is_PDA_VGA
                ListView1.Visible = True
            End If

            ComboBox2.Visible = True
            ComboBox3.Visible = True

        End If

    End Sub

    Private Sub OK_Getpos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Getpos.Click
        ' Clearing GPS_Active ends the acquisition, so the next Get Position starts reading again.
        GPS_Active = False
        Me.Hide_All(False)

        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Label1.Visible = True
        Label2.Visible = True
        Label3.Visible = True

        ' Fewer than 3 collected fixes counts as no usable result. All three fields show
        ' Language(90) and the Save button stays hidden.
        If Number_of_data < 3 Then

            Label5.Text = Language(90)
            Label6.Text = Language(90)
            Label7.Text = Language(90)

        Else

            If Datum_f = 0 Then
                Label5.Text = Long_Format(Pos_Lat_Valid, 1, 0)
                Label6.Text = Long_Format(Pos_Lon_Valid, 2, 0)
            ElseIf Datum_f = 1 Then
                Label5.Text = Short_Format(Pos_Lat_Valid, 1, 0)
                Label6.Text = Short_Format(Pos_Lon_Valid, 2, 0)
            Else
                Label5.Text = Short_Format_Deg(Pos_Lat_Valid, 1, 0)
                Label6.Text = Short_Format_Deg(Pos_Lon_Valid, 2, 0)
            End If

            If Unit = 0 Then
                Label7.Text = Math.Round(Pos_Alt_Valid, 2).ToString + " m"
            Else
                ' Altitude is stored in metres. 3.2808399 converts it to feet, so for example 100
                ' m shows as 328.08 ft.
                Label7.Text = Math.Round(Pos_Alt_Valid * 3.2808399, 2).ToString + " ft"
            End If

            Save.Visible = True

        End If

        Label5.Visible = True
        Label6.Visible = True
        Label7.Visible = True
        Label9.Visible = True
        Label11.Visible = True

        Label10.Text = CStr(Number_of_data)
        Label10.Visible = True
        Cancel_Save.Visible = True
        ' saveGetPos marks that this panel is showing a captured position.
        saveGetPos = True
    End Sub

    ''' <summary>
    ''' Starts position averaging from the menu. It repeats the first tap area of
    ''' Main_menu_MouseDown step for step, so the two must be kept in sync.
    ''' </summary>
    Private Sub MenuItem95_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem95.Click

        Number_of_data = 0
        Pos_Lat_Valid = 0
        Pos_Lon_Valid = 0
        Pos_Alt_Valid = 0
        Dist = 0
        Target_Dir = 0
        Save_pos_active = True
        Get_pos_in_progress = True
        Display_Data()
        Hide_All(False)
        Stop_butt.Visible = False
        Start_butt.Visible = False
        OK_Getpos.Visible = True
        If Not GPS_Active Then
            GPS_StartRead()
        End If
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the add-waypoint panel, filled with the map position under the last tap.
    ''' </summary>
    Private Sub MenuItem70_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem70.Click

        Hide_All(False)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Label12.Text = Language(111)
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"
        If Datum_f = 0 Then
            ' The tap's pixel offset from cx and cy is converted using the pixels-per-degree
            ' factors and added to the reference point. Latitude is subtracted because screen y
            ' grows downward. For example, with 1000 pixels per degree, a tap 100 pixels below cy
            ' is 0.1° south of Map_lat_ref.
            Fill_Target(Map_lat_ref - (Tap_y - cy) / Pix_y_2_Lat, ((Tap_x - cx) / Pix_x_2_Lon) + Map_lon_ref)
        ElseIf Datum_f = 1 Then
            Fill_Target_Short(Map_lat_ref - (Tap_y - cy) / Pix_y_2_Lat, ((Tap_x - cx) / Pix_x_2_Lon) + Map_lon_ref)
        Else
            Fill_Target_Deg(Map_lat_ref - (Tap_y - cy) / Pix_y_2_Lat, ((Tap_x - cx) / Pix_x_2_Lon) + Map_lon_ref)
        End If
        Redraw_pos_box()

        If Unit = 0 Then
            Label13.Text = "m"
        Else
            Label13.Text = "ft"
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
        Me.OK_Add.Visible = True
        Me.Cancel.Visible = True
        ' Add_Mod_type 0 sets the OK_Add handler to add a new waypoint.
        Add_Mod_type = 0
    End Sub


End Class
