Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "GPS loop"

    ''' <summary>
    ''' Decodes every queued sentence, oldest first, so GPGSV messages 1..n of one cycle all reach
    ''' the satellite arrays. With data, the no-fix watchdog Timer6 starts its count again and the
    ''' screens that show GPS data are redrawn.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim s As String
        Dim new_pos As Boolean = False
        Dim got_data As Boolean = GPRMC_poi > -1 Or GPGGA_poi > -1 Or GPGSA_poi > -1 Or GPGSV_poi > -1 Or GPVTG_poi > -1

        s = Next_Sentence_GPRMC()
        Do While s <> ""
            If Decode_Sentence(s) Then new_pos = True
            s = Next_Sentence_GPRMC()
        Loop
        s = Next_Sentence_GPGGA()
        Do While s <> ""
            If Decode_Sentence(s) Then new_pos = True
            s = Next_Sentence_GPGGA()
        Loop
        s = Next_Sentence_GPGSA()
        Do While s <> ""
            Decode_Sentence(s)
            s = Next_Sentence_GPGSA()
        Loop
        s = Next_Sentence_GPGSV()
        Do While s <> ""
            Decode_Sentence(s)
            s = Next_Sentence_GPGSV()
        Loop
        s = Next_Sentence_GPVTG()
        Do While s <> ""
            Decode_Sentence(s)
            s = Next_Sentence_GPVTG()
        Loop

        ' One sample per tick with a new fix: while capturing a position, or standing still (below
        ' 2 km/h, the limit the map and the big compass use) with averaging on. Number_of_data stops
        ' at Num_of_samples, after which each new sample still moves the mean by 1/Num_of_samples.
        If new_pos And GPS_Active And (Get_pos_in_progress Or (Averaging = 1 And GPS_Speed < 2)) Then
            If Number_of_data < Num_of_samples Then Number_of_data = Number_of_data + 1
            Pos_Lat_Valid = Pos_Lat_Valid + (GPS_Lat - Pos_Lat_Valid) / Number_of_data
            Pos_Lon_Valid = Pos_Lon_Valid + (GPS_Lon - Pos_Lon_Valid) / Number_of_data
            Pos_Alt_Valid = Pos_Alt_Valid + (GPS_Alt - Pos_Alt_Valid) / Number_of_data
        End If

        If got_data Then
            Timer6.Enabled = False
            Timer6.Enabled = True
            Display_Data()
            If Compass_big.Visible Then
                Display_Target_Big()
            ElseIf DigitCompass_base.Visible Then
                Display_Target()
            End If
            If Map_Base.Visible Then Display_Map()
        End If
    End Sub

    ''' <summary>
    ''' One queued sentence, e.g. "GPRMC,123519,A,4807.038,N,01131.000,E,022.4,084.4,230394,003.1,W*6A":
    ''' the tag, then the fields up to the "*" checksum. Returns True when it carried a valid
    ''' position. A malformed sentence changes nothing after the field that failed.
    ''' Numbers are read with Val, which always takes "." as the decimal point; GPS_Direction and
    ''' the DOPs are kept as the local number text, since their readers convert them with CDbl.
    ''' </summary>
    Private Function Decode_Sentence(ByVal GPS_Sent As String) As Boolean
        Dim f() As String = GPS_Sent.Split("*"c)(0).Split(","c)
        Dim i, slot As Integer
        Try
            Select Case f(0)
                Case "GPRMC"
                    If f(2) = "A" Then
                        GPS_Lat = NMEA_Deg(f(3), f(4))
                        GPS_Lon = NMEA_Deg(f(5), f(6))
                        ' Knots to km/h.
                        GPS_Speed = Val(f(7)) * 1.852
                        If f(8) <> "" Then GPS_Direction = Val(f(8)).ToString
                        If GPS_Fix = Language(89) Then GPS_Fix = "2D"
                        GPS_Valid_Data = 1
                        Decode_Sentence = True
                    Else
                        GPS_Fix = Language(89)
                        GPS_Valid_Data = 0
                    End If
                    ' Date ddmmyy and time hhmmss are UTC; two-digit years below 80 are 20xx.
                    i = CInt(Val(f(9).Substring(4, 2)))
                    If i < 80 Then i = i + 2000 Else i = i + 1900
                    GPS_UTC = New DateTime(i, CInt(Val(f(9).Substring(2, 2))), CInt(Val(f(9).Substring(0, 2))), CInt(Val(f(1).Substring(0, 2))), CInt(Val(f(1).Substring(2, 2))), CInt(Val(f(1).Substring(4, 2))), DateTimeKind.Utc)
                Case "GPGGA"
                    ' Fix quality 0 means no fix; altitude is in metres above sea level.
                    If Val(f(6)) > 0 Then
                        GPS_Lat = NMEA_Deg(f(2), f(3))
                        GPS_Lon = NMEA_Deg(f(4), f(5))
                        GPS_Sat_Num = Val(f(7)).ToString
                        GPS_HDOP = Val(f(8)).ToString
                        GPS_Alt = Val(f(9))
                        If GPS_Fix = Language(89) Then GPS_Fix = "2D"
                        GPS_Valid_Data = 1
                        Decode_Sentence = True
                    Else
                        GPS_Fix = Language(89)
                        GPS_Valid_Data = 0
                    End If
                Case "GPGSA"
                    ' Fix type 1 = none, 2 = 2D, 3 = 3D; fields 15..17 are PDOP, HDOP and VDOP.
                    If f(2) = "3" Then
                        GPS_Fix = "3D"
                    ElseIf f(2) = "2" Then
                        GPS_Fix = "2D"
                    Else
                        GPS_Fix = Language(89)
                    End If
                    GPS_PDOP = Val(f(15)).ToString
                    GPS_HDOP = Val(f(16)).ToString
                    GPS_VDOP = Val(f(17)).ToString
                Case "GPGSV"
                    ' Message f(2) of f(1) holds up to four satellites as PRN, elevation, azimuth
                    ' and SNR, filling slots 1..12 in order; the first message clears them.
                    If f(2) = "1" Then
                        For i = 1 To 12
                            GPS_SV_ID(i) = ""
                            GPS_SV_SNR(i) = ""
                        Next
                    End If
                    For i = 0 To (f.Length - 4) \ 4 - 1
                        slot = CInt(Val(f(2))) * 4 - 3 + i
                        If slot <= 12 Then
                            GPS_SV_ID(slot) = f(4 + i * 4)
                            GPS_SV_SNR(slot) = f(7 + i * 4)
                        End If
                    Next
                Case "GPVTG"
                    ' True course and speed in km/h.
                    If f(1) <> "" Then GPS_Direction = Val(f(1)).ToString
                    If f(7) <> "" Then GPS_Speed = Val(f(7))
            End Select
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' NMEA ddmm.mmmm (dddmm.mmmm for longitude) to signed degrees; S and W are negative. For
    ''' example "4807.038","N" gives 48 + 7.038 / 60 = 48.1173.
    ''' </summary>
    Private Function NMEA_Deg(ByVal value As String, ByVal hemisphere As String) As Double
        Dim v As Double = Val(value)
        NMEA_Deg = Int(v / 100) + (v - Int(v / 100) * 100) / 60
        If hemisphere = "S" Or hemisphere = "W" Then NMEA_Deg = -NMEA_Deg
    End Function

    ''' <summary>
    ''' Start and Stop on the main screen swap places as the other callers of GPS_StartRead and
    ''' GPS_StopRead swap them (MenuItem40_Click); the GPS loop decodes what the port brings.
    ''' </summary>
    Private Sub Start_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Start_butt.Click
        GPS_StartRead()
        Start_butt.Visible = False
        Stop_butt.Visible = True
        Timer1.Enabled = True
    End Sub

    Private Sub Stop_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Stop_butt.Click
        GPS_StopRead()
        Start_butt.Visible = True
        Stop_butt.Visible = False
    End Sub

#End Region

#Region "Lists"

    ''' <summary>
    ''' The list screens set ComboBox2/ComboBox3.SelectedIndex and leave sizing, filling and
    ''' showing the list to this event (see MenuItem31_Click).
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        active_wp_subtype = ComboBox3.SelectedIndex
        ListView1_upload()
    End Sub

    ''' <summary>
    ''' Selects and shows the first entry whose name contains the text typed in frmFind, ignoring
    ''' case. Selecting it fills the target boxes as a tap would (ListView1_SelectedIndexChanged).
    ''' </summary>
    Private Sub Find_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Find_butt.Click
        Dim i As Integer
        frmFind = New Form3
        If frmFind.ShowDialog() = DialogResult.OK Then
            ListView1.SelectedIndices.Clear()
            For i = 0 To ListView1.Items.Count - 1
                If List_point(CInt(ListView1.Items(i).SubItems(0).Text)).name.ToLower().IndexOf(search_string.ToLower()) > -1 Then
                    ListView1.Items(i).Selected = True
                    ListView1.Items(i).EnsureVisible()
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps in the list only the entries within dist_f of the current GPS position, dist_f in the
    ''' unit GPS_Distance returns (metres, or feet when Unit is not 0). The list is filled again
    ''' first, so a larger distance brings entries back.
    ''' </summary>
    Private Sub Locate_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Locate_butt.Click
        Dim i As Integer
        Dim p As Position_data
        frmDist = New Form4
        If frmDist.ShowDialog() = DialogResult.OK Then
            ListView1_upload()
            For i = ListView1.Items.Count - 1 To 0 Step -1
                p = List_point(CInt(ListView1.Items(i).SubItems(0).Text))
                If Math.Abs(GPS_Distance(GPS_Lat, GPS_Lon, p.lat, p.lon)) > dist_f Then ListView1.Items.RemoveAt(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Name and position of entry i of the list type shown (active_wp_type 0..4). Track points
    ''' have no name and are called Language(171) &amp; " (i)", as elsewhere.
    ''' </summary>
    Private Function List_point(ByVal i As Integer) As Position_data
        Dim p As Position_data
        Select Case active_wp_type
            Case 0
                p = M_positions(i)
            Case 1
                p = G_positions(i)
            Case 2
                p.lat = P_positions(i).lat
                p.lon = P_positions(i).lon
                p.name = P_positions(i).name
            Case 3
                p.lat = T_positions(i).lat
                p.lon = T_positions(i).lon
                p.name = Language(171) & " (" & i & ")"
            Case 4
                p.lat = R_positions(i).lat
                p.lon = R_positions(i).lon
                p.name = R_positions(i).name
        End Select
        If p.name Is Nothing Then p.name = ""
        Return p
    End Function

    ''' <summary>
    ''' Saves the own waypoints to a file of the user's choice; FilterIndex passes the chosen filter
    ''' on to the writer, as MenuItem146 does for the route. Stored waypoints are read first, as
    ''' MenuItem151 does, so the file holds all of them.
    ''' </summary>
    Private Sub MenuItem141_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem141.Click
        If SaveFileDialog4.ShowDialog() = DialogResult.OK Then
            If SaveFileDialog4.FileName <> "" Then
                If Not is_waypoints_loaded Then
                    Parse_My_waypoints_from_gpx(ProgressBar1)
                    is_waypoints_loaded = True
                End If
                Write_wp_to_gpx(SaveFileDialog4.FileName, SaveFileDialog4.FilterIndex)
            End If
        End If
    End Sub

