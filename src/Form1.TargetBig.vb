' Renders a large compass-style target display and fills the target fields from a chosen waypoint.
' Display_Target_Big copies a base bitmap and computes bearing and distance from the current or
' averaged position to Target_Lat/Target_Lon. It then draws arrival time, altitude, speed, a tick
' ring rotated by the current heading, four cardinal marks and a red target dot, and shows the
' result in Compass_big. Target_LLon/Target_LLat and Your_Dir are shared form state that each
' redraw reads and then updates. The ListView handler reads the selected waypoint's coordinates
' and passes them to one of three Fill_Target formatters.
Imports GpsTools.OpenNETCF.WindowsCE
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Math
Imports System.IO.Directory

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Calculate distance direction from "
    ''' <summary>
    ''' Each call rebuilds the whole picture from Bitmap_original_target_big, so nothing drawn
    ''' earlier carries over; it ends by calling Direction_indication.
    ''' </summary>
    Private Sub Display_Target_Big()
        Dim Distance As Double
        Dim dist_num As String
        Dim dist_unit As String
        ' The previous offscreen bitmap is released before being replaced, since a new one is
        ' allocated on every redraw.
        If Not bitmap_offscreen_target Is Nothing Then
            bitmap_offscreen_target.Dispose()
        End If
        bitmap_offscreen_target = New Bitmap(Bitmap_original_target_big)
        Dim g As Graphics = System.Drawing.Graphics.FromImage(bitmap_offscreen_target)
        Dim l_font1 As New System.Drawing.Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
        Dim l_font2 As New System.Drawing.Font(FontFamily.GenericSansSerif, 14, FontStyle.Regular)
        Dim l_font3 As New System.Drawing.Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold)
        ' Averaging while moving slower than 2 selects Target_Mode 0; on the switch from 1 to 0
        ' the sample count, valid position and Dist are zeroed so averaging restarts from empty;
        ' any other case selects mode 1.
        If Averaging = 1 And GPS_Speed < 2 Then
            If Target_Mode = 1 Then
                Number_of_data = 0
                Pos_Lat_Valid = 0
                Pos_Lon_Valid = 0
                Pos_Alt_Valid = 0
                Dist = 0
            End If
            Target_Mode = 0 ' Target set
        Else
            Target_Mode = 1
        End If
        Try
            Dim myBrushDarkBlue As New SolidBrush(Color.DarkBlue)
            Dim myBrushRed As New SolidBrush(Color.Red)
            ' GPS_Fix is compared with the localized text Language(89); bearing and distance are
            ' computed only when that text does not match or averaged samples exist, and GPS is
            ' active. Otherwise Distance stays 0 and dist_num/dist_unit stay unset.
            If (GPS_Fix <> Language(89) Or Number_of_data > 0) And GPS_Active = True Then

                ' In mode 1, or with fewer than 3 averaged samples, the live fix is used;
                ' otherwise Pos_Lat_Valid/Pos_Lon_Valid keep the values already stored there.
                If Target_Mode = 1 Or Number_of_data < 3 Then
                    Pos_Lat_Valid = GPS_Lat
                    Pos_Lon_Valid = GPS_Lon

                End If

                ' -1000 is treated as "no last position yet", so the first usable fix seeds it.
                If Target_LLon = -1000 Then
                    Target_LLon = Pos_Lon_Valid
                    Target_LLat = Pos_Lat_Valid
                End If
                ' GPS_Direction is a String, so this assignment converts it to Short; Your_Dir
                ' later becomes the rotation base for the dial.
                Your_Dir = GPS_Direction

                ' Initial great-circle bearing from the position to the target, rounded to whole
                ' degrees: atan2(sin Δlon·cos latT, cos latP·sin latT − sin latP·cos latT·cos
                ' Δlon). Example: from (0,0) to (0,1) the numerator is sin 1° and the denominator
                ' 0, giving 90 (east).
                Target_Dir = CShort(Math.Round(Atan2((-1 * Sin(ToRadians(Pos_Lon_Valid - Target_Lon)) * Cos(ToRadians(Target_Lat))), (Cos(ToRadians(Pos_Lat_Valid)) * Sin(ToRadians(Target_Lat)) - Sin(ToRadians(Pos_Lat_Valid)) * Cos(ToRadians(Target_Lat)) * Cos(ToRadians(Pos_Lon_Valid - Target_Lon)))) * 180 / PI, 0))


                ' atan2 yields −180..180, so negatives are shifted up; e.g. due west, −90, becomes
                ' 270.
                If Target_Dir < 0 Then Target_Dir = 360 + Target_Dir

                Distance = Math.Abs(GPS_Distance(Pos_Lat_Valid, Pos_Lon_Valid, Target_Lat, Target_Lon)) ' distance ad meters

                ' Metric: below 1000 the raw value is shown with "m"; otherwise it is kilometres
                ' rounded to 2 decimals, e.g. 2345.6 becomes 2.35 km.
                If Unit = 0 Then
                    If Distance < 1000 Then
                        dist_unit = Distance.ToString + " m"
                        dist_num = Distance.ToString
                        dist_unit = "m"
                    Else
                        dist_unit = (Math.Round(Distance / 1000, 2)).ToString + " km"
                        dist_num = (Math.Round(Distance / 1000, 2)).ToString
                        dist_unit = "km"
                    End If

                ElseIf Unit = 1 Then
                    ' This branch treats Distance as feet, 5280 per mile; e.g. 7920 becomes 1.5
                    ' mile.
                    If Distance < 5280 Then
                        dist_unit = (Distance).ToString + " ft"
                        dist_num = Distance.ToString
                        dist_unit = "ft"
                    Else
                        dist_unit = Math.Round((Distance / 5280), 2).ToString + " mile"
                        dist_num = (Math.Round((Distance / 5280), 2)).ToString
                        dist_unit = "mile"
                    End If
                Else
                    ' Same as above with 6076 feet per nautical mile; e.g. 9114 becomes 1.5
                    ' n.mile.
                    If Distance < 6076 Then
                        dist_unit = (Distance).ToString + " ft"
                        dist_num = Distance.ToString
                        dist_unit = "ft"
                    Else
                        dist_unit = Math.Round((Distance / 6076), 2).ToString + " n.mile"
                        dist_num = (Math.Round((Distance / 6076), 2)).ToString
                        dist_unit = " n.mile"
                    End If
                End If
            End If

            g.DrawImage(Bitmap_original_target_big, 0, 0)

            ' Every coordinate and size is multiplied by is_PDA_VGA, so the layout is written once
            ' at base scale.
            g.DrawString(Way_Label, l_font3, myBrushDarkBlue, 15 * is_PDA_VGA, 15 * is_PDA_VGA)

            Dim text As String

            ' The arrival time divides distance by the mean of the current speed and Average_speed
            ' (both km/h; ÷ 3.6 gives m/s). Example: 36 km/h → 10 m/s, average 21.6 km/h → 6 m/s,
            ' mean 8 m/s. Then 4000 m / 8 = 500 s is added to local time.
            If Average_speed > 0 Then
                If Unit = 0 Then
                    text = Format(System.DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round((Distance / ((GPS_Speed / 3.6 + Average_speed / 3.6) / 2)), 0)), "HH:mm:ss")
                Else
                    ' For non-metric units Distance is in feet, so it is divided by 3.28083990 to
                    ' get metres before dividing by m/s; e.g. 3280.84 ft becomes 1000 m.
                    text = Format(System.DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round((Distance / 3.28083990 / ((GPS_Speed / 3.6 + Average_speed / 3.6) / 2)), 0)), "HH:mm:ss")
                End If
            ElseIf GPS_Speed > 0 Then
                If Unit = 0 Then
                    ' Without an average, only the current speed is used: 1000 m at 36 km/h (10
                    ' m/s) adds 100 s.
                    text = Format(System.DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round((Distance / (GPS_Speed / 3.6)), 0)), "HH:mm:ss")
                Else
                    text = Format(System.DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round((Distance / 3.28083990 / (GPS_Speed / 3.6)), 0)), "HH:mm:ss")
                End If
            Else
                ' A zero speed would divide by zero, so a placeholder is shown instead.
                text = "--:--:--"
            End If

            g.DrawString(text, l_font3, myBrushDarkBlue, 15 * is_PDA_VGA, 30 * is_PDA_VGA)

            Dim l_text1, l_text3 As String

            ' Altitude is taken as metres and converted to feet for the other units. The text is
            ' centred on x=120 by subtracting half its measured width, as the speed label below is
            ' too.
            If Unit = 0 Then
                l_text1 = Math.Round(GPS_Alt, 1).ToString + " m"
            Else
                l_text1 = Math.Round((GPS_Alt * 3.28083990), 1).ToString + " ft"
            End If
            g.DrawString(l_text1, l_font3, myBrushDarkBlue, 120 * is_PDA_VGA - String_width(l_text1, l_font3, g) / 2, 90 * is_PDA_VGA)
            If Unit = 0 Then
                l_text3 = Math.Round(GPS_Speed, 1).ToString + " km/h"
            ElseIf Unit = 1 Then
                ' Speed is in km/h: 1.6 approximates km per mile and 1.852 is km per nautical
                ' mile; e.g. 16 km/h shows 10 mph, 18.52 km/h shows 10 knot.
                l_text3 = Math.Round((GPS_Speed / 1.6), 1).ToString + " mph"
            Else
                l_text3 = Math.Round((GPS_Speed / (1.852)), 1).ToString + " knot"
            End If
            g.DrawString(l_text3, l_font3, myBrushDarkBlue, 120 * is_PDA_VGA - String_width(l_text3, l_font3, g) / 2, 160 * is_PDA_VGA)

            ' Draw direction indication
            Dim x, y As Integer
            Dim rad As Double
            Dim I As Object
            Dim points(3) As Point
            Dim base As Short

            ' Every dial angle is drawn as (angle − base), so the current heading sits at the top
            ' of the ring.
            base = Your_Dir
            Dim red_pen As New Pen(Color.Red), tick_pen As New Pen(Color.Black)
            ' There are 36 ticks, one every 10°, ending at radius 93 around centre (120,130). x
            ' adds sin and y subtracts cos because screen y grows downward. Multiples of 90 are
            ' red and start at radius 65, other multiples of 30 start at 70, and the rest start at
            ' 78.
            For I = 0 To 350 Step 10
                rad = ToRadians(I - base)
                If I Mod 30 = 0 Then
                    If I Mod 90 = 0 Then
                        g.DrawLine(red_pen, CInt(Math.Sin(rad) * 65 * is_PDA_VGA + 120 * is_PDA_VGA), CInt(130 * is_PDA_VGA - (Cos(rad) * 65 * is_PDA_VGA)), CInt((Math.Sin(rad) * 93 * is_PDA_VGA) + 120 * is_PDA_VGA), CInt((130 * is_PDA_VGA - (Cos(rad) * 93 * is_PDA_VGA))))
                    Else
                        g.DrawLine(tick_pen, CInt(Math.Sin(rad) * 70 * is_PDA_VGA + 120 * is_PDA_VGA), CInt(130 * is_PDA_VGA - (Cos(rad) * 70 * is_PDA_VGA)), CInt((Math.Sin(rad) * 93 * is_PDA_VGA) + 120 * is_PDA_VGA), CInt((130 * is_PDA_VGA - (Cos(rad) * 93 * is_PDA_VGA))))
                    End If
                Else
                    g.DrawLine(tick_pen, CInt(Math.Sin(rad) * 78 * is_PDA_VGA + 120 * is_PDA_VGA), CInt(130 * is_PDA_VGA - (Cos(rad) * 78 * is_PDA_VGA)), CInt((Math.Sin(rad) * 93 * is_PDA_VGA) + 120 * is_PDA_VGA), CInt((130 * is_PDA_VGA - (Cos(rad) * 93 * is_PDA_VGA))))
                End If
            Next
            red_pen.Dispose() : tick_pen.Dispose()

            ' draw the car north
            x = CInt((Math.Sin(ToRadians(-1 * base)) * 55 * is_PDA_VGA) + 120 * is_PDA_VGA)
            ' This mark sits at radius 55 at angle −base, where north falls on the rotated ring.
            ' The red quadrilateral has corners at radius 9, and three white strokes through
            ' points at 340°, 200°, 20° and 160° (radius 5) form a zigzag on it.
            y = CInt(130 * is_PDA_VGA - (Cos(ToRadians(-1 * base)) * 55 * is_PDA_VGA))
            points(0) = New Point(CInt(Math.Sin(ToRadians(base + 30)) * 9 * is_PDA_VGA + x), CInt(Math.Cos(ToRadians(base + 30)) * 9 * is_PDA_VGA + y))
            points(1) = New Point(CInt(Math.Sin(ToRadians(base + 150)) * 9 * is_PDA_VGA + x), CInt(Math.Cos(ToRadians(base + 150)) * 9 * is_PDA_VGA + y))
            points(2) = New Point(CInt(Math.Sin(ToRadians(base + 210)) * 9 * is_PDA_VGA + x), CInt(Math.Cos(ToRadians(base + 210)) * 9 * is_PDA_VGA + y))
            points(3) = New Point(CInt(Math.Sin(ToRadians(base + 330)) * 9 * is_PDA_VGA + x), CInt(Math.Cos(ToRadians(base + 330)) * 9 * is_PDA_VGA + y))

            g.FillPolygon(myBrushRed, points)
            g.DrawLine(New Pen(Color.White), CInt((Math.Sin(ToRadians(base + 340)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 340)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 200)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 200)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.White), CInt((Math.Sin(ToRadians(base + 200)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 200)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 20)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.White), CInt((Math.Sin(ToRadians(base + 20)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 160)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 160)) * 5 * is_PDA_VGA) + y))

            ' draw the engine center
            x = CInt((Math.Sin(ToRadians(-1 * base + 90)) * 55 * is_PDA_VGA) + 120 * is_PDA_VGA)
            ' Same radius 55, placed 90° clockwise from north on the rotated ring; four black
            ' strokes at radius 5 form its glyph.
            y = CInt(130 * is_PDA_VGA - (Cos(ToRadians(-1 * base + 90)) * 55 * is_PDA_VGA))

            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 110)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 110)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 250)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 250)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 290)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 290)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 250)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 250)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 70)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 70)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 110)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 110)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), x, y, CInt((Math.Sin(ToRadians(base + 180)) * 1.6 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 180)) * 1.6 * is_PDA_VGA) + y))

            ' draw the car center
            x = CInt((Math.Sin(ToRadians(-1 * base + 180)) * 55 * is_PDA_VGA) + 120 * is_PDA_VGA)
            ' Placed 180° from north; drawn with black strokes at radii 5, 4 and 2.
            y = CInt(130 * is_PDA_VGA - (Cos(ToRadians(-1 * base + 180)) * 55 * is_PDA_VGA))

            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 340)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 340)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 20)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 20)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 90)) * 2 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 90)) * 2 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 200)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 200)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 160)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 160)) * 5 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 200)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 200)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 270)) * 2 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 270)) * 2 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 270)) * 2 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 270)) * 2 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 90)) * 2 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 90)) * 2 * is_PDA_VGA) + y))

            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 340)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 340)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 325)) * 4 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 325)) * 4 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 145)) * 4 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 145)) * 4 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 160)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 160)) * 5 * is_PDA_VGA) + y))


            ' draw the left Wheel
            x = CInt((Math.Sin(ToRadians(-1 * base + 270)) * 55 * is_PDA_VGA) + 120 * is_PDA_VGA)
            ' Placed 270° from north; drawn with four black strokes meeting at the mark's centre.
            y = CInt(130 * is_PDA_VGA - (Cos(ToRadians(-1 * base + 270)) * 55 * is_PDA_VGA))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 340 + 90)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 340 + 90)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 220 + 90)) * 6 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 220 + 90)) * 6 * is_PDA_VGA) + y))
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 340 + 90)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 340 + 90)) * 5 * is_PDA_VGA) + y), x, y)
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 20 + 90)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20 + 90)) * 5 * is_PDA_VGA) + y), x, y)
            g.DrawLine(New Pen(Color.Black), CInt((Math.Sin(ToRadians(base + 20 + 90)) * 5 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 20 + 90)) * 5 * is_PDA_VGA) + y), CInt((Math.Sin(ToRadians(base + 140 + 90)) * 6 * is_PDA_VGA) + x), CInt((Math.Cos(ToRadians(base + 140 + 90)) * 6 * is_PDA_VGA) + y))
            ' The target dot lies at radius 103, outside the ticks, at Target_Dir − base. Using
            ' 115/125 instead of 120/130 shifts the 9-pixel box so the dot is roughly centred on
            ' that point. Example: heading 90 and bearing 90 put the dot at the top.
            g.FillEllipse(New SolidBrush(Color.Red), CInt(Math.Sin(ToRadians(-1 * base + Target_Dir)) * 103 * is_PDA_VGA + 115 * is_PDA_VGA), CInt((125 * is_PDA_VGA - (Cos(ToRadians(-1 * base + Target_Dir)) * 103 * is_PDA_VGA))), 9 * is_PDA_VGA, 9 * is_PDA_VGA)
            ' The position just used is stored as the last position for the next redraw.
            Target_LLon = Pos_Lon_Valid
            Target_LLat = Pos_Lat_Valid


            ' The same condition as the calculation above guarantees dist_num and dist_unit were
            ' assigned. The number is drawn bold at y=110 and the unit at y=130, both centred.
            If (GPS_Fix <> Language(89) Or Number_of_data > 0) And GPS_Active = True Then
                g.DrawString(dist_num, l_font1, myBrushDarkBlue, 120 * is_PDA_VGA - String_width(dist_num, l_font1, g) / 2, 110 * is_PDA_VGA)
                g.DrawString(dist_unit, l_font2, myBrushDarkBlue, 120 * is_PDA_VGA - String_width(dist_unit, l_font2, g) / 2, 130 * is_PDA_VGA)
            End If
        Catch ex As Exception
        Finally
            ' Finally also runs after the empty Catch swallows an error, so the graphics and fonts
            ' are released and whatever was drawn so far is still shown.
            g.Dispose() : l_font1.Dispose() : l_font2.Dispose() : l_font3.Dispose()
            Compass_big.Image = bitmap_offscreen_target
        End Try

        ' This runs outside the Try, after Compass_big has received the new image.
        Direction_indication()
    End Sub

