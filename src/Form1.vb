' Handles menu, key and button events of the main map form. The locate and GPS menus reset panels
' or measurement state and then redraw. The registration handler compares the typed codes with
' values derived from the device ID, and either stores them or starts a limited demo. The
' arrow-key handler and the zoom-in handler both move the view by changing the shared offsets cx
' and cy and then calling Display_Map. Screen pixels convert to degrees through Pix_x_2_Lon,
' Pix_y_2_Lat and the reference corner Map_lon_ref/Map_lat_ref. Zoom-in can also replace the
' bitmap with a closer calibrated file or an online image, and it rebuilds the Set1/Set2
' calibration points before the settings routine runs.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Net

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the locate panel. The list geometry is kept in l_height and l_top so that it can be
    ''' reused, and it is scaled by is_PDA_VGA. For example, a factor of 2 gives a list 310 pixels
    ''' tall placed 88 pixels down.
    ''' </summary>
    Private Sub MenuItem97_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem97.Click 'Locate
        Hide_All(False)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Label12.Text = Language(141)
        Label12.Visible = True
        Cancel_Save.Visible = True
        Find_butt.Visible = True
        Locate_butt.Visible = True
        ComboBox2.Visible = True
        ComboBox3.Visible = True
        l_height = 155
        l_top = 44
        OK_View.Visible = True
        ' A value of -1 means no waypoint type has been picked yet, so type 0 is selected and the
        ' list is left hidden. Setting SelectedIndex can raise the combo boxes' change events.
        If active_wp_type = -1 Then
            active_wp_type = 0
            ComboBox2.SelectedIndex = active_wp_type
            ComboBox3.SelectedIndex = active_wp_subtype
        Else
            ListView1.Height = l_height * is_PDA_VGA
            ListView1.Top = l_top * is_PDA_VGA
            ListView1.Visible = True
        End If
        isLocate = True
    End Sub


    ''' <summary>
    ''' Clears the measured distance and the tracked start point, and sets tap mode 1 before
    ''' redrawing, so the GPS view comes back without a leftover measurement.
    ''' </summary>
    Private Sub MenuItem99_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem99.Click 'GPS
        Dist_pix = 0
        Dist_track_lon = 0
        Dist_track_lat = 0
        Map_tap_mode = 1
        Display_Map()
    End Sub

    ''' <summary>
    ''' Only the first nine characters of the device ID are used, so GetDeviceID must return at
    ''' least nine or Substring throws. The entered codes lose spaces and leading zeros before the
    ''' comparison, so "00123" matches "123".
    ''' </summary>
    Private Sub Reg_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Reg_OK.Click
        Dim PDA_ID As String = GetDeviceID.Substring(0, 9)
        Dim FilePath As String
        ' Two code pairs are accepted: the standard registration code or the Geo variant, each
        ' paired with the same activation code. The plain And makes every parser call run even
        ' when the first comparison fails.
        If TextBox11.Text.Trim(" ").TrimStart("0") = Reg_C_parser(PDA_ID) And TextBox13.Text.Trim(" ").TrimStart("0") = Activ_C_parser(PDA_ID) Then
            V_mode = 1
            MsgBox(Language(125), vbInformation, Language(126))
            FilePath = GetAppPath()
            ' regnum.key in the application folder is overwritten rather than appended. It holds
            ' the registration code on its first line and the activation code on its second.
            Dim myWriter As New IO.StreamWriter(FilePath & "\regnum.key", False)
            myWriter.WriteLine(Reg_C_parser(PDA_ID))
            myWriter.WriteLine(Activ_C_parser(PDA_ID))
            myWriter.Close()
            regnum_key = Reg_C_parser(PDA_ID)
            ac_key = Activ_C_parser(PDA_ID)
            MenuItem112.Enabled = False
        ElseIf TextBox11.Text.Trim(" ").TrimStart("0") = Reg_Geo_C_parser(PDA_ID) And TextBox13.Text.Trim(" ").TrimStart("0") = Activ_C_parser(PDA_ID) Then
            V_mode = 1
            MsgBox(Language(125), vbInformation, Language(126))
            FilePath = GetAppPath()
            Dim myWriter As New IO.StreamWriter(FilePath & "\regnum.key", False)
            myWriter.WriteLine(Reg_Geo_C_parser(PDA_ID))
            myWriter.WriteLine(Activ_C_parser(PDA_ID))
            myWriter.Close()
            Geo_mode = 1
            regnum_key = Reg_Geo_C_parser(PDA_ID)
            ac_key = Activ_C_parser(PDA_ID)
            ' MenuItem112 is enabled only after a Geo registration, and only when MenuItem96 is
            ' already enabled. A standard registration disables it.
            If MenuItem96.Enabled Then
                MenuItem112.Enabled = True
            End If
        Else
            ' In the demo branch, the last-write time of the marker file is taken as the trial
            ' start. If reading fails, the file is created and today is used, so the count starts
            ' on that run.
            V_mode = 0
            Dim f As IO.StreamReader
            Dim mp As String
            Dim datum As Date
            Try
                f = New IO.StreamReader("\Windows\decwini.inf")
                mp = f.ReadLine
                f.Close()
                datum = System.IO.File.GetLastWriteTime("\Windows\decwini.inf")
            Catch ex As Exception
                Dim myWriter2 As New IO.StreamWriter("\Windows\decwini.inf", False)
                myWriter2.WriteLine("{E6564A-AF45D4}")
                myWriter2.Close()
                datum = Today
            End Try

            ' Formatting both dates as yyyyMMdd makes the string comparison follow date order. On
            ' the fourteenth day after the file was written, the strings are equal and the
            ' application exits.
            If Format(datum.AddDays(14), "yyyyMMdd") <= Format(Today, "yyyyMMdd") Then
                MsgBox(Language(127), vbOKOnly + vbExclamation, Language(102))
                Application.Exit()
            Else
                MsgBox("DEMO mode!", vbInformation, Language(126))
                MenuItem78.Enabled = False
                MenuItem28.Enabled = False
                MenuItem112.Enabled = False
            End If
        End If
        ' Unless the application is exiting, every outcome restores the main menus, hides the
        ' registration controls and refreshes the about screen.
        MenuItem85.Text = Language(217)
        MenuItem66.Text = Language(43)
        MenuItem86.Text = "GPS"
        MenuItem85.Enabled = True
        MenuItem86.Enabled = True
        MenuItem66.Enabled = True
        Reg_Base.Visible = False
        Reg_OK.Visible = False
        TextBox10.Visible = False
        TextBox11.Visible = False
        TextBox13.Visible = False
        Reg_Info(About_screen)
    End Sub


    ''' <summary>
    ''' Each arrow key shifts cx and cy by the difference between De_Rotated of the screen centre
    ''' and De_Rotated of a point 50 pixels away in that key's direction. Panning is therefore
    ''' computed in map space and follows the screen direction.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Map_Base.Visible Then
            If Map_calibrated Then
                Dim Actual_lat, Actual_lon As Double
                ' Converts screen point (0,0) to degrees using the inverse of the cx/cy offset.
                ' For example, with cy = 100 and Pix_y_2_Lat = 1000, the latitude is Map_lat_ref +
                ' 0.1.
                Actual_lat = Map_lat_ref - (0 - cy) / Pix_y_2_Lat
                Actual_lon = (0 - cx) / Pix_x_2_Lon + Map_lon_ref
                Select Case e.KeyCode
                    Case Keys.Up
                        ' When calibrated, a pan is refused once that corner latitude or longitude
                        ' is past the ±90/±180 limits.
                        If Actual_lat <= 90 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                            Display_Map()
                        End If
                    Case Keys.Down
                        If Actual_lat >= -90 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                            Display_Map()
                        End If
                    Case Keys.Right
                        If Actual_lon <= 180 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                            Display_Map()
                        End If
                    Case Keys.Left
                        If Actual_lon >= -180 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                            Display_Map()
                        End If
                    ' Enter starts Timer9 unless was_key_zoom_out is set.
                    Case Keys.Enter
                        If Not was_key_zoom_out Then Timer9.Enabled = True
                End Select
            Else
                ' Without calibration there are no degrees to check, so panning is unbounded.
                Select Case e.KeyCode
                    Case Keys.Up
                        cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                        cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                        Display_Map()
                    Case Keys.Down
                        cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                        cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                        Display_Map()
                    Case Keys.Right
                        cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                        cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                        Display_Map()
                    Case Keys.Left
                        cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                        cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                        Display_Map()
                    Case Keys.Enter
                        If Not was_key_zoom_out Then Timer9.Enabled = True
                End Select
            End If
        End If
    End Sub


    Private Sub MenuItem101_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem101.Click
        If Track_AS = 1 Then
            Track_AS = 0
            MenuItem101.Checked = False
        Else
            Track_AS = 1
            MenuItem101.Checked = True
        End If
    End Sub
    
    ''' <summary>
    ''' The test parses as (A And B And C) Or (D And E And F), because And binds tighter than Or. A
    ''' real map may double only while the doubled bitmap stays under 64,000,000 pixels; for
    ''' example, 800×600 at scale 2 gives 3200×2400 = 7,680,000. A blank map may double only below
    ''' scale 4.
    ''' </summary>
    Private Sub Map_Zoom_in_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Map_Zoom_in.Click
        Dim Actual_scale_mode_query_zoomin As Boolean = False
        If MyMap.Width * Map_scale * 2 * MyMap.Height * Map_scale * 2 < 64000 * 1000 And Blank_map = 0 And Pix_x_2_Lon <= 240000 Or Blank_map = 1 And Map_scale < 4 And Pix_x_2_Lon <= 240000 Then
            Map_scale *= 2
            If map_from_GTM = 1 Then
                gtm_px *= 2
                gtm_py *= 2
            End If
            ' Keeps the screen centre fixed. The map pixel at the centre is W/2 − cx, and doubling
            ' it gives a new cx of 2cx − W/2. For example, with W = 240 and cx = −100, the new cx
            ' is −320.
            cx = cx * 2 - Me.Map_Base.Size.Width / 2
            cy = cy * 2 - Me.Map_Base.Size.Height / 2

            ' Recomputes pixels per degree at the new scale, from the two calibration points or
            ' from the blank-map resolution. Any exception here leaves the old values in place.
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
            ' Pixel distances on screen double along with the scale.
            Dist_pix *= 2
        Else
            ' When zoom is refused, only a map switch can add detail, and this flag lifts the
            ' ratio check below.
            Actual_scale_mode_query_zoomin = True
        End If

        ' Searches for a map covering the screen centre whose scale is closest to the current
        ' Pix_x_2_Lon. The difference must start below 120000, and the currently loaded file is
        ' skipped.
        Dim Backup_map_availability As Boolean = False
        Dim Available_maps_scale_dif As Double = 120000
        Dim Available_maps_list_index As Integer = 0
        Dim Actual_mouse_lon, Actual_mouse_lat As Double

        ' The screen centre in degrees, using the same conversion as the key handler.
        Actual_mouse_lat = Map_lat_ref - (Me.Map_Base.Size.Height / 2 - cy) / Pix_y_2_Lat
        Actual_mouse_lon = (Me.Map_Base.Size.Width / 2 - cx) / Pix_x_2_Lon + Map_lon_ref

        If Map_scale > 1 And Blank_map = 0 Then
            For map_index As Integer = 0 To Available_maps_num - 1
                If Actual_mouse_lat <= Available_maps_lat_max(map_index) And Actual_mouse_lat >= Available_maps_lat_min(map_index) And Actual_mouse_lon <= Available_maps_lon_max(map_index) And Actual_mouse_lon >= Available_maps_lon_min(map_index) Then
                    If Available_maps_scale_dif > Math.Abs(Available_maps_scale(map_index) - Pix_x_2_Lon) Then
                        ' A candidate qualifies if it is at least as detailed as the current map,
                        ' or if the centre lies outside the current map. The east and south edges
                        ' come from Set1 plus the bitmap size divided by the unscaled pixels per
                        ' degree.
                        If Available_maps_scale(map_index) >= Pix_x_2_Lon Or _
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

        ' Switches maps only when a candidate exists, auto-select is on and online mode is off.
        ' The candidate's scale must also be under twice the current scale, or zoom must have been
        ' refused. For example, a current scale of 1000 and a candidate of 1800 gives 1.8, so the
        ' map switches; a candidate of 2500 does not qualify unless zoom was refused.
        If Map_calibrated And Backup_map_availability And Auto_select = 1 And (Math.Abs(Available_maps_scale(Available_maps_list_index) / Pix_x_2_Lon) < 2 Or Actual_scale_mode_query_zoomin) And Terra_image_mode = 0 Then
            Map_fname = Available_maps_name(Available_maps_list_index)
            Dim myFile_gmi As StreamReader = Nothing
            Try
                ' The calibration file has the map's name with the extension replaced by .gmi. The
                ' name is cut at the last '.' in the full path. The lines are x1, y1, x2, y2,
                ' lon1, lat1, lon2, lat2, width and height.
                myFile_gmi = New StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi")
                ' Each '.' in the coordinates is replaced with Decimal_digit so that CDbl parses
                ' them under the locale's separator. If reading fails, the values read so far are
                ' kept, and ShowMyMap still runs.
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
                ' The new file starts at scale 1, and Map_settings rebuilds the conversion from
                ' the fresh calibration.
                Map_scale = 1
                Map_settings()
            Catch
                If Not myFile_gmi Is Nothing Then myFile_gmi.Close()
            End Try
            ShowMyMap()
            ' Inverse of the centre conversion above, so the same geographic point stays at the
            ' screen centre on the new map.
            cx = Me.Map_Base.Size.Width / 2 - (Actual_mouse_lon - Map_lon_ref) * Pix_x_2_Lon
            cy = Me.Map_Base.Size.Height / 2 - (Map_lat_ref - Actual_mouse_lat) * Pix_y_2_Lat
            Display_Map()
        ElseIf Terra_image_mode = 1 And Auto_select = 1 And Map_scale >= 4 And Pix_x_2_Lon <= 128000 Then
            If World_map_coverage = 0 Then
                ' The box spans twice the image width in current degrees. For example, width 480
                ' with 4800 pixels per degree gives 0.2°, or ±0.1° around the centre. The height
                ' grows by 9 pixels per degree of latitude above 30: at 45° it is width + 195.
                Dim width_container As Double = timage_width / Pix_x_2_Lon * 2
                timage_height = timage_width + 60 + (Actual_mouse_lat - 30) * 9
                Dim terra_query As String = "http://www.terraserver-usa.com/ogcmap.ashx?version=1.1.1&request=GetMap&Layers=" & Terra_map_type_String & "&Styles=Geo Grid White&SRS=EPSG:4326&" & _
                "BBOX=" & (Actual_mouse_lon - width_container * 0.5).ToString.Replace(Decimal_digit, ".") & "," & (Actual_mouse_lat - width_container * 0.5).ToString.Replace(Decimal_digit, ".") & "," & _
                (Actual_mouse_lon + width_container * 0.5).ToString.Replace(Decimal_digit, ".") & "," & (Actual_mouse_lat + width_container * 0.5).ToString.Replace(Decimal_digit, ".") & "&" & _
                "width=" & timage_width.ToString & "&height=" & timage_height.ToString & "&format=image/jpeg&Exceptions=se_xml"
                ' A failed request or a timeout after 10 seconds leaves the current map untouched.
                ' A failure while decoding the image also unchecks MenuItem3 and turns image mode
                ' off.
                Dim myWebResponse As HttpWebResponse
                Try
                    Dim myWebRequest As HttpWebRequest = HttpWebRequest.Create(terra_query)
                    myWebRequest.Timeout = 10000
                    myWebResponse = myWebRequest.GetResponse
                    ' The old bitmap is freed only once the new one is decoded (copied, since Mono
                    ' decodes lazily). If decoding fails, MyMap stays and online mode is turned off.
                    Dim old_map As Bitmap = MyMap
                    Try
                        MyMap = New Bitmap(New Bitmap(myWebResponse.GetResponseStream))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        ' The image corners become the calibration points. Set1 is the north-west
                        ' corner at (0,0), and Set2 is the south-east corner at the image size.
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = timage_width
                        Set2_y = timage_height
                        Set1_lon = Actual_mouse_lon - width_container * 0.5
                        Set1_lat = Actual_mouse_lat + width_container * 0.5
                        Set2_lon = Actual_mouse_lon + width_container * 0.5
                        Set2_lat = Actual_mouse_lat - width_container * 0.5
                        Map_width = timage_width
                        Map_height = timage_height
                        Map_scale = 1
                        ' Terra_Map_settings recomputes the conversions from these points.
                        ' Redrawing is skipped while the map is hidden.
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        myWebRequest.Abort()
                        myWebResponse.Close()
                    End Try
                Catch ex As Exception
                End Try
            ElseIf World_map_coverage = 1 Then
                ' The length of one degree of latitude and of longitude at the centre, measured
                ' over ±0.5° with GPS_Distance. These become metres when Unit is 1 (feet).
                Dim lat_degree_length As Double = GPS_Distance(Actual_mouse_lat - 0.5, Actual_mouse_lon, Actual_mouse_lat + 0.5, Actual_mouse_lon)
                Dim lon_degree_length As Double = GPS_Distance(Actual_mouse_lat, Actual_mouse_lon - 0.5, Actual_mouse_lat, Actual_mouse_lon + 0.5)
                If Unit = 1 Then 'Convert from feet to meters 
                    lat_degree_length /= 3.2808399
                    lon_degree_length /= 3.2808399
                End If

                ' Rounded and kept at least 1. For example, Pix_x_2_Lon = 26087 gives 2, and
                ' 200000 gives 0.26, which rounds to 0 and is raised to 1.
                Dim actual_height As Double = Math.Round(52174 / Pix_x_2_Lon, 0)
                If actual_height < 1 Then actual_height = 1
                Dim expedia_query As String = "http://www.expedia.com/pub/agent.dll?qscr=mrdt&ID=YOUR_APP_ID&CenP=" & Actual_mouse_lat.ToString.Replace(Decimal_digit, ".") & "," & Actual_mouse_lon.ToString.Replace(Decimal_digit, ".") & _
                               "&Lang=EUR0809&Alti=" & actual_height.ToString & "&Size=600,600&Offs=0,0&MapS=0"
                Dim myWebResponse As HttpWebResponse
                Try
                    Dim myWebRequest As HttpWebRequest = HttpWebRequest.Create(expedia_query)
                    myWebRequest.Timeout = 20000
                    myWebResponse = myWebRequest.GetResponse
                    Dim old_map As Bitmap = MyMap
                    Try
                        MyMap = New Bitmap(New Bitmap(myWebResponse.GetResponseStream))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 600
                        Set2_y = 600

                        ' The half-span in degrees is actual_height × 830 divided by the metre
                        ' length of a degree, then halved. For example, height 2 with 83000 m per
                        ' degree gives ±0.01°.
                        Set1_lon = Actual_mouse_lon - actual_height * 830 / lon_degree_length / 2
                        Set1_lat = Actual_mouse_lat + actual_height * 830 / lat_degree_length / 2
                        Set2_lon = Actual_mouse_lon + actual_height * 830 / lon_degree_length / 2
                        Set2_lat = Actual_mouse_lat - actual_height * 830 / lat_degree_length / 2

                        Map_width = 600
                        Map_height = 600
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        myWebRequest.Abort()
                        myWebResponse.Close()
                    End Try
                Catch ex As Exception
                End Try
            Else
                ' At least 1. For example, 350 pixels per degree gives 2, and the box is ±0.01348°
                ' in latitude and ±0.019496° in longitude. The x parameters carry latitude and the
                ' y parameters carry longitude.
                Dim actual_height As Double = 700 / Pix_x_2_Lon
                If actual_height < 1 Then actual_height = 1

                Dim hungary_query As String = "http://terkepek.hu/get.php?x1=" & Math.Round(Actual_mouse_lat - 0.00674 * actual_height, 6).ToString.Replace(Decimal_digit, ".") & "&y1=" & Math.Round(Actual_mouse_lon - 0.009748 * actual_height, 6).ToString.Replace(Decimal_digit, ".") & "&x2=" & _
                Math.Round(Actual_mouse_lat + 0.00674 * actual_height, 6).ToString.Replace(Decimal_digit, ".") & "&y2=" & Math.Round(Actual_mouse_lon + 0.009748 * actual_height, 6).ToString.Replace(Decimal_digit, ".") & "&size=5&sid=" & humap_sid & "&map=Hungary\\Budapest\\Budapest.mdf"

                Dim myWebResponse As HttpWebResponse
                Try
                    Dim myWebRequest As HttpWebRequest = HttpWebRequest.Create(hungary_query)
                    myWebRequest.Timeout = 25000
                    myWebResponse = myWebRequest.GetResponse
                    Dim old_map As Bitmap = MyMap
                    Try
                        MyMap = New Bitmap(New Bitmap(myWebResponse.GetResponseStream))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 700
                        Set2_y = 700

                        ' Calibration uses the same offsets as the query, so the 700×700 image
                        ' maps exactly onto the requested box.
                        Set1_lon = Actual_mouse_lon - 0.009748 * actual_height
                        Set1_lat = Actual_mouse_lat + 0.00674 * actual_height
                        Set2_lon = Actual_mouse_lon + 0.009748 * actual_height
                        Set2_lat = Actual_mouse_lat - 0.00674 * actual_height

                        Map_width = 700
                        Map_height = 700
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        myWebRequest.Abort()
                        myWebResponse.Close()
                    End Try

                Catch ex As Exception
                End Try
            End If
        End If
    End Sub


End Class