#End Region

#Region "Compass"

    ''' <summary>
    ''' The big compass; Pos_view_back_Click undoes exactly this.
    ''' </summary>
    Private Sub Zoom_Compass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom_Compass.Click
        Panel3.Visible = False
        Panel1.Visible = True
        Compass_big.Visible = True
        Pos_view_back.Visible = True
        Display_Target_Big()
    End Sub

#End Region

#Region "Map"

    ''' <summary>
    ''' Butt_3D and Butt_2D sit on the same spot; the one that leads to the other view is shown.
    ''' </summary>
    Private Sub Butt_3D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butt_3D.Click
        is_map_perspective = 1
        MenuItem150.Checked = True
        Butt_3D.Visible = False
        Butt_2D.Visible = True
        Display_Map()
    End Sub

    Private Sub Butt_2D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butt_2D.Click
        is_map_perspective = 0
        MenuItem150.Checked = False
        Butt_2D.Visible = False
        Butt_3D.Visible = True
        Display_Map()
    End Sub

    Private Sub MenuItem150_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem150.Click
        If is_map_perspective = 1 Then
            is_map_perspective = 0
            MenuItem150.Checked = False
        Else
            is_map_perspective = 1
            MenuItem150.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem53_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem53.Click
        If Auto_Flip = 1 Then
            Auto_Flip = 0
            MenuItem53.Checked = False
        Else
            Auto_Flip = 1
            MenuItem53.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem94_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem94.Click
        If Show_icon = 1 Then
            Show_icon = 0
            MenuItem94.Checked = False
        Else
            Show_icon = 1
            MenuItem94.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem148_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem148.Click
        If Show_calib_points = 1 Then
            Show_calib_points = 0
            MenuItem148.Checked = False
        Else
            Show_calib_points = 1
            MenuItem148.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem168_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem168.Click
        If show_latlon = 1 Then
            show_latlon = 0
            MenuItem168.Checked = False
        Else
            show_latlon = 1
            MenuItem168.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    ''' <summary>
    ''' Map_pan and Map_tap sit on the same spot: Map_pan turns a drag into panning (tap mode 4),
    ''' Map_tap brings back the tap menu (tap mode 1).
    ''' </summary>
    Private Sub Map_pan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Map_pan.Click
        Map_tap_mode = 4
        Display_map_frame()
    End Sub

    Private Sub Map_tap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Map_tap.Click
        Map_tap_mode = 1
        Display_map_frame()
    End Sub

    Private Sub MenuItem127_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem127.Click
        If Auto_select = 1 Then
            Auto_select = 0
            MenuItem127.Checked = False
        Else
            Auto_select = 1
            MenuItem127.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    ''' <summary>
    ''' A blank canvas in place of the map. Switched off, the open map is calibrated again from its
    ''' reference points, as on opening it.
    ''' </summary>
    Private Sub MenuItem111_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem111.Click
        If Blank_map = 1 Then
            Blank_map = 0
            MenuItem111.Checked = False
        Else
            Blank_map = 1
            MenuItem111.Checked = True
        End If
        If Map_Base.Visible = True Then
            If Blank_map = 0 Then Map_settings()
            ShowMyMap()
        End If
    End Sub

    ''' <summary>
    ''' Loads the other map the tap menu offers for the tapped place and centres it on that place.
    ''' </summary>
    Private Sub Map_label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Map_label4.Click
        Load_available_map(Man_load_map)
        cx = Map_Base.Size.Width / 2 - (Map_target_lon - Map_lon_ref) * Pix_x_2_Lon
        cy = Map_Base.Size.Height / 2 - (Map_lat_ref - Map_target_lat) * Pix_y_2_Lat
        Display_Map()
    End Sub

    ''' <summary>
    ''' Ends a tap on Map_Base: a press held longer than the interval no longer re-centres the map
    ''' on release (Map_Base_MouseUp, pan mode) but pans it.
    ''' </summary>
    Private Sub Timer10_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer10.Tick
        down_move_center = False
        Timer10.Enabled = False
    End Sub

    ''' <summary>
    ''' Online map on/off. Display_Map downloads a new picture when the position leaves the map.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        If Terra_image_mode = 1 Then
            Terra_image_mode = 0
            MenuItem3.Checked = False
        Else
            Terra_image_mode = 1
            MenuItem3.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem39.Click
        MenuItem39.Checked = True
        MenuItem83.Checked = False
        Terra_map_type = 0
        Terra_map_type_String = "DOQ"
    End Sub

    Private Sub MenuItem83_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem83.Click
        MenuItem39.Checked = False
        MenuItem83.Checked = True
        Terra_map_type = 1
        Terra_map_type_String = "DRG"
    End Sub

    ''' <summary>
    ''' Shows or hides the online-map picture Terra_About, as MenuItem42 does with About_screen.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        If Terra_About.Visible = False Then
            Get_pos_in_progress = False
            Hide_All(False)
            Terra_About.Visible = True
        Else
            Hide_All(True)
        End If
    End Sub

    Private Sub Terra_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Terra_About.Click, Terra_About.MouseDown
        Hide_All(True)
    End Sub

    ''' <summary>
    ''' The folder browser: TreeView1 below Label29, which shows the current map folder.
    ''' </summary>
    Private Sub MenuItem166_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem166.Click
        Get_pos_in_progress = False
        Hide_All(False)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Label29.Text = Map_folder
        Label29.Visible = True
        TreeView1.Visible = True
        Select_fb.Visible = True
        Cancel.Visible = True
    End Sub

    ''' <summary>
    ''' Fills a folder node on its first expansion, in place of the empty child that only shows
    ''' the "+" (Form1_Load seeds the root "\" this way). The root text and the "\" separator make
    ''' FullPath start with "\\", hence the Replace.
    ''' </summary>
    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Text = "" Then
            e.Node.Nodes.Clear()
            Try
                For Each folder As String In System.IO.Directory.GetDirectories(e.Node.FullPath.Replace("\\", "\"))
                    Dim folder_node As New TreeNode(System.IO.Path.GetFileName(folder))
                    folder_node.ImageIndex = icoClose
                    folder_node.SelectedImageIndex = icoOpen
                    folder_node.Nodes.Add("")
                    e.Node.Nodes.Add(folder_node)
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes the selected folder as the map folder and builds its map list afresh, as Form1_Load
    ''' does.
    ''' </summary>
    Private Sub Select_fb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Select_fb.Click
        If Not TreeView1.SelectedNode Is Nothing Then
            Map_folder = TreeView1.SelectedNode.FullPath.Replace("\\", "\")
            Available_maps_num = 0
            Try
                ProcessDirectory(Map_folder)
            Catch
            End Try
        End If
        Hide_All(True)
    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Datum_f 2 selects the degree format.
    ''' </summary>
    Private Sub MenuItem68_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem68.Click
        MenuItem48.Checked = False
        MenuItem49.Checked = False
        MenuItem68.Checked = True
        Datum_f = 2
        Refresh_data()
    End Sub

    Private Sub MenuItem143_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem143.Click
        If tracklog_on = 1 Then
            tracklog_on = 0
            MenuItem143.Checked = False
        Else
            tracklog_on = 1
            MenuItem143.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' English or Danish, the languages whose files ship beside the program. GPS_Fix is compared
    ''' with Language(89), so a "no fix" held in the old language is carried over into the new one.
    ''' </summary>
    Private Sub MenuItem167_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click, MenuItem167.Click
        Dim no_fix As Boolean = (GPS_Fix = Language(89))
        MenuItem7.Checked = False
        MenuItem102.Checked = False
        MenuItem103.Checked = False
        MenuItem104.Checked = False
        MenuItem106.Checked = False
        MenuItem124.Checked = False
        MenuItem125.Checked = False
        MenuItem126.Checked = False
        MenuItem128.Checked = False
        MenuItem129.Checked = False
        MenuItem167.Checked = False
        sender.Checked = True
        Lang_file = If(sender Is MenuItem7, "language_eng.txt", "language_dan.txt")
        Lang_Load()
        If no_fix Then GPS_Fix = Language(89)
    End Sub

#End Region

End Class
