#Region " Imports "

Imports System.Math
Imports System.IO
Imports System.Net

#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub MenuItem97_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Hide_All(False)
        Panel1.Visible() = True
        Grey_panel_pic.Visible = True
        Label12.Text = Language(141)
        Label12.Visible() = True
        Cancel_Save.Visible() = True
        Find_butt.Visible() = True
        Locate_butt.Visible() = True
        ComboBox2.Visible() = True
        ComboBox3.Visible() = True
        l_height = 155
        l_top = 44
        OK_View.Visible() = True
        ' -1 means no waypoint type chosen yet. The first type is then selected and the combo
        ' boxes are shown, otherwise the list is shown.
        If (active_wp_type = -1) Then
            active_wp_type = 0
            ComboBox2.SelectedIndex = active_wp_type
            ComboBox3.SelectedIndex = active_wp_subtype
        Else
            ' Base sizes are multiplied by is_PDA_VGA.
            ListView1.Height() = l_height * is_PDA_VGA
            ListView1.Top() = l_top * is_PDA_VGA
            ListView1.Visible() = True
        End If
        isLocate = True
    End Sub

    Private Sub MenuItem99_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears the distance totals and sets tap mode 1 so taps on the map start a new
        ' measurement.
        Dist_pix = 0
        Dist_track_lon = 0
        Dist_track_lat = 0
        Map_tap_mode = 1
        Display_Map()
    End Sub

    Private Sub Reg_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Codes are checked against the first 9 characters of the device ID.
        Dim dev_id As String = GetDeviceID.Substring(0, 9)
        Dim path_file As String

        ' Typed codes are compared after trimming spaces and leading zeros. Two registration codes
        ' are accepted with the same activation code; the second one also sets Geo_mode.
        If TextBox11.Text.Trim(" ").TrimStart("0") = Reg_C_parser(dev_id) And TextBox13.Text.Trim(" ").TrimStart("0") = Activ_C_parser(dev_id) Then

            V_mode = 1
            MsgBox(Language(125), MsgBoxStyle.DefaultButton1 + MsgBoxStyle.Information, Language(126))

            path_file = GetAppPath()

            ' Overwrites the key file with two lines: the registration code, then the activation
            ' code.
            Dim sw As New StreamWriter(path_file + "\regnum.key", False)

            sw.WriteLine(Reg_C_parser(dev_id))
            sw.WriteLine(Activ_C_parser(dev_id))
            sw.Close()
            regnum_key = Reg_C_parser(dev_id)
            ac_key = Activ_C_parser(dev_id)
            MenuItem112.Enabled = False
        ElseIf TextBox11.Text.Trim(" ").TrimStart("0") = Reg_Geo_C_parser(dev_id) And TextBox13.Text.Trim(" ").TrimStart("0") = Activ_C_parser(dev_id) Then

            V_mode = 1
            MsgBox(Language(125), MsgBoxStyle.DefaultButton1 + MsgBoxStyle.Information, Language(126))
            path_file = GetAppPath()
            Dim sw As New StreamWriter(path_file + "\regnum.key", False)
            sw.WriteLine(Reg_Geo_C_parser(dev_id))
            sw.WriteLine(Activ_C_parser(dev_id))
            sw.Close()
            Geo_mode = 1
            regnum_key = Reg_Geo_C_parser(dev_id)
            ac_key = Activ_C_parser(dev_id)
            ' MenuItem112 is enabled only if MenuItem96 already is.
            If MenuItem96.Enabled Then MenuItem112.Enabled = True

        Else

            V_mode = 0
            Dim tdate As Date
            Try
                ' The marker file's last write time marks the start of the demo. If it cannot be
                ' read, it is created and the demo starts today.
                Dim rf As New StreamReader("\Windows\decwini.inf")
                Dim realstr As String = rf.ReadLine
                rf.Close()
                tdate = File.GetLastWriteTime("\Windows\decwini.inf")
            Catch ex As Exception
                Dim sw As New StreamWriter("\Windows\decwini.inf", False)
                sw.WriteLine("{E6564A-AF45D4}")
                sw.Close()
                tdate = Today()
            End Try

            ' The yyyyMMdd text compares in date order. A demo started on the 1st ends on the
            ' 15th.
            If Format(tdate.AddDays(14), "yyyyMMdd") <= Format(Today(), "yyyyMMdd") Then
                MsgBox(Language(127), MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, Language(102))
                Application.Exit()
            Else
                MsgBox("DEMO mode!", MsgBoxStyle.DefaultButton1 + MsgBoxStyle.Information, Language(126))
                MenuItem78.Enabled = False
                MenuItem28.Enabled = False
                MenuItem112.Enabled = False
            End If
        End If

        ' Runs for every outcome: restores the main menu and hides the registration controls.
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

    Private Sub Form1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If Map_Base.Visible Then
            If Map_calibrated Then
                ' Coordinates of the view's top-left corner; panning stops once that corner passes
                ' 90 degrees latitude or 180 degrees longitude.
                Dim Shift_loc_lat As Double = Map_lat_ref - (0 - cy) / Pix_y_2_Lat
                Dim Shift_loc_lon As Double = (0 - cx) / Pix_x_2_Lon + Map_lon_ref
                Select Case e.KeyCode
                    Case Keys.Up
                        If Shift_loc_lat <= 90 Then
                            ' Moves by 50 screen pixels. De_Rotated converts the step into map
                            ' offsets, so panning follows screen directions on a rotated map.
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 - 50)
                            Display_Map()
                        End If
                    Case Keys.Down
                        If Shift_loc_lat >= -90 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2 + 50)
                            Display_Map()
                        End If
                    Case Keys.Right
                        If Shift_loc_lon <= 180 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 + 50, Map_Base.Height / 2)
                            Display_Map()
                        End If
                    Case Keys.Left
                        If Shift_loc_lon >= -180 Then
                            cx = cx + De_Rotated_x(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_x(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                            cy = cy + De_Rotated_y(Map_Base.Width / 2, Map_Base.Height / 2) - De_Rotated_y(Map_Base.Width / 2 - 50, Map_Base.Height / 2)
                            Display_Map()
                        End If
                    Case Keys.Enter
                        ' Enter starts Timer9 unless was_key_zoom_out is set.
                        If Not was_key_zoom_out Then
                            Timer9.Enabled = True
                        End If
                End Select
            Else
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
                        If Not was_key_zoom_out Then
                            Timer9.Enabled = True
                        End If
                End Select
            End If
        End If
    End Sub

    Private Sub MenuItem101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toggles Track_AS between 0 and 1, keeping the menu check in step.
        If Track_AS = 1 Then
            Track_AS = 0
            MenuItem101.Checked = False
        Else
            Track_AS = 1
            MenuItem101.Checked = True
        End If
    End Sub

    Private Sub Map_Zoom_in_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim zsl As Boolean = False
        ' Zooming in doubles the scale only while the doubled bitmap stays under 64,000,000 pixels
        ' (a 2000x1500 map at scale 1 becomes 4000x3000 = 12,000,000), blank maps stay below scale
        ' 4, and the ratio of pixels to degrees longitude is at most 240000.
        If (MyMap.Width * Map_scale * 2 * MyMap.Height * Map_scale * 2 < 64000000 And Blank_map = 0 And Pix_x_2_Lon <= 240000) Or (Blank_map = 1 And Map_scale < 4 And Pix_x_2_Lon <= 240000) Then
            Map_scale = Map_scale * 2
            If map_from_GTM = 1 Then
                gtm_px = gtm_px * 2
                gtm_py = gtm_py * 2
            End If
            ' Keeps the screen centre on the same map point: the centre sits at W/2 - cx scaled
            ' pixels, and doubling needs cx' = 2cx - W/2. With W=240 and cx=20 the centre moves
            ' from pixel 100 to pixel 200.
            cx = cx * 2 - Map_Base.Size.Width / 2
            cy = cy * 2 - Map_Base.Size.Height / 2
            If Map_calibrated Then
                Try
                    If Blank_map = 0 Then
                        ' Pixels per degree come from the two calibration points multiplied by the
                        ' current scale; an exception leaves the previous ratios.
                        Pix_x_2_Lon = Abs(Set1_x - Set2_x) * Map_scale / Abs(Set1_lon - Set2_lon)
                        Pix_y_2_Lat = Abs(Set1_y - Set2_y) * Map_scale / Abs(Set1_lat - Set2_lat)
                    Else
                        Pix_x_2_Lon = Map_scale * Blank_map_res_x
                        Pix_y_2_Lat = Map_scale * Blank_map_res_y
                    End If
                Catch : End Try
            End If
            Display_Map()
            ' The measured distance is held in screen pixels, so it doubles with the zoom.
            Dist_pix = Dist_pix * 2
        Else
            ' The zoom limit is reached; this flag lets the map switch below go ahead even when
            ' the scale gap is 2 or more.
            zsl = True
        End If

        Dim Set_map_mode As Boolean = False
        Dim Set_map_series As Double = 120000
        Dim min_map_series_id As Integer = 0
        ' Latitude and longitude of the screen centre; latitude falls as y grows, hence the
        ' subtraction.
        Dim Shift_loc_lat As Double = Map_lat_ref - (Map_Base.Size.Height / 2 - cy) / Pix_y_2_Lat
        Dim Shift_loc_lon As Double = (Map_Base.Size.Width / 2 - cx) / Pix_x_2_Lon + Map_lon_ref

        If Map_scale > 1 And Blank_map = 0 Then
            For i As Integer = 0 To Available_maps_num - 1
                ' A candidate must contain the centre, lie within Set_map_series of the current
                ' pixels per degree, and not be the current file. It must also be at least as
                ' detailed as the current map, unless the centre has left the current map's
                ' bounds. Each match narrows the bound, so the closest scale wins.
                If Shift_loc_lat <= Available_maps_lat_max(i) And Shift_loc_lat >= Available_maps_lat_min(i) _
              And Shift_loc_lon <= Available_maps_lon_max(i) And Shift_loc_lon >= Available_maps_lon_min(i) _
              AndAlso (Set_map_series > Abs(Available_maps_scale(i) - Pix_x_2_Lon) _
              And (Available_maps_scale(i) >= Pix_x_2_Lon Or (Shift_loc_lon < Map_lon_ref Or Shift_loc_lat > Map_lat_ref _
              Or Shift_loc_lon > Set1_lon + (MyMap.Width - Set1_x) / (Pix_x_2_Lon / Map_scale) Or Shift_loc_lat < Set1_lat - (MyMap.Height - Set1_y) / (Pix_y_2_Lat / Map_scale)) _
              And Not Available_maps_name(i) = Map_fname)) Then
                    min_map_series_id = i
                    Set_map_series = Abs(Available_maps_scale(i) - Pix_x_2_Lon)
                    Set_map_mode = True
                End If
            Next
        End If

        ' Switch only with auto-select on and no online image mode, and only when the candidate is
        ' less than twice as detailed as the current view or the zoom limit was hit. For example,
        ' 15000 against 10000 gives 1.5 and switches.
        If Map_calibrated And Set_map_mode And Auto_select = 1 And (Abs(Available_maps_scale(min_map_series_id) / Pix_x_2_Lon) < 2 Or zsl) And Terra_image_mode = 0 Then
            Map_fname = Available_maps_name(min_map_series_id)
            Try
                ' The calibration file shares the map's path, with everything from the first dot
                ' replaced by ".gmi".
                Dim rf As New StreamReader(Map_fname.Remove(Map_fname.IndexOf("."), Map_fname.Length - Map_fname.IndexOf(".")) + ".gmi")
                ' Line order in the file: x1, y1, x2, y2, lon1, lat1, lon2, lat2, width, height.
                ' Decimal points become the locale separator before conversion.
                Set1_x = rf.ReadLine
                Set1_y = rf.ReadLine
                Set2_x = rf.ReadLine
                Set2_y = rf.ReadLine
                Set1_lon = Replace(rf.ReadLine, ".", Decimal_digit)
                Set1_lat = Replace(rf.ReadLine, ".", Decimal_digit)
                Set2_lon = Replace(rf.ReadLine, ".", Decimal_digit)
                Set2_lat = Replace(rf.ReadLine, ".", Decimal_digit)
                Map_width = rf.ReadLine
                Map_height = rf.ReadLine
                rf.Close()
                ' A newly loaded map starts at scale 1, and Map_settings recomputes the ratios
                ' from the values just read.
                Map_scale = 1
                Map_settings()
            Catch
            End Try
            ShowMyMap()
            ' Recentres on the saved centre point using the new map's reference and ratios.
            cx = Map_Base.Size.Width / 2 - (Shift_loc_lon - Map_lon_ref) * Pix_x_2_Lon
            cy = Map_Base.Size.Height / 2 - (Map_lat_ref - Shift_loc_lat) * Pix_y_2_Lat
            Display_Map()

        ElseIf Terra_image_mode = 1 And Auto_select = 1 And Map_scale >= 4 And Pix_x_2_Lon <= 128000 Then

            'MS Terraserver
            If World_map_coverage = 0 Then

                Dim M_Terra As Double
                Dim LatliSt(14) As String

                ' Box size in degrees: width 480 at 9600 pixels per degree gives 0.1.
                M_Terra = timage_width / Pix_x_2_Lon * 2
                ' Image height grows by 9 pixels per degree of latitude above 30: width 480 at
                ' latitude 45 gives 480 + 60 + 135 = 675.
                timage_height = timage_width + 60 + (Shift_loc_lat - 30) * 9

                LatliSt(0) = "http://www.terraserver-usa.com/ogcmap.ashx?version=1.1.1&request=GetMap&Layers="
                LatliSt(1) = Terra_map_type_String
                LatliSt(2) = "&Styles=Geo Grid White&SRS=EPSG:4326&BBOX="
                ' Box corners in the order minimum longitude, minimum latitude, maximum longitude,
                ' maximum latitude.
                LatliSt(3) = (Shift_loc_lon - 0.5 * M_Terra).ToString
                LatliSt(4) = ","
                LatliSt(5) = (Shift_loc_lat - 0.5 * M_Terra).ToString
                LatliSt(6) = ","
                LatliSt(7) = (Shift_loc_lon + 0.5 * M_Terra).ToString
                LatliSt(8) = ","
                LatliSt(9) = (Shift_loc_lat + 0.5 * M_Terra).ToString
                LatliSt(10) = "&width="
                LatliSt(11) = timage_width.ToString
                LatliSt(12) = "&height="
                LatliSt(13) = timage_height.ToString
                LatliSt(14) = "&format=image/jpeg&Exceptions=se_xml"
                Dim url_str As String = String.Concat(LatliSt)

                Try
                    Dim myhttp As HttpWebRequest = CType(WebRequest.Create(url_str), HttpWebRequest)
                    ' A request that fails or times out after 10 s is ignored by the outer Catch,
                    ' and the current map stays.
                    myhttp.Timeout() = 10000
                    Dim myhttpresponse As HttpWebResponse = CType(myhttp.GetResponse(), HttpWebResponse)

                    ' The old bitmap is disposed before decoding. If decoding fails, online mode
                    ' is switched off and its menu check cleared.
                    If Not MyMap Is Nothing Then MyMap.Dispose()

                    Try
                        MyMap = New Bitmap(myhttpresponse.GetResponseStream())
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = timage_width
                        Set2_y = timage_height
                        ' Set1 is the top-left (north-west) corner and Set2 the bottom-right
                        ' (south-east), matching pixel 0,0 and the image size.
                        Set1_lon = Shift_loc_lon - 0.5 * M_Terra
                        Set1_lat = Shift_loc_lat + 0.5 * M_Terra
                        Set2_lon = Shift_loc_lon + 0.5 * M_Terra
                        Set2_lat = Shift_loc_lat - 0.5 * M_Terra
                        Map_width = timage_width
                        Map_height = timage_height
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        ' Runs whether or not the image decoded, so the response is always closed.
                        myhttp.Abort()
                        myhttpresponse.Close()
                    End Try
                Catch ex As Exception
                End Try


            ElseIf World_map_coverage = 1 Then

                Dim T_Km_in_lat, T_Km_in_lon As Double
                Dim LatliSt(6) As String

                ' Distance spanned by one degree of latitude and of longitude around the centre.
                T_Km_in_lat = GPS_Distance((Shift_loc_lat - 0.5), (Shift_loc_lon), (Shift_loc_lat + 0.5), (Shift_loc_lon))
                T_Km_in_lon = GPS_Distance((Shift_loc_lat), (Shift_loc_lon - 0.5), (Shift_loc_lat), (Shift_loc_lon + 0.5))

                If Unit = 1 Then
                    ' With Unit 1 both spans are divided by the feet-per-metre factor.
                    T_Km_in_lat = T_Km_in_lat / 3.2808399
                    T_Km_in_lon = T_Km_in_lon / 3.2808399
                End If

                ' Request altitude grows as pixels per degree fall (5000 gives 10), with a floor
                ' of 1.
                Dim expedia_alt As Double = Round(52174 / Pix_x_2_Lon, 0)
                If expedia_alt < 1 Then expedia_alt = 1

                LatliSt(0) = "http://www.expedia.com/pub/agent.dll?qscr=mrdt&ID=YOUR_EXPEDIA_ID&CenP="
                LatliSt(1) = Shift_loc_lat.ToString.Replace(Decimal_digit, ".")
                LatliSt(2) = ","
                LatliSt(3) = Shift_loc_lon.ToString.Replace(Decimal_digit, ".")
                LatliSt(4) = "&Lang=EUR0809&Alti="
                LatliSt(5) = expedia_alt.ToString
                LatliSt(6) = "&Size=600,600&Offs=0,0&MapS=0"

                Dim url_str As String = String.Concat(LatliSt)

                Try

                    Dim myhttp As HttpWebRequest = CType(WebRequest.Create(url_str), HttpWebRequest)
                    myhttp.Timeout() = 20000
                    Dim myhttpresponse As HttpWebResponse = CType(myhttp.GetResponse(), HttpWebResponse)

                    If Not MyMap Is Nothing Then MyMap.Dispose()

                    Try
                        MyMap = New Bitmap(myhttpresponse.GetResponseStream())
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 600
                        Set2_y = 600
                        ' The 600-pixel image spans expedia_alt * 830 distance units; dividing by
                        ' the span of one degree gives the box size in degrees.
                        Set1_lon = Shift_loc_lon - expedia_alt * 830 / T_Km_in_lon / 2
                        Set1_lat = Shift_loc_lat + expedia_alt * 830 / T_Km_in_lat / 2
                        Set2_lon = Shift_loc_lon + expedia_alt * 830 / T_Km_in_lon / 2
                        Set2_lat = Shift_loc_lat - expedia_alt * 830 / T_Km_in_lat / 2
                        Map_width = 600
                        Map_height = 600
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        myhttp.Abort()
                        myhttpresponse.Close()
                    End Try
                Catch ex As Exception
                End Try

            Else
                ' Half-box sizes are 0.00674 degrees latitude and 0.009748 degrees longitude,
                ' times hu_alt, with a floor of 1. Coordinates are rounded to 6 places and sent
                ' with "." as the decimal separator.
                Dim hu_alt As Double = 700 / Pix_x_2_Lon
                If hu_alt < 1 Then hu_alt = 1
                Dim LatliSt(10) As String

                LatliSt(0) = "http://terkepek.hu/get.php?x1="
                LatliSt(1) = Round(Shift_loc_lat - 0.00674 * hu_alt, 6).ToString.Replace(Decimal_digit, ".")
                LatliSt(2) = "&y1="
                LatliSt(3) = Round(Shift_loc_lon - 0.009748 * hu_alt, 6).ToString.Replace(Decimal_digit, ".")
                LatliSt(4) = "&x2="
                LatliSt(5) = Round(Shift_loc_lat + 0.00674 * hu_alt, 6).ToString.Replace(Decimal_digit, ".")
                LatliSt(6) = "&y2="
                LatliSt(7) = Round(Shift_loc_lon + 0.009748 * hu_alt, 6).ToString.Replace(Decimal_digit, ".")
                LatliSt(8) = "&size=5&sid="
                LatliSt(9) = humap_sid
                LatliSt(10) = "&map=Hungary\\Budapest\\Budapest.mdf"

                Dim url_str As String = String.Concat(LatliSt)

                Try
                    Dim myhttp As HttpWebRequest = CType(WebRequest.Create(url_str), HttpWebRequest)
                    myhttp.Timeout() = 25000
                    Dim myhttpresponse As HttpWebResponse = CType(myhttp.GetResponse(), HttpWebResponse)
                    If Not MyMap Is Nothing Then MyMap.Dispose()
                    Try
                        MyMap = New Bitmap(myhttpresponse.GetResponseStream())
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 700
                        Set2_y = 700
                        Set1_lon = Shift_loc_lon - 0.009748 * hu_alt
                        Set1_lat = Shift_loc_lat + 0.00674 * hu_alt
                        Set2_lon = Shift_loc_lon + 0.009748 * hu_alt
                        Set2_lat = Shift_loc_lat - 0.00674 * hu_alt
                        Map_width = 700
                        Map_height = 700
                        Terra_Map_settings()
                        If Map_Base.Visible Then ShowMyMap()
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        myhttp.Abort()
                        myhttpresponse.Close()
                    End Try
                Catch ex As Exception
                End Try

            End If

        End If
    End Sub
End Class
