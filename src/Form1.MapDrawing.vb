' Renders the moving-map view for Form1 into an off-screen bitmap and shows it in Map_Base, then
' may switch to a better map file or download a fresh map image for the current position.
' Display_Map first settles the rotation angle and a perspective shift, and adds that shift to the
' shared CX/CY map offset. It then picks a candidate replacement map, recentres on the GPS fix or
' the selected list item, and draws the map followed by each overlay into one Graphics. Afterwards
' it applies the optional perspective warp and compass, and finally removes the shift from CX/CY
' again. Load_available_map reads the calibration file that belongs to a map image, applies it,
' and redraws through ShowMyMap.
Imports System.IO
Imports System.Net
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every geographic point is turned into a screen pixel the same way: x = (lon −
    ''' Map_lon_ref)·Pix_x_2_Lon + CX and y = (Map_lat_ref − lat)·Pix_y_2_Lat + CY, optionally
    ''' passed through Rotated_x/Rotated_y. MyMap must be set, because its Width and Height are read
    ''' on every call, including by the tile-fetch test at the end. Pix_x_2_Lon and Pix_y_2_Lat are
    ''' used as divisors, so they must be non-zero.
    ''' </summary>
    Sub Display_Map()
        Dim MyIcon As Bitmap
        Dim i As Integer
        Dim Temp As Long
        Dim App_path As String
        Dim Best_map As Integer, d_lon As Double, f_Best_map As Boolean
        Dim minx, maxx, miny, maxy As Double
        Dim myoutpen As Pen, myoutbrush As SolidBrush
        Dim myinpen As Pen, myinbrush As SolidBrush
        Dim myindicatorpen As Pen, myhighlitebrush As SolidBrush
        Dim mywhitebrush As SolidBrush
        Dim myroutepen As Pen, myrouteoutpen As Pen, myroutebrush As SolidBrush
        Dim waypointwinbrush As SolidBrush

        Dim y As Integer
        Dim labelfont As Font, labelfont_condensed As Font, smallitefont As Font, waypointfont_bold As Font
        Dim myblackfontbrush As SolidBrush, mywhitefontbrush As SolidBrush
        Dim mygrayfontbrush As SolidBrush
        Dim g As Graphics
        Dim Map_dist_scale_long As Long
        Dim Map_dist_scale_long_result As Double
        Dim Map_dist_scale_short As Long
        Dim Average_speed_long As Long
        Dim waypoint_text As String
        Dim trackdest As Rectangle, trackorig As Rectangle
        Dim trackdest_o As Rectangle, trackorig_o As Rectangle
        Dim printAttr As ImageAttributes
        Dim activeitem As Integer
        Dim px1, px2, py1, py2 As Long
        Dim route_index, route_jump_stp, route_arrow_stp, route_index2, arrow_st As Integer
        Dim Track_index, Track_index2, track_arrow_st As Integer
        Dim Track_jump_stp2 As Long
        Dim routeminx, routemaxx, routeminy, routemaxy As Integer
        Dim Track_test_x1, Track_test_y1 As Long
        Dim Route_test_x1, Route_test_y1 As Long
        Dim Map_arrowpoints1 As Point, Map_arrowpoints2 As Point, Map_arrowpoints3 As Point
        Dim Map_arrowpointsb() As Point
        Dim Track_Map_transl_x, Track_Map_transl_y As Long
        Dim arrow_index3 As Integer
        Dim Transl_y, Transl_x As Integer
        Dim Row_widening As Double
        Dim GPS_indicator_X1, GPS_indicator_Y1 As Integer
        Dim MyX As Long, MyY As Long
        Dim Map_indicator_X_long, Map_indicator_Y_long As Long
        Dim PartnerBrush As SolidBrush
        Dim PartnerPoint1 As Point
        Dim PartnerPoint2 As Point
        Dim PartnerPoint3 As Point
        Dim PartnerPointArray() As Point
        Dim PartnerX As Long
        Dim PartnerY As Long
        Dim partnerheading As Double
        Dim label_rect As RectangleF, coord_rect_W As RectangleF, coord_rect_S As RectangleF
        Dim Latitude_Label, Longitude_Label As Double
        Dim Longitude_String As String
        Dim arrow_index1, arrow_index2 As Integer
        Dim arrow_indexT As Integer
        Dim Latitude_String As String
        Dim temp_px, temp_py As Double
        Dim m_index, g_index As Integer
        Dim Trkpt_Minx, Trkpt_Miny, Trkpt_Maxx, Trkpt_Maxy As Long
        Dim Indicator_angle As Double
        Dim RedBrush As SolidBrush, BlueBrush As SolidBrush
        Dim Indicator_Point1, Indicator_Point2, Indicator_Point3 As Point
        Dim MyPointArray() As Point
        Dim M As Integer
        Dim back_angle_radian As Double

        ' The application folder is needed later to build the Icons\<type>.png path for each
        ' waypoint icon.
        App_path = GetAppPath()

        ' Sets up a culling box that runs from −M to 2M on both axes, where M is the larger side
        ' of Map_Base. With a 240×320 view the box is −320..640, so arrows and waypoints up to one
        ' view-size beyond any edge are still drawn. Points farther out are skipped.
        routeminy = -1 * Math.Max(Map_Base.Height, Map_Base.Width)
        routemaxy = 2 * Math.Max(Map_Base.Height, Map_Base.Width)
        routeminx = -1 * Math.Max(Map_Base.Height, Map_Base.Width)
        routemaxx = 2 * Math.Max(Map_Base.Height, Map_Base.Width)

        ' Flip auto
        If Auto_Flip = 1 Then
            ' On a real map the auto flip only toggles between 0 and 180 degrees, so any other
            ' stored angle is first reset to 0. On a blank map the view turns freely with the
            ' heading.
            If Blank_map = 0 Then
                ' correct map rotation value to multiple of 180 degrees
                If Not (Map_rotate_angle = 0) And Not (Map_rotate_angle = 180) Then Map_rotate_angle = 0
                ' The thresholds form a hysteresis band. The view flips to 180 only when the
                ' heading is strictly between 135 and 225, and flips back only when it falls below
                ' 125 or rises above 235. A heading of 130 while flipped therefore keeps the view
                ' at 180, which stops it flickering near the boundary.
                If CDbl(GPS_Direction) > 135 And CDbl(GPS_Direction) < 225 And Map_rotate_angle = 0 Then
                    Map_rotate_angle = 180
                End If
                If (CDbl(GPS_Direction) < 125 Or CDbl(GPS_Direction) > 235) And Map_rotate_angle = 180 Then
                    Map_rotate_angle = 0
                End If
            Else
                ' CInt rounds the heading to a whole degree; for example, a heading of 47.6 gives
                ' an angle of 48.
                Map_rotate_angle = CInt(GPS_Direction)
            End If
        Else
            Map_rotate_angle = 0
        End If

        ' Translate the scene down and forward 
        If is_map_perspective = 1 And Blank_map = 0 Then
            ' In perspective mode the scene is pushed a fifth of the view height down, or up when
            ' the map is flipped, so that more of the area ahead shows above the marker. Transl_y
            ' is an Integer, so for a height of 320 the shift is exactly 64.
            If Auto_Flip = 1 And Map_rotate_angle >= 180 Then
                Transl_y = -Map_Base.Height / 5
            Else
                Transl_y = Map_Base.Height / 5
            End If
            Transl_x = 0
        Else
            ' On a blank map the shift follows the rotation angle instead. At angle 0, sin 90° and
            ' cos 90° give Transl_y = H/5 and Transl_x = 0. At angle 90, sin 180° and cos 180°
            ' give Transl_y = 0 and Transl_x = −H/5.
            If is_map_perspective = 1 Then
                Transl_y = Math.Sin(ToRadians(90 + Map_rotate_angle)) * Map_Base.Height / 5
                Transl_x = Math.Cos(ToRadians(90 + Map_rotate_angle)) * Map_Base.Height / 5
            Else
                Transl_y = 0
                Transl_x = 0
            End If
        End If
        ' CX and CY are shared with the rest of the form. The shift is added here so that every
        ' drawing step below uses it, and it is subtracted again at the very end of the method so
        ' that it does not build up across calls.
        CY = CY + Transl_y
        CX = CX + Transl_x

        ' Find best map
        f_Best_map = False
        ' d_lon is the smallest scale difference found so far. It starts at 120000 so that the
        ' first qualifying map always wins. Best_map and f_Best_map only record the choice; the
        ' map is loaded after the frame has been drawn.
        d_lon = 120000
        Best_map = 0
        ' Only tap modes 1 and 4 produce a new frame. In any other mode the whole drawing block is
        ' skipped, and only the best-map load, the tile fetch and the CX/CY restore run.
        If (Map_tap_mode = 1 Or Map_tap_mode = 4) Then
            If GPS_Centered = 1 And GPS_Fix <> Language(89) And Map_calibrated = True Then
                ' The current map's bounds are its reference corner (Map_lon_ref, Map_lat_ref) and
                ' the far edges Set1 + (image size − Set1 pixel) / pixels-per-degree. A search for
                ' another map starts only when the fix lies outside those bounds, auto-select is
                ' on, a real map is shown and downloaded images are off.
                If (GPS_Lon < Map_lon_ref Or GPS_Lat > Map_lat_ref Or GPS_Lon > (Set1_lon + ((MyMap.Width - Set1_x) / Pix_x_2_Lon)) Or GPS_Lat < (Set1_lat - ((MyMap.Height - Set1_y) / Pix_y_2_Lat))) And Auto_select = 1 And Blank_map = 0 And Terra_image_mode = 0 Then
                    For m_index = 0 To Available_maps_num - 1
                        ' A map is a candidate only if its stored lat/lon box contains the fix,
                        ' with the bounds themselves counting as inside.
                        If GPS_Lat <= Available_maps_lat_max(m_index) And GPS_Lat >= Available_maps_lat_min(m_index) And GPS_Lon <= Available_maps_lon_max(m_index) And GPS_Lon >= Available_maps_lon_min(m_index) Then
                            ' In VB, And binds tighter than Or. A candidate therefore wins if its
                            ' scale is closer to Pix_x_2_Lon than the best so far, and one of two
                            ' further tests holds. Either its scale is at least Pix_x_2_Lon, or
                            ' the fix is outside the current map with the bounds recomputed using
                            ' Map_scale and the candidate's name differs from Map_fname.
                            If d_lon > Math.Abs(Available_maps_scale(m_index) - Pix_x_2_Lon) _
                            And (Available_maps_scale(m_index) >= Pix_x_2_Lon _
                            Or (GPS_Lon < Map_lon_ref Or GPS_Lat > Map_lat_ref Or GPS_Lon > (Set1_lon + ((MyMap.Width - Set1_x) / (Pix_x_2_Lon / Map_scale))) Or GPS_Lat < (Set1_lat - ((MyMap.Height - Set1_y) / (Pix_y_2_Lat / Map_scale)))) _
                            And Available_maps_name(m_index) <> Map_fname) Then
                                Best_map = m_index
                                d_lon = Math.Abs(Available_maps_scale(m_index) - Pix_x_2_Lon)
                                f_Best_map = True
                            End If
                        End If
                    Next
                End If

                ' POSITION VALUES (PIXELS)
                If Averaging = 1 And GPS_Speed < 1 And Number_of_data > 2 Then
                    ' Choosing CX this way puts the fix at the centre of the view. Substituting it
                    ' into the MyX formula gives MyX = W/2 + Transl_x. With W = 240 and no shift,
                    ' MyX is 120 whatever the longitude. The averaged position is used instead
                    ' while stopped (speed below 1, more than two samples).
                    CX = Map_Base.Size.Width / 2 - (Pos_Lon_Valid - Map_lon_ref) * Pix_x_2_Lon + Transl_x       'Current longitude value
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - Pos_Lat_Valid) * Pix_y_2_Lat + Transl_y       '-"- latitude value
                Else
                    CX = Map_Base.Size.Width / 2 - (GPS_Lon - Map_lon_ref) * Pix_x_2_Lon + Transl_x       'Current longitude value
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - GPS_Lat) * Pix_y_2_Lat + Transl_y       '-"- latitude value
                End If
            End If

            If showLocate Then

                ' The For Each loop with an empty body is used only for its side effect. It leaves
                ' activeitem holding the last selected index, or −1 when nothing is selected.
                activeitem = -1

                For Each activeitem In ListView1.SelectedIndices
                Next

                ' The first subitem text of the selected row is parsed as an index into one array,
                ' chosen by active_wp_type: 0 = M_positions, 1 = G_positions, 2 = P_positions, 3 =
                ' T_positions, 4 = R_positions. Centring on that entry replaces the GPS centring
                ' done above, and these offsets do not include the perspective shift.
                If active_wp_type = 0 And Not (activeitem = -1) Then
                    CX = Map_Base.Size.Width / 2 - (M_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - M_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat
                End If

                If active_wp_type = 1 And Not (activeitem = -1) Then
                    CX = Map_Base.Size.Width / 2 - (G_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - G_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat
                End If

                If active_wp_type = 2 And Not (activeitem = -1) Then
                    CX = Map_Base.Size.Width / 2 - (P_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - P_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat
                End If

                If active_wp_type = 3 And Not (activeitem = -1) Then
                    CX = Map_Base.Size.Width / 2 - (T_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - T_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat
                End If

                If active_wp_type = 4 And Not (activeitem = -1) Then
                    CX = Map_Base.Size.Width / 2 - (R_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon
                    CY = Map_Base.Size.Height / 2 - (Map_lat_ref - R_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat
                End If

            End If

            ' Averaging_map works as a latch. When the speed first drops below 2 after moving, the
            ' averaging accumulators are cleared once, so the average starts fresh at each stop.
            ' While the speed stays low the latch is 0, and it is set back to 1 as soon as the
            ' speed rises again.
            If Averaging = 1 And GPS_Speed < 2 Then
                If Averaging_map = 1 Then
                    Number_of_data = 0
                    Pos_Lat_Valid = 0
                    Pos_Lon_Valid = 0
                    Pos_Alt_Valid = 0
                    Dist = 0
                End If
                Averaging_map = 0
            Else
                Averaging_map = 1
            End If

            If Averaging = 1 And GPS_Speed < 2 And Number_of_data > 2 Then
                ' MyX/MyY is the screen position of the user marker, computed from the same source
                ' (averaged or raw) as the marker colour chosen later.
                MyX = (Pos_Lon_Valid - Map_lon_ref) * Pix_x_2_Lon + CX
                MyY = (Map_lat_ref - Pos_Lat_Valid) * Pix_y_2_Lat + CY
            Else
                MyX = (GPS_Lon - Map_lon_ref) * Pix_x_2_Lon + CX
                MyY = (Map_lat_ref - GPS_Lat) * Pix_y_2_Lat + CY
            End If

            If Map_rotate_angle > 0 Then
                ' The new X is parked in temp because Rotated_y must still receive the unrotated
                ' MyX. Every rotation block in this method follows this three-step order.
                temp = Rotated_x(MyX, MyY)
                MyY = Rotated_y(MyX, MyY)
                MyX = temp
            End If

            ' Load window 
            If Not map_offscreen Is Nothing Then
                ' The previous frame's bitmap is released before the next one is allocated, so
                ' only one off-screen bitmap is held at a time.
                map_offscreen.Dispose()
            End If

            ' For a map read in windows, W/2 − CX and H/2 − CY give the view centre in scaled map
            ' pixels. A new window is requested when no image is loaded yet or when that centre
            ' has left the loaded window, which spans gtm_px..gtm_px +
            ' gtm_picture_width·Map_scale.
            If map_from_GTM = 1 And Blank_map = 0 And Terra_image_mode = 0 AndAlso (MyMap Is Nothing Or 0 - CX + Map_Base.Width / 2 < gtm_px Or 0 - CY + Map_Base.Height / 2 < gtm_py Or 0 - CX + Map_Base.Width / 2 > gtm_px + gtm_picture_width * Map_scale Or 0 - CY + Map_Base.Height / 2 > gtm_py + gtm_picture_height * Map_scale) Then
                ' The reload happens only when the view centre is still inside the full map
                ' (0..Map_width·Map_scale), so panning off the map keeps the last window.
                If 0 - CX + Map_Base.Width / 2 > 0 And 0 - CY + Map_Base.Height / 2 > 0 And 0 - CX + Map_Base.Width / 2 < Map_width * Map_scale And 0 - CY + Map_Base.Height / 2 < Map_height * Map_scale Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The window's top-left corner is chosen so the window is centred on the view,
                    ' in unscaled pixels. For example, with CX = −1000, W = 240, a 480-pixel
                    ' window and scale 1, the corner is (1000 − 120) = 880, and the window centre
                    ' 880 + 240 matches the view centre 1000 + 120.
                    Load_window((0 - CX - (gtm_picture_width * Map_scale - Map_Base.Width) / 2) / Map_scale, (0 - CY - (gtm_picture_height * Map_scale - Map_Base.Height) / 2) / Map_scale)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            ' All drawing below goes through g into this bitmap. It is shown only when it is
            ' assigned to Map_Base.Image at the end, so the screen never sees a half-drawn frame.
            map_offscreen = New Bitmap(Map_Base.Width, Map_Base.Height)
            g = Graphics.FromImage(map_offscreen)

            myoutpen = New Pen(Color.Black)
            myoutbrush = New SolidBrush(Color.Black)
            myinpen = New Pen(Color.White)
            myindicatorpen = New Pen(Color.Red)
            myroutepen = New Pen(Color.DarkBlue)
            myrouteoutpen = New Pen(Color.Blue)
            myhighlitebrush = New SolidBrush(Color.Red)
            mywhitebrush = New SolidBrush(Color.White)
            myinbrush = New SolidBrush(Color.Green)
            myroutebrush = New SolidBrush(Color.Blue)
            waypointwinbrush = New SolidBrush(Color.Orange)

            ' Layout rectangles scale with is_PDA_VGA. The extra −2·(is_PDA_VGA − 1) term lifts
            ' text by 2 pixels per scale step beyond 1; with is_PDA_VGA = 2 the label top moves
            ' from 10 to 8.
            label_rect = New RectangleF(6 * is_PDA_VGA, 5 * is_PDA_VGA - 2 * (is_PDA_VGA - 1), 220 * is_PDA_VGA, 10 * is_PDA_VGA)
            coord_rect_W = New RectangleF(12 * is_PDA_VGA, Map_Base.Size.Height - 22 * is_PDA_VGA, 65 * is_PDA_VGA, 10 * is_PDA_VGA)
            coord_rect_S = New RectangleF(12 * is_PDA_VGA + 1, Map_Base.Size.Height - 22 * is_PDA_VGA - 1, 65 * is_PDA_VGA, 10 * is_PDA_VGA)
            smallitefont = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
            labelfont = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
            ' The condensed font divides the size by is_PDA_VGA, for example 3.5 on a scale of 2.
            ' It is used for perspective calibration labels, whose marks are drawn unscaled.
            labelfont_condensed = New Font(FontFamily.GenericSansSerif, CSng(7 / is_PDA_VGA), FontStyle.Regular)
            waypointfont_bold = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold)
            myblackfontbrush = New SolidBrush(Color.Black)
            mygrayfontbrush = New SolidBrush(Color.Black)
            mywhitefontbrush = New SolidBrush(Color.White)
            ' The ground distance is taken between two points a fixed number of screen pixels
            ' apart near latitude/longitude zero, with pixels converted to degrees by 1/Pix. This
            ' one value is reused later as the area-arrow spacing, the route-arrow spacing, the
            ' track step and the scale-bar label.
            Map_dist_scale_long_result = Math.Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Math.Sqrt(2) / 2 * 50 / 1.3 * (1 / Pix_y_2_Lat), Math.Sqrt(2) / 2 * 50 * (1 / Pix_x_2_Lon)))

            ' MAP
            If Blank_map = 0 Then
                ' A map read in windows is drawn at CX/CY plus the window's own offset (gtm_px,
                ' gtm_py). A blank map is drawn at its natural size without Map_scale.
                If map_from_GTM = 0 Then
                    trackdest = New Rectangle(CX, CY, MyMap.Width * Map_scale, MyMap.Height * Map_scale)
                    trackdest_o = trackdest
                Else
                    trackdest = New Rectangle(CX + gtm_px, CY + gtm_py, MyMap.Width * Map_scale, MyMap.Height * Map_scale)
                    trackdest_o = trackdest
                End If
            Else
                trackdest = New Rectangle(CX, CY, MyMap.Width, MyMap.Height)
                trackdest_o = trackdest
            End If

            g.Clear(Color.White)
            ' The whole source image is stretched into trackdest, so Map_scale enlarges or shrinks
            ' the map around the CX/CY corner.
            g.DrawImage(MyMap, trackdest, 0, 0, MyMap.Width, MyMap.Height, GraphicsUnit.Pixel, New ImageAttributes)

            ' In a flat view with auto-select on, each known map's lat/lon box is outlined in red.
            ' Max and min latitude are swapped for the top and bottom edges because screen Y grows
            ' southward.
            If Auto_select = 1 And Map_calibrated = True And is_map_perspective = 0 And Blank_map = 0 Then
                For i = 0 To Available_maps_num - 1
                    minx = (Available_maps_lon_min(i) - Map_lon_ref) * Pix_x_2_Lon + CX
                    miny = (Map_lat_ref - Available_maps_lat_max(i)) * Pix_y_2_Lat + CY
                    maxx = (Available_maps_lon_max(i) - Map_lon_ref) * Pix_x_2_Lon + CX
                    maxy = (Map_lat_ref - Available_maps_lat_min(i)) * Pix_y_2_Lat + CY
                    g.DrawRectangle(myindicatorpen, CInt(minx), CInt(miny), CInt(Math.Abs(maxx - minx)), CInt(Math.Abs(maxy - miny)))
                Next
            End If

            ' Drawing a copy of the bitmap onto it with negative width and height mirrors both axes,
            ' which is a 180-degree turn. It happens after the map and coverage rectangles but
            ' before any overlay. Overlays are instead placed through Rotated_x/Rotated_y, so
            ' their text stays upright.
            If Auto_Flip = 1 And Map_rotate_angle = 180 And Blank_map = 0 Then
                ' A copy is needed because the bitmap cannot be read as the source while it is
                ' also the drawing target.
                Dim PanelImage As Bitmap
                PanelImage = New Bitmap(map_offscreen)
                trackorig.X = 0
                trackorig.Y = 0
                trackorig.Width = Map_Base.Width
                trackorig.Height = Map_Base.Height
                trackdest.X = Map_Base.Width
                trackdest.Y = Map_Base.Height
                trackdest.Width = 0 - Map_Base.Width
                trackdest.Height = 0 - Map_Base.Height
                g.DrawImage(PanelImage, trackdest, trackorig, GraphicsUnit.Pixel)
                PanelImage.Dispose()
            End If

            ' AREA CALCULATION POLYGON
            If (Area_calc_status > 0 Or Show_Area_calc) And Map_calibrated = True Then
                ' Sets how often an area segment gets an arrow. In metric it is the scale distance
                ' divided by 10, otherwise rounded divided by 32. A 500 m scale gives 50, so every
                ' 50th segment start gets an arrow. The value is held at a minimum of 1 so the Mod
                ' test below never divides by zero.
                If Unit = 0 Then
                    Map_dist_scale_long = Map_dist_scale_long_result / 10
                Else
                    Map_dist_scale_long = Math.Round(Map_dist_scale_long_result / 32)
                End If
                If Map_dist_scale_long < 1 Then Map_dist_scale_long = 1
                ' Each consecutive pair of area points is drawn as a red line with 3×3 black
                ' squares on both ends. With fewer than two points the loop does not run.
                For i = 0 To Area_point_num - 2
                    Trkpt_Minx = (Area_point_lon(i) - Map_lon_ref) * Pix_x_2_Lon + CX
                    Trkpt_Miny = (Map_lat_ref - Area_point_lat(i)) * Pix_y_2_Lat + CY
                    Trkpt_Maxx = (Area_point_lon(i + 1) - Map_lon_ref) * Pix_x_2_Lon + CX
                    Trkpt_Maxy = (Map_lat_ref - Area_point_lat(i + 1)) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Trkpt_Minx, Trkpt_Miny)
                        Trkpt_Miny = Rotated_y(Trkpt_Minx, Trkpt_Miny)
                        Trkpt_Minx = temp
                        temp = Rotated_x(Trkpt_Maxx, Trkpt_Maxy)
                        Trkpt_Maxy = Rotated_y(Trkpt_Maxx, Trkpt_Maxy)
                        Trkpt_Maxx = temp
                    End If
                    g.FillRectangle(myoutbrush, Trkpt_Minx - 1, Trkpt_Miny - 1, 3, 3)
                    g.FillRectangle(myoutbrush, Trkpt_Maxx - 1, Trkpt_Maxy - 1, 3, 3)
                    g.DrawLine(myindicatorpen, Trkpt_Minx, Trkpt_Miny, Trkpt_Maxx, Trkpt_Maxy)
                Next

                ' While points are still being collected, a rubber-band line joins the last stored
                ' point to the current marker position.
                If GPS_Fix <> Language(89) And Area_point_num > 0 And Area_calc_status > 0 Then
                    Trkpt_Minx = (Area_point_lon(Area_point_num - 1) - Map_lon_ref) * Pix_x_2_Lon + CX
                    Trkpt_Miny = (Map_lat_ref - Area_point_lat(Area_point_num - 1)) * Pix_y_2_Lat + CY
                    Trkpt_Maxx = MyX
                    Trkpt_Maxy = MyY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Trkpt_Minx, Trkpt_Miny)
                        Trkpt_Miny = Rotated_y(Trkpt_Minx, Trkpt_Miny)
                        Trkpt_Minx = temp
                        temp = Rotated_x(Trkpt_Maxx, Trkpt_Maxy)
                        Trkpt_Maxy = Rotated_y(Trkpt_Maxx, Trkpt_Maxy)
                        Trkpt_Maxx = temp
                    End If
                    g.DrawLine(myindicatorpen, Trkpt_Minx, Trkpt_Miny, Trkpt_Maxx, Trkpt_Maxy)
                End If

                ' The arrow pass recomputes the unrotated coordinates because the first pass
                ' overwrote them with rotated values.
                For i = 0 To Area_point_num - 2
                    Trkpt_Minx = (Area_point_lon(i) - Map_lon_ref) * Pix_x_2_Lon + CX
                    Trkpt_Miny = (Map_lat_ref - Area_point_lat(i)) * Pix_y_2_Lat + CY
                    Trkpt_Maxx = (Area_point_lon(i + 1) - Map_lon_ref) * Pix_x_2_Lon + CX
                    Trkpt_Maxy = (Map_lat_ref - Area_point_lat(i + 1)) * Pix_y_2_Lat + CY
                    If i Mod Map_dist_scale_long = 0 Then
                        ' The direction is the great-circle initial bearing from point i to point
                        ' i+1, using atan2 of sin Δλ·cos φ2 and cos φ1·sin φ2 − sin φ1·cos φ2·cos
                        ' Δλ. The code writes −sin(λi − λi+1), which equals sin Δλ. The result is
                        ' in degrees from −180 to 180, rounded to an Integer.
                        arrow_indexT = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(Area_point_lon(i) - Area_point_lon(i + 1))) * Math.Cos(ToRadians(Area_point_lat(i + 1))), Math.Cos(ToRadians(Area_point_lat(i))) * Math.Sin(ToRadians(Area_point_lat(i + 1))) - Math.Sin(ToRadians(Area_point_lat(i))) * Math.Cos(ToRadians(Area_point_lat(i + 1))) * Math.Cos(ToRadians(Area_point_lon(i) - Area_point_lon(i + 1)))) * 180 / Math.PI)
                        ' Adding 360 − Map_rotate_angle turns the compass bearing into a screen
                        ' angle, so arrows still point the right way on a flipped map.
                        arrow_index1 = arrow_indexT + 360 - Map_rotate_angle

                        If Map_rotate_angle > 0 Then
                            temp = Rotated_x(Trkpt_Minx, Trkpt_Miny)
                            Trkpt_Miny = Rotated_y(Trkpt_Minx, Trkpt_Miny)
                            Trkpt_Minx = temp
                            temp = Rotated_x(Trkpt_Maxx, Trkpt_Maxy)
                            Trkpt_Maxy = Rotated_y(Trkpt_Maxx, Trkpt_Maxy)
                            Trkpt_Maxx = temp
                        End If

                        ' The triangle's tip lies at the bearing and its two base corners at
                        ' bearing −150 and −210. Screen x uses +sin and screen y uses −cos, so 0°
                        ' points up; at 90° the tip is at (x + 7, y). The white radius-7 triangle
                        ' under a black radius-5 one gives the arrow an outline.
                        Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index1)) * 7 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1)) * 7)
                        Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index1 - 150)) * 7 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1 - 150)) * 7)
                        Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index1 - 210)) * 7 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1 - 210)) * 7)
                        Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                        g.FillPolygon(mywhitebrush, Map_arrowpointsb)

                        Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index1)) * 5 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1)) * 5)
                        Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index1 - 150)) * 5 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1 - 150)) * 5)
                        Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index1 - 210)) * 5 + Trkpt_Minx, Trkpt_Miny - Math.Cos(ToRadians(arrow_index1 - 210)) * 5)
                        Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                        g.FillPolygon(myoutbrush, Map_arrowpointsb)
                    End If
                Next
            End If

            ' Filling happens only for a closed ring of more than three points, where the last
            ' point equals the first in longitude, latitude and altitude. AndAlso keeps the index
            ' −1 from being read when there are no points.
            If Area_point_num > 3 AndAlso (Show_Area_calc And Map_calibrated = True And Area_point_lon(Area_point_num - 1) = Area_point_lon(0) And Area_point_lat(Area_point_num - 1) = Area_point_lat(0) And Area_point_alt(Area_point_num - 1) = Area_point_alt(0)) Then
                Dim PolyArray(Area_point_num - 1) As Point
                Dim AreaFillBrush As SolidBrush
                AreaFillBrush = New SolidBrush(Color.Blue)
                For i = 0 To Area_point_num - 1
                    ' Unlike the other overlays, each vertex here is passed through
                    ' Rotated_x/Rotated_y without checking Map_rotate_angle first.
                    temp_px = Rotated_x((Area_point_lon(i) - Map_lon_ref) * Pix_x_2_Lon + CX, (Map_lat_ref - Area_point_lat(i)) * Pix_y_2_Lat + CY)
                    temp_py = Rotated_y((Area_point_lon(i) - Map_lon_ref) * Pix_x_2_Lon + CX, (Map_lat_ref - Area_point_lat(i)) * Pix_y_2_Lat + CY)
                    PolyArray(i) = New Point(temp_px, temp_py)
                Next
                g.FillPolygon(AreaFillBrush, PolyArray)
            End If

            ' ROUTE 
            If Map_calibrated = True And r_max > 1 And Show_route = 1 Then
                ' Routes with r_max below 50 get an arrow candidate at every
                ' point. Longer routes space candidates by scale and length. For example, a 500 m
                ' bar and r_max 200 give 500 × 200 / 50000 = 2. Non-metric units are divided by
                ' 3.2808399, the number of feet in a metre.
                If r_max < 50 Then
                    ' Every point of a short route is an arrow candidate. Only every third
                    ' candidate actually gets an arrow, as the test further down shows.
                    route_arrow_stp = 1
                Else
                    If Unit = 0 Then
                        route_arrow_stp = Map_dist_scale_long_result * r_max / 50000
                    Else
                        route_arrow_stp = (Map_dist_scale_long_result * r_max / 50000) / 3.2808399
                    End If
                    If route_arrow_stp < 1 Then route_arrow_stp = 1
                End If

                ' The lines pass never skips points, so the route outline stays complete; only the
                ' arrows are thinned.
                route_jump_stp = 1

                ' For the route, Track_test_x1/y1 hold the view centre. The track section later
                ' reuses the same variables for segment midpoints.
                Track_test_x1 = Math.Round(Map_Base.Width / 2)
                Track_test_y1 = Math.Round(Map_Base.Height / 2)

                ' Lines
                For route_index = 1 To r_max - 1 Step route_jump_stp
                    ' Route arrays are read from index 1 to r_max, and the second end is clamped
                    ' so the last segment ends exactly at r_max.
                    route_index2 = route_index + route_jump_stp
                    If route_index2 > r_max Then route_index2 = r_max
                    px1 = (R_positions(route_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py1 = (Map_lat_ref - R_positions(route_index).lat) * Pix_y_2_Lat + CY
                    px2 = (R_positions(route_index2).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py2 = (Map_lat_ref - R_positions(route_index2).lat) * Pix_y_2_Lat + CY
                    ' These two lines and the next two turn Route_test_x1/y1 into the segment's
                    ' midpoint: the smaller end plus half the span.
                    Route_test_x1 = Math.Abs((px1 - px2) / 2)
                    Route_test_y1 = Math.Abs((py1 - py2) / 2)
                    If px1 < px2 Then Route_test_x1 = px1 + Route_test_x1 Else Route_test_x1 = px2 + Route_test_x1
                    If py1 < py2 Then Route_test_y1 = py1 + Route_test_y1 Else Route_test_y1 = py2 + Route_test_y1
                    ' A segment is drawn only if the circle around it (diameter = segment length)
                    ' overlaps the circle around the view (diameter = view diagonal). For a
                    ' 240×320 view the centre is (120, 160) and the diagonal 400, so a zero-length
                    ' segment is drawn when it lies within 200 pixels of the centre.
                    If Math.Sqrt((Math.Abs(Route_test_x1 - Track_test_x1)) ^ 2 + (Math.Abs(Route_test_y1 - Track_test_y1)) ^ 2) <= (Math.Sqrt((Math.Abs(px1 - px2)) ^ 2 + (Math.Abs(py1 - py2)) ^ 2) + Math.Sqrt((Track_test_x1 * 2) ^ 2 + (Track_test_y1 * 2) ^ 2)) / 2 Then
                        If Map_rotate_angle > 0 Then
                            temp = Rotated_x(px1, py1)
                            py1 = Rotated_y(px1, py1)
                            px1 = temp
                            temp = Rotated_x(px2, py2)
                            py2 = Rotated_y(px2, py2)
                            px2 = temp
                        End If
                        ' Four copies offset by one pixel diagonally in lighter blue, with the
                        ' dark blue line drawn on top, make an outlined line about three pixels
                        ' wide. Each end then gets a white dot of size 7 under a blue dot of size
                        ' 5.
                        g.DrawLine(myrouteoutpen, px1 - 1, py1 - 1, px2 - 1, py2 - 1)
                        g.DrawLine(myrouteoutpen, px1 + 1, py1 - 1, px2 + 1, py2 - 1)
                        g.DrawLine(myrouteoutpen, px1 + 1, py1 + 1, px2 + 1, py2 + 1)
                        g.DrawLine(myrouteoutpen, px1 - 1, py1 + 1, px2 - 1, py2 + 1)
                        g.DrawLine(myroutepen, px1, py1, px2, py2)
                        g.FillEllipse(mywhitebrush, px1 - 3, py1 - 3, 7, 7)
                        g.FillEllipse(mywhitebrush, px2 - 3, py2 - 3, 7, 7)
                        g.FillEllipse(myroutebrush, px1 - 2, py1 - 2, 5, 5)
                        g.FillEllipse(myroutebrush, px2 - 2, py2 - 2, 5, 5)
                    End If
                Next

                ' Arrows only
                arrow_st = 0
                ' Candidates are spaced route_arrow_stp points apart and stop at r_max − 2.
                ' arrow_st counts candidates, not points.
                For route_index = 1 To r_max - 2 Step route_arrow_stp
                    arrow_st = arrow_st + 1
                    route_index2 = route_index + route_jump_stp
                    If route_index2 > r_max - 1 Then
                        route_index2 = r_max - 2
                    End If
                    px1 = (R_positions(route_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py1 = (Map_lat_ref - R_positions(route_index).lat) * Pix_y_2_Lat + CY
                    px2 = (R_positions(route_index2).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py2 = (Map_lat_ref - R_positions(route_index2).lat) * Pix_y_2_Lat + CY
                    ' The culling box is tested on the unrotated start point, before any rotation.
                    If px1 >= routeminx And px1 <= routemaxx And py1 >= routeminy And py1 <= routemaxy Then
                        ' Only every third candidate, plus the very first point, gets an arrow.
                        ' With a step of 2, arrows fall on points 1, 5, 11, 17 and so on.
                        If arrow_st Mod 3 = 0 Or route_index = 1 Then

                            If Map_rotate_angle > 0 Then
                                temp = Rotated_x(px1, py1)
                                py1 = Rotated_y(px1, py1)
                                px1 = temp
                                temp = Rotated_x(px2, py2)
                                py2 = Rotated_y(px2, py2)
                                px2 = temp
                            End If

                            ' Uses the same great-circle bearing as the area arrows, from this
                            ' route point to the next. The triangle is drawn with radius 9 in
                            ' white and 7 in black.
                            arrow_index2 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(R_positions(route_index).lon - R_positions(route_index2).lon)) * Math.Cos(ToRadians(R_positions(route_index2).lat)), Math.Cos(ToRadians(R_positions(route_index).lat)) * Math.Sin(ToRadians(R_positions(route_index2).lat)) - Math.Sin(ToRadians(R_positions(route_index).lat)) * Math.Cos(ToRadians(R_positions(route_index2).lat)) * Math.Cos(ToRadians(R_positions(route_index).lon - R_positions(route_index2).lon))) * 180 / Math.PI)
                            arrow_index2 = arrow_index2 + 360 - Map_rotate_angle
                            Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index2)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index2)) * 9)
                            Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index2 - 150)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index2 - 150)) * 9)
                            Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index2 - 210)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index2 - 210)) * 9)
                            Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                            g.FillPolygon(mywhitebrush, Map_arrowpointsb)

                            Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index2)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index2)) * 7)
                            Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index2 - 150)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index2 - 150)) * 7)
                            Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index2 - 210)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index2 - 210)) * 7)
                            Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                            g.FillPolygon(myoutbrush, Map_arrowpointsb)
                        End If
                    End If
                Next
            End If

            ' TRACK
            If Show_track = 1 And Map_calibrated = True And Area_calc_status = 0 And t_max > 1 Then
                ' The track step is based on the scale distance in metres, so a feet value is
                ' divided by 3.2808399 first.
                If Unit = 0 Then
                    Map_dist_scale_short = Map_dist_scale_long_result
                Else
                    Map_dist_scale_short = Math.Round(Map_dist_scale_long_result / 3.2808399)
                End If

                ' The average speed is clamped to 4..200 before being raised to the power 1.4.
                ' With a 500 m scale and speed 10 this gives 10^1.4 ≈ 25.1, then 500 / 65.1 ≈ 7.7,
                ' which Convert.ToInt32 rounds to 8, so every eighth track point is drawn.
                Average_speed_long = CLng(Average_speed)
                If Average_speed_long < 4 Then Average_speed_long = 4
                If Average_speed_long > 200 Then Average_speed_long = 200
                Track_jump_stp2 = Convert.ToInt32(Map_dist_scale_short / ((Average_speed_long ^ 1.4) + 40))
                ' When Tr_interval is 0, scales under 5000 draw every point and larger scales use
                ' a quarter of the computed step. The step is then floored at 1 so the For loop
                ' always advances.
                If Tr_interval = 0 Then
                    If Map_dist_scale_short < 5000 Then
                        Track_jump_stp2 = 1
                    Else
                        Track_jump_stp2 = Track_jump_stp2 / 4
                    End If
                End If

                If Track_jump_stp2 < 1 Then Track_jump_stp2 = 1

                ' The view centre is used for the same overlap test as the route. Its own
                ' variables are needed here because Track_test_x1/y1 are overwritten with
                ' midpoints.
                Track_Map_transl_x = Math.Round(Map_Base.Width / 2)       'Translation to the middle of the form 
                Track_Map_transl_y = Math.Round(Map_Base.Height / 2)

                ' Lines
                For Track_index = 1 To t_max - 1 Step Track_jump_stp2
                    ' Track arrays are read from index 1 to t_max, and the end of each skipped
                    ' stretch is clamped to t_max so the last point is always reached.
                    Track_index2 = Track_index + Track_jump_stp2
                    If Track_index2 > t_max Then Track_index2 = t_max
                    px1 = (T_positions(Track_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py1 = (Map_lat_ref - T_positions(Track_index).lat) * Pix_y_2_Lat + CY
                    px2 = (T_positions(Track_index2).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py2 = (Map_lat_ref - T_positions(Track_index2).lat) * Pix_y_2_Lat + CY

                    Track_test_x1 = Math.Abs((px1 - px2) / 2)
                    Track_test_y1 = Math.Abs((py1 - py2) / 2)
                    If px1 < px2 Then Track_test_x1 = px1 + Track_test_x1 Else Track_test_x1 = px2 + Track_test_x1
                    If py1 < py2 Then Track_test_y1 = py1 + Track_test_y1 Else Track_test_y1 = py2 + Track_test_y1
                    If Math.Sqrt((Math.Abs(Track_test_x1 - Track_Map_transl_x)) ^ 2 + (Math.Abs(Track_test_y1 - Track_Map_transl_y)) ^ 2) <= (Math.Sqrt((Math.Abs(px1 - px2)) ^ 2 + (Math.Abs(py1 - py2)) ^ 2) + Math.Sqrt((Track_Map_transl_x * 2) ^ 2 + (Track_Map_transl_y * 2) ^ 2)) / 2 Then
                        If Map_rotate_angle > 0 Then
                            temp = Rotated_x(px1, py1)
                            py1 = Rotated_y(px1, py1)
                            px1 = temp
                            temp = Rotated_x(px2, py2)
                            py2 = Rotated_y(px2, py2)
                            px2 = temp
                        End If

                        ' The track uses the opposite colouring to the route: a white outline
                        ' around a black line, with green end dots.
                        g.DrawLine(myinpen, px1 - 1, py1 - 1, px2 - 1, py2 - 1)
                        g.DrawLine(myinpen, px1 + 1, py1 - 1, px2 + 1, py2 - 1)
                        g.DrawLine(myinpen, px1 + 1, py1 + 1, px2 + 1, py2 + 1)
                        g.DrawLine(myinpen, px1 - 1, py1 + 1, px2 - 1, py2 + 1)
                        g.DrawLine(myoutpen, px1, py1, px2, py2)
                        g.FillEllipse(mywhitebrush, px1 - 3, py1 - 3, 7, 7)
                        g.FillEllipse(mywhitebrush, px2 - 3, py2 - 3, 7, 7)
                        g.FillEllipse(myinbrush, px1 - 2, py1 - 2, 5, 5)
                        g.FillEllipse(myinbrush, px2 - 2, py2 - 2, 5, 5)
                    End If
                Next

                ' Arrows only
                track_arrow_st = 0
                ' Track arrows use the same thinning as route arrows: stepped by Track_jump_stp2
                ' and drawn on every third candidate and on the first point.
                For Track_index = 1 To t_max - 2 Step Track_jump_stp2
                    track_arrow_st = track_arrow_st + 1
                    Track_index2 = Track_index + Track_jump_stp2
                    If Track_index2 > t_max - 1 Then Track_index2 = t_max - 2
                    px1 = (T_positions(Track_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py1 = (Map_lat_ref - T_positions(Track_index).lat) * Pix_y_2_Lat + CY
                    px2 = (T_positions(Track_index2).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    py2 = (Map_lat_ref - T_positions(Track_index2).lat) * Pix_y_2_Lat + CY
                    If px1 >= routeminx And px1 <= routemaxx And py1 >= routeminy And py1 <= routemaxy Then
                        If track_arrow_st Mod 3 = 0 Or Track_index = 1 Then

                            If Map_rotate_angle > 0 Then
                                temp = Rotated_x(px1, py1)
                                py1 = Rotated_y(px1, py1)
                                px1 = temp
                                temp = Rotated_x(px2, py2)
                                py2 = Rotated_y(px2, py2)
                                px2 = temp
                            End If

                            ' Computes the same great-circle bearing as for the route, so the
                            ' arrow follows the direction of travel between the two sampled track
                            ' points.
                            arrow_index3 = Math.Round(Math.Atan2(-1 * Math.Sin(ToRadians(T_positions(Track_index).lon - T_positions(Track_index2).lon)) * Math.Cos(ToRadians(T_positions(Track_index2).lat)), Math.Cos(ToRadians(T_positions(Track_index).lat)) * Math.Sin(ToRadians(T_positions(Track_index2).lat)) - Math.Sin(ToRadians(T_positions(Track_index).lat)) * Math.Cos(ToRadians(T_positions(Track_index2).lat)) * Math.Cos(ToRadians(T_positions(Track_index).lon - T_positions(Track_index2).lon))) * 180 / Math.PI)
                            arrow_index3 = arrow_index3 + 360 - Map_rotate_angle

                            Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index3)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index3)) * 9)
                            Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index3 - 150)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index3 - 150)) * 9)
                            Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index3 - 210)) * 9 + px1, py1 - Math.Cos(ToRadians(arrow_index3 - 210)) * 9)
                            Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                            g.FillPolygon(mywhitebrush, Map_arrowpointsb)

                            Map_arrowpoints1 = New Point(Math.Sin(ToRadians(arrow_index3)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index3)) * 7)
                            Map_arrowpoints2 = New Point(Math.Sin(ToRadians(arrow_index3 - 150)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index3 - 150)) * 7)
                            Map_arrowpoints3 = New Point(Math.Sin(ToRadians(arrow_index3 - 210)) * 7 + px1, py1 - Math.Cos(ToRadians(arrow_index3 - 210)) * 7)
                            Map_arrowpointsb = New Point() {Map_arrowpoints1, Map_arrowpoints2, Map_arrowpoints3}
                            g.FillPolygon(myoutbrush, Map_arrowpointsb)
                        End If
                    End If
                Next
            End If

            ' BACK POS ARROW
            If is_map_perspective = 0 And Not (GPS_Centered = 1 And Show_direction = 0 And Not (GPS_Fix = Language(89)) And GPS_Active = True) Then
                ' Draws a crosshair at the view centre with a white outline and a black core. It
                ' is shown in a flat view unless the view is centred on an active GPS fix with the
                ' direction marker off.
                g.DrawLine(myinpen, CSng(Map_Base.Size.Width / 2 + 1 - 5 * is_PDA_VGA), CSng(Map_Base.Size.Height / 2 - 1), CSng(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA - 1), CSng(Map_Base.Size.Height / 2 - 1))
                g.DrawLine(myinpen, CSng(Map_Base.Size.Width / 2 + 1 - 5 * is_PDA_VGA), CSng(Map_Base.Size.Height / 2 + 1), CSng(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA - 1), CSng(Map_Base.Size.Height / 2 + 1))
                g.DrawLine(myinpen, CSng(Map_Base.Size.Width / 2 - 1), CSng(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA + 1), CSng(Map_Base.Size.Width / 2 - 1), CSng(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA - 1))
                g.DrawLine(myinpen, CSng(Map_Base.Size.Width / 2 + 1), CSng(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA + 1), CSng(Map_Base.Size.Width / 2 + 1), CSng(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA - 1))
                g.DrawLine(myoutpen, CSng(Map_Base.Size.Width / 2 - 5 * is_PDA_VGA), CSng(Map_Base.Size.Height / 2), CSng(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA), CSng(Map_Base.Size.Height / 2))
                g.DrawLine(myoutpen, CSng(Map_Base.Size.Width / 2), CSng(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA), CSng(Map_Base.Size.Width / 2), CSng(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA))
            End If

            ' WIN_waypoints
            If Map_waypoints = 1 And Map_calibrated = True Then
                ' One ImageAttributes instance is reused for every icon, and its colour key is
                ' reset for each icon before drawing.
                printAttr = New ImageAttributes
                ' G_positions are read from index 1 to g_max, and the culling box is tested after
                ' rotation.
                For g_index = 1 To g_max
                    Map_indicator_X_long = (G_positions(g_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - G_positions(g_index).lat) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_X_long = temp
                    End If
                    If Map_indicator_X_long >= routeminx And Map_indicator_X_long <= routemaxx And Map_indicator_Y_long >= routeminy And Map_indicator_Y_long <= routemaxy Then
                        If Show_icon = 1 Then
                            Try
                                If Not MyIcon Is Nothing Then
                                    MyIcon.Dispose()
                                End If
                                ' Each waypoint reloads its icon file named after its type. The
                                ' previous bitmap is disposed first, so only one icon is held at a
                                ' time.
                                MyIcon = New Bitmap(IO.Path.Combine(IO.Path.Combine(App_path, "Icons"), G_positions(g_index).type & ".png"))
                                ' The icon's top-left pixel colour is keyed out, so that colour
                                ' becomes transparent everywhere in the icon.
                                printAttr.SetColorKey(MyIcon.GetPixel(0, 0), MyIcon.GetPixel(0, 0))
                                ' In perspective mode, or when big icons are off, icons keep their
                                ' pixel size. Otherwise they are enlarged by is_PDA_VGA around the
                                ' same centre.
                                If is_map_perspective = 1 Or is_icon_big = 0 Then
                                    trackdest = New Rectangle(Map_indicator_X_long - MyIcon.Width / 2, Map_indicator_Y_long - MyIcon.Height / 2, MyIcon.Width, MyIcon.Height)
                                    trackdest_o = trackdest
                                Else
                                    trackdest = New Rectangle(Map_indicator_X_long - MyIcon.Width / 2 * is_PDA_VGA, Map_indicator_Y_long - MyIcon.Height / 2 * is_PDA_VGA, MyIcon.Width * is_PDA_VGA, MyIcon.Height * is_PDA_VGA)
                                    trackdest_o = trackdest
                                End If
                                g.DrawImage(MyIcon, trackdest, 0, 0, MyIcon.Width, MyIcon.Height, GraphicsUnit.Pixel, printAttr)
                            Catch ex As Exception
                                ' Any failure, such as a missing icon file for that type, falls
                                ' back to a 7×7 orange square with a white border, so the waypoint
                                ' still shows.
                                g.FillRectangle(mywhitebrush, Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 9, 9)
                                g.FillRectangle(waypointwinbrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 3, 7, 7)
                            End Try
                        Else
                            g.FillRectangle(mywhitebrush, Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 9, 9)
                            g.FillRectangle(waypointwinbrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 3, 7, 7)
                        End If

                        If Show_label = 1 And G_positions(g_index).name.Trim <> "" Then
                            ' Names longer than 17 characters are cut to 15 characters plus "...",
                            ' giving 18 characters. Names of 16 or 17 characters are shown in
                            ' full.
                            If G_positions(g_index).name.Length > 17 Then
                                waypoint_text = G_positions(g_index).name.Substring(0, 15) & "..."
                            Else
                                waypoint_text = G_positions(g_index).name
                            End If
                            ' The label box is the measured text width plus 4 pixels wide and
                            ' starts 5 pixels right of and below the point. Unlike partner labels,
                            ' these offsets are not scaled.
                            g.FillRectangle(mywhitebrush, Map_indicator_X_long + 5, Map_indicator_Y_long + 5, String_width(waypoint_text, smallitefont, g) + 4, 12 * is_PDA_VGA)
                            g.DrawRectangle(myoutpen, Map_indicator_X_long + 5, Map_indicator_Y_long + 5, String_width(waypoint_text, smallitefont, g) + 4, 12 * is_PDA_VGA)
                            g.DrawString(waypoint_text, smallitefont, myblackfontbrush, Map_indicator_X_long + 7, Map_indicator_Y_long + 6)
                        End If
                    End If
                Next

                ' Same drawing as above for M positions, read from mypos.gpx on first need. Arrays
                ' are read from index 1 to m_max, and the fallback square is green.
                If Not is_waypoints_loaded Then
                    ' The loaded flag is set only after parsing returns, so a parse that throws is
                    ' tried again on the next draw.
                    Parse_My_waypoints_from_gpx(ProgressBar1)
                    is_waypoints_loaded = True
                End If
                For m_index = 1 To m_max
                    Map_indicator_X_long = (M_positions(m_index).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - M_positions(m_index).lat) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_X_long = temp
                    End If
                    If Map_indicator_X_long >= routeminx And Map_indicator_X_long <= routemaxx And Map_indicator_Y_long >= routeminy And Map_indicator_Y_long <= routemaxy Then
                        If Show_icon = 1 Then
                            Try
                                If Not MyIcon Is Nothing Then
                                    MyIcon.Dispose()
                                End If
                                MyIcon = New Bitmap(IO.Path.Combine(IO.Path.Combine(App_path, "Icons"), M_positions(m_index).type & ".png"))
                                printAttr.SetColorKey(MyIcon.GetPixel(0, 0), MyIcon.GetPixel(0, 0))
                                If is_map_perspective = 1 Or is_icon_big = 0 Then
                                    trackdest = New Rectangle(Map_indicator_X_long - MyIcon.Width / 2, Map_indicator_Y_long - MyIcon.Height / 2, MyIcon.Width, MyIcon.Height)
                                    trackdest_o = trackdest
                                Else
                                    trackdest = New Rectangle(Map_indicator_X_long - MyIcon.Width / 2 * is_PDA_VGA, Map_indicator_Y_long - MyIcon.Height / 2 * is_PDA_VGA, MyIcon.Width * is_PDA_VGA, MyIcon.Height * is_PDA_VGA)
                                    trackdest_o = trackdest
                                End If
                                g.DrawImage(MyIcon, trackdest, 0, 0, MyIcon.Width, MyIcon.Height, GraphicsUnit.Pixel, printAttr)
                            Catch ex As Exception
                                g.FillRectangle(mywhitebrush, Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 9, 9)
                                g.FillRectangle(myinbrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 3, 7, 7)
                            End Try
                        Else
                            g.FillRectangle(mywhitebrush, Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 9, 9)
                            g.FillRectangle(myinbrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 3, 7, 7)
                        End If
                        If Show_label = 1 And M_positions(m_index).name.Trim <> "" Then
                            If M_positions(m_index).name.Length > 17 Then
                                waypoint_text = M_positions(m_index).name.Substring(0, 15) & "..."
                            Else
                                waypoint_text = M_positions(m_index).name
                            End If
                            g.FillRectangle(mywhitebrush, Map_indicator_X_long + 5, Map_indicator_Y_long + 5, String_width(waypoint_text, smallitefont, g) + 4, 12 * is_PDA_VGA)
                            g.DrawRectangle(myoutpen, Map_indicator_X_long + 5, Map_indicator_Y_long + 5, String_width(waypoint_text, smallitefont, g) + 4, 12 * is_PDA_VGA)
                            g.DrawString(waypoint_text, smallitefont, myblackfontbrush, Map_indicator_X_long + 7, Map_indicator_Y_long + 6)
                        End If
                    End If
                Next
            End If

            ' ActiveItem
            If showLocate Then

                ' Uses the same selection rule as the centring step: the last selected row, or −1
                ' when nothing is selected.
                activeitem = -1

                ' Same selection rule as at 161. Types 0 to 4 pick the array whose entry is
                ' ringed.
                For Each activeitem In ListView1.SelectedIndices
                Next

                If active_wp_type = 0 And Not (activeitem = -1) Then
                    Map_indicator_X_long = (M_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - M_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat + CY
                End If

                If active_wp_type = 1 And Not (activeitem = -1) Then
                    Map_indicator_X_long = (G_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - G_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat + CY
                End If

                If active_wp_type = 2 And Not (activeitem = -1) Then
                    Map_indicator_X_long = (P_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - P_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat + CY
                End If

                If active_wp_type = 3 And Not (activeitem = -1) Then
                    Map_indicator_X_long = (T_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - T_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat + CY
                End If

                If active_wp_type = 4 And Not (activeitem = -1) Then
                    Map_indicator_X_long = (R_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - R_positions(CInt(ListView1.Items(activeitem).SubItems(0).Text)).lat) * Pix_y_2_Lat + CY
                End If

                ' The ring is rotated with the map so it stays on the selected point when the view
                ' is flipped.
                If Map_rotate_angle > 0 Then
                    temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_X_long = temp
                End If

                ' Two red circles one pixel apart form a 2-pixel ring of radius 10·is_PDA_VGA
                ' around the selected point.
                g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA + 1, Map_indicator_Y_long - 10 * is_PDA_VGA + 1, 20 * is_PDA_VGA - 2, 20 * is_PDA_VGA - 2)
                g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA, Map_indicator_Y_long - 10 * is_PDA_VGA, 20 * is_PDA_VGA, 20 * is_PDA_VGA)
            End If

            If isTarget And Map_calibrated = True Then
                ' The target is marked with a red 7×7 square inside a white 9×9 one, without any
                ' culling.
                Map_indicator_X_long = (Target_Lon - Map_lon_ref) * Pix_x_2_Lon + CX
                Map_indicator_Y_long = (Map_lat_ref - Target_Lat) * Pix_y_2_Lat + CY
                If Map_rotate_angle > 0 Then
                    temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_X_long = temp
                End If
                g.FillRectangle(mywhitebrush, Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 9, 9)
                g.FillRectangle(myhighlitebrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 3, 7, 7)
            End If

            ' PARTNER POSITIONS
            If p_max > 0 And Show_partners = 1 Then
                For i = 1 To p_max
                    ' The partner's own heading is shifted by 360 − Map_rotate_angle in the same
                    ' way as the route arrows, so its triangle keeps its true direction on a
                    ' flipped map.
                    partnerheading = P_positions(i).heading + 360 - Map_rotate_angle
                    PartnerBrush = New SolidBrush(Color.LimeGreen)     'Draw the triangle
                    PartnerX = (P_positions(i).lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    PartnerY = (Map_lat_ref - P_positions(i).lat) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(PartnerX, PartnerY)
                        PartnerY = Rotated_y(PartnerX, PartnerY)
                        PartnerX = temp
                    End If
                    ' Each partner is a white disc with a black rim and a lime triangle of radius
                    ' 6 pointing along its heading. In a flat view with big icons, every size is
                    ' multiplied by is_PDA_VGA.
                    If is_map_perspective = 1 Or is_icon_big = 0 Then
                        PartnerPoint1 = New Point(Math.Sin(ToRadians(partnerheading)) * 6 + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading)) * 6)
                        PartnerPoint2 = New Point(Math.Sin(ToRadians(partnerheading - 150)) * 6 + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading - 150)) * 6)
                        PartnerPoint3 = New Point(Math.Sin(ToRadians(partnerheading - 210)) * 6 + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading - 210)) * 6)
                        PartnerPointArray = New Point() {PartnerPoint1, PartnerPoint2, PartnerPoint3}
                        g.FillEllipse(mywhitebrush, PartnerX - 8, PartnerY - 8, 16, 16)
                        g.DrawEllipse(myoutpen, PartnerX - 8, PartnerY - 8, 16, 16)
                        g.FillPolygon(PartnerBrush, PartnerPointArray)
                    Else
                        PartnerPoint1 = New Point(Math.Sin(ToRadians(partnerheading)) * 6 * is_PDA_VGA + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading)) * 6 * is_PDA_VGA)
                        PartnerPoint2 = New Point(Math.Sin(ToRadians(partnerheading - 150)) * 6 * is_PDA_VGA + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading - 150)) * 6 * is_PDA_VGA)
                        PartnerPoint3 = New Point(Math.Sin(ToRadians(partnerheading - 210)) * 6 * is_PDA_VGA + PartnerX, PartnerY - Math.Cos(ToRadians(partnerheading - 210)) * 6 * is_PDA_VGA)
                        PartnerPointArray = New Point() {PartnerPoint1, PartnerPoint2, PartnerPoint3}
                        g.FillEllipse(mywhitebrush, PartnerX - 8 * is_PDA_VGA, PartnerY - 8 * is_PDA_VGA, 16 * is_PDA_VGA, 16 * is_PDA_VGA)
                        g.DrawEllipse(myoutpen, PartnerX - 8 * is_PDA_VGA, PartnerY - 8 * is_PDA_VGA, 16 * is_PDA_VGA, 16 * is_PDA_VGA)
                        g.FillPolygon(PartnerBrush, PartnerPointArray)
                    End If

                    ' Partner label
                    If Show_label = 1 And P_positions(i).name.Trim <> "" Then
                        ' Uses the same 17/15-character truncation as waypoints, but here the
                        ' label offsets and padding are scaled by is_PDA_VGA.
                        If P_positions(i).name.Length > 17 Then
                            waypoint_text = P_positions(i).name.Substring(0, 15) & "..."
                        Else
                            waypoint_text = P_positions(i).name
                        End If
                        g.FillRectangle(mywhitebrush, PartnerX + 5 * is_PDA_VGA, PartnerY + 5 * is_PDA_VGA, String_width(waypoint_text, smallitefont, g) + 4 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawRectangle(myoutpen, PartnerX + 5 * is_PDA_VGA, PartnerY + 5 * is_PDA_VGA, String_width(waypoint_text, smallitefont, g) + 4 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawString(waypoint_text, smallitefont, myblackfontbrush, PartnerX + 7 * is_PDA_VGA, PartnerY + 6 * is_PDA_VGA)
                    End If
                Next
            End If

            ' CENTER TRACK POINT
            If Dist_track_lon >= -180 Then
                ' The point is drawn only while Dist_track_lon is −180 or more, so any value below
                ' the valid longitude range hides it. It shows as a blue/white/blue bullseye.
                Map_indicator_X_long = (Dist_track_lon - Map_lon_ref) * Pix_x_2_Lon + CX
                Map_indicator_Y_long = (Map_lat_ref - Dist_track_lat) * Pix_y_2_Lat + CY
                If Map_rotate_angle > 0 Then
                    temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                    Map_indicator_X_long = temp
                End If
                g.FillEllipse(New SolidBrush(Color.Blue), Map_indicator_X_long - 4, Map_indicator_Y_long - 4, 8, 8)
                g.FillEllipse(New SolidBrush(Color.White), Map_indicator_X_long - 2, Map_indicator_Y_long - 2, 4, 4)
                g.FillEllipse(New SolidBrush(Color.Blue), Map_indicator_X_long - 1, Map_indicator_Y_long - 1, 2, 2)
            End If

            ' CALIBRATION POINTS
            If Show_calib_points = 1 And Map_calibrated = True And Blank_map = 0 Then
                ' POINT 1
                If Set1_lat <> 255 Then
                    ' A latitude of 255, which no real position can have, skips this mark. The
                    ' same rule applies to point 2.
                    Map_indicator_X_long = (Set1_lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - Set1_lat) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_X_long = temp
                    End If
                    ' In perspective mode the mark uses fixed pixel sizes and the condensed font.
                    ' In a flat view every size is multiplied by is_PDA_VGA.
                    If is_map_perspective = 1 Then
                        g.DrawLine(myindicatorpen, Map_indicator_X_long - 2, Map_indicator_Y_long, Map_indicator_X_long + 2, Map_indicator_Y_long)
                        g.DrawLine(myindicatorpen, Map_indicator_X_long, Map_indicator_Y_long - 2, Map_indicator_X_long, Map_indicator_Y_long + 2)
                        g.DrawEllipse(myinpen, Map_indicator_X_long - 11, Map_indicator_Y_long - 11, 22, 22)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 9, Map_indicator_Y_long - 9, 18, 18)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10, Map_indicator_Y_long - 10, 20, 20)
                        g.FillRectangle(myhighlitebrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 13, 6, 9)
                        g.DrawString("1", labelfont_condensed, mywhitebrush, Map_indicator_X_long - 2, Map_indicator_Y_long - 14)
                    Else
                        g.DrawLine(myindicatorpen, Map_indicator_X_long - 2 * is_PDA_VGA, Map_indicator_Y_long, Map_indicator_X_long + 2 * is_PDA_VGA, Map_indicator_Y_long)
                        g.DrawLine(myindicatorpen, Map_indicator_X_long, Map_indicator_Y_long - 2 * is_PDA_VGA, Map_indicator_X_long, Map_indicator_Y_long + 2 * is_PDA_VGA)
                        g.DrawEllipse(myinpen, Map_indicator_X_long - 10 * is_PDA_VGA - 1, Map_indicator_Y_long - 10 * is_PDA_VGA - 1, 20 * is_PDA_VGA + 2, 20 * is_PDA_VGA + 2)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA + 1, Map_indicator_Y_long - 10 * is_PDA_VGA + 1, 20 * is_PDA_VGA - 2, 20 * is_PDA_VGA - 2)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA, Map_indicator_Y_long - 10 * is_PDA_VGA, 20 * is_PDA_VGA, 20 * is_PDA_VGA)
                        g.FillRectangle(myhighlitebrush, Map_indicator_X_long - 3 * is_PDA_VGA, Map_indicator_Y_long - 13 * is_PDA_VGA, 6 * is_PDA_VGA, 9 * is_PDA_VGA)
                        g.DrawString("1", labelfont, mywhitebrush, Map_indicator_X_long - 2 * is_PDA_VGA - (is_PDA_VGA - 1), Map_indicator_Y_long - 14 * is_PDA_VGA - (is_PDA_VGA - 1))
                    End If
                End If

                ' POINT 2
                If Set2_lat <> 255 Then
                    ' Point 2 is drawn exactly like point 1, only at Set2 and labelled "2".
                    Map_indicator_X_long = (Set2_lon - Map_lon_ref) * Pix_x_2_Lon + CX
                    Map_indicator_Y_long = (Map_lat_ref - Set2_lat) * Pix_y_2_Lat + CY
                    If Map_rotate_angle > 0 Then
                        temp = Rotated_x(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_Y_long = Rotated_y(Map_indicator_X_long, Map_indicator_Y_long)
                        Map_indicator_X_long = temp
                    End If
                    If is_map_perspective = 1 Then
                        g.DrawLine(myindicatorpen, Map_indicator_X_long - 2, Map_indicator_Y_long, Map_indicator_X_long + 2, Map_indicator_Y_long)
                        g.DrawLine(myindicatorpen, Map_indicator_X_long, Map_indicator_Y_long - 2, Map_indicator_X_long, Map_indicator_Y_long + 2)
                        g.DrawEllipse(myinpen, Map_indicator_X_long - 11, Map_indicator_Y_long - 11, 22, 22)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 9, Map_indicator_Y_long - 9, 18, 18)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10, Map_indicator_Y_long - 10, 20, 20)
                        g.FillRectangle(myhighlitebrush, Map_indicator_X_long - 3, Map_indicator_Y_long - 13, 6, 9)
                        g.DrawString("2", labelfont_condensed, mywhitebrush, Map_indicator_X_long - 2, Map_indicator_Y_long - 14)
                    Else
                        g.DrawLine(myindicatorpen, Map_indicator_X_long - 2 * is_PDA_VGA, Map_indicator_Y_long, Map_indicator_X_long + 2 * is_PDA_VGA, Map_indicator_Y_long)
                        g.DrawLine(myindicatorpen, Map_indicator_X_long, Map_indicator_Y_long - 2 * is_PDA_VGA, Map_indicator_X_long, Map_indicator_Y_long + 2 * is_PDA_VGA)
                        g.DrawEllipse(myinpen, Map_indicator_X_long - 10 * is_PDA_VGA - 1, Map_indicator_Y_long - 10 * is_PDA_VGA - 1, 20 * is_PDA_VGA + 2, 20 * is_PDA_VGA + 2)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA + 1, Map_indicator_Y_long - 10 * is_PDA_VGA + 1, 20 * is_PDA_VGA - 2, 20 * is_PDA_VGA - 2)
                        g.DrawEllipse(myindicatorpen, Map_indicator_X_long - 10 * is_PDA_VGA, Map_indicator_Y_long - 10 * is_PDA_VGA, 20 * is_PDA_VGA, 20 * is_PDA_VGA)
                        g.FillRectangle(myhighlitebrush, Map_indicator_X_long - 3 * is_PDA_VGA, Map_indicator_Y_long - 13 * is_PDA_VGA, 6 * is_PDA_VGA, 9 * is_PDA_VGA)
                        g.DrawString("2", labelfont, mywhitebrush, Map_indicator_X_long - 2 * is_PDA_VGA - (is_PDA_VGA - 1), Map_indicator_Y_long - 14 * is_PDA_VGA - (is_PDA_VGA - 1))
                    End If
                End If
            End If

            ' DIRECTION INDICATOR
            If Show_direction = 1 And Map_calibrated = True Then
                ' The triangle points along GPS_Direction minus the map rotation. It is blue while
                ' the averaged stationary position is in use (speed below 1, more than two
                ' samples) and red otherwise.
                Indicator_angle = CDbl(GPS_Direction) + 360 - Map_rotate_angle
                RedBrush = New SolidBrush(Color.Red)     'Draw the triangle
                BlueBrush = New SolidBrush(Color.Blue)     'Draw the triangle
                If is_map_perspective = 1 Then
                    Indicator_Point1 = New Point(Math.Sin(ToRadians(Indicator_angle)) * 6 + MyX, MyY - Math.Cos(ToRadians(Indicator_angle)) * 6)
                    Indicator_Point2 = New Point(Math.Sin(ToRadians(Indicator_angle - 150)) * 6 + MyX, MyY - Math.Cos(ToRadians(Indicator_angle - 150)) * 6)
                    Indicator_Point3 = New Point(Math.Sin(ToRadians(Indicator_angle - 210)) * 6 + MyX, MyY - Math.Cos(ToRadians(Indicator_angle - 210)) * 6)
                    MyPointArray = New Point() {Indicator_Point1, Indicator_Point2, Indicator_Point3}
                    g.FillEllipse(mywhitebrush, MyX - 8, MyY - 8, 16, 16)
                    g.DrawEllipse(myoutpen, MyX - 8, MyY - 8, 16, 16)
                    If Averaging = 1 And GPS_Speed < 1 And Number_of_data > 2 Then
                        g.FillPolygon(BlueBrush, MyPointArray)
                    Else
                        g.FillPolygon(RedBrush, MyPointArray)
                    End If
                Else
                    Indicator_Point1 = New Point(Math.Sin(ToRadians(Indicator_angle)) * 6 * is_PDA_VGA + MyX, MyY - Math.Cos(ToRadians(Indicator_angle)) * 6 * is_PDA_VGA)
                    Indicator_Point2 = New Point(Math.Sin(ToRadians(Indicator_angle - 150)) * 6 * is_PDA_VGA + MyX, MyY - Math.Cos(ToRadians(Indicator_angle - 150)) * 6 * is_PDA_VGA)
                    Indicator_Point3 = New Point(Math.Sin(ToRadians(Indicator_angle - 210)) * 6 * is_PDA_VGA + MyX, MyY - Math.Cos(ToRadians(Indicator_angle - 210)) * 6 * is_PDA_VGA)
                    MyPointArray = New Point() {Indicator_Point1, Indicator_Point2, Indicator_Point3}
                    g.FillEllipse(mywhitebrush, MyX - 8 * is_PDA_VGA, MyY - 8 * is_PDA_VGA, 16 * is_PDA_VGA, 16 * is_PDA_VGA)
                    g.DrawEllipse(myoutpen, MyX - 8 * is_PDA_VGA, MyY - 8 * is_PDA_VGA, 16 * is_PDA_VGA, 16 * is_PDA_VGA)
                    If Averaging = 1 And GPS_Speed < 1 And Number_of_data > 2 Then
                        g.FillPolygon(BlueBrush, MyPointArray)
                    Else
                        g.FillPolygon(RedBrush, MyPointArray)
                    End If
                End If
            Else
                ' Without a direction, the marker is a small dot with four tick marks running from
                ' 8 to 12 pixels out on each side. The dot is blue for the averaged position and
                ' red for the raw fix.
                If is_map_perspective = 1 Then
                    g.FillEllipse(mywhitebrush, MyX - 3, MyY - 3, 6, 6)
                    If Averaging = 1 And GPS_Speed < 1 And Number_of_data > 2 Then
                        g.FillEllipse(myroutebrush, MyX - 2, MyY - 2, 4, 4)
                    Else
                        g.FillEllipse(myhighlitebrush, MyX - 2, MyY - 2, 4, 4)
                    End If
                    g.DrawLine(myoutpen, MyX, MyY + 12, MyX, MyY + 8)
                    g.DrawLine(myoutpen, MyX, MyY - 12, MyX, MyY - 8)
                    g.DrawLine(myoutpen, MyX + 12, MyY, MyX + 8, MyY)
                    g.DrawLine(myoutpen, MyX - 12, MyY, MyX - 8, MyY)
                Else
                    g.FillEllipse(mywhitebrush, MyX - 3 * is_PDA_VGA, MyY - 3 * is_PDA_VGA, 6 * is_PDA_VGA, 6 * is_PDA_VGA)
                    If Averaging = 1 And GPS_Speed < 1 And Number_of_data > 2 Then
                        g.FillEllipse(myroutebrush, MyX - 2 * is_PDA_VGA, MyY - 2 * is_PDA_VGA, 4 * is_PDA_VGA, 4 * is_PDA_VGA)
                    Else
                        g.FillEllipse(myhighlitebrush, MyX - 2 * is_PDA_VGA, MyY - 2 * is_PDA_VGA, 4 * is_PDA_VGA, 4 * is_PDA_VGA)
                    End If
                    g.DrawLine(myoutpen, MyX, MyY + 12 * is_PDA_VGA, MyX, MyY + 8 * is_PDA_VGA)
                    g.DrawLine(myoutpen, MyX, MyY - 12 * is_PDA_VGA, MyX, MyY - 8 * is_PDA_VGA)
                    g.DrawLine(myoutpen, MyX + 12 * is_PDA_VGA, MyY, MyX + 8 * is_PDA_VGA, MyY)
                    g.DrawLine(myoutpen, MyX - 12 * is_PDA_VGA, MyY, MyX - 8 * is_PDA_VGA, MyY)
                End If
            End If
            ' END ARROW

            ' AREA CALC
            If Show_Area_calc Then
                ' The area box takes the top row of the view. The lat/lon boxes below check
                ' Show_Area_calc and move down to make room for it.
                g.FillRectangle(mywhitebrush, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 224 * is_PDA_VGA, 12 * is_PDA_VGA)
                g.DrawRectangle(myoutpen, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 224 * is_PDA_VGA, 12 * is_PDA_VGA)
                ' A negative Poly_Area shows only the perimeter. Above 10000 the area is divided
                ' by 10000 and rounded to two places, so 25000 shows as 2.5. In feet mode only the
                ' perimeter is converted; the area is shown unchanged.
                If Poly_Area < 0 Then
                    If Unit = 0 Then
                        g.DrawString(Language(197) & Math.Round(Poly_Perimeter, 2).ToString & " m", smallitefont, myblackfontbrush, label_rect)
                    Else
                        g.DrawString(Language(197) & Math.Round(Poly_Perimeter * 3.2808399, 2).ToString & " ft", smallitefont, myblackfontbrush, label_rect)
                    End If
                Else
                    If Poly_Area > 10000 Then
                        If Unit = 0 Then
                            g.DrawString(Language(189) & Math.Round(Poly_Area / 10000, 2).ToString & Language(191) & Math.Round(Poly_Perimeter, 2).ToString & " m", smallitefont, myblackfontbrush, label_rect)
                        Else
                            g.DrawString(Language(189) & Math.Round(Poly_Area / 10000, 2).ToString & Language(191) & Math.Round(Poly_Perimeter * 3.2808399, 2).ToString & " ft", smallitefont, myblackfontbrush, label_rect)
                        End If
                    Else
                        If Unit = 0 Then
                            g.DrawString(Language(189) & Poly_Area.ToString & Language(190) & Math.Round(Poly_Perimeter, 2).ToString & " m", smallitefont, myblackfontbrush, label_rect)
                        Else
                            g.DrawString(Language(189) & Poly_Area.ToString & Language(190) & Math.Round(Poly_Perimeter * 3.2808399, 2).ToString & " ft", smallitefont, myblackfontbrush, label_rect)
                        End If
                    End If
                End If
            End If

            ' LAT-LON PRINT & format
            If Map_calibrated = True And is_map_perspective = 0 Then
                If show_latlon = 1 Then
                    ' These formulas invert the pixel mapping for the view centre, so the labels
                    ' show the coordinates under the crosshair, including any perspective shift
                    ' still held in CX/CY.
                    Latitude_Label = Map_lat_ref - (Map_Base.Size.Height / 2 - CY) / Pix_y_2_Lat
                    Longitude_Label = (Map_Base.Size.Width / 2 - CX) / Pix_x_2_Lon + Map_lon_ref
                    ' Datum_f picks the coordinate format: 0 uses Long_Format, 1 uses
                    ' Short_Format, and any other value uses Short_Format_Deg.
                    If Datum_f = 0 Then
                        Latitude_String = Language(158) & ": " & Long_Format(Latitude_Label, 1, 0)
                        Longitude_String = Language(159) & ": " & Long_Format(Longitude_Label, 2, 0)
                    Else
                        If Datum_f = 1 Then
                            Latitude_String = Language(158) & ": " & Short_Format(Latitude_Label, 1, 0)
                            Longitude_String = Language(159) & ": " & Short_Format(Longitude_Label, 2, 0)
                        Else
                            Latitude_String = Language(158) & ": " & Short_Format_Deg(Latitude_Label, 1, 0)
                            Longitude_String = Language(159) & ": " & Short_Format_Deg(Longitude_Label, 2, 0)
                        End If
                    End If
                    ' When no area box is shown, the latitude and longitude boxes sit side by side
                    ' at the top. Otherwise they move 16·is_PDA_VGA pixels lower.
                    If Show_Area_calc = False Then
                        g.FillRectangle(mywhitebrush, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawRectangle(myoutpen, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawString(Latitude_String, smallitefont, myblackfontbrush, 7 * is_PDA_VGA, 5 * is_PDA_VGA - 2 * (is_PDA_VGA - 1))
                        g.FillRectangle(mywhitebrush, 118 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawRectangle(myoutpen, 118 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawString(Longitude_String, smallitefont, myblackfontbrush, 121 * is_PDA_VGA, 5 * is_PDA_VGA - 2 * (is_PDA_VGA - 1))
                    Else
                        g.FillRectangle(mywhitebrush, 4 * is_PDA_VGA, 20 * is_PDA_VGA, 100 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawRectangle(myoutpen, 4 * is_PDA_VGA, 20 * is_PDA_VGA, 100 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawString(Latitude_String, smallitefont, myblackfontbrush, 7 * is_PDA_VGA, 21 * is_PDA_VGA - 2 * (is_PDA_VGA - 1))
                        g.FillRectangle(mywhitebrush, 118 * is_PDA_VGA, 20 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawRectangle(myoutpen, 118 * is_PDA_VGA, 20 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                        g.DrawString(Longitude_String, smallitefont, myblackfontbrush, 121 * is_PDA_VGA, 21 * is_PDA_VGA - 2 * (is_PDA_VGA - 1))
                    End If
                End If
            End If

            ' DISTANCE INDICATOR
            If Map_calibrated = True And is_map_perspective = 0 Then
                ' The bar runs from x = 10 to 60 times is_PDA_VGA, so it is 50·is_PDA_VGA pixels
                ' long near the bottom-left corner. The first six lines draw a white halo and the
                ' last three the black bar.
                g.DrawLine(myinpen, 1 + 10 * is_PDA_VGA, Map_Base.Size.Height - 10 * is_PDA_VGA - 1, 1 + 60 * is_PDA_VGA, Map_Base.Size.Height - 10 * is_PDA_VGA - 1)
                g.DrawLine(myinpen, 1 + 10 * is_PDA_VGA, Map_Base.Size.Height - 12 * is_PDA_VGA - 1, 1 + 10 * is_PDA_VGA, Map_Base.Size.Height - 8 * is_PDA_VGA - 1)
                g.DrawLine(myinpen, 1 + 60 * is_PDA_VGA, Map_Base.Size.Height - 12 * is_PDA_VGA - 1, 1 + 60 * is_PDA_VGA, Map_Base.Size.Height - 8 * is_PDA_VGA - 1)
                g.DrawLine(myinpen, 10 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 10 * is_PDA_VGA, 60 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 10 * is_PDA_VGA)
                g.DrawLine(myinpen, 10 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 12 * is_PDA_VGA, 10 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 8 * is_PDA_VGA)
                g.DrawLine(myinpen, 60 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 12 * is_PDA_VGA, 60 * is_PDA_VGA - 1, 1 + Map_Base.Size.Height - 8 * is_PDA_VGA)
                g.DrawLine(myoutpen, 10 * is_PDA_VGA, Map_Base.Size.Height - 10 * is_PDA_VGA, 60 * is_PDA_VGA, Map_Base.Size.Height - 10 * is_PDA_VGA)
                g.DrawLine(myoutpen, 10 * is_PDA_VGA, Map_Base.Size.Height - 12 * is_PDA_VGA, 10 * is_PDA_VGA, Map_Base.Size.Height - 8 * is_PDA_VGA)
                g.DrawLine(myoutpen, 60 * is_PDA_VGA, Map_Base.Size.Height - 12 * is_PDA_VGA, 60 * is_PDA_VGA, Map_Base.Size.Height - 8 * is_PDA_VGA)

                ' The distance is multiplied by is_PDA_VGA so the label matches the longer bar.
                ' This must stay after every earlier use of the value, because the arrow and track
                ' spacing rely on the unscaled figure.
                Map_dist_scale_long_result = Map_dist_scale_long_result * is_PDA_VGA

                If Unit = 0 Then
                    ' Metric labels show whole kilometres above 99900 m, kilometres to two places
                    ' above 1000 m, and metres otherwise. Each label is drawn in white and then in
                    ' black one pixel to the side, which gives a shadowed look.
                    If Map_dist_scale_long_result > 99900 Then
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 1000), 0).ToString & " km", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 1000), 0).ToString & " km", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                    Else
                        If Map_dist_scale_long_result > 1000 Then
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 1000), 2).ToString & " km", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 1000), 2).ToString & " km", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        Else
                            g.DrawString(Map_dist_scale_long_result.ToString & " m", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Map_dist_scale_long_result.ToString & " m", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        End If
                    End If
                ElseIf Unit = 1 Then
                    ' The feet thresholds are 99 miles (99 × 5280 = 522720) for whole miles and
                    ' one mile (5280 ft) for two decimal places.
                    If Map_dist_scale_long_result > 522720 Then
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 5280), 0).ToString & " mile", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 5280), 0).ToString & " mile", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                    Else
                        If Map_dist_scale_long_result > 5280 Then
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 5280), 2).ToString & " mile", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 5280), 2).ToString & " mile", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        Else
                            g.DrawString(Map_dist_scale_long_result.ToString & " ft", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Map_dist_scale_long_result.ToString & " ft", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        End If
                    End If
                Else
                    ' Any other unit uses nautical miles of 6076 ft. The threshold 601524 is 99 ×
                    ' 6076, above which whole nautical miles are shown.
                    If Map_dist_scale_long_result > 601524 Then
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 6076), 0).ToString & " n.mile", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                        g.DrawString(Math.Round((Map_dist_scale_long_result / 6076), 0).ToString & " n.mile", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                    Else
                        If Map_dist_scale_long_result > 6076 Then
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 6076), 2).ToString & " n.mile", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Math.Round((Map_dist_scale_long_result / 6076), 2).ToString & " n.mile", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        Else
                            g.DrawString(Map_dist_scale_long_result.ToString & " ft", waypointfont_bold, mywhitefontbrush, coord_rect_W)
                            g.DrawString(Map_dist_scale_long_result.ToString & " ft", waypointfont_bold, mygrayfontbrush, coord_rect_S)
                        End If
                    End If
                End If
            End If

            ' Translate the scene down and forward 
            If is_map_perspective = 1 Then
                ' The perspective warp redraws the finished bitmap onto itself one source row at a
                ' time. Each row is stretched wider and pushed toward the top, so the upper part
                ' of the map recedes into the distance.
                For y = 1 To Map_Base.Height + 1

                    trackorig_o.X = 0
                    trackorig_o.Y = y
                    trackorig_o.Width = Map_Base.Width
                    trackorig_o.Height = 1
                    ' Row_widening widens each row by 2y·1.3^(y/H) pixels, and the X of −Row_widening/2 keeps
                    ' the row centred. With H = 320 the top row gains about 2 pixels and the
                    ' bottom row about 832, that is 416 on each side.
                    Row_widening = (y * 2) * Math.Pow(1.3, y / Map_Base.Height)

                    trackdest_o.X = -Row_widening / 2
                    ' The target Y is y / 2^(H/y − 1). With H = 320, row 320 stays at 320, row 160
                    ' lands at 80, row 80 at 10 and row 40 near 0, which squeezes the upper half
                    ' of the map into a thin band.
                    trackdest_o.Y = y / Math.Pow(2, (Map_Base.Height / y) - 1)
                    trackdest_o.Width = Map_Base.Width + Row_widening
                    ' Each target strip is as tall as the gap to the next row's target, plus one
                    ' pixel, so neighbouring rows overlap and leave no blank lines.
                    trackdest_o.Height = Math.Abs((((y + 1) / Math.Pow(2, (Map_Base.Height / (y + 1)) - 1)) - (y / Math.Pow(2, (Map_Base.Height / y) - 1)))) + 1

                    g.DrawImage(map_offscreen, trackdest_o, trackorig_o, GraphicsUnit.Pixel)

                Next
            End If

            ' FLIP INDICATOR
            If Auto_Flip = 1 Then
                ' The compass sits top-left when Target_type is 2 and top-right otherwise. Its Y
                ' position moves down past whichever lat/lon and area boxes are on screen.
                If Target_type = 2 Then
                    GPS_indicator_X1 = 14 * is_PDA_VGA
                Else
                    GPS_indicator_X1 = Map_Base.Width - 15 * is_PDA_VGA
                End If

                If show_latlon = 1 And is_map_perspective = 0 Then
                    If Show_Area_calc Then
                        GPS_indicator_Y1 = 46 * is_PDA_VGA
                    Else
                        GPS_indicator_Y1 = 30 * is_PDA_VGA
                    End If
                Else
                    If Show_Area_calc Then
                        GPS_indicator_Y1 = 30 * is_PDA_VGA
                    Else
                        GPS_indicator_Y1 = 14 * is_PDA_VGA
                    End If
                End If
                ' Four ticks are drawn at 0, 90, 180 and 270 degrees minus the map rotation, so
                ' the ticks turn with the map. At 180 the north tick points down.
                Indicator_angle = Map_rotate_angle
                For M = 0 To 350 Step 90
                    back_angle_radian = ToRadians(M - Indicator_angle)
                    ' The north tick is drawn red at its centre position and at eight one-pixel
                    ' offsets, which makes it thick. The other three ticks are single black lines.
                    If M = 0 Then
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 + 1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 - 1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                        g.DrawLine(New Pen(Color.Red), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1 + 1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                    Else
                        g.DrawLine(New Pen(Color.Black), CSng(Math.Sin(back_angle_radian) * 5 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 5 * is_PDA_VGA), CSng(Math.Sin(back_angle_radian) * 10 * is_PDA_VGA + GPS_indicator_X1), CSng(GPS_indicator_Y1 - Math.Cos(back_angle_radian) * 10 * is_PDA_VGA))
                    End If
                Next
                g.DrawEllipse(myoutpen, GPS_indicator_X1 - 11 * is_PDA_VGA, GPS_indicator_Y1 - 11 * is_PDA_VGA, 22 * is_PDA_VGA, 22 * is_PDA_VGA)
            End If

            ' The border is drawn last, over the warp and the compass. Then the Graphics is
            ' released and the bitmap is handed to Map_Base for display.
            g.DrawRectangle(myoutpen, 0, 0, Map_Base.Size.Width - 1, Map_Base.Size.Height - 1)
            g.Dispose()
            Map_Base.Image = map_offscreen
        End If

        ' The better map is loaded only after the current frame has been shown with the old map.
        ' Load_available_map then redraws through ShowMyMap.
        If f_Best_map Then
            Load_available_map(Best_map)
        End If

        'TerraServer image call 
        If (GPS_Lon < Map_lon_ref Or GPS_Lat > Map_lat_ref Or GPS_Lon > Set1_lon + (MyMap.Width - Set1_x) / Pix_x_2_Lon Or GPS_Lat < (Set1_lat - (MyMap.Height - Set1_y) / Pix_y_2_Lat)) And GPS_Centered = 1 And GPS_Fix <> Language(89) And Map_calibrated = True And Auto_select = 1 And Blank_map = 0 And Terra_image_mode = 1 Then

            ' Downloaded images are used only when the fix is outside the current map with tile
            ' mode on. World_map_coverage chooses among three request formats, each of which
            ' recalibrates from the image corners.
            If World_map_coverage = 0 Then
                Dim lat_up As Double, long_up As Double
                lat_up = GPS_Lat
                long_up = GPS_Lon
                ' The requested height grows with latitude. For example, a width of 240 at
                ' latitude 50 gives 240 + 60 + 20 × 9 = 480.
                timage_height = timage_width + 60 + (lat_up - 30) * 9
                ' Redefine the view
                Dim angularDistance As Double
                Dim address_text As String
                ' angularDistance is the number of degrees the image width covers at the current
                ' pixels-per-degree. The box extends half of it on each side of the fix in both
                ' longitude and latitude.
                angularDistance = timage_width / Pix_x_2_Lon
                ' Replacing Decimal_digit with "." writes the coordinates with a dot whatever the
                ' local number format uses.
                address_text = "http://www.terraserver-usa.com/ogcmap.ashx?version=1.1.1&request=GetMap&Layers=" & Terra_map_type_String & "&Styles=Geo Grid White&SRS=EPSG:4326&BBOX=" & (long_up - 0.5 * angularDistance).ToString.Replace(Decimal_digit, ".") & "," & (lat_up - 0.5 * angularDistance).ToString.Replace(Decimal_digit, ".") & "," & (long_up + 0.5 * angularDistance).ToString.Replace(Decimal_digit, ".") & "," & (lat_up + 0.5 * angularDistance).ToString.Replace(Decimal_digit, ".") & "&width=" & timage_width.ToString & "&height=" & timage_height.ToString & "&format=image/jpeg&Exceptions=se_xml"
                Try
                    Dim request As HttpWebRequest = WebRequest.Create(address_text)
                    ' A timeout of 10 seconds limits how long a redraw can block while waiting for
                    ' the image.
                    request.Timeout = 10000
                    Dim response As HttpWebResponse = request.GetResponse
                    ' The old image is kept until the new one has decoded, so a failed download
                    ' leaves the previous map in place.
                    Dim old_map As Bitmap = MyMap
                    Try
                        ' Copied, so that a reply that is no picture fails here (Mono decodes it
                        ' lazily) and the old map is freed only once the new one is good.
                        MyMap = New Bitmap(New Bitmap((response.GetResponseStream())))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        ' The new calibration pins the image corners. Set1 is the top-left pixel
                        ' (0, 0) at (lon − half, lat + half) and Set2 is the bottom-right pixel at
                        ' (lon + half, lat − half), with Map_scale reset to 1.
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = timage_width
                        Set2_y = timage_height
                        Set1_lon = long_up - 0.5 * angularDistance
                        Set1_lat = lat_up + 0.5 * angularDistance
                        Set2_lon = long_up + 0.5 * angularDistance
                        Set2_lat = lat_up - 0.5 * angularDistance
                        Map_width = timage_width
                        Map_height = timage_height
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then
                            ShowMyMap()
                        End If
                    Catch ex As Exception
                        ' A reply that does not decode turns tile mode off and unchecks MenuItem3.
                        ' Because the fetch test requires Terra_image_mode = 1, it is not
                        ' attempted again until the mode is switched back on.
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        ' The request and response are closed on success and on failure alike.
                        request.Abort()
                        response.Close()
                    End Try
                Catch ex As Exception
                End Try
            ElseIf World_map_coverage = 1 Then

                ' This format works from the ground distance of one degree of latitude and of
                ' longitude at the fix. In feet mode those distances are converted back to metres.
                Dim lat_up As Double, long_up As Double
                lat_up = GPS_Lat
                long_up = GPS_Lon
                Dim heightDistance, widthDistance As Double
                heightDistance = GPS_Distance(lat_up - 0.5, long_up, lat_up + 0.5, long_up)
                widthDistance = GPS_Distance(lat_up, long_up - 0.5, lat_up, long_up + 0.5)
                If Unit = 1 Then heightDistance /= 3.2808399 : widthDistance /= 3.2808399
                ' Redefine the view
                Dim angularDistance As Double
                ' The request's zoom value comes from the current pixels-per-degree, rounded to a
                ' whole number with a floor of 1. The same value sets the size of the corner
                ' offsets below.
                angularDistance = Math.Round(52174 / Pix_x_2_Lon, 0)
                If angularDistance < 1 Then angularDistance = 1
                Dim address_text As String
                ' The 20-second timeout that follows allows this request more time than the first
                ' format.
                address_text = "http://www.expedia.com/pub/agent.dll?qscr=mrdt&ID=YOUR_APP_ID&CenP=" & lat_up.ToString.Replace(Decimal_digit, ".") & "," & long_up.ToString.Replace(Decimal_digit, ".") & "&Lang=EUR0809&Alti=" & angularDistance.ToString & "&Size=600,600&Offs=0,0&MapS=0"
                Try
                    Dim request As HttpWebRequest = WebRequest.Create(address_text)
                    request.Timeout = 20000
                    Dim response As HttpWebResponse = request.GetResponse
                    Dim old_map As Bitmap = MyMap
                    Try
                        MyMap = New Bitmap(New Bitmap((response.GetResponseStream())))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 600
                        Set2_y = 600
                        ' Each corner offset in degrees is angularDistance × 830 divided by the
                        ' per-degree ground distance and then halved. Longitude uses the east-west
                        ' distance and latitude the north-south distance, around a 600×600 image.
                        Set1_lon = long_up - angularDistance * 830 / widthDistance / 2
                        Set1_lat = lat_up + angularDistance * 830 / heightDistance / 2
                        Set2_lon = long_up + angularDistance * 830 / widthDistance / 2
                        Set2_lat = lat_up - angularDistance * 830 / heightDistance / 2
                        Map_width = 600
                        Map_height = 600
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then
                            ShowMyMap()
                        End If
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        request.Abort()
                        response.Close()
                    End Try
                Catch ex As Exception
                End Try
            Else
                Dim lat_up As Double, long_up As Double
                lat_up = GPS_Lat
                long_up = GPS_Lon
                ' Redefine the view
                Dim angularDistance As Double
                ' angularDistance here is 700 pixels' worth of degrees at the current scale,
                ' floored at 1. It multiplies fixed per-axis factors to give the box.
                angularDistance = 700 / Pix_x_2_Lon
                If angularDistance < 1 Then angularDistance = 1
                Dim address_text As String
                address_text = "http://terkepek.hu/get.php?x1=" & Math.Round(lat_up - 0.00674 * angularDistance, 6).ToString.Replace(Decimal_digit, ".") & "&y1=" & Math.Round(long_up - 0.009748 * angularDistance, 6).ToString.Replace(Decimal_digit, ".") & "&x2=" & Math.Round(lat_up + 0.00674 * angularDistance, 6).ToString.Replace(Decimal_digit, ".") & "&y2=" & Math.Round(long_up + 0.009748 * angularDistance, 6).ToString.Replace(Decimal_digit, ".") & "&size=5&sid=" & humap_sid & "&map=Hungary\\Budapest\\Budapest.mdf"
                Try
                    Dim request As HttpWebRequest = WebRequest.Create(address_text)
                    request.Timeout = 25000
                    Dim response As HttpWebResponse = request.GetResponse
                    Dim old_map As Bitmap = MyMap
                    Try
                        MyMap = New Bitmap(New Bitmap((response.GetResponseStream())))
                        If Not old_map Is Nothing Then old_map.Dispose()
                        Set1_x = 0
                        Set1_y = 0
                        Set2_x = 700
                        Set2_y = 700
                        ' The corners reuse the same factors as the request, so the 700×700 image
                        ' is calibrated to exactly the box that was asked for.
                        Set1_lon = long_up - 0.009748 * angularDistance
                        Set1_lat = lat_up + 0.00674 * angularDistance
                        Set2_lon = long_up + 0.009748 * angularDistance
                        Set2_lat = lat_up - 0.00674 * angularDistance
                        Map_width = 700
                        Map_height = 700
                        Map_scale = 1
                        Terra_Map_settings()
                        If Map_Base.Visible Then
                            ShowMyMap()
                        End If
                    Catch ex As Exception
                        MenuItem3.Checked = False
                        Terra_image_mode = 0
                    Finally
                        request.Abort()
                        response.Close()
                    End Try
                Catch ex As Exception
                End Try
            End If
        End If
        ' Removing the perspective shift restores CX/CY for pan and tap handling and stops the
        ' shift from building up over repeated redraws.
        CY = CY - Transl_y
        CX = CX - Transl_x
        ' Direction_indication runs on every call, whether or not a new frame was drawn.
        Direction_indication()

    End Sub

    ''' <summary>
    ''' Opens map map_index of Available_maps_* with its calibration (Display_Map's Best_map, the
    ''' tap menu's Map_label4).
    ''' </summary>
    Public Sub Load_available_map(ByVal map_index As Integer)
        ' Map_fname is assigned before the calibration is read, so it names the new map even if
        ' reading fails. An index outside Available_maps_name throws here, outside the Try.
        Map_fname = Available_maps_name(map_index)
        Dim MapImageDetails As StreamReader = Nothing
        Try
            ' Everything from the last "." in Map_fname is replaced with ".gmi" to name the
            ' calibration file.
            MapImageDetails = New StreamReader(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi")
            ' The calibration file holds ten lines in a fixed order: Set1_x, Set1_y, Set2_x,
            ' Set2_y, Set1_lon, Set1_lat, Set2_lon, Set2_lat, Map_width and Map_height.
            Set1_x = CInt(MapImageDetails.ReadLine)
            Set1_y = CInt(MapImageDetails.ReadLine)
            Set2_x = CInt(MapImageDetails.ReadLine)
            Set2_y = CInt(MapImageDetails.ReadLine)
            ' Coordinates are stored with "." and converted to the local decimal separator before
            ' CDbl, so the file reads the same under any locale.
            Set1_lon = CDbl(Replace(MapImageDetails.ReadLine, ".", Decimal_digit))
            Set1_lat = CDbl(Replace(MapImageDetails.ReadLine, ".", Decimal_digit))
            Set2_lon = CDbl(Replace(MapImageDetails.ReadLine, ".", Decimal_digit))
            Set2_lat = CDbl(Replace(MapImageDetails.ReadLine, ".", Decimal_digit))
            Map_width = CInt(MapImageDetails.ReadLine)
            Map_height = CInt(MapImageDetails.ReadLine)
            MapImageDetails.Close()
            ' A Map_scale above 8 is reset to 1 before Map_settings applies the new calibration.
            If Map_scale > 8 Then Map_scale = 1
            Map_settings()
        Catch
            ' On a missing file or an unreadable line the reader is closed and Map_settings is
            ' skipped. Values read before the failing line stay overwritten.
            If Not MapImageDetails Is Nothing Then MapImageDetails.Close()
        End Try

        ' ShowMyMap runs whether or not the calibration loaded, so the view is always redrawn.
        ShowMyMap()
    End Sub

End Class
