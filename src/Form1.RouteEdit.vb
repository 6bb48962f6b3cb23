' Route and track editing for the GPS form, run from menu handlers that act on the rows selected
' in ListView1 and on the shared position arrays. Column 0 of each list row holds the index of the
' point in the array picked by active_wp_type (0 to 4). Handlers copy points into the route or
' waypoint arrays, reorder or reverse the route, and thin out the track. They also toggle map
' layers and open the add-point and statistics panels. Route helpers pick the turn arrow for the
' next route point, and track helpers compute length and average speed from T_positions.
Imports System
Imports GpsToolsNETcf
Imports System.Drawing.Drawing2D
Imports Microsoft.WindowsCE.Forms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends a copy of each selected list row to the end of the route, whatever list is on show,
    ''' and stamps it with the GPS UTC time, or with the device clock while GPS_Fix shows the no-fix
    ''' text.
    ''' </summary>
    Private Sub MenuItem177_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem177.Click
        Dim lvic As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim t_idx As Integer = -1
        Dim dest_time As String = ""
        Dim bearing_wp As Double = -1
        Dim name_wp As String, desc_wp As String
        Dim lat_wp, lon_wp, alt_wp As Double, speed_wp As Double
        Dim desc_type As String
        Dim Nm As Integer

        ' The row text in column 0 is used directly as the array index, so the list must have been
        ' filled from the array that active_wp_type names.
        For Each t_idx In lvic
            Select Case active_wp_type
                Case 0
                    lat_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = M_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    ' An empty type is replaced with the list's default label, so every copied
                    ' route point carries a type.
                    If desc_type = "" Then desc_type = "Waypoint"
                    desc_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
                Case 1
                    lat_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = G_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    If desc_type = "" Then desc_type = "Geocache"
                    desc_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
                Case 2
                    lat_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    speed_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).speed
                    bearing_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).heading
                Case 3
                    lat_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = Language(171) & " (" & ListView1.Items(t_idx).SubItems(0).Text & ")"
                    speed_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).speed
                    dest_time = TS_to_Date(T_positions(ListView1.Items(t_idx).SubItems(0).Text).rec_date, True)
                Case 4
                    lat_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = R_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    If desc_type = "" Then desc_type = "Routepoint"
                    desc_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
            End Select

            ' The route array grows by one slot only when the next write would reach its last
            ' allotted slot, so R_dim_max always stays above r_max.
            If r_max = R_dim_max - 1 Then
                ReDim Preserve R_positions(R_dim_max + 1)
                R_dim_max = R_dim_max + 1
            End If
            ' r_max is raised before writing, so points occupy indices 1 to r_max and slot 0 is
            ' not filled here.
            r_max = r_max + 1
            R_positions(r_max).lat = lat_wp
            R_positions(r_max).lon = lon_wp
            R_positions(r_max).alt = alt_wp
            R_positions(r_max).name = name_wp
            R_positions(r_max).type = desc_type
            R_positions(r_max).desc = desc_wp
            R_positions(r_max).speed = 0
            If GPS_Fix <> Language(89) Then
                R_positions(r_max).rec_date = Date_to_TS(GPS_UTC)
            Else
                R_positions(r_max).rec_date = Date_to_TS(Now)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same copy loop as the route version, but the points are appended to the waypoint array
    ''' M_positions instead, and each addition is written out with Write_wp_to_gpx.
    ''' </summary>
    Private Sub MenuItem62_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem62.Click
        Dim lvic As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim t_idx As Integer = -1
        Dim dest_time As String = ""
        Dim bearing_wp As Double = -1
        Dim name_wp As String, desc_wp As String
        Dim lat_wp, lon_wp, alt_wp As Double, speed_wp As Double
        Dim desc_type As String
        Dim is_listview_visible As Boolean

        For Each t_idx In lvic
            Select Case active_wp_type
                Case 0
                    lat_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = M_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    If desc_type = "" Then desc_type = "Waypoint"
                    desc_wp = M_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
                Case 1
                    lat_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = G_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    If desc_type = "" Then desc_type = "Geocache"
                    desc_wp = G_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
                Case 2
                    lat_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    speed_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).speed
                    bearing_wp = P_positions(ListView1.Items(t_idx).SubItems(0).Text).heading
                Case 3
                    lat_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = Language(171) & " (" & ListView1.Items(t_idx).SubItems(0).Text & ")"
                    speed_wp = T_positions(ListView1.Items(t_idx).SubItems(0).Text).speed
                    dest_time = TS_to_Date(T_positions(ListView1.Items(t_idx).SubItems(0).Text).rec_date, True)
                Case 4
                    lat_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).lat
                    lon_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).lon
                    alt_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).alt
                    name_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).name
                    desc_type = R_positions(ListView1.Items(t_idx).SubItems(0).Text).type
                    If desc_type = "" Then desc_type = "Routepoint"
                    desc_wp = R_positions(ListView1.Items(t_idx).SubItems(0).Text).desc
            End Select

            ' Same one-slot growth rule as the route array, so M_dim_max stays above m_max.
            If m_max = M_dim_max - 1 Then
                ReDim Preserve M_positions(M_dim_max + 1)
                M_dim_max = M_dim_max + 1
            End If
            m_max = m_max + 1
            M_positions(m_max).lat = lat_wp
            M_positions(m_max).lon = lon_wp
            M_positions(m_max).alt = alt_wp
            M_positions(m_max).name = name_wp
            M_positions(m_max).type = desc_type
            M_positions(m_max).desc = desc_wp
            If GPS_Fix <> Language(89) Then
                M_positions(m_max).rec_date = Date_to_TS(GPS_UTC)
            Else
                M_positions(m_max).rec_date = Date_to_TS(Now)
            End If

            Write_wp_to_gpx("", 1)
            ' The list is rebuilt only when it is showing waypoints, because only then does it
            ' display the array just changed.
            If active_wp_type = 0 Then
                ' Saving and restoring the visible state keeps the list shown or hidden as it was,
                ' whatever the refresh does to it.
                is_listview_visible = ListView1.Visible
                ListView1_upload()
                ListView1.Visible = is_listview_visible
            End If

        Next
    End Sub

    ''' <summary>
    ''' Moves each selected route point one place earlier by swapping it with its predecessor, then
    ''' rebuilds the list.
    ''' </summary>
    Private Sub MenuItem178_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem178.Click
        Dim lvic As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim t_idx As Integer = -1
        Dim pos_wp As Integer
        Dim Save_pos As Route_data
        ' Selected rows are visited in ascending order, so a block moves up together. Example:
        ' with points 3 and 4 selected, 3 swaps with 2, then 4 swaps with the new 3.
        For Each t_idx In lvic
            pos_wp = Convert.ToInt32(ListView1.Items(t_idx).SubItems(0).Text)
            ' Point 1 is already first and is left in place.
            If pos_wp > 1 Then
                Save_pos = R_positions(pos_wp - 1)
                R_positions(pos_wp - 1) = R_positions(pos_wp)
                R_positions(pos_wp) = Save_pos
            End If
        Next
        ListView1_upload()
    End Sub

    Private Sub MenuItem179_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem179.Click
        Dim lvic As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim t_idx As Integer = -1
        Dim pos_wp As Integer
        Dim Save_pos As Route_data
        ' From the lowest selected row up, so a point just moved down is not met again in the
        ' next row and moved once more.
        For t_idx = lvic.Count - 1 To 0 Step -1
            pos_wp = Convert.ToInt32(ListView1.Items(lvic(t_idx)).SubItems(0).Text)
            ' The last route point, r_max, has no successor and is left in place.
            If pos_wp < r_max Then
                Save_pos = R_positions(pos_wp + 1)
                R_positions(pos_wp + 1) = R_positions(pos_wp)
                R_positions(pos_wp) = Save_pos
            End If
        Next
        ListView1_upload()
    End Sub

    ''' <summary>
    ''' Reverses the route in place by swapping point i with point r_max - (i - 1) from both ends
    ''' inward. Example: with r_max = 4, points 1 and 4 swap, then 2 and 3; with an odd count the
    ''' middle point stays where it is.
    ''' </summary>
    Private Sub MenuItem180_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem180.Click
        Dim i As Integer
        Dim Save_pos As Route_data
        For i = 1 To r_max / 2
            Save_pos = R_positions(i)
            R_positions(i) = R_positions(r_max - (i - 1))
            R_positions(r_max - (i - 1)) = Save_pos
        Next
        ListView1_upload()
    End Sub

    ''' <summary>
    ''' Toggles whether the route is drawn on the map, keeps the menu check mark in step, and
    ''' redraws only while the map is on screen.
    ''' </summary>
    Private Sub MenuItem69_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem69.Click
        If Show_route = 1 Then
            Show_route = 0
            MenuItem69.Checked = False
        Else
            Show_route = 1
            MenuItem69.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    ''' <summary>
    ''' Opens the add-point panel with every field reset to 0 and the coordinates of the last map
    ''' tap filled in, in the format chosen by Datum_f.
    ''' </summary>
    Private Sub MenuItem91_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem91.Click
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
        If Datum_f = 0 Then
            ' Screen y grows downward, so the pixel offset from the centre is subtracted from the
            ' reference latitude. Example: a tap 10 pixels below cy with Pix_y_2_Lat = 1000 gives
            ' Map_lat_ref - 0.01.
            Fill_Target(Map_lat_ref - ((Tap_y - cy) / Pix_y_2_Lat), (Tap_x - cx) / Pix_x_2_Lon + Map_lon_ref)
        ElseIf Datum_f = 1 Then
            Fill_Target_Short(Map_lat_ref - ((Tap_y - cy) / Pix_y_2_Lat), (Tap_x - cx) / Pix_x_2_Lon + Map_lon_ref)
        Else
            Fill_Target_Deg(Map_lat_ref - ((Tap_y - cy) / Pix_y_2_Lat), (Tap_x - cx) / Pix_x_2_Lon + Map_lon_ref)
        End If
        Redraw_pos_box()
        ' Unit 0 is metres; any other unit shows altitude in feet.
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
        OK_Add.Visible = True
        Cancel.Visible = True
        Add_Mod_type = 1
    End Sub

    ''' <summary>
    ''' Shows an arrow for the turn to make at the current route target. It appears only when the
    ''' route has more than one point, the target type is 2 and GPS data is valid; otherwise it is
    ''' hidden.
    ''' </summary>
    Sub Direction_indication()
        If r_max > 1 And Target_type = 2 And GPS_Valid_Data > 0 Then
            Dim i, j As Integer
            Dim lat1, lon1, brng_1, turn_angle, lon2, brng_2 As Double
            ' A target before the last point has an outgoing leg. The last point has none and gets
            ' image 8.
            If Map_target_id < r_max Then
                i = Map_target_id
                j = Map_target_id + 1
                ' Initial great-circle bearing from point i to point j, rounded to whole degrees
                ' and folded into 0 to 360 below.
                brng_1 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(R_positions(i).lon - R_positions(j).lon)) * Math.Cos(ToRadians(R_positions(j).lat)), Math.Cos(ToRadians(R_positions(i).lat)) * Math.Sin(ToRadians(R_positions(j).lat)) - Math.Sin(ToRadians(R_positions(i).lat)) * Math.Cos(ToRadians(R_positions(j).lat)) * Math.Cos(ToRadians(R_positions(i).lon - R_positions(j).lon))) * 180 / Math.PI, 0)
                If brng_1 < 0 Then brng_1 = brng_1 + 360.0
                If brng_1 > 360.0 Then brng_1 = brng_1 - 360.0
                ' Past the first point the arriving leg is the previous route leg. At the first
                ' point there is none, so the current GPS heading stands in for it.
                If Map_target_id > 1 Then
                    i = Map_target_id - 1
                    j = Map_target_id
                    brng_2 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(R_positions(i).lon - R_positions(j).lon)) * Math.Cos(ToRadians(R_positions(j).lat)), Math.Cos(ToRadians(R_positions(i).lat)) * Math.Sin(ToRadians(R_positions(j).lat)) - Math.Sin(ToRadians(R_positions(i).lat)) * Math.Cos(ToRadians(R_positions(j).lat)) * Math.Cos(ToRadians(R_positions(i).lon - R_positions(j).lon))) * 180 / Math.PI, 0)
                    ' The turn angle is the bearing of the leg leaving the
                    ' target minus the bearing of the leg arriving at it, so 0 means straight on.
                    turn_angle = brng_1 - brng_2
                Else
                    turn_angle = brng_1 - GPS_Direction
                End If
                If turn_angle < 0.0 Then turn_angle = turn_angle + 360.0
                If turn_angle > 360.0 Then turn_angle = turn_angle - 360.0
                ' The turn is split into eight 45-degree sectors. Example: leaving at 90 and
                ' arriving at 0 gives 90 and index 2, while 350 gives 7.8, which rounds to 8 and
                ' wraps to 0 (straight on).
                Direction_indicator_index = Math.Round(turn_angle / 45, 0)
                If Direction_indicator_index = 8 Then Direction_indicator_index = 0
                Direction_indicator.Image = ImageList2.Images(Direction_indicator_index)
            Else
                Direction_indicator.Image = ImageList2.Images(8)
            End If
            Direction_indicator.Visible = True
        Else
            Direction_indicator.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Each pass looks at the three points i-2, i-1 and i, so only the middle point i-1 can be
    ''' dropped. Point 1 and the last two points are never removed.
    ''' </summary>
    Sub Track_simplify()
        'Removes track points on nearly straight stretches with similar speed, or closer than 25 meter
        Dim j As Integer, i As Integer = 1
        Dim brng1, brng2, distx As Double
        Dim is_listview_visible As Boolean
        ProgressBar2.Value = 0
        ProgressBar2.Visible = True
        ' On a removal i is not advanced, so the point shifted into slot i is tested against the
        ' same earlier points on the next pass.
        Do While i < t_max
            If i > 2 Then
                ' brng1 is the bearing of the leg i-2 to i-1 and brng2 the bearing of the leg
                ' i-1 to i, both in whole degrees.
                brng1 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(T_positions(i - 2).lon - T_positions(i - 1).lon)) * Math.Cos(ToRadians(T_positions(i - 1).lat)), Math.Cos(ToRadians(T_positions(i - 2).lat)) * Math.Sin(ToRadians(T_positions(i - 1).lat)) - Math.Sin(ToRadians(T_positions(i - 2).lat)) * Math.Cos(ToRadians(T_positions(i - 1).lat)) * Math.Cos(ToRadians(T_positions(i - 2).lon - T_positions(i - 1).lon))) * 180 / Math.PI, 0)
                brng2 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(T_positions(i - 1).lon - T_positions(i).lon)) * Math.Cos(ToRadians(T_positions(i).lat)), Math.Cos(ToRadians(T_positions(i - 1).lat)) * Math.Sin(ToRadians(T_positions(i).lat)) - Math.Sin(ToRadians(T_positions(i - 1).lat)) * Math.Cos(ToRadians(T_positions(i).lat)) * Math.Cos(ToRadians(T_positions(i - 1).lon - T_positions(i).lon))) * 180 / Math.PI, 0)
                ' Length of the leg from i-2 to i-1. It is brought back to metres when the unit is
                ' not 0, so the 25 test below is always in metres.
                distx = GPS_Distance(T_positions(i - 2).lat, T_positions(i - 2).lon, T_positions(i - 1).lat, T_positions(i - 1).lon)
                If Unit <> 0 Then distx = distx / 3.2808399
                ' IEEERemainder folds the bearing difference into -180 to 180. Example: 350 and 0
                ' differ by -10, so the point is dropped if the speeds also differ by less than
                ' 25; 350 and 5 differ by -15, which is not under 15, so it stays.
                If (Math.Abs(Math.IEEERemainder(brng1 - brng2, 360)) < 15 And Math.Abs(T_positions(i - 2).speed - T_positions(i - 1).speed) < 25) Or distx < 25 Then
                    ' Shifting every later point down one slot overwrites point i-1 and keeps the
                    ' track contiguous from 1 to t_max.
                    For j = i To t_max
                        T_positions(j - 1) = T_positions(j)
                    Next
                    t_max = t_max - 1
                Else
                    i = i + 1
                End If
            Else
                i = i + 1
            End If
            ' The ratio uses the shrinking t_max, so progress rises both from advancing and from
            ' removals.
            ProgressBar2.Value = Math.Round((i / t_max) * 100)
        Loop
        ProgressBar2.Value = 100
        ProgressBar2.Visible = False
        ' The list is rebuilt only when it is showing the track, keeping its visible state as it
        ' was.
        If active_wp_type = 3 Then
            is_listview_visible = ListView1.Visible
            ListView1_upload()
            ListView1.Visible = is_listview_visible
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    Private Sub MenuItem92_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem92.Click
        ' Simplifying needs more than two track points and runs only after the user confirms with
        ' Yes.
        If t_max > 2 Then
            Dim res As MsgBoxResult = MsgBox(Language(225), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Language(115))
            If res = MsgBoxResult.Yes Then
                Call Track_simplify()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the point labels on the map, keeps the check mark in step, and redraws only while
    ''' the map is visible.
    ''' </summary>
    Private Sub MenuItem93_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem93.Click
        If Show_label = 1 Then
            Show_label = 0
            MenuItem93.Checked = False
        Else
            Show_label = 1
            MenuItem93.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    ''' <summary>
    ''' Timer9's tick zooms out and sets was_key_zoom_out, so releasing Enter after a tick does not
    ''' also zoom in. A release before any tick zooms in instead. Every key release stops the timer
    ''' and clears the flag.
    ''' </summary>
    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Enter And Map_Base.Visible And was_key_zoom_out = False Then
            Timer9.Enabled = False
            was_key_zoom_out = False
            Map_Zoom_in_Click(sender, Nothing)
        Else
            Timer9.Enabled = False
            was_key_zoom_out = False
        End If
    End Sub

    Private Sub Timer9_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer9.Tick
        If Map_Base.Visible Then
            was_key_zoom_out = True
            Map_Zoom_out_Click(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens the statistics panel for the route via Display_rc and shows Track_show_butt to switch
    ''' to the track view.
    ''' </summary>
    Private Sub MenuItem57_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem57.Click
        Hide_All(False)
        Label14.Text = Language(218) & " " & Language(200)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Cancel.Visible = True
        Track_show_butt.Visible = True
        Label14.Visible = True
        Display_rc()
    End Sub

    ''' <summary>
    ''' Identical to the route menu handler; it is the switch back from the track view.
    ''' </summary>
    Private Sub Route_show_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Route_show_butt.Click
        Hide_All(False)
        Label14.Text = Language(218) & " " & Language(200)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Cancel.Visible = True
        Track_show_butt.Visible = True
        Label14.Visible = True
        Display_rc()
    End Sub

    ''' <summary>
    ''' Track counterpart: fills the panel with Display_tc and shows Route_show_butt to switch back
    ''' to the route.
    ''' </summary>
    Private Sub Track_show_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Track_show_butt.Click
        Hide_All(False)
        Label14.Text = Language(50) & " " & Language(200)
        Panel1.Visible = True
        Grey_panel_pic.Visible = True
        Cancel.Visible = True
        Route_show_butt.Visible = True
        Label14.Visible = True
        Display_tc()
    End Sub

    Public Function String_width(ByVal str_m As String, ByVal f_m As Font, ByVal g_m As Graphics) As Integer
        ' Returning the Single width as an Integer rounds it to whole pixels.
        Return g_m.MeasureString(str_m, f_m).Width
    End Function

    ''' <summary>
    ''' Switches to unit 2. Conversion happens only when leaving metres (Unit 0), since every
    ''' non-zero unit already stores lengths in feet.
    ''' </summary>
    Private Sub MenuItem58_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem58.Click
        If Unit = 0 Then
            Track_length = Track_length * 3.2808399
            If Grey_panel_pic.Visible = True Then
                ' If the altitude box holds text that is not a number, the exception is swallowed
                ' and the text is left as it was.
                Try
                    If TextBox9.Visible Then
                        TextBox9.Text = (Convert.ToDouble(TextBox9.Text) * 3.2808399).ToString
                    End If
                Catch ex As Exception
                End Try
                Label13.Text = "ft"
            End If
        End If
        Unit = 2
        MenuItem34.Checked = False
        MenuItem33.Checked = False
        MenuItem58.Checked = True
        ' Dist is reset rather than converted before the display is refreshed.
        Dist = 0
        Display_Data()
        If Map_Base.Visible = True Then Display_Map()
    End Sub

    ''' <summary>
    ''' Average speed over the whole track, from the track length and the time between its first and
    ''' last points. Abs keeps the span positive if the points are in reverse time order.
    ''' </summary>
    Private Sub Average_Speed_Calc()
        If t_max > 1 Then
            Dim Av_TS As Long
            Av_TS = Math.Abs(T_positions(t_max).rec_date - T_positions(1).rec_date)
            If Av_TS > 0 Then
                If Unit = 0 Then
                    ' The factor 3.6 turns metres per second into kilometres per hour when
                    ' rec_date counts seconds. Example: 1000 m over 200 s gives 5 m/s, or 18.
                    Average_speed = (Track_length / Av_TS) * 3.6
                Else
                    ' For non-zero units the length is in feet, so it is first turned back into
                    ' metres, giving the same kilometres-per-hour result.
                    Average_speed = (((Track_length) / 3.2808399 / Av_TS) * 3.6)
                End If
            Else
                ' With a zero time span the length gives no speed, so the mean of the stored point
                ' speeds is used instead.
                Average_speed = 0
                Dim i As Integer
                For i = 1 To t_max
                    Average_speed = Average_speed + T_positions(i).speed
                Next
                Average_speed = Average_speed / t_max
            End If
        Else
            Average_speed = 0
        End If
    End Sub

    ''' <summary>
    ''' Sums the distances between consecutive track points 1 to t_max, in whatever unit
    ''' GPS_Distance returns. Example: legs of 100 and 150 give 250. Fewer than two points give 0.
    ''' </summary>
    Private Sub Track_Length_Calc()
        If t_max > 1 Then
            Dim i, Next_i As Integer
            Track_length = 0
            For i = 1 To t_max - 1
                Next_i = i + 1
                Track_length = Track_length + GPS_Distance(T_positions(i).lat, T_positions(i).lon, T_positions(Next_i).lat, T_positions(Next_i).lon)
            Next
        Else
            Track_length = 0
        End If
    End Sub

End Class
