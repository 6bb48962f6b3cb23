' Opens a map picture or a GTM header, places it on the Map_Base control and answers taps on it.
' MenuItem25_Click reads two calibration points and the picture size from a .gtm file, or from a
' .gmi file beside the picture. It then resets cx to the -15000 sentinel and calls Map_settings
' and ShowMyMap, and ShowMyMap turns that sentinel into a centring offset before drawing.
' Map_Base_MouseDown projects stored points with the shared values Map_lat_ref, Map_lon_ref,
' Pix_x_2_Lon, Pix_y_2_Lat, cx and cy. It finds what the tap hit, fills ContextMenu1 with details
' and sets the Map_target_ fields.
Option Strict Off
Option Explicit On
Imports Microsoft.WindowsCE.Forms
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    Public Map_fname As String
    ''' <summary>
    ''' Put in place of each "." in calibration numbers before CDbl, so text written with a dot
    ''' parses under the current number format; for example, with a comma separator "45.5" becomes
    ''' "45,5".
    ''' </summary>
    Public Shared Decimal_digit As String

    Public MyMap As System.Drawing.Bitmap
    Public map_offscreen As System.Drawing.Bitmap
    ''' <summary>
    ''' Horizontal pixel offset added to every projected x. The value -15000 marks the map as not
    ''' yet placed and makes ShowMyMap compute a centring offset for both cx and cy.
    ''' </summary>
    Public cx As Long
    ''' <summary>
    ''' Vertical counterpart of cx. It is recomputed together with cx whenever cx holds -15000, so a
    ''' reset only needs to set cx.
    ''' </summary>
    Public cy As Long
    Public Map_waypoints As Byte
    Public Map_lat_ref As Double
    Public Map_lon_ref As Double
    ''' <summary>
    ''' Pixels per degree of longitude. The projection multiplies degree differences by it, the tap
    ''' inverse divides by it, and the map search compares Available_maps_scale against it.
    ''' </summary>
    Public Pix_x_2_Lon As Double
    ''' <summary>
    ''' Pixels per degree of latitude. Screen y grows downward, so the projection uses Map_lat_ref
    ''' minus lat.
    ''' </summary>
    Public Pix_y_2_Lat As Double
    Public Tap_x As Integer
    Public Tap_y As Integer
    Public Show_track As Byte
    Public oldX As Integer
    Public oldY As Integer
    Public hasCapture As Boolean
    ''' <summary>
    ''' A value of 1 makes a tap hit-test points and open ContextMenu1; a value of 2 marks a drag
    ''' capture in Map_Base_MouseDown.
    ''' </summary>
    Public Map_tap_mode As Byte
    Public Map_scale As Double
    Public Blank_map As Byte
    Public Tr_interval As Byte
    ''' <summary>
    ''' These are parallel arrays: entry ix gives one map's file name, bounding box and scale. The
    ''' tap search reads entries 0 to Available_maps_num - 1.
    ''' </summary>
    Public Available_maps_name() As String
    Public Available_maps_lon_min() As Double
    Public Available_maps_lon_max() As Double
    Public Available_maps_lat_min() As Double
    Public Available_maps_lat_max() As Double
    Public Available_maps_scale() As Double
    Public Available_maps_num As Integer
    ''' <summary>
    ''' Set to 0 for a waypoint, track point or bare map position, 1 for a P_positions entry and 2
    ''' for an R_positions entry.
    ''' </summary>
    Public Map_target_type As Integer
    Public Map_width As Integer
    Public Map_height As Integer
    ''' <summary>
    ''' Kind of the last point hit: 0 for M_positions, 1 for G_positions, 2 for P_positions, 3 for
    ''' T_positions and 4 for R_positions. map_wp_index holds its index in that array.
    ''' </summary>
    Public map_wp_type As Byte
    Public map_wp_index As Integer
    Public g_max As Integer
    Public p_max As Integer
    Public t_max As Integer
    Public r_max As Integer
    Public Terra_image_mode As Byte
    ''' <summary>
    ''' Index into the Available_maps arrays of the map offered by the last empty tap, or -1 when no
    ''' map was offered.
    ''' </summary>
    Public Man_load_map As Integer
    Public Map_target_lat As Double
    Public Map_target_lon As Double
    Public Map_target_label As String
    Public Average_speed As Double
    Public is_map_perspective As Byte
    Public Map_rotate_angle As Integer
    ''' <summary>
    ''' Set to 1 only after a .gtm header parsed fully. ShowMyMap then neither loads nor disposes
    ''' MyMap and centres by Map_width and Map_height.
    ''' </summary>
    Public map_from_GTM As Byte
    Public gtm_picture_width As Integer
    Public gtm_picture_height As Integer
    Public gtm_px As Integer
    Public gtm_py As Integer
    Public finescroll_map As Boolean
    Public down_move_center As Boolean

    Friend WithEvents Map_label As System.Windows.Forms.MenuItem
    Friend WithEvents Map_label2 As System.Windows.Forms.MenuItem
    Friend WithEvents Map_label3 As System.Windows.Forms.MenuItem
    Friend WithEvents Map_label4 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem70 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem71 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem72 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem75 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem96 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem97 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem111 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem112 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Picks a file and loads it as the current map. The last three characters choose between a
    ''' .gtm header and a picture with a .gmi calibration file. Either way, the offset is reset to
    ''' the -15000 sentinel, Map_scale is set to 1 and the point menu items are disabled until a tap
    ''' enables them again.
    ''' </summary>
    Private Sub MenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        ' Becomes 1 once the first .gmi value has parsed. The Catch uses it to tell a missing or
        ' unreadable calibration file from one that failed part-way.
        Dim stato_lettura As Integer = 0
        map_from_GTM = 0
        If OpenFileDialog2.ShowDialog() = DialogResult.OK Then
            Map_fname = OpenFileDialog2.FileName
            cx = -15000
            cy = -15000
            MenuItem70.Enabled = False
            MenuItem91.Enabled = False
            MenuItem71.Enabled = False
            MenuItem96.Enabled = False
            MenuItem112.Enabled = False
            MenuItem97.Enabled = False
            Map_scale = 1.0
            Map_width = 0
            Map_height = 0
            If Map_fname.Substring(Map_fname.Length - 3).ToLower = "gtm" Then
                Dim Reader As StreamReader = Nothing
                Try
                    Reader = New StreamReader(Map_fname)
                    ' The header length read here is increased by its own digit count, so 120
                    ' becomes 123; the value is not used further in this method.
                    Dim header_length As Integer = CInt(Reader.ReadLine)
                    header_length = header_length + (header_length.ToString).Length
                    Set1_x = CInt(Reader.ReadLine)
                    Set1_y = CInt(Reader.ReadLine)
                    Set2_x = CInt(Reader.ReadLine)
                    Set2_y = CInt(Reader.ReadLine)
                    ' The four coordinates are stored with a dot as the decimal mark; swapping the
                    ' dot for Decimal_digit lets CDbl read them whatever the device's number
                    ' format.
                    Set1_lon = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set1_lat = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set2_lon = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set2_lat = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Map_width = CInt(Reader.ReadLine)
                    Map_height = CInt(Reader.ReadLine)
                    Reader.Close()
                    ' This line is reached only when every header field parsed. On any error
                    ' map_from_GTM stays 0 and the Catch just closes the reader, while Hide_All,
                    ' Map_settings and ShowMyMap still run below.
                    map_from_GTM = 1
                Catch ex As Exception
                    If Not Reader Is Nothing Then Reader.Close()
                End Try
                Hide_All(False)
                MenuItem111.Checked = False
                Blank_map = 0
                Map_settings()
                ShowMyMap()
            Else
                Dim Reader As StreamReader = Nothing
                Try
                    ' The calibration file is the path up to its last "." plus ".gmi". Example:
                    ' \Maps\a.b.jpg gives \Maps\a.b.gmi. A path without a dot throws inside this
                    ' Try.
                    Reader = New StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi")
                    Set1_x = CInt(Reader.ReadLine)
                    stato_lettura = 1
                    Set1_y = CInt(Reader.ReadLine)
                    Set2_x = CInt(Reader.ReadLine)
                    Set2_y = CInt(Reader.ReadLine)
                    Set1_lon = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set1_lat = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set2_lon = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Set2_lat = CDbl(Replace(Reader.ReadLine, ".", Decimal_digit))
                    Map_width = CInt(Reader.ReadLine)
                    Map_height = CInt(Reader.ReadLine)
                    Reader.Close()
                    ' A width of 0 means the .gmi did not store the size. The old bitmaps are
                    ' released, and the picture is opened only to read its dimensions and then
                    ' disposed; ShowMyMap opens it again.
                    If Map_width = 0 Then
                        If Not (MyMap Is Nothing) Then
                            MyMap.Dispose()
                        End If
                        If Not (map_offscreen Is Nothing) Then
                            map_offscreen.Dispose()
                        End If
                        MyMap = New System.Drawing.Bitmap(Map_fname)
                        Map_width = MyMap.Width
                        Map_height = MyMap.Height
                        MyMap.Dispose()
                    End If
                    Map_settings()
                Catch
                    If Not Reader Is Nothing Then Reader.Close()
                    ' No calibration value was read. Both latitudes are set to 255, outside the
                    ' ±90 range, and the map is marked uncalibrated; Map_settings is not called on
                    ' this path.
                    If stato_lettura = 0 Then
                        Set1_lat = 255
                        Set2_lat = 255
                        Map_calibrated = False
                    Else
                        ' The .gmi existed but failed after its first value, so the size is taken
                        ' from the picture itself before Map_settings runs.
                        If Not (MyMap Is Nothing) Then
                            MyMap.Dispose()
                        End If
                        If Not (map_offscreen Is Nothing) Then
                            map_offscreen.Dispose()
                        End If
                        ' A picture that does not load is left to ShowMyMap below, which hides the
                        ' map and reports it.
                        Try
                            MyMap = New System.Drawing.Bitmap(Map_fname)
                            Map_width = MyMap.Width
                            Map_height = MyMap.Height
                            MyMap.Dispose()
                            Map_settings()
                        Catch
                        End Try
                    End If
                End Try
                ' Both .gmi outcomes end here: the map is shown as a picture rather than a blank
                ' map, and MenuItem111 is cleared.
                Hide_All(False)
                MenuItem111.Checked = False
                Blank_map = 0
                ShowMyMap()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls Hide_All(True) and then lets ShowMyMap redraw the current map, keeping the present
    ''' offset unless cx holds the sentinel.
    ''' </summary>
    Private Sub MenuItem61_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem61.Click
        Hide_All(True)
        ShowMyMap()
    End Sub

    ''' <summary>
    ''' Records the press for dragging. In tap mode 1 on a non-perspective map, it projects each
    ''' point kind to screen pixels and tests it against a square box around the tap. The hit found
    ''' chooses which labels, units and target fields fill ContextMenu1. Every press, whatever the
    ''' mode, ends by starting Timer10.
    ''' </summary>
    Private Sub Map_Base_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Map_Base.MouseDown
        down_move_center = True
        Map_invoke = True
        Tap_x = e.X
        Tap_y = e.Y
        oldX = e.X
        oldY = e.Y
        If Map_tap_mode = 1 And is_map_perspective = 0 Then
            Dim j, pt_x, pt_y As Integer
            Dim MeMenuItem1 As New MenuItem
            Dim MeMenuItem2 As New MenuItem
            Dim MeMenuItem3 As New MenuItem
            ' These hold the hit index for each kind, with -1 meaning no hit: trpa for
            ' P_positions, trpb for T_positions, trpc for M_positions, trpd for G_positions and
            ' trpe for R_positions.
            Dim trpa, trpb, trpc, trpd, trpe As Integer
            trpa = -1
            trpb = -1
            trpc = -1
            trpd = -1
            trpe = -1

            ' On a rotated map the tap is mapped back to unrotated coordinates, so it can be
            ' compared with the unrotated projection below.
            If Map_rotate_angle > 0 Then
                Tap_x = CInt(De_Rotated_x(e.X, e.Y))
                Tap_y = CInt(De_Rotated_y(e.X, e.Y))
            End If
            Dim wp_x, wp_y As Integer
            If Map_waypoints = 1 And Map_calibrated Then
                For j = 1 To g_max
                    ' Every test uses the same projection: x = (lon - Map_lon_ref) * Pix_x_2_Lon +
                    ' cx and y = (Map_lat_ref - lat) * Pix_y_2_Lat + cy. For example, lon 10.5,
                    ' Map_lon_ref 10, 1000 pixels per degree and cx -200 give x = 300.
                    wp_x = CInt(Math.Round((G_positions(j).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    wp_y = CInt(Math.Round((Map_lat_ref - G_positions(j).lat) * Pix_y_2_Lat + cy))
                    ' A hit is an inclusive ±8 square, 17 by 17 pixels. Later indices overwrite
                    ' earlier ones, so within one kind the highest matching index wins.
                    If Tap_x <= wp_x + 8 And Tap_x >= wp_x - 8 And Tap_y <= wp_y + 8 And Tap_y >= wp_y - 8 Then
                        trpd = j
                        ' map_wp_index and map_wp_type end with the last kind that matched in test
                        ' order (G, M, P, R, T). The menu below instead takes the first match in
                        ' that same order.
                        map_wp_index = j
                        map_wp_type = 1
                    End If
                Next
                For j = 1 To m_max
                    wp_x = CInt(Math.Round((M_positions(j).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    wp_y = CInt(Math.Round((Map_lat_ref - M_positions(j).lat) * Pix_y_2_Lat + cy))
                    If Tap_x <= wp_x + 8 And Tap_x >= wp_x - 8 And Tap_y <= wp_y + 8 And Tap_y >= wp_y - 8 Then
                        trpc = j
                        map_wp_index = j
                        map_wp_type = 0
                    End If
                Next
            End If
            If p_max > 0 And Map_calibrated Then
                For j = 1 To p_max
                    pt_x = CInt(Math.Round((P_positions(j).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    pt_y = CInt(Math.Round((Map_lat_ref - P_positions(j).lat) * Pix_y_2_Lat + cy))
                    If Tap_x <= pt_x + 8 And Tap_x >= pt_x - 8 And Tap_y <= pt_y + 8 And Tap_y >= pt_y - 8 Then
                        trpa = j
                        map_wp_index = j
                        map_wp_type = 2
                    End If
                Next
            End If
            If r_max > 0 And Map_calibrated Then
                For j = 1 To r_max
                    pt_x = CInt(Math.Round((R_positions(j).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    pt_y = CInt(Math.Round((Map_lat_ref - R_positions(j).lat) * Pix_y_2_Lat + cy))
                    ' Route points and track points use a tighter ±5 pixel box.
                    If Tap_x <= pt_x + 5 And Tap_x >= pt_x - 5 And Tap_y <= pt_y + 5 And Tap_y >= pt_y - 5 Then
                        trpe = j
                        map_wp_index = j
                        map_wp_type = 4
                    End If
                Next
            End If
            If Show_track = 1 And Map_calibrated Then
                Dim d As Double
                Dim a As Long
                ' d is the GPS_Distance result for a span built from degrees per pixel (1 /
                ' Pix_y_2_Lat and 1 / Pix_x_2_Lon) scaled by fixed constants. When Unit is not 0,
                ' it is divided by 3.2808399, the number of feet in a metre.
                d = Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Sqrt(2) / 2 * 50.0 / 1.3 * (1 / Pix_y_2_Lat), Sqrt(2) / 2 * 50 * (1 / Pix_x_2_Lon)))
                If Unit = 0 Then
                    a = CLng(d)
                Else
                    a = CLng(d / 3.2808399)
                End If
                Dim v_eh As Long
                v_eh = CLng(Average_speed)
                ' The average speed is clamped to the range 4 to 200 before it enters the step
                ' formula.
                If v_eh < 4 Then v_eh = 4
                If v_eh > 200 Then v_eh = 200
                Dim passo As Long
                ' Only every passo-th track point is tested, and the step is larger at low speed.
                ' For example, a = 1000 at speed 4 gives 1000 / (4^1.4 + 40) ≈ 1000 / 46.96 ≈ 21,
                ' while at speed 200 it gives about 0.59, which rounds to 1.
                passo = System.Convert.ToInt32(a / ((v_eh ^ 1.4) + 40))
                If Tr_interval = 0 Then passo = 1
                ' The step is at least 1, because a For Step of 0 would never advance j. A
                ' Tr_interval of 0 tests every track point.
                If passo < 1 Then passo = 1
                For j = 1 To t_max Step CInt(passo)
                    pt_x = CInt(Math.Round((T_positions(j).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    pt_y = CInt(Math.Round((Map_lat_ref - T_positions(j).lat) * Pix_y_2_Lat + cy))
                    If Tap_x <= pt_x + 5 And Tap_x >= pt_x - 5 And Tap_y <= pt_y + 5 And Tap_y >= pt_y - 5 Then
                        trpb = j
                        map_wp_index = j
                        map_wp_type = 3
                    End If
                Next
                ' The step may skip the newest track point, so it is tested on its own with a ±3
                ' box; a match there replaces any earlier track hit.
                If t_max > 2 Then
                    pt_x = CInt(Math.Round((T_positions(t_max).lon - Map_lon_ref) * Pix_x_2_Lon + cx))
                    pt_y = CInt(Math.Round((Map_lat_ref - T_positions(t_max).lat) * Pix_y_2_Lat + cy))
                    If Tap_x <= pt_x + 3 And Tap_x >= pt_x - 3 And Tap_y <= pt_y + 3 And Tap_y >= pt_y - 3 Then
                        trpb = t_max
                        map_wp_index = t_max
                        map_wp_type = 3
                    End If
                End If
            End If
            ' The menu is rebuilt on every tap. MeMenuItem3, whose text is "-", serves as a
            ' separator line.
            ContextMenu1.MenuItems.Clear()
            MeMenuItem3.Text = "-"

            If trpd > 0 Then
                ' Names under 14 characters are shown whole; longer ones are cut to 12 characters
                ' plus "...". A 20-character name, for example, shows its first 12 characters and
                ' the ellipsis.
                If G_positions(trpd).name.Length < 14 Then
                    Map_label.Text = G_positions(trpd).name
                Else
                    Map_label.Text = G_positions(trpd).name.Substring(0, 12) & "..."
                End If
                ContextMenu1.MenuItems.Add(Map_label)
                ContextMenu1.MenuItems.Add(MeMenuItem3)
                Map_target_lat = G_positions(trpd).lat
                Map_target_lon = G_positions(trpd).lon
                Map_target_label = G_positions(trpd).name
                Map_target_type = 0
            ElseIf trpc > 0 Then
                If M_positions(trpc).name.Length < 14 Then
                    Map_label.Text = M_positions(trpc).name
                Else
                    Map_label.Text = M_positions(trpc).name.Substring(0, 12) & "..."
                End If
                If Unit = 0 Then
                    ' Altitude is shown in metres for Unit 0; any other unit shows feet, using
                    ' altitude times 3.2808399.
                    Map_label2.Text = Math.Round(M_positions(trpc).alt, 2).ToString & " m"
                Else
                    Map_label2.Text = Math.Round(M_positions(trpc).alt * 3.2808399, 2).ToString & " ft"
                End If
                ContextMenu1.MenuItems.Add(Map_label)
                ContextMenu1.MenuItems.Add(Map_label2)
                ContextMenu1.MenuItems.Add(MeMenuItem3)
                Map_target_lat = M_positions(trpc).lat
                Map_target_lon = M_positions(trpc).lon
                Map_target_label = M_positions(trpc).name
                Map_target_type = 0
            ElseIf trpa > 0 Then
                Map_label3.Text = "(P) " & P_positions(trpa).name
                ' Speed stays in km/h for Unit 0. It becomes mph (divided by 1.6) for Unit 1 and
                ' knots (divided by 1.852) for any other unit.
                If Unit = 0 Then
                    Map_label.Text = Math.Round(P_positions(trpa).speed, 2).ToString & " km/h"
                    Map_label2.Text = Math.Round(P_positions(trpa).alt, 2).ToString & " m"
                Else
                    If Unit = 1 Then
                        Map_label.Text = Math.Round((P_positions(trpa).speed / 1.6), 2).ToString & " mph"
                    Else
                        Map_label.Text = Math.Round((P_positions(trpa).speed / 1.852), 2).ToString & " knot"
                    End If
                    Map_label2.Text = Math.Round(P_positions(trpa).alt * 3.2808399, 2).ToString & " ft"
                End If
                ContextMenu1.MenuItems.Add(Map_label3)
                ContextMenu1.MenuItems.Add(Map_label)
                ContextMenu1.MenuItems.Add(Map_label2)
                ContextMenu1.MenuItems.Add(MeMenuItem3)
                Map_target_lat = P_positions(trpa).lat
                Map_target_lon = P_positions(trpa).lon
                Map_target_label = P_positions(trpa).name
                ' A P_positions hit also stores its index in Target_partner, just as an
                ' R_positions hit stores its index in Map_target_id.
                Target_partner = trpa
                Map_target_type = 1
            ElseIf trpe > 0 Then
                If R_positions(trpe).name.Length < 14 Then
                    Map_label.Text = R_positions(trpe).name
                Else
                    Map_label.Text = R_positions(trpe).name.Substring(0, 12) & "..."
                End If
                If Unit = 0 Then
                    Map_label2.Text = Math.Round(R_positions(trpe).alt, 2).ToString & " m"
                Else
                    Map_label2.Text = Math.Round(R_positions(trpe).alt * 3.2808399, 2).ToString & " ft"
                End If
                ContextMenu1.MenuItems.Add(Map_label)
                ContextMenu1.MenuItems.Add(Map_label2)
                ContextMenu1.MenuItems.Add(MeMenuItem3)
                Map_target_lat = R_positions(trpe).lat
                Map_target_lon = R_positions(trpe).lon
                Map_target_label = R_positions(trpe).name
                Map_target_id = trpe
                Map_target_type = 2
            ElseIf trpb > 0 Then
                Map_label3.Text = Language(171) & " " & trpb.ToString
                If Unit = 0 Then
                    ' With Unit 0, the TS_to_Date text is split at its first space into two menu
                    ' lines, one for the part before the space and one for the part after.
                    MeMenuItem1.Text = TS_to_Date(T_positions(trpb).rec_date, True).Substring(0, TS_to_Date(T_positions(trpb).rec_date, True).IndexOf(" "))
                    MeMenuItem2.Text = TS_to_Date(T_positions(trpb).rec_date, True).Substring(TS_to_Date(T_positions(trpb).rec_date, True).IndexOf(" ") + 1)
                    Map_label.Text = Math.Round(T_positions(trpb).speed, 2).ToString & " km/h"
                    Map_label2.Text = Math.Round(T_positions(trpb).alt, 2).ToString & " m"
                Else
                    If Unit = 1 Then
                        Map_label.Text = Math.Round((T_positions(trpb).speed / 1.6), 2).ToString & " mph"
                    Else
                        Map_label.Text = Math.Round((T_positions(trpb).speed / 1.852), 2).ToString & " knot"
                    End If
                    Map_label2.Text = Math.Round(T_positions(trpb).alt * 3.2808399, 2).ToString & " ft"
                End If
                ContextMenu1.MenuItems.Add(Map_label3)
                ContextMenu1.MenuItems.Add(MeMenuItem1)
                ContextMenu1.MenuItems.Add(MeMenuItem2)
                ContextMenu1.MenuItems.Add(Map_label)
                ContextMenu1.MenuItems.Add(Map_label2)
                ContextMenu1.MenuItems.Add(MeMenuItem3)

                Map_target_lat = T_positions(trpb).lat
                Map_target_lon = T_positions(trpb).lon
                Map_target_label = Language(171) & " " & trpb.ToString
                Map_target_type = 0
            Else
                ' Nothing was hit, so the projection is inverted to get the tapped position. For
                ' example, Tap_y 300, cy -200, Pix_y_2_Lat 1000 and Map_lat_ref 45 give lat 45 -
                ' 0.5 = 44.5.
                Map_target_lat = Map_lat_ref - ((Tap_y - cy) / Pix_y_2_Lat)
                Map_target_lon = (Tap_x - cx) / Pix_x_2_Lon + Map_lon_ref
                Map_target_label = Language(107)
                Map_target_type = 0
                Dim campo_trovato As Boolean = False
                Dim Scale2 As Double = 0
                Dim target_available_map As Integer = 0
                Dim ix As Integer
                Man_load_map = -1
                Dim latk, lonk As Double
                latk = Map_lat_ref - ((Tap_y - cy) / Pix_y_2_Lat)
                lonk = (Tap_x - cx) / Pix_x_2_Lon + Map_lon_ref
                ' Among maps whose box holds the tap, picks the largest scale that is not the
                ' current file and exceeds half of Pix_x_2_Lon. At 1000 pixels per degree, a map
                ' of scale 400 is skipped, and of 800 and 2000 the 2000 map is offered.
                For ix = 0 To Available_maps_num - 1
                    If latk <= Available_maps_lat_max(ix) And latk >= Available_maps_lat_min(ix) And lonk <= Available_maps_lon_max(ix) And lonk >= Available_maps_lon_min(ix) Then
                        If Scale2 < Available_maps_scale(ix) And Available_maps_name(ix) <> Map_fname And Available_maps_scale(ix) > Pix_x_2_Lon / 2 Then
                            target_available_map = ix
                            Scale2 = Available_maps_scale(ix)
                            campo_trovato = True
                        End If
                    End If
                Next
                ' The offer appears only on a calibrated map, and Man_load_map then holds its
                ' index; otherwise it stays -1.
                If campo_trovato And Map_calibrated Then
                    Map_label4.Text = System.IO.Path.GetFileNameWithoutExtension(Available_maps_name(target_available_map)).ToLower
                    Man_load_map = target_available_map
                    ContextMenu1.MenuItems.Add(Map_label4)
                    ContextMenu1.MenuItems.Add(MeMenuItem3)
                End If
            End If
            ' Fixed commands follow the lines that describe the tapped point.
            ContextMenu1.MenuItems.Add(MenuItem75)
            ContextMenu1.MenuItems.Add(MenuItem70)
            ContextMenu1.MenuItems.Add(MenuItem91)
            ContextMenu1.MenuItems.Add(MenuItem71)
            ContextMenu1.MenuItems.Add(MenuItem97)
            If is_map_perspective = 0 Then
                ContextMenu1.MenuItems.Add(MenuItem96)
            End If
            ContextMenu1.MenuItems.Add(MenuItem112)
            ContextMenu1.MenuItems.Add(MenuItem72)
            Dim lat_i, lon_i As Double
            ' The tap is de-rotated again here, whatever Map_rotate_angle is, to check that it
            ' lies within ±90 latitude and ±180 longitude.
            lat_i = Map_lat_ref - ((CLng(De_Rotated_y(e.X, e.Y)) - cy) / Pix_y_2_Lat)
            lon_i = (CLng(De_Rotated_x(e.X, e.Y)) - cx) / Pix_x_2_Lon + Map_lon_ref
            ' Inside the range, the commands are enabled, with three of them enabled only on a
            ' calibrated map. Outside the range, they are disabled only on a calibrated map, so an
            ' uncalibrated map keeps their previous state.
            If lat_i >= -90 And lat_i <= 90 And lon_i >= -180 And lon_i <= 180 Then
                MenuItem75.Enabled = True
                MenuItem72.Enabled = True
                If Map_calibrated = True Then
                    MenuItem71.Enabled = True
                    MenuItem91.Enabled = True
                    MenuItem70.Enabled = True
                End If
            Else
                If Map_calibrated = True Then
                    MenuItem75.Enabled = False
                    MenuItem70.Enabled = False
                    MenuItem91.Enabled = False
                    MenuItem71.Enabled = False
                    MenuItem72.Enabled = False
                End If
            End If
            ' MenuItem72 is then forced off for blank and GTM maps and on otherwise, overriding
            ' the range check above.
            If Blank_map = 1 Or map_from_GTM = 1 Then
                MenuItem72.Enabled = False
            Else
                MenuItem72.Enabled = True
            End If
            ContextMenu1.Show(Map_Base, New Point(e.X, e.Y))
        End If
        ' Tap mode 2 sets Map_tap_mode to 1 for a single Display_Map call and then restores 2.
        If Map_tap_mode = 2 Then
            hasCapture = True
            Map_tap_mode = 1
            Display_Map()
            Map_tap_mode = 2
        End If
        Timer10.Enabled = True
        finescroll_map = True
    End Sub
    ''' <summary>
    ''' Prepares MyMap for the current mode and draws it: a blank canvas the size of Map_Base, the
    ''' existing Terra image, or the picture file unless the map comes from a GTM header. When cx
    ''' holds -15000, it first centres the map in Map_Base. It then calls Display_Map and
    ''' Display_map_frame and shows Panel2, Map_Ok and Map_Base.
    ''' </summary>
    Sub ShowMyMap()
        ' MyMap is kept for Terra images and GTM maps, which are not reloaded from Map_fname
        ' below. The offscreen bitmap is released whenever it exists.
        If MyMap IsNot Nothing And Terra_image_mode = 0 And map_from_GTM = 0 Then
            MyMap.Dispose()
        End If
        If Not (map_offscreen Is Nothing) Then
            map_offscreen.Dispose()
        End If
        If Blank_map = 1 Then
            If cx = -15000 Then
                ' A blank map puts the reference offset at the centre of Map_Base, for example
                ' 120,160 on a 240 by 320 control.
                cx = CLng(Map_Base.Width / 2.0)
                cy = CLng(Map_Base.Height / 2.0)
            End If
            Blank_Map_settings()
            MyMap = New System.Drawing.Bitmap(Map_Base.Size.Width, Map_Base.Size.Height)
            Display_Map()
            Panel2.Visible = True
            Map_Ok.Visible = True
            Map_Base.Visible = True
            Display_map_frame()
        Else
            If Terra_image_mode = 1 Then
                If cx = -15000 Then
                    ' Centres the picture: a 1000-pixel-wide image in a 240-pixel control gives cx
                    ' = 120 - 500 = -380.
                    cx = CLng(Map_Base.Size.Width / 2.0 - MyMap.Size.Width / 2.0)
                    cy = CLng(Map_Base.Size.Height / 2.0 - MyMap.Size.Height / 2.0)
                End If
                Display_Map()
                Panel2.Visible = True
                Map_Ok.Visible = True
                Map_Base.Visible = True
                Display_map_frame()
            Else
                Dim ex As Exception
                Try
                    If map_from_GTM = 0 Then
                        MyMap = New System.Drawing.Bitmap(Map_fname)
                        Map_width = MyMap.Width
                        Map_height = MyMap.Height
                    End If
                    If cx = -15000 Then
                        If map_from_GTM = 0 Then
                            cx = CLng(Map_Base.Size.Width / 2.0 - MyMap.Size.Width / 2.0)
                            cy = CLng(Map_Base.Size.Height / 2.0 - MyMap.Size.Height / 2.0)
                        Else
                            cx = CLng(Map_Base.Size.Width / 2.0 - Map_width / 2.0)
                            cy = CLng(Map_Base.Size.Height / 2.0 - Map_height / 2.0)
                        End If
                    End If
                    ' This is the window offset passed to Load_window, derived from cx and
                    ' gtm_picture_width/height; it runs for every map that reaches this branch.
                    ' For example, cx -380, gtm_picture_width 480 and a control width of 240 give
                    ' gtm_px = 380 - 120 = 260.
                    gtm_px = CInt(-cx - (gtm_picture_width - Map_Base.Width) / 2.0)
                    gtm_py = CInt(-cy - (gtm_picture_height - Map_Base.Height) / 2.0)
                    Load_window(gtm_px, gtm_py)
                    Display_Map()
                    Panel2.Visible = True
                    Map_Ok.Visible = True
                    Map_Base.Visible = True
                    Display_map_frame()
                    ' A map that loaded but lacks calibration is still shown, with a warning.
                    If Not Map_calibrated Then MsgBox(Language(172), MsgBoxStyle.Exclamation, Language(102))
                Catch ex
                    Hide_All(True)
                    MsgBox(Language(109), MsgBoxStyle.Exclamation, Language(102))
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets zoom to 1 and sets only cx to the sentinel, which is enough for ShowMyMap to recentre
    ''' both axes. Nothing is redrawn while Map_Base is hidden.
    ''' </summary>
    Private Sub MenuItem64_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem64.Click
        Map_scale = 1.0
        cx = -15000
        If Me.Map_Base.Visible Then
            ShowMyMap()
        End If
    End Sub
End Class