#End Region

#Region "Listview manipulation"
    ''' <summary>
    ''' Copies the selected waypoint's coordinates into the target entry fields, formatted according
    ''' to Datum_f.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Dim SelectedIndexCollection As ListView.SelectedIndexCollection = ListView1.SelectedIndices
        Dim i As Integer = -1
        Dim name As String
        Dim alt, lat, lon As Double
        ' Column 0 text is parsed as an index into the array chosen by active_wp_type. With
        ' several items selected, each pass overwrites lat/lon/alt, so the last one wins.
        For Each i In SelectedIndexCollection

            Select Case active_wp_type
                Case 0
                    lat = M_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lat
                    lon = M_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lon
                    alt = M_positions(CInt(ListView1.Items(i).SubItems(0).Text)).alt
                    name = M_positions(CInt(ListView1.Items(i).SubItems(0).Text)).name

                Case 1
                    lat = G_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lat
                    lon = G_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lon
                    alt = G_positions(CInt(ListView1.Items(i).SubItems(0).Text)).alt
                    name = G_positions(CInt(ListView1.Items(i).SubItems(0).Text)).name

                Case 2
                    lat = P_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lat
                    lon = P_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lon
                    alt = P_positions(CInt(ListView1.Items(i).SubItems(0).Text)).alt
                    name = P_positions(CInt(ListView1.Items(i).SubItems(0).Text)).name
                Case 3
                    lat = T_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lat
                    lon = T_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lon
                    alt = T_positions(CInt(ListView1.Items(i).SubItems(0).Text)).alt
                    ' Type 3 entries get a name built from Language(171) and the index, not a
                    ' stored name.
                    name = Language(171) & " (" & ListView1.Items(i).SubItems(0).Text & ")"
                Case 4
                    lat = R_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lat
                    lon = R_positions(CInt(ListView1.Items(i).SubItems(0).Text)).lon
                    alt = R_positions(CInt(ListView1.Items(i).SubItems(0).Text)).alt
                    name = R_positions(CInt(ListView1.Items(i).SubItems(0).Text)).name
            End Select

        Next i

        ' An empty selection never assigns i, so it stays −1 and nothing changes. An
        ' active_wp_type outside 0–4 leaves lat and lon at 0.
        If Not (i = -1) Then
            ' The fields are filled only while TextBox3 is visible. Datum_f 0, 1 and any other
            ' value choose Fill_Target, Fill_Target_Short and Fill_Target_Deg respectively.
            If TextBox3.Visible Then
                If Datum_f = 0 Then
                    Fill_Target(lat, lon)


                ElseIf Datum_f = 1 Then
                    Fill_Target_Short(lat, lon)
                Else
                    Fill_Target_Deg(lat, lon)
                End If

            End If
        End If
    End Sub

#End Region

#Region "Var declaration"
    ''' <summary>
    ''' This is text, converted to Short when copied into Your_Dir on each redraw.
    ''' </summary>
    Public GPS_Direction As String
    Public Bitmap_original_target_big As System.Drawing.Bitmap
    ''' <summary>
    ''' 0 while averaging at low speed and 1 otherwise; the switch from 1 to 0 resets the averaging
    ''' state.
    ''' </summary>
    Public Target_Mode As Byte
    ''' <summary>
    ''' The last drawn position; −1000 marks it as unset until the first usable fix.
    ''' </summary>
    Public Target_LLon As Double
    Public Target_LLat As Double
    Public Your_Dir As Short
    ''' <summary>
    ''' Replaced and the previous one disposed on every redraw; the current one is shown by
    ''' Compass_big.
    ''' </summary>
    Public bitmap_offscreen_target As System.Drawing.Bitmap
#End Region
End Class
