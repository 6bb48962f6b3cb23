' Handles finger or stylus drags on the map picture box and fills the edit panel for a selected
' list entry. In measuring mode (Map_tap_mode 2) each move draws a segment from the last point
' onto the displayed bitmap, adds its pixel length to Dist_pix and shows the converted distance in
' a boxed label. On release the label is redrawn, a marker is placed at the end point and the mode
' returns to 1. In mode 4 a fine-scroll drag shifts the cx/cy map origin and draws a quick
' preview, and the release applies the final shift or recentre through Display_Map. The handlers
' share oldX/oldY, cx/cy, hasCapture, Dist_pix and map_offscreen.
Imports System.Math
Imports GpsToolsNETcf
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Web
Imports OpenNETCF.WindowsCE.Forms
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Move handler. It measures in mode 2, and pans with a preview in mode 4 only while
    ''' finescroll_map is set; MouseUp clears finescroll_map.
    ''' </summary>
    Private Sub Map_Base_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Map_Base.MouseMove
        Dim device As Graphics
        Dim cur_x, cur_y As Double
        Dim xi, yi As Integer
        Dim thick_pen As Pen
        Dim fnt As Font
        Dim Dist_track_save As Double
        Dim lin_brush As SolidBrush
        Dim myRect As RectangleF

        If Map_tap_mode = 2 Then
            ' map_offscreen is the bitmap already shown, so everything below is drawn straight
            ' onto the visible image and builds up from move to move.
            map_offscreen = CType(Map_Base.Image, Bitmap)
            device = Graphics.FromImage(map_offscreen)
            device.DrawImage(Map_Base.Image, 0, 0)

            ' Nothing is measured unless hasCapture is set, and MouseUp clears it. Until then a
            ' move only redraws the image onto itself.
            If hasCapture Then
                xi = e.X
                yi = e.Y
                ' Adds the straight-line pixel length from the last point, divided by 1.23, to
                ' Dist_pix. For example, a move from (10,10) to (13,14) gives sqrt(9+16) = 5,
                ' which adds about 4.07.
                cur_x = Math.Abs(xi - oldX)
                cur_y = Math.Abs(yi - oldY)
                Dist_pix = Dist_pix + Math.Sqrt(cur_x * cur_x + cur_y * cur_y) / 1.23
                Dim line_pen As Pen = New Pen(Color.DarkBlue)
                device.DrawLine(line_pen, oldX, oldY, xi, yi)
                line_pen.Dispose()

                thick_pen = New Pen(Color.Black)
                lin_brush = New SolidBrush(Color.White)
                ' The text rectangle scales with is_PDA_VGA, and its top is 5*v - 2*(v-1). That
                ' gives 5 when v = 1 and 8 when v = 2.
                myRect = New RectangleF(6 * is_PDA_VGA, 5 * is_PDA_VGA - 2 * (is_PDA_VGA - 1), 110 * is_PDA_VGA, 10 * is_PDA_VGA)
                fnt = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
                Dim Brush As SolidBrush = New SolidBrush(Color.Black)
                ' A white box with a black border is painted first so the label stays readable
                ' over the map and the drawn track.
                device.FillRectangle(lin_brush, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
                device.DrawRectangle(thick_pen, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)

                ' Both branches treat Dist_pix as a 45° diagonal, split by √2/2 into equal
                ' vertical and horizontal runs and turned into degrees with 1/Pix_y_2_Lat and
                ' 1/Pix_x_2_Lon. If a 50-pixel diagonal already measures over 1,000,000, a linear
                ' Dist_pix * degrees-per-pixel * 118000 estimate, rounded to 2 places, is used
                ' instead of GPS_Distance.
                If Math.Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Math.Sqrt(2.0) / 2 * 50 * (1 / Pix_y_2_Lat), Math.Sqrt(2.0) / 2 * 50 * (1 / Pix_x_2_Lon))) > 1000000 Then Dist_track_save = Math.Round(Math.Abs(Dist_pix * (1 / Pix_x_2_Lon) * 118000), 2) Else Dist_track_save = Math.Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Math.Sqrt(2.0) / 2 * Dist_pix * (1 / Pix_y_2_Lat), Math.Sqrt(2.0) / 2 * Dist_pix * (1 / Pix_x_2_Lon)))
                ' Each unit has three bands. The top threshold is 999 large units (999*1000,
                ' 999*5280 or 999*6076), and above it the value is rounded to whole units. Above
                ' one large unit it shows two decimals, and below that the raw small unit is
                ' shown. For example, 2500 with Unit 0 shows "2.5 km".
                If Unit = 0 Then
                    If Dist_track_save > 999000 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 1000, 0).ToString & " km", fnt, Brush, myRect)
                    ElseIf Dist_track_save > 1000 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 1000, 2).ToString & " km", fnt, Brush, myRect)
                    Else
                        device.DrawString(Language(170) & ": " & Dist_track_save.ToString & " m", fnt, Brush, myRect)
                    End If
                ElseIf Unit = 1 Then
                    ' In this branch the value is read as feet: 5280 ft per mile, and 5274720 =
                    ' 999*5280.
                    If Dist_track_save > 5274720 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 5280, 0).ToString & " mile", fnt, Brush, myRect)
                    ElseIf Dist_track_save > 5280 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 5280, 2).ToString & " mile", fnt, Brush, myRect)
                    Else
                        device.DrawString(Language(170) & ": " & Dist_track_save.ToString & " ft", fnt, Brush, myRect)
                    End If
                Else
                    ' Nautical branch: 6076 ft per nautical mile, and 6069924 = 999*6076. Short
                    ' distances are still shown in feet.
                    If Dist_track_save > 6069924 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 6076, 0).ToString & " n.mile", fnt, Brush, myRect)
                    ElseIf Dist_track_save > 6076 Then
                        device.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 6076, 2).ToString & " n.mile", fnt, Brush, myRect)
                    Else
                        device.DrawString(Language(170) & ": " & Dist_track_save.ToString & " ft", fnt, Brush, myRect)
                    End If
                End If
                ' Assigning the bitmap back makes the picture box show the new segment and label.
                Map_Base.Image = map_offscreen
                thick_pen.Dispose() : lin_brush.Dispose() : fnt.Dispose() : Brush.Dispose()
                ' The last point moves on only while capturing, so the next segment starts where
                ' this one ended.
                oldX = xi
                oldY = yi
            End If
            device.Dispose()
        End If

        If Map_tap_mode = 4 And Blank_map = 0 And Auto_Flip = 0 And finescroll_map Then
            Dim mlat, mlon As Double

            ' The latitude and longitude of the previous touch point, worked out from the current
            ' origin. The pan goes ahead only if that point lies within ±90/±180, or if the map is
            ' uncalibrated. Unlike MouseUp, rotation is not removed here.
            mlat = Map_lat_ref - (oldY - cy) / Pix_y_2_Lat
            mlon = (oldX - cx) / Pix_x_2_Lon + Map_lon_ref
            If (mlat >= -90 And mlat <= 90 And mlon >= -180 And mlon <= 180) Or Map_calibrated = False Then
                ' Shifts the origin by the drag delta. For example, cx = 100 and a drag from x =
                ' 50 to x = 70 gives cx = 120, so the map moves 20 px right.
                cx = cx + e.X - oldX
                cy = cy + e.Y - oldY
                If Blank_map = 0 And is_map_perspective = 0 Then

                    ' The shown image, often map_offscreen itself, is copied first; the old
                    ' offscreen bitmap is released after the copy replaces it.
                    Dim old_offscreen As Bitmap = map_offscreen
                    map_offscreen = New Bitmap(Map_Base.Image)
                    If Not old_offscreen Is Nothing Then old_offscreen.Dispose()
                    device = Graphics.FromImage(map_offscreen)
                    Dim whi_pen = New Pen(Color.White)
                    Dim bla_pen = New Pen(Color.Black)
                    Dim grid_pen = New Pen(Color.LightGray)
                    Dim x, y As Integer
                    Dim region As Rectangle
                    If Blank_map = 0 Then
                        If map_from_GTM = 1 Then
                            ' The map is stretched by Map_scale, and GTM maps add the
                            ' gtm_px/gtm_py offset. For example, a 1000x800 map at scale 0.5 fills
                            ' a 500x400 region at (cx,cy).
                            region = New Rectangle(cx + gtm_px, cy + gtm_py, CInt((MyMap.Width) * Map_scale), CInt((MyMap.Height) * Map_scale))
                        Else
                            region = New Rectangle(cx, cy, CInt((MyMap.Width) * Map_scale), CInt((MyMap.Height) * Map_scale))
                        End If
                    Else
                        region = New Rectangle(cx, cy, MyMap.Width, MyMap.Height)
                    End If

                    device.Clear(Color.White)
                    ' Grid lines every 50 px over three screen widths. Mod binds tighter than +,
                    ' so each line sits at x + (cx Mod Width) and the grid slides with the pan.
                    ' For example, with Width 240 and cx 130, the lines fall at -110, -60, 40 and
                    ' so on.
                    For x = -Map_Base.Width To Map_Base.Width * 2 Step 50
                        device.DrawLine(grid_pen, x + cx Mod Map_Base.Width, 0, x + cx Mod Map_Base.Width, Map_Base.Height)
                    Next
                    For y = -Map_Base.Height To Map_Base.Height * 2 Step 50
                        device.DrawLine(grid_pen, 0, y + cy Mod Map_Base.Height, Map_Base.Width, y + cy Mod Map_Base.Height)
                    Next


                    Dim img_attr As New ImageAttributes
                    ' The map is drawn after the grid, so the grid shows only where the map image
                    ' does not cover the screen.
                    device.DrawImage(MyMap, region, _
                                        0, 0, MyMap.Width, MyMap.Height, GraphicsUnit.Pixel, img_attr)
                    ' A centre crosshair with arms 5*is_PDA_VGA long. It is skipped while GPS
                    ' centring is on with an active fix and no direction display. White lines one
                    ' pixel either side outline the black cross for contrast.
                    If is_map_perspective = 0 And Not (GPS_Centered = 1 And Show_direction = 0 And GPS_Fix <> Language(89) And GPS_Active) Then
                        device.DrawLine(whi_pen, CInt(Map_Base.Size.Width / 2 + 1 - 5 * is_PDA_VGA), CInt(Map_Base.Size.Height / 2 - 1), CInt(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA - 1), CInt(Map_Base.Size.Height / 2 - 1))
                        device.DrawLine(whi_pen, CInt(Map_Base.Size.Width / 2 + 1 - 5 * is_PDA_VGA), CInt(Map_Base.Size.Height / 2 + 1), CInt(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA - 1), CInt(Map_Base.Size.Height / 2 + 1))
                        device.DrawLine(whi_pen, CInt(Map_Base.Size.Width / 2 - 1), CInt(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA + 1), CInt(Map_Base.Size.Width / 2 - 1), CInt(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA - 1))
                        device.DrawLine(whi_pen, CInt(Map_Base.Size.Width / 2 + 1), CInt(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA + 1), CInt(Map_Base.Size.Width / 2 + 1), CInt(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA - 1))

                        device.DrawLine(bla_pen, CInt(Map_Base.Size.Width / 2 - 5 * is_PDA_VGA), CInt(Map_Base.Size.Height / 2), CInt(Map_Base.Size.Width / 2 + 5 * is_PDA_VGA), CInt(Map_Base.Size.Height / 2))
                        device.DrawLine(bla_pen, CInt(Map_Base.Size.Width / 2), CInt(Map_Base.Size.Height / 2 - 5 * is_PDA_VGA), CInt(Map_Base.Size.Width / 2), CInt(Map_Base.Size.Height / 2 + 5 * is_PDA_VGA))


                    End If


                    ' A one-pixel black frame is drawn round the whole control.
                    device.DrawRectangle(bla_pen, 0, 0, Map_Base.Size.Width - 1, Map_Base.Size.Height - 1)
                    Map_Base.Image = map_offscreen
                    device.Dispose() : whi_pen.Dispose() : bla_pen.Dispose() : grid_pen.Dispose() : img_attr.Dispose()
                End If
                ' Updated only when the pan was accepted, so a rejected move is measured again
                ' from the same point next time.
                oldX = e.X
                oldY = e.Y
            End If
        End If
    End Sub

    ''' <summary>
    ''' Release handler. It completes a measurement in mode 2 or applies the final pan or recentre
    ''' in mode 4. In every case it ends fine scrolling.
    ''' </summary>
    Private Sub Map_Base_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Map_Base.MouseUp
        Dim xx_s As Integer
        Dim thick_pen As Pen
        Dim fnt As Font
        Dim Dist_track_save As Double
        Dim g_sub As Graphics
        Dim lin_brush As SolidBrush
        Dim myRect As RectangleF
        If Map_tap_mode = 2 Then

            thick_pen = New Pen(Color.Black)
            lin_brush = New SolidBrush(Color.White)
            myRect = New RectangleF(6 * is_PDA_VGA, 5 * is_PDA_VGA - 2 * (is_PDA_VGA - 1), 220 * is_PDA_VGA, 10 * is_PDA_VGA)
            fnt = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
            Dim Brush As SolidBrush = New SolidBrush(Color.Black)
            ' Clearing hasCapture stops MouseMove from adding further segments to this
            ' measurement.
            hasCapture = False

            map_offscreen = CType(Map_Base.Image, Bitmap)
            g_sub = Graphics.FromImage(map_offscreen)
            g_sub.DrawImage(Map_Base.Image, 0, 0)
            g_sub.FillRectangle(lin_brush, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)
            g_sub.DrawRectangle(thick_pen, 4 * is_PDA_VGA, 4 * is_PDA_VGA, 110 * is_PDA_VGA, 12 * is_PDA_VGA)

            ' The same distance choice as in MouseMove, using the final Dist_pix.
            If Math.Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Math.Sqrt(2.0) / 2 * 50 * (1 / Pix_y_2_Lat), Math.Sqrt(2.0) / 2 * 50 * (1 / Pix_x_2_Lon))) > 1000000 Then Dist_track_save = Math.Round(Math.Abs(Dist_pix * (1 / Pix_x_2_Lon) * 118000), 2) Else Dist_track_save = Math.Abs(GPS_Distance(1 / Pix_y_2_Lat, 1 / Pix_x_2_Lon, Math.Sqrt(2.0) / 2 * Dist_pix * (1 / Pix_y_2_Lat), Math.Sqrt(2.0) / 2 * Dist_pix * (1 / Pix_x_2_Lon)))

            If Unit = 0 Then
                If Dist_track_save > 999000 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 1000, 0).ToString & " km", fnt, Brush, myRect)
                ElseIf Dist_track_save > 1000 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 1000, 2).ToString & " km", fnt, Brush, myRect)
                Else
                    g_sub.DrawString(Language(170) & ": " & Dist_track_save.ToString & " m", fnt, Brush, myRect)
                End If
            ElseIf Unit = 1 Then
                If Dist_track_save > 5274720 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 5280, 0).ToString & " mile", fnt, Brush, myRect)
                ElseIf Dist_track_save > 5280 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 5280, 2).ToString & " mile", fnt, Brush, myRect)
                Else
                    g_sub.DrawString(Language(170) & ": " & Dist_track_save.ToString & " ft", fnt, Brush, myRect)
                End If
            Else ' Nautical miles
                If Dist_track_save > 6069924 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 6076, 0).ToString & " n.mile", fnt, Brush, myRect)
                ElseIf Dist_track_save > 6076 Then
                    g_sub.DrawString(Language(170) & ": " & Math.Round(Dist_track_save / 6076, 2).ToString & " n.mile", fnt, Brush, myRect)
                Else
                    g_sub.DrawString(Language(170) & ": " & Dist_track_save.ToString & " ft", fnt, Brush, myRect)
                End If
            End If

            ' Turns the last captured point into map coordinates after undoing the rotation, and
            ' keeps them in Dist_track_lon/Dist_track_lat. Lines below map them back to screen
            ' pixels for the end marker.
            Dist_track_lon = (De_Rotated_x(oldX, oldY) - cx) / Pix_x_2_Lon + Map_lon_ref
            Dist_track_lat = Map_lat_ref - (De_Rotated_y(oldX, oldY) - cy) / Pix_y_2_Lat

            Dim x, y As Integer
            ' Assigning to the Integer x and y rounds the round-tripped pixel position.
            x = (Dist_track_lon - Map_lon_ref) * Pix_x_2_Lon + cx
            y = (Map_lat_ref - Dist_track_lat) * Pix_y_2_Lat + cy

            ' xx_s holds the new x so that Rotated_y still receives the unrotated x. Assigning x
            ' first would corrupt that input.
            xx_s = Rotated_x(x, y)
            y = Rotated_y(x, y)
            x = xx_s

            Dim blue_brush As New SolidBrush(Color.Blue)
            ' Three concentric circles (blue 8 px, white 4 px, blue 2 px) mark the end of the
            ' measured track.
            g_sub.FillEllipse(blue_brush, x - 4, y - 4, 8, 8)
            g_sub.FillEllipse(lin_brush, x - 2, y - 2, 4, 4)
            g_sub.FillEllipse(blue_brush, x - 1, y - 1, 2, 2)

            Map_Base.Image = map_offscreen
            g_sub.Dispose() : thick_pen.Dispose() : lin_brush.Dispose() : fnt.Dispose() : Brush.Dispose() : blue_brush.Dispose()
            ' Back to mode 1, so the next drag does not start another measurement until the menu
            ' item is chosen again.
            Map_tap_mode = 1
        End If


        If Map_tap_mode = 4 Then
            ' Recentre: shifts the origin so Tap_x/Tap_y lands in the middle of the control. For
            ' example, with Width 240 and Tap_x 200, cx drops by 80. Tap_x/Tap_y are recomputed
            ' from the release point only when the map is rotated; otherwise their current values
            ' are used.
            If down_move_center Then
                If Map_rotate_angle > 0 Then
                    Tap_x = CInt(De_Rotated_x(e.X, e.Y))
                    Tap_y = CInt(De_Rotated_y(e.X, e.Y))
                End If

                cx = (Map_Base.Size.Width / 2 - Tap_x) + cx
                cy = (Map_Base.Size.Height / 2 - Tap_y) + cy
                Display_Map()
            Else
                Dim mlat, mlon As Double
                ' Final pan, in the rotation-removed frame, with the same lat/lon range check as
                ' the preview. Display_Map then replaces the quick preview with a full redraw.
                mlat = Map_lat_ref - (De_Rotated_y(oldX, oldY) - cy) / Pix_y_2_Lat
                mlon = (De_Rotated_x(oldX, oldY) - cx) / Pix_x_2_Lon + Map_lon_ref
                If (mlat >= -90 And mlat <= 90 And mlon >= -180 And mlon <= 180) Or Map_calibrated = False Then
                    cx = cx + De_Rotated_x(e.X, e.Y) - De_Rotated_x(oldX, oldY)
                    cy = cy + De_Rotated_y(e.X, e.Y) - De_Rotated_y(oldX, oldY)
                    Display_Map()
                End If

            End If
        End If
        ' Cleared whatever the mode, so later moves show no pan preview until it is set again.
        finescroll_map = False
    End Sub
    Private Sub MenuItem98_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem98.Click
        ' Enters measuring mode. Dist_pix and hasCapture are left as they are here.
        Map_tap_mode = 2
    End Sub
    ''' <summary>
    ''' Fills Panel1 with the selected list entry for editing. Column 0 of each list row holds the
    ''' index into the array chosen by active_wp_type (M, G, P, T or R). With several rows selected,
    ''' each pass overwrites the values, so the last row wins. If nothing is selected, index stays
    ''' -1 and no panel is shown.
    ''' </summary>
    Private Sub Modify_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim index As Integer
        Dim retrieve_desc As String
        Dim Heading_mod As Double
        Dim Lat_mod, Lon_mod, Elev_mod As Double
        Dim Selected_Indices As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim cname, cdate2 As String
        Dim retrieve_type As String
        Dim i2 As Byte
        Dim Speed_mod As Double

        ' Heading keeps -1 unless a position record sets it.
        Heading_mod = -1
        index = -1
        cdate2 = ""
        For Each index In Selected_Indices
            Select Case active_wp_type
                Case 0 ' waypoint
                    Lat_mod = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lat
                    Lon_mod = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lon
                    Elev_mod = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).alt
                    cname = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).name
                    retrieve_type = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    ' A blank type falls back to the default icon name, so the icon combo can
                    ' still find a match.
                    If retrieve_type = "" Then retrieve_type = "Waypoint"
                    retrieve_desc = M_positions(CInt(ListView1.Items(index).SubItems(0).Text)).desc
                    ' Add_Mod_type is set to 0 for waypoints and 1 for routepoints. The geocache
                    ' and record cases leave it unchanged.
                    Add_Mod_type = 0
                Case 1  ' geocache
                    Lat_mod = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lat
                    Lon_mod = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lon
                    Elev_mod = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).alt
                    cname = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).name
                    retrieve_type = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    If retrieve_type = "" Then retrieve_type = "Geocache"
                    retrieve_desc = G_positions(CInt(ListView1.Items(index).SubItems(0).Text)).desc
                Case 2  ' Position record
                    Lat_mod = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lat
                    Lon_mod = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lon
                    Elev_mod = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).alt
                    cname = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).name
                    Label4.Text = Language(207) & ":"
                    Label25.Text = Language(168) & ":"
                    Label27.Text = Language(166) & ":"
                    Speed_mod = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).speed
                    Heading_mod = P_positions(CInt(ListView1.Items(index).SubItems(0).Text)).heading
                Case 3  ' Tracks record
                    Lat_mod = T_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lat
                    Lon_mod = T_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lon
                    Elev_mod = T_positions(CInt(ListView1.Items(index).SubItems(0).Text)).alt
                    ' Track points have no name, so a label is built from the language text and
                    ' the row index. cdate2 is filled from rec_date.
                    cname = Language(171) & " (" & ListView1.Items(index).SubItems(0).Text & ")"
                    Label4.Text = Language(207) & ":"
                    Label25.Text = Language(168) & ":"
                    Label27.Text = Language(213) & ":"
                    Speed_mod = T_positions(CInt(ListView1.Items(index).SubItems(0).Text)).speed
                    cdate2 = TS_to_Date(T_positions(CInt(ListView1.Items(index).SubItems(0).Text)).rec_date, True)
                Case 4
                    Lat_mod = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lat
                    Lon_mod = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).lon
                    Elev_mod = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).alt
                    cname = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).name
                    retrieve_type = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    If retrieve_type = "" Then retrieve_type = "Routepoint"
                    retrieve_desc = R_positions(CInt(ListView1.Items(index).SubItems(0).Text)).desc
                    Add_Mod_type = 1
            End Select
        Next

        If index <> -1 Then
            Hide_All(False)
            Panel1.Visible = True
            Grey_panel_pic.Visible = True
            Label12.Text = Language(123)
            ' Datum_f picks the coordinate format used to fill the target boxes.
            If Datum_f = 0 Then
                Fill_Target(Lat_mod, Lon_mod)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Lat_mod, Lon_mod)
            Else
                Fill_Target_Deg(Lat_mod, Lon_mod)
            End If

            ' Elevation is held in metres and shown in feet for non-metric units. For example, 100
            ' m shows as 328.08 ft.
            If Unit = 0 Then
                TextBox9.Text = (Math.Round(Elev_mod, 2)).ToString
            Else
                TextBox9.Text = (Math.Round(Elev_mod * 3.2808399, 2)).ToString
            End If
            TextBox2.Text = cname
            Redraw_pos_box()
            If Unit = 0 Then Label13.Text = "m" Else Label13.Text = "ft"
            Label13.Visible = True
            Label12.Visible = True
            Label1.Visible = True
            Label2.Visible = True
            Label3.Visible = True
            Label4.Visible = True
            Label25.Visible = True
            Label27.Visible = True

            ' Selects the last Icon_type entry among 0..50 that equals the type. Empty entries are
            ' skipped, and if nothing matches the combo keeps its current selection.
            For i2 = 0 To 50
                If retrieve_type = Icon_type(i2) And Icon_type(i2) <> "" Then ComboBox4.SelectedIndex = i2
            Next

            ComboBox4.Visible = True
            TextBox12.Visible = True
            TextBox2.Visible = True
            TextBox12.Text = retrieve_desc
            ' Position and track records have no type or description: Label25/Label27 name their
            ' speed and heading or time, shown in Label26/Label28 in place of the boxes, as the
            ' list's detail screen shows them.
            If active_wp_type = 2 Or active_wp_type = 3 Then
                If Unit = 0 Then
                    ' Speed is held in km/h: it is divided by 1.6 for mph and by 1.852 for knots.
                    ' For example, 80 km/h shows as 50 mph.
                    Label26.Text = Round(Speed_mod, 2).ToString & " km/h"
                ElseIf Unit = 1 Then
                    Label26.Text = Round(Speed_mod / 1.6, 2).ToString & " mph"
                Else
                    Label26.Text = Round(Speed_mod / 1.852, 2).ToString & " knot"
                End If
                ' Position records show their heading in degrees, and track records show their
                ' timestamp.
                If active_wp_type = 2 Then Label28.Text = Round(Heading_mod, 2).ToString & "°" Else Label28.Text = cdate2
                ComboBox4.Visible = False : TextBox12.Visible = False
                Label26.Visible = True : Label28.Visible = True
            End If
            TextBox9.Visible = True
            OK_Add.Visible = True
            Cancel.Visible = True
            ' Marks the panel as editing an existing entry. m_index takes the array index of the
            ' last selected row.
            isModify = True
            m_index = CInt(ListView1.Items(index).SubItems(0).Text)
        End If

    End Sub

End Class
