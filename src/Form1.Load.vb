' Runs once when the form loads and builds all of the form's shared state in a fixed order. It
' picks a screen scale and sets default fields, then fills the waypoint icon types from
' wp_types.txt and the settings from BrabeNex.ini, falling back to built-in defaults when reading
' fails. It then checks regnum.key against values derived from the device ID, reads the current
' map's georeference, and mirrors every setting into menu check marks and timer intervals. Later
' steps read values set by earlier ones: Map_fname, Lang_file and Map_folder come from the ini, so
' the ini must be read before the map, language and folder steps. Reg_C_parser, Reg_Geo_C_parser
' and Activ_C_parser each fold the device ID through an RPN template evaluated by Parse_RPN.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends by calling Display_Data, so every field and menu state it shows has already been set
    ''' above.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sr As StreamReader
        Dim i As Integer

        ' A form wider than 240 pixels gets scale 2, otherwise 1. The scale multiplies icon sizes
        ' and the GTM picture size, so a 480-wide form gets 32x32 icons and a 480x640 picture.
        If (Me.Width > 240) Then
            is_PDA_VGA = 2
        Else
            is_PDA_VGA = 1
        End If

        Resize_Components()

        ImageList1.ImageSize = New Size(16 * is_PDA_VGA, 16 * is_PDA_VGA)
        ImageList3.ImageSize = New Size(16 * is_PDA_VGA, 16 * is_PDA_VGA)
        ToolBar1.ImageList = ImageList1
        ToolBarButton6.Style = ToolBarButtonStyle.Separator
        ' Toolbar image indexes point into ImageList1, so they follow the order of the images in
        ' that list.
        ToolBarButton3.ImageIndex = 0
        ToolBarButton2.ImageIndex = 1
        ToolBarButton4.ImageIndex = 2
        ToolBarButton1.ImageIndex = 3

        ListView1.Font = New Font("Microsoft Sans Serif", 7, FontStyle.Regular)
        Label29.Font = New Font("Microsoft Sans Serif", 7, FontStyle.Regular)

        Color_Sat_base = System.Drawing.Color.FromArgb(195, 126, 53)
        Color_LBlue = System.Drawing.Color.FromArgb(80, 94, 149)
        Color_Sat_view = Color.Blue
        Color_Sat_active = Color.Green
        Color_Orange = System.Drawing.Color.FromArgb(255, 165, 69)

        Get_pos_in_progress = False
        Blank_map_res_x = 86700
        Blank_map_res_y = 120000

        ' Index-like fields such as Target_partner, active_wp_type, m_index and
        ' nearest_route_point start at -1, which is below any array index.
        Dist_track_lon = -255
        Dist_track_lat = -255
        Available_maps_num = 0
        Target_type = 0
        Target_partner = -1
        Geo_mode = 0
        Map_width = 0
        Map_height = 0
        is_waypoints_loaded = False
        active_wp_type = -1
        active_wp_subtype = 0
        m_index = -1

        Terra_image_mode = 0
        Map_view_size = 0
        timage_width = 500

        ' ac_key keeps "Null" when regnum.key cannot be read below, so the activation check then
        ' compares against "Null".
        ac_key = "Null"
        Average_speed = 0
        Track_length = 0
        valid_lat_lon = False
        NMEA_active = False
        NMEA_logged_string = ""

        track_loaded_as_auto = False

        Direction_indicator_index = 0
        nearest_route_point = -1

        was_key_zoom_out = False
        GPGGA_present = False

        Save_pos_active = False
        Turn_off_state = 0

        humap_sid = "YOUR_HUMAP_SID"

        Map_rotate_angle = 0
        is_icon_big = 0
        map_from_GTM = 0
        finescroll_map = True
        down_move_center = False

        ' The picture size follows the scale chosen above: 240x320 at scale 1 and 480x640 at scale
        ' 2.
        If (is_PDA_VGA = 1) Then
            gtm_picture_width = 240
            gtm_picture_height = 320
        Else
            gtm_picture_width = 480
            gtm_picture_height = 640
        End If

        m_max = 0
        g_max = 0
        p_max = 0
        t_max = 0
        r_max = 0

        GPRMC_poi = -1
        GPGGA_poi = -1
        GPGSA_poi = -1
        GPGSV_poi = -1
        GPVTG_poi = -1

        From_Last_Sentence = ""
        From_Last_Logged_Sentence = ""

        ' Formats 1.1 with the current culture and keeps the character at position 1, which is the
        ' decimal separator. For example, "1,1" gives ",". Later reads replace "." with this
        ' separator so that CDbl can parse "47.5" as "47,5" under such a culture.
        Decimal_digit = (1.1).ToString 'Decimal_digit identification
        Decimal_digit = Decimal_digit.Substring(1, 1)


        'Populating the TreeView when the form is loaded        
        Dim tmpWMTreeNode As New TreeNode
        ' The root node gets one empty child so that the tree draws an expand sign before any
        ' subdirectory is listed.
        Try
            tmpWMTreeNode.ImageIndex = icoClose '"closed_folder.bmp"
            tmpWMTreeNode.SelectedImageIndex = icoOpen '"root.bmp"

            tmpWMTreeNode.Text = "\"
            'Adding the WM node to the TreeView           
            TreeView1.Nodes.Add(tmpWMTreeNode)
            'Adding an empty Node for the WM node so that it shows the + for the next Sub directory populating
            tmpWMTreeNode.Nodes.Add("")
        Catch ex As Exception
            ' A failure here only shows the exception text, and loading continues with whatever
            ' nodes were added.
            MsgBox(ex.ToString())
        End Try

        'populating icon types
        Dim icon_type_index As Byte
        Dim app_path As String
        Dim icon_load_str As String
        app_path = GetAppPath()

        Try
            ' Each line of wp_types.txt becomes one Icon_type entry, starting at index 0. If
            ' reading fails at any point, for example because the file is missing or has more
            ' lines than Icon_type holds, the catch writes six defaults over indexes 0 to 5, and
            ' any entries already read past index 5 stay.
            sr = New StreamReader(app_path + "\wp_types.txt")
            i = 0
            Do
                icon_load_str = sr.ReadLine()
                If Not icon_load_str Is Nothing Then
                    Icon_type(i) = icon_load_str
                    i = i + 1
                End If
            Loop Until icon_load_str Is Nothing
            sr.Close()
        Catch fileEx As Exception  'default icon types
            Icon_type(0) = "Waypoint"
            Icon_type(1) = "Geocache"
            Icon_type(2) = "Trackpoint"
            Icon_type(3) = "Routepoint"
            Icon_type(4) = "Home"
            Icon_type(5) = "Hotel"
        End Try
        ' Reads indexes 0 through 50, so Icon_type must hold at least 51 entries. Empty entries,
        ' including blank lines from the file, are skipped.
        For icon_type_index = 0 To 50
            If Icon_type(icon_type_index) <> "" Then
                ComboBox4.Items.Insert(icon_type_index, Icon_type(icon_type_index))
            End If
        Next


        'Loading initialising file
        Try
            ' The ini is positional: 36 lines, one value per line, in exactly this order, so
            ' inserting or removing a line shifts every later value. If any line fails to read or
            ' convert, the catch replaces all 36 values with defaults, including those already
            ' read.
            sr = New StreamReader(app_path + "\BrabeNex.ini")
            Port = CType(sr.ReadLine(), Integer)
            BRate = sr.ReadLine()
            Track_AS = CType(sr.ReadLine(), Byte)
            Unit = CType(sr.ReadLine(), Byte)
            Sonar_Sound = CInt(sr.ReadLine())
            Datum_f = CType(sr.ReadLine(), Byte)
            Geocaching_fname = sr.ReadLine()
            ThreeD_req = CType(sr.ReadLine(), Byte)
            Refresh_rate = CInt(sr.ReadLine())
            Map_fname = sr.ReadLine()
            cx = CLng(sr.ReadLine())
            cy = CLng(sr.ReadLine())
            GPS_Centered = CType(sr.ReadLine(), Byte)
            Map_waypoints = CType(sr.ReadLine(), Byte)
            Show_direction = CType(sr.ReadLine(), Byte)
            Averaging = CType(sr.ReadLine(), Byte)
            Show_track = CType(sr.ReadLine(), Byte)
            ' The scale is stored with "." and converted through the local separator, so "1.5"
            ' parses on any culture.
            Map_scale = CDbl(Replace(sr.ReadLine(), ".", Decimal_digit))
            Lang_file = sr.ReadLine()
            Share_type = CType(sr.ReadLine(), Byte)
            Tr_interval = CType(sr.ReadLine(), Byte)
            Blank_map = CType(sr.ReadLine(), Byte)
            Auto_select = CType(sr.ReadLine(), Integer)
            Show_partners = CType(sr.ReadLine(), Byte)
            Sh_interval = CType(sr.ReadLine(), Byte)
            tracklog_on = CType(sr.ReadLine(), Byte)
            Terra_map_type = CType(sr.ReadLine(), Byte)
            is_map_perspective = CType(sr.ReadLine(), Byte)
            Show_route = CType(sr.ReadLine(), Byte)
            Show_label = CType(sr.ReadLine(), Byte)
            Show_icon = CType(sr.ReadLine(), Byte)
            Show_calib_points = CType(sr.ReadLine(), Byte)
            Map_folder = sr.ReadLine()
            World_map_coverage = CType(sr.ReadLine(), Byte)
            Auto_Flip = CType(sr.ReadLine(), Byte)
            show_latlon = CType(sr.ReadLine(), Byte)
            sr.Close()
        Catch
            If Not sr Is Nothing Then sr.Close()
            Port = 1
            BRate = "4800"
            Track_AS = 1
            Unit = 0
            Sonar_Sound = 0
            Datum_f = 0
            Geocaching_fname = "Please open first..."
            ThreeD_req = 1
            Refresh_rate = 1
            ' An empty map name makes the GMI branch below throw, so without an ini the map starts
            ' uncalibrated.
            Map_fname = ""
            cx = -15000
            cy = -15000
            GPS_Centered = 0
            Map_waypoints = 1
            Show_direction = 1
            Averaging = 1
            Show_track = 1
            Map_scale = 1
            Lang_file = "language_eng.txt"
            Share_type = 0
            Tr_interval = 0
            Blank_map = 0
            Auto_select = 0
            Show_partners = 1
            Sh_interval = 2
            tracklog_on = 1
            Terra_map_type = 0
            is_map_perspective = 0
            Show_route = 1
            Show_label = 1
            Show_icon = 1
            Show_calib_points = 1
            Map_folder = "/"
            World_map_coverage = 0
            Auto_Flip = 0
            show_latlon = 1
        End Try

        Try
            ' Errors from scanning the map folder are ignored, and loading continues.
            ProcessDirectory(Map_folder)
        Catch
        End Try

        'Language handling
        Lang_Load()

        'RPN parsers strings
        RPNString_o = "key 3 + c 2 + *"
        ' The parsers replace the "key" and "c" tokens in these templates with numbers.
        ' RPNString_o serves Reg_C_parser and RPNString_o2 serves Reg_Geo_C_parser.
        RPNString_o2 = "key 13 + c 2 + *"
        RPNString_o3 = "key 5 + c 3 + *"
        Try
            ' The first line of regnum.key is the registration code and the second is the
            ' activation code. If the file cannot be read, regnum_key becomes "Unregistered" and
            ' ac_key keeps its earlier value.
            sr = New StreamReader(app_path + "\regnum.key")
            regnum_key = sr.ReadLine()
            ac_key = sr.ReadLine()
            sr.Close()
        Catch
            regnum_key = "Unregistered"
        End Try
        ' Keeps the first nine characters of the device ID; a shorter ID makes Substring throw,
        ' and that is not caught in this method.
        Dev_ID = GetDeviceID().Substring(0, 9)

        ' The And here is not short-circuit, so both parsers always run. Full mode needs both
        ' codes to match. A matching geo code alone gives V_mode 1 plus Geo_mode 1 and needs no
        ' activation code. Anything else leaves three menu items blank and disabled and shows the
        ' device ID in TextBox10.
        If (regnum_key = Reg_C_parser(Dev_ID)) And (ac_key = Activ_C_parser(Dev_ID)) Then
            'Registration OK
            V_mode = 1
            Reg_Base.Visible = False
            Reg_OK.Visible = False
            TextBox10.Visible = False
            TextBox11.Visible = False
            TextBox13.Visible = False
            MenuItem112.Enabled = False
            Reg_Info(About_screen)
        ElseIf regnum_key = Reg_Geo_C_parser(Dev_ID) Then
            V_mode = 1
            Reg_Base.Visible = False
            Reg_OK.Visible = False
            TextBox10.Visible = False
            TextBox11.Visible = False
            TextBox13.Visible = False
            Geo_mode = 1
            Reg_Info(About_screen)
        Else
            MenuItem66.Text = ""
            MenuItem85.Text = ""
            MenuItem86.Text = ""
            MenuItem85.Enabled = False
            MenuItem86.Enabled = False
            MenuItem66.Enabled = False
            TextBox10.Text = Dev_ID
        End If

        GPS_Active = False
        Show_Area_calc = False
        Poly_Area = -1
        Poly_Perimeter = 0
        Area_calc_status = 0


        ' A target at -1000 lies outside any latitude or longitude.
        Target_LLon = -1000
        Target_LLat = -1000

        ' Keeps the images the picture boxes hold at load time, under separate names.
        Bitmap_original = CType(PictureBox1.Image, Bitmap)
        Bitmap_original_target = CType(DigitCompass_base.Image, Bitmap)
        Bitmap_original_target_big = CType(Compass_big.Image, Bitmap)

        Bitmap_original_tc = CType(Grey_panel_pic.Image, Bitmap)
        Number_of_data = 0

        Scale_Factor = 5
        GPS_Valid_Data = 0
        ' Reads Language after Lang_Load has run, and Lang_Load runs after Lang_file is set from
        ' the ini or its default, so this line must stay below both.
        GPS_Fix = Language(89)

        'populating target fields for compass
        Target_Mode = 1
        Target_Dir = 0
        Your_Dir = 0

        Mypos_num = 0
        Area_point_num = 0
        isTarget = False
        Target_read = False
        Map_calibrated = False
        Map_set_mode = 0 'Map insert mode

        ' A latitude of 255 lies outside any valid latitude. The georeference catches below write
        ' the same value when reading fails.
        Set1_lat = 255
        Set2_lat = 255
        start_first = True
        Averaging_map = 1
        Track_buff_status = 0
        Track_lap = 1
        Menu_invoke = False

        Menu_invoke = True

        hasCapture = False
        isModify = False
        isLocate = False
        showLocate = False
        saveGetPos = False

        Map_tap_mode = 1 'Set default zoom mode

        Num_of_samples = 100
        Share = 0

        Start_time = Format(System.DateTime.UtcNow, "yyyy/MM/dd HH:mm:ss")
        GPS_UTC = System.DateTime.UtcNow

        'Clear Sentence buffers
        GPRMC_Sentence(0) = ""
        GPGGA_Sentence(0) = ""
        GPGSA_Sentence(0) = ""
        GPGSV_Sentence(0) = ""
        GPVTG_Sentence(0) = ""

        nmea_log_filename = ""
        nmea_replay_filename = ""

        ' MenuItem112 is disabled here whatever the registration branch above decided.
        MenuItem70.Enabled = False
        MenuItem91.Enabled = False
        MenuItem71.Enabled = False
        MenuItem96.Enabled = False
        MenuItem112.Enabled = False
        MenuItem97.Enabled = False

        ' A name ending in "gtm", in any letter case, is read as a GTM file itself. The length
        ' check keeps Substring from failing on names shorter than three characters.
        If Len(Map_fname) >= 3 AndAlso Map_fname.Substring(Map_fname.Length - 3).ToLower() = "gtm" Then
            'Loading GTM maps
            Dim georef_gtm As StreamReader = Nothing
            Try
                georef_gtm = New StreamReader(Map_fname)
                Dim new_offset As Integer
                ' The first line is a number, and its digit count is added to it: a first line of
                ' 1234 gives 1238.
                new_offset = CInt(georef_gtm.ReadLine())
                new_offset = new_offset + CStr(new_offset).Length
                ' Next come two calibration pixel points, their longitudes and latitudes, and the
                ' map size in pixels, in that order.
                Set1_x = CInt(georef_gtm.ReadLine())
                Set1_y = CInt(georef_gtm.ReadLine())
                Set2_x = CInt(georef_gtm.ReadLine())
                Set2_y = CInt(georef_gtm.ReadLine())
                Set1_lon = CDbl(Replace(georef_gtm.ReadLine(), ".", Decimal_digit))
                Set1_lat = CDbl(Replace(georef_gtm.ReadLine(), ".", Decimal_digit))
                Set2_lon = CDbl(Replace(georef_gtm.ReadLine(), ".", Decimal_digit))
                Set2_lat = CDbl(Replace(georef_gtm.ReadLine(), ".", Decimal_digit))
                Map_width = CInt(georef_gtm.ReadLine())
                Map_height = CInt(georef_gtm.ReadLine())
                georef_gtm.Close()
                ' Map_settings runs only after all ten values are read, and map_from_GTM is set
                ' only if it returns without error. A failure in Map_settings also lands in the
                ' catch.
                Map_settings()
                map_from_GTM = 1
            Catch
                If Not georef_gtm Is Nothing Then georef_gtm.Close()
                ' On failure the calibration latitudes go back to 255 and map_from_GTM keeps its
                ' earlier value.
                Set1_lat = 255
                Set2_lat = 255
                Map_calibrated = False
            End Try
        Else
            'Loading GMI maps
            Dim georef_gmi As StreamReader = Nothing
            Try
                ' The companion file name is cut at the last "." in the whole path. For example,
                ' "\Maps\city.jpg" gives "\Maps\city.gmi". A name with no dot, including an empty
                ' Map_fname, throws and is caught below.
                georef_gmi = New StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), (Map_fname.Length - Map_fname.LastIndexOf("."))) & ".gmi")
                ' The companion GMI file holds the same ten values as a GTM file in the same
                ' order, without the leading number line.
                Set1_x = CInt(georef_gmi.ReadLine())
                Set1_y = CInt(georef_gmi.ReadLine())
                Set2_x = CInt(georef_gmi.ReadLine())
                Set2_y = CInt(georef_gmi.ReadLine())
                Set1_lon = CDbl(Replace(georef_gmi.ReadLine(), ".", Decimal_digit))
                Set1_lat = CDbl(Replace(georef_gmi.ReadLine(), ".", Decimal_digit))
                Set2_lon = CDbl(Replace(georef_gmi.ReadLine(), ".", Decimal_digit))
                Set2_lat = CDbl(Replace(georef_gmi.ReadLine(), ".", Decimal_digit))
                Map_width = CInt(georef_gmi.ReadLine())
                Map_height = CInt(georef_gmi.ReadLine())
                georef_gmi.Close()
                Map_settings()
                map_from_GTM = 0
            Catch
                If Not georef_gmi Is Nothing Then georef_gmi.Close()
                ' Any failure, such as a missing companion file or a bad value, leaves the map
                ' uncalibrated, as in the GTM branch.
                Set1_lat = 255
                Set2_lat = 255
                Map_calibrated = False
            End Try
        End If


        ListView1.Activation = ItemActivation.OneClick


        'Settings-up menubar checkboxes
        If Port = 1 Then MenuItem9.Checked = True
        ' Each stored setting checks only its matching menu item. A value outside the listed ones,
        ' such as Port 9, leaves none of the items checked.
        If Port = 2 Then MenuItem10.Checked = True
        If Port = 3 Then MenuItem11.Checked = True
        If Port = 4 Then MenuItem12.Checked = True
        If Port = 5 Then MenuItem13.Checked = True
        If Port = 6 Then MenuItem14.Checked = True
        If Port = 7 Then MenuItem15.Checked = True
        If Port = 8 Then MenuItem16.Checked = True

        ' The baud rate is compared as text, so only these exact strings match; "04800" would
        ' check nothing.
        If BRate = "4800" Then MenuItem18.Checked = True
        If BRate = "9600" Then MenuItem20.Checked = True
        If BRate = "14400" Then MenuItem40.Checked = True
        If BRate = "19200" Then MenuItem21.Checked = True
        If BRate = "38400" Then MenuItem22.Checked = True
        If BRate = "57600" Then MenuItem23.Checked = True

        If Unit = 0 Then MenuItem33.Checked = True
        If Unit = 1 Then MenuItem34.Checked = True
        If Unit = 2 Then MenuItem58.Checked = True

        ' Any nonzero sound value counts as on. From here on, most flags treat 0 as off and any
        ' other value as on.
        If Sonar_Sound = 0 Then
            MenuItem44.Checked = True
        Else
            MenuItem45.Checked = True
        End If

        If Auto_Flip = 0 Then
            MenuItem53.Checked = False
        Else
            MenuItem53.Checked = True
        End If

        If Datum_f = 0 Then
            MenuItem48.Checked = True
        End If
        If Datum_f = 1 Then
            MenuItem49.Checked = True
        End If
        If Datum_f = 2 Then
            MenuItem68.Checked = True
        End If

        ' Only 1 counts as checked here; any other value, including 2, unchecks the item.
        If Track_AS = 1 Then MenuItem101.Checked = True Else MenuItem101.Checked = False

        If GPS_Centered = 0 Then
            MenuItem59.Checked = False
        Else
            MenuItem59.Checked = True
        End If


        If Map_waypoints = 0 Then
            MenuItem63.Checked = False
        Else
            MenuItem63.Checked = True
        End If

        If Show_direction = 0 Then
            MenuItem54.Checked = False
        Else
            MenuItem54.Checked = True
        End If

        If Averaging = 0 Then
            MenuItem56.Checked = False
        Else
            MenuItem56.Checked = True
        End If

        If Show_track = 0 Then
            MenuItem77.Checked = False
        Else
            MenuItem77.Checked = True
        End If

        If Show_partners = 0 Then
            MenuItem130.Checked = False
        Else
            MenuItem130.Checked = True
        End If
        If Show_route = 0 Then
            MenuItem69.Checked = False
        Else
            MenuItem69.Checked = True
        End If
        If Show_label = 0 Then
            MenuItem93.Checked = False
        Else
            MenuItem93.Checked = True
        End If
        If Show_icon = 0 Then
            MenuItem94.Checked = False
        Else
            MenuItem94.Checked = True
        End If
        If Show_calib_points = 0 Then
            MenuItem148.Checked = False
        Else
            MenuItem148.Checked = True
        End If
        If is_map_perspective = 0 Then
            MenuItem150.Checked = False
        Else
            MenuItem150.Checked = True
        End If
        If Auto_select = 0 Then
            MenuItem127.Checked = False
        Else
            MenuItem127.Checked = True
        End If
        If Blank_map = 0 Then
            MenuItem111.Checked = False
        Else
            MenuItem111.Checked = True
        End If

        If show_latlon = 0 Then
            MenuItem168.Checked = False
        Else
            MenuItem168.Checked = True
        End If

        If tracklog_on = 0 Then
            MenuItem143.Checked = False
        Else
            MenuItem143.Checked = True
        End If

        ' Any nonzero map type selects DRG.
        If Terra_map_type = 0 Then
            MenuItem39.Checked = True
            Terra_map_type_String = "DOQ"
        Else
            MenuItem83.Checked = True
            Terra_map_type_String = "DRG"
        End If


        'Select the appropariate languegae menu
        If Lang_file = "language_eng.txt" Then
            ' File names are compared exactly. A language file under any other name is still used
            ' by Lang_Load, but no language item is checked.
            MenuItem7.Checked = True
        End If

        If Lang_file = "language_hun.txt" Then
            MenuItem102.Checked = True
        End If

        If Lang_file = "language_ger.txt" Then
            MenuItem103.Checked = True
        End If

        If Lang_file = "language_fre.txt" Then
            MenuItem104.Checked = True
        End If

        If Lang_file = "language_pol.txt" Then
            MenuItem106.Checked = True
        End If

        If Lang_file = "language_esp.txt" Then
            MenuItem124.Checked = True
        End If

        If Lang_file = "language_ita.txt" Then
            MenuItem125.Checked = True
        End If

        If Lang_file = "language_ned.txt" Then
            MenuItem126.Checked = True
        End If

        If Lang_file = "language_rus.txt" Then
            MenuItem128.Checked = True
        End If

        If Lang_file = "language_swe.txt" Then
            MenuItem129.Checked = True
        End If
        If Lang_file = "language_dan.txt" Then
            MenuItem167.Checked = True
        End If

        If Share_type = 0 Then
            MenuItem109.Checked = True
        End If

        If Share_type = 1 Then
            MenuItem110.Checked = True
        End If

        ' Values 0 and 1 both give 1 second, and 7 gives 300000 ms, which is five minutes. Values
        ' above 7 leave Timer2's interval as it was.
        If Tr_interval = 0 Then
            MenuItem162.Checked = True
            Timer2.Interval = 1000
        End If
        If Tr_interval = 1 Then
            MenuItem80.Checked = True
            Timer2.Interval = 1000
        End If
        If Tr_interval = 2 Then
            MenuItem81.Checked = True
            Timer2.Interval = 2000
        End If
        If Tr_interval = 3 Then
            MenuItem82.Checked = True
            Timer2.Interval = 5000
        End If
        If Tr_interval = 4 Then
            MenuItem87.Checked = True
            Timer2.Interval = 10000
        End If
        If Tr_interval = 5 Then
            MenuItem88.Checked = True
            Timer2.Interval = 30000
        End If
        If Tr_interval = 6 Then
            MenuItem89.Checked = True
            Timer2.Interval = 60000
        End If
        If Tr_interval = 7 Then
            MenuItem90.Checked = True
            Timer2.Interval = 300000
        End If

        ' Only values 1 to 5 are mapped, so 0 leaves Timer3's interval as it was. The default of 2
        ' gives 10 seconds.
        If Sh_interval = 1 Then
            MenuItem132.Checked = True
            Timer3.Interval = 5000
        End If
        If Sh_interval = 2 Then
            MenuItem133.Checked = True
            Timer3.Interval = 10000
        End If
        If Sh_interval = 3 Then
            MenuItem134.Checked = True
            Timer3.Interval = 30000
        End If
        If Sh_interval = 4 Then
            MenuItem135.Checked = True
            Timer3.Interval = 60000
        End If
        If Sh_interval = 5 Then
            MenuItem136.Checked = True
            Timer3.Interval = 300000
        End If


        Dim license As GpsToolsNETcf.License
        license = New GpsToolsNETcf.License
        ' The license key is assigned before the NmeaParser is created.
        license.LicenseKey = "YOUR_GPSTOOLS_LICENSE_KEY"
        objParser = New GpsToolsNETcf.NmeaParser

        'Loading Data to the address fields
        Display_Data()
    End Sub

    ''' <summary>
    ''' Folds the device ID one character at a time into a running key and returns the final key as
    ''' decimal text for comparison with regnum_key. Each step substitutes the current key and the
    ''' character code into RPNString_o and evaluates the result with Parse_RPN. For key 0 and "A"
    ''' (code 65), the substituted string is "0 3 + 65 2 + *".
    ''' </summary>
    Private Function Reg_C_parser(ByVal id As String) As String
        RPNString_o3 = "key 3 + c 2 + *"
        Dim i, c, key As Integer
        Dim rpn_s As String
        key = 0
        For i = 0 To id.Length - 1
            c = Asc(id.Chars(i))
            rpn_s = RPNString_o.Replace("key", key.ToString())
            ' The substituted numbers contain no letters, so the later replacements do not touch
            ' them.
            rpn_s = rpn_s.Replace("i", i.ToString())
            rpn_s = rpn_s.Replace("c", c.ToString())
            key = CInt(Parse_RPN(rpn_s))
            ' Keeps the running key between 0 and 65535 for the next step; for example, 70000
            ' becomes 4464.
            If key > 65535 Then key = key Mod 65536
        Next
        Reg_C_parser = key.ToString()
    End Function

    ''' <summary>
    ''' Works like Reg_C_parser but with RPNString_o2. The result is the code that registers the
    ''' Geo_mode variant.
    ''' </summary>
    Private Function Reg_Geo_C_parser(ByVal id As String) As String
        RPNString_o3 = "key 13 + c 2 + *"
        Dim i, c, key As Integer
        Dim rpn_s As String
        key = 0
        For i = 0 To id.Length - 1
            c = Asc(id.Chars(i))
            rpn_s = RPNString_o2.Replace("key", key.ToString())
            rpn_s = rpn_s.Replace("i", i.ToString())
            rpn_s = rpn_s.Replace("c", c.ToString())
            key = CInt(Parse_RPN(rpn_s))
            If key > 65535 Then key = key Mod 65536
        Next
        Reg_Geo_C_parser = key.ToString()
    End Function


    Private Function Activ_C_parser(ByVal id As String) As String
        ' Sets RPNString_o3 itself before using it, so the value the other two parsers leave there
        ' does not change this result. The result is compared with ac_key.
        RPNString_o3 = "key 5 + c 3 + *"
        Dim i, c, key As Integer
        Dim rpn_s As String
        key = 0
        For i = 0 To id.Length - 1
            c = Asc(id.Chars(i))
            rpn_s = RPNString_o3.Replace("key", key.ToString())
            rpn_s = rpn_s.Replace("i", i.ToString())
            rpn_s = rpn_s.Replace("c", c.ToString())
            key = CInt(Parse_RPN(rpn_s))
            If key > 65535 Then key = key Mod 65536
        Next
        Activ_C_parser = key.ToString()
    End Function

End Class
