Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Shared Function ToRadians(ByVal degrees As Double) As Double
        Return degrees * Math.PI / 180
    End Function

    ''' <summary>
    ''' Great-circle distance (haversine, R = 6371000 m) in metres, or in feet when Unit is not 0,
    ''' rounded to 2 decimals. Sqrt(a) is clamped to 1 so odd arguments still give a number.
    ''' </summary>
    Public Shared Function GPS_Distance(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        Dim a As Double = Math.Sin(ToRadians(lat2 - lat1) / 2) ^ 2 + Math.Cos(ToRadians(lat1)) * Math.Cos(ToRadians(lat2)) * Math.Sin(ToRadians(lon2 - lon1) / 2) ^ 2
        Dim d As Double = 2 * 6371000 * Math.Asin(Math.Min(1, Math.Sqrt(a)))
        If Unit <> 0 Then d = d * 3.2808399
        Return Math.Round(d, 2)
    End Function

    ''' <summary>
    ''' Seconds since 1970-01-01 UTC. Local times (Now) are turned to UTC first; GPS_UTC and parsed
    ''' text are taken as UTC already.
    ''' </summary>
    Public Shared Function Date_to_TS(ByVal d As Date) As Long
        If d.Kind = DateTimeKind.Local Then d = d.ToUniversalTime()
        Return (d.Ticks - New Date(1970, 1, 1).Ticks) \ TimeSpan.TicksPerSecond
    End Function

    ''' <summary>
    ''' "yyyy-MM-dd HH:mm:ss" for a Date_to_TS value, in local time when to_local is True. The one
    ''' space is where the date is split from the time (Form1.MapOpenAndTap.vb).
    ''' </summary>
    Public Shared Function TS_to_Date(ByVal ts As Long, ByVal to_local As Boolean) As String
        Dim d As Date = New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(ts)
        If to_local Then d = d.ToLocalTime()
        Return d.ToString("yyyy'-'MM'-'dd HH':'mm':'ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Turns a map-screen point about the centre of Map_Base by Map_rotate_angle degrees (heading up:
    ''' at 90 east goes to the top). De_Rotated_x/y turn it back.
    ''' </summary>
    Public Function Rotated_x(ByVal x As Double, ByVal y As Double) As Double
        Dim a As Double = ToRadians(Map_rotate_angle)
        Return Map_Base.Width / 2 + (x - Map_Base.Width / 2) * Math.Cos(a) + (y - Map_Base.Height / 2) * Math.Sin(a)
    End Function

    Public Function Rotated_y(ByVal x As Double, ByVal y As Double) As Double
        Dim a As Double = ToRadians(Map_rotate_angle)
        Return Map_Base.Height / 2 - (x - Map_Base.Width / 2) * Math.Sin(a) + (y - Map_Base.Height / 2) * Math.Cos(a)
    End Function

    Public Function De_Rotated_x(ByVal x As Double, ByVal y As Double) As Double
        Dim a As Double = ToRadians(Map_rotate_angle)
        Return Map_Base.Width / 2 + (x - Map_Base.Width / 2) * Math.Cos(a) - (y - Map_Base.Height / 2) * Math.Sin(a)
    End Function

    Public Function De_Rotated_y(ByVal x As Double, ByVal y As Double) As Double
        Dim a As Double = ToRadians(Map_rotate_angle)
        Return Map_Base.Height / 2 + (x - Map_Base.Width / 2) * Math.Sin(a) + (y - Map_Base.Height / 2) * Math.Cos(a)
    End Function

    ''' <summary>
    ''' Display forms of a coordinate; lat_lon 1 is latitude (N/S), 2 longitude (E/W); style is
    ''' always 0. They round as Fill_Target, Fill_Target_Short and Fill_Target_Deg do, once on the
    ''' total, so 59.999999 shows as 60°00'00.00".
    ''' </summary>
    Public Shared Function Long_Format(ByVal value As Double, ByVal lat_lon As Integer, ByVal style As Integer) As String
        Dim n As Long = CLng(Math.Round(Math.Abs(value) * 360000)) ' hundredths of a second
        Return Mid(If(lat_lon = 1, "NS", "EW"), If(value < 0, 2, 1), 1) & " " & (n \ 360000).ToString & "°" & ((n \ 6000) Mod 60).ToString("00") & "'" & ((n Mod 6000) / 100).ToString("00.00") & """"
    End Function

    Public Shared Function Short_Format(ByVal value As Double, ByVal lat_lon As Integer, ByVal style As Integer) As String
        Dim n As Long = CLng(Math.Round(Math.Abs(value) * 600000)) ' ten-thousandths of a minute
        Return Mid(If(lat_lon = 1, "NS", "EW"), If(value < 0, 2, 1), 1) & " " & (n \ 600000).ToString & "°" & ((n Mod 600000) / 10000).ToString("00.0000") & "'"
    End Function

    Public Shared Function Short_Format_Deg(ByVal value As Double, ByVal lat_lon As Integer, ByVal style As Integer) As String
        Return Mid(If(lat_lon = 1, "NS", "EW"), If(value < 0, 2, 1), 1) & " " & Math.Round(Math.Abs(value), 6).ToString("0.000000") & "°"
    End Function

    ''' <summary>
    ''' Fill the entry boxes, lat in TextBox3/4/5 and lon in TextBox8/7/6, as degrees, minutes and
    ''' seconds. The sign is a literal "-" on the degree box only, since "-0" must keep it.
    ''' </summary>
    Public Sub Fill_Target(ByVal lat As Double, ByVal lon As Double)
        Dim n As Long = CLng(Math.Round(Math.Abs(lat) * 360000))
        TextBox3.Text = If(lat < 0, "-", "") & (n \ 360000).ToString
        TextBox4.Text = ((n \ 6000) Mod 60).ToString
        TextBox5.Text = ((n Mod 6000) / 100).ToString
        n = CLng(Math.Round(Math.Abs(lon) * 360000))
        TextBox8.Text = If(lon < 0, "-", "") & (n \ 360000).ToString
        TextBox7.Text = ((n \ 6000) Mod 60).ToString
        TextBox6.Text = ((n Mod 6000) / 100).ToString
    End Sub

    ''' <summary>Degrees and decimal minutes; the seconds boxes hold 0.</summary>
    Public Sub Fill_Target_Short(ByVal lat As Double, ByVal lon As Double)
        Dim n As Long = CLng(Math.Round(Math.Abs(lat) * 600000))
        TextBox3.Text = If(lat < 0, "-", "") & (n \ 600000).ToString
        TextBox4.Text = ((n Mod 600000) / 10000).ToString
        TextBox5.Text = "0"
        n = CLng(Math.Round(Math.Abs(lon) * 600000))
        TextBox8.Text = If(lon < 0, "-", "") & (n \ 600000).ToString
        TextBox7.Text = ((n Mod 600000) / 10000).ToString
        TextBox6.Text = "0"
    End Sub

    ''' <summary>Decimal degrees; the minutes and seconds boxes hold 0.</summary>
    Public Sub Fill_Target_Deg(ByVal lat As Double, ByVal lon As Double)
        TextBox3.Text = If(lat < 0, "-", "") & Math.Round(Math.Abs(lat), 6).ToString("0.######")
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox8.Text = If(lon < 0, "-", "") & Math.Round(Math.Abs(lon), 6).ToString("0.######")
        TextBox7.Text = "0"
        TextBox6.Text = "0"
    End Sub

    ''' <summary>
    ''' Redraws the coordinates on screen after Datum_f changed: the entry boxes are read as
    ''' OK_Target_Click reads them and filled again in the new format, then the data screen, the
    ''' open position screen (MenuItem67, the one that shows Cancel_View) and the map are redrawn.
    ''' </summary>
    Public Sub Refresh_data()
        If TextBox3.Visible Then
            Try
                Dim box() As TextBox = {TextBox3, TextBox4, TextBox5, TextBox8, TextBox7, TextBox6}
                Dim v(5) As Double
                For i As Integer = 0 To 5
                    If box(i).Text.Trim <> "" Then v(i) = Convert.ToDouble(box(i).Text)
                Next
                Dim lat As Double = Math.Abs(v(0)) + Math.Abs(v(1)) / 60 + Math.Abs(v(2)) / 3600
                Dim lon As Double = Math.Abs(v(3)) + Math.Abs(v(4)) / 60 + Math.Abs(v(5)) / 3600
                If v(0) < 0 Or TextBox3.Text.Trim.StartsWith("-") Then lat = -1 * lat
                If v(3) < 0 Or TextBox8.Text.Trim.StartsWith("-") Then lon = -1 * lon
                If Datum_f = 0 Then
                    Fill_Target(lat, lon)
                ElseIf Datum_f = 1 Then
                    Fill_Target_Short(lat, lon)
                Else : Fill_Target_Deg(lat, lon)
                End If
                Redraw_pos_box()
            Catch ex As Exception
            End Try
        End If
        Display_Data()
        If Cancel_View.Visible Then MenuItem67_Click(Nothing, EventArgs.Empty)
        If Map_Base.Visible Then Display_Map()
    End Sub

    ''' <summary>The folder of BrabeNex.exe, without a trailing separator.</summary>
    Public Shared Function GetAppPath() As String
        Return IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Adds each calibrated map (.gmi) in targetDirectory and three folder levels below it to
    ''' Available_maps_* (0-based). The map name is line 11 of the .gmi (as Map_settings writes it)
    ''' or the image beside it with the same base name. Names already listed, unreadable folders
    ''' and bad files are skipped. The extent is worked out as Map_settings does; the scale is in
    ''' pixels per degree of longitude at Map_scale 1.
    ''' </summary>
    Public Sub ProcessDirectory(ByVal targetDirectory As String)
        Dim dirs As New ArrayList
        dirs.Add(targetDirectory)
        For level As Integer = 0 To 3
            Dim subdirs As New ArrayList
            For Each d As String In dirs
                Try
                    If level < 3 Then subdirs.AddRange(IO.Directory.GetDirectories(d))
                    For Each f As String In IO.Directory.GetFiles(d, "*.gmi")
                        Try
                            Dim s() As String = IO.File.ReadAllLines(f)
                            Dim name As String = ""
                            If s.Length > 10 Then name = s(10).Trim
                            If name = "" Then
                                For Each ext As String In New String() {".jpg", ".png", ".bmp", ".gif"}
                                    If IO.File.Exists(IO.Path.ChangeExtension(f, ext)) Then name = IO.Path.ChangeExtension(f, ext) : Exit For
                                Next
                            End If
                            Dim known As Boolean = (name = "") ' no image: left out like a listed name
                            For i As Integer = 0 To Available_maps_num - 1
                                If String.Compare(Available_maps_name(i), name, True) = 0 Then known = True
                            Next
                            Dim x1 As Integer = CInt(s(0)), y1 As Integer = CInt(s(1)), x2 As Integer = CInt(s(2)), y2 As Integer = CInt(s(3))
                            Dim lon1 As Double = CDbl(Replace(s(4), ".", Decimal_digit)), lat1 As Double = CDbl(Replace(s(5), ".", Decimal_digit))
                            Dim lon2 As Double = CDbl(Replace(s(6), ".", Decimal_digit)), lat2 As Double = CDbl(Replace(s(7), ".", Decimal_digit))
                            Dim w As Integer = CInt(s(8)), h As Integer = CInt(s(9))
                            If Not known And x1 <> x2 And y1 <> y2 And lon1 <> lon2 And lat1 <> lat2 Then
                                If w = 0 Or h = 0 Then
                                    Using img As Image = Image.FromFile(name)
                                        w = img.Width : h = img.Height
                                    End Using
                                End If
                                Dim sx As Double = Math.Abs(x1 - x2) / Math.Abs(lon1 - lon2)
                                Dim sy As Double = Math.Abs(y1 - y2) / Math.Abs(lat1 - lat2)
                                ReDim Preserve Available_maps_name(Available_maps_num)
                                ReDim Preserve Available_maps_lon_min(Available_maps_num)
                                ReDim Preserve Available_maps_lon_max(Available_maps_num)
                                ReDim Preserve Available_maps_lat_min(Available_maps_num)
                                ReDim Preserve Available_maps_lat_max(Available_maps_num)
                                ReDim Preserve Available_maps_scale(Available_maps_num)
                                Available_maps_name(Available_maps_num) = name
                                Available_maps_lon_min(Available_maps_num) = lon1 - x1 / sx
                                Available_maps_lon_max(Available_maps_num) = lon1 - x1 / sx + w / sx
                                Available_maps_lat_max(Available_maps_num) = lat1 + y1 / sy
                                Available_maps_lat_min(Available_maps_num) = lat1 + y1 / sy - h / sy
                                Available_maps_scale(Available_maps_num) = sx
                                Available_maps_num = Available_maps_num + 1
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                End Try
            Next
            dirs = subdirs
        Next
    End Sub

End Class
