' Computes and draws the route computer panel, logs NMEA sentences to a file, probes serial ports
' for a GPS, and loads and saves tracks and routes. It shares form state throughout: R_positions
' up to r_max holds the route and T_positions up to t_max holds the track, both used from index 1.
' Unit selects the distance scale, and the GPS_* fields hold the live fix. Loading a .trk file
' reads semicolon-separated lines, appends track points, and thins route points as they arrive;
' .gpx files go to the parse routines instead. Port probing is a chain of one-shot Timer7 ticks,
' each opening the next port at 4800 baud, with MenuItem139 starting the chain.
Imports System.Threading
Imports GpsToolsNETcf.Common
Imports GpsToolsNETcf.NavCore
Imports System.IO
Imports System.Data.SqlTypes
Imports GpsToolsNETcf
Imports System.Data.SqlClient
Imports Microsoft.WindowsCE.Forms
Imports System.Media


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Timer6_Tick clears entries 1 through 12 of both arrays, so each needs an upper bound of at
    ''' least 12.
    ''' </summary>
    Public GPS_SV_ID() As String
    Public GPS_SV_SNR() As String

    ''' <summary>
    ''' Display_rc copies this background fresh on every redraw, so text from earlier calls never
    ''' builds up on it.
    ''' </summary>
    Public Bitmap_original_tc As Bitmap
    ' Unit = 0 = km, 1 = miles, 2 = Knots
    Public bitmap_offscreen_tc As Bitmap

    ''' <summary>
    ''' MenuItem138 sets this, and NMEA_logging appends to it only while NMEA_active is set and the
    ''' name is not blank.
    ''' </summary>
    Public nmea_log_filename As String
    ''' <summary>
    ''' The port now being probed runs from 1 to 10; when Timer7_Tick raises it to 11, the search
    ''' stops.
    ''' </summary>
    Public probe_port As Byte
    ''' <summary>
    ''' Timer7_Tick sets this to True when a probed port has delivered sentences; MenuItem139 clears
    ''' it when a probe starts.
    ''' </summary>
    Public p_found As Boolean

    ''' <summary>
    ''' MenuItem9 through MenuItem16 stand for ports 1 to 8 in order; Timer7_Tick checks the one
    ''' that matches Port.
    ''' </summary>
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Builds four strings (speed, route length, distance left and arrival time), then draws them
    ''' with their labels on a copy of Bitmap_original_tc and shows it in Grey_panel_pic.
    ''' </summary>
    Public Sub Display_rc()
        Dim Ext_Pen1 As System.Drawing.SolidBrush
        Dim C_Font1 As Font
        Dim Ext_Pen3 As System.Drawing.SolidBrush
        Dim C_Font2 As Font
        Dim target_distance As Double
        Dim gr As Graphics
        Dim tot_distance As Double
        Dim route_distance As Double
        ' These hold strings and are turned back with CStr only when drawn.
        Dim arrival_time As Object
        Dim route_lgt As Object
        Dim tot_lgt As Object
        Dim act_speed As Object
        ' Timer6_Tick assigns this same text to GPS_Fix, so once it fires the speed reads zero
        ' instead of the last value.
        If GPS_Fix <> Language(89) Then

            ' GPS_Speed is in km/h, since Unit 0 shows it unchanged; for example, 16 km/h shows as
            ' 10 mph and 18.52 km/h shows as 10 knot.
            If Unit = 0 Then
                act_speed = Math.Round(GPS_Speed, 1).ToString + " km/h"

            ElseIf Unit = 1 Then
                act_speed = Math.Round(GPS_Speed / 1.6, 1).ToString + " mph"

            Else
                act_speed = Math.Round(GPS_Speed / 1.852, 1).ToString + " knot"

            End If

        Else
            If Unit = 0 Then
                act_speed = "0 km/h"

            ElseIf Unit = 1 Then
                act_speed = "0 mph"

            Else
                act_speed = "0 knot"

            End If

        End If

        Dim r As Integer
        Dim a1 As Integer
        Dim r2 As Integer
        Dim a2 As Integer
        ' Sums the legs between consecutive points 1 to r_max, so three points give legs 1-2 and
        ' 2-3; with r_max of 0 or 1 there is no leg and the length is 0.
        If r_max > 1 Then
            route_distance = 0
            For r = 1 To r_max - 1
                a1 = r + 1
                route_distance = route_distance + GPS_Distance(R_positions(r).lat, R_positions(r).lon, R_positions(a1).lat, R_positions(a1).lon)
            Next
        Else
            route_distance = 0
        End If

        ' Under Unit 0 the distance is in meters and switches to km at 1000. Under Units 1 and 2
        ' it is in feet and switches at 5280 or 6076, so 7920 ft shows as 1.5 mile.
        If Unit = 0 Then
            If route_distance < 1000 Then
                route_lgt = Math.Round(route_distance, 2).ToString + " m"
            Else
                route_lgt = Math.Round(route_distance / 1000, 2).ToString + " km"
            End If
        ElseIf Unit = 1 Then
            If route_distance < 5280 Then
                route_lgt = Math.Round(route_distance, 2).ToString + " ft"
            Else
                route_lgt = Math.Round(route_distance / 5280, 2).ToString + " mile"
            End If
        Else
            If route_distance < 6076 Then
                route_lgt = Math.Round(route_distance, 2).ToString + " ft"
            Else
                route_lgt = Math.Round(route_distance / 6076, 2).ToString + " n.mile"
            End If
        End If

        ' This is the distance from the current fix to the current target; it is also added to the
        ' remaining legs below.
        target_distance = Math.Abs(GPS_Distance(GPS_Lat, GPS_Lon, Target_Lat, Target_Lon))
        ' The distance left is shown only while following a route (Target_type 2) with a target
        ' point and valid data. It is the legs from Map_target_id to the last point plus the way
        ' to the target; with target 3 of 5, that is legs 3-4 and 4-5 plus target_distance.
        If Target_type = 2 And Map_target_id > 0 And GPS_Valid_Data > 0 Then
            tot_distance = 0
            For r2 = Map_target_id To r_max - 1
                a2 = r2 + 1
                tot_distance = tot_distance + GPS_Distance(R_positions(r2).lat, R_positions(r2).lon, R_positions(a2).lat, R_positions(a2).lon)
            Next
            tot_distance = tot_distance + target_distance
        Else
            tot_distance = 0
        End If

        If Unit = 0 Then
            If tot_distance < 1000 Then
                tot_lgt = Math.Round(tot_distance, 2).ToString + " m"
            Else
                tot_lgt = Math.Round(tot_distance / 1000, 2).ToString + " km"
            End If
        ElseIf Unit = 1 Then
            If tot_distance < 5280 Then
                tot_lgt = Math.Round(tot_distance, 2).ToString + " ft"
            Else
                tot_lgt = Math.Round(tot_distance / 5280, 2).ToString + " mile"
            End If
        Else
            If tot_distance < 6076 Then
                tot_lgt = Math.Round(tot_distance, 2).ToString + " ft"
            Else
                tot_lgt = Math.Round(tot_distance / 6076, 2).ToString + " n.mile"
            End If
        End If

        ' The mean of current and average speed is used when an average exists; otherwise the
        ' current speed alone is used. When both are zero, or there is no route target, dashes are
        ' shown and no division by zero can happen.
        If Average_speed > 0 And GPS_Valid_Data > 0 And Target_type = 2 And Map_target_id > 0 Then
            If Unit = 0 Then
                ' The speed used for the arrival time is the mean of the current speed and the
                ' track average, both km/h turned to m/s. For example, 36 km/h is 10 m/s; with an
                ' average of 21.6 km/h (6 m/s) the mean is 8 m/s, so 4800 m remaining gives 600 s
                ' and an arrival 10 minutes from now.
                arrival_time = Format(DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round(tot_distance / ((GPS_Speed / 3.6 + Average_speed / 3.6) / 2), 0)), "HH:mm:ss")
            Else
                ' Feet are divided by 3.2808399 to get meters before dividing by m/s. For example,
                ' 6561.68 ft is 2000 m, which at a mean of 10 m/s gives an arrival 200 s from now.
                arrival_time = Format(DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round(tot_distance / 3.2808399 / ((GPS_Speed / 3.6 + Average_speed / 3.6) / 2), 0)), "HH:mm:ss")
            End If
        ElseIf GPS_Speed > 0 And GPS_Valid_Data > 0 And Target_type = 2 And Map_target_id > 0 Then
            If Unit = 0 Then
                ' Uses only the current speed: 1800 m at 36 km/h (10 m/s) gives 180 s, so the
                ' arrival shows 3 minutes from now.
                arrival_time = Format(DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round(tot_distance / (GPS_Speed / 3.6), 0)), "HH:mm:ss")
            Else
                arrival_time = Format(DateTime.UtcNow.ToLocalTime.AddSeconds(Math.Round(tot_distance / 3.2808399 / (GPS_Speed / 3.6), 0)), "HH:mm:ss")
            End If
        Else
            arrival_time = "--:--:--"
        End If

        ' The previous frame is released before it is replaced, so each redraw does not leave a
        ' bitmap behind.
        If Not bitmap_offscreen_tc Is Nothing Then
            bitmap_offscreen_tc.Dispose()
        End If
        bitmap_offscreen_tc = New Bitmap(Bitmap_original_tc)
        gr = Graphics.FromImage(bitmap_offscreen_tc)
        C_Font1 = New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)
        C_Font2 = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold)
        Ext_Pen1 = New System.Drawing.SolidBrush(System.Drawing.Color.DarkBlue)
        Ext_Pen3 = New System.Drawing.SolidBrush(System.Drawing.Color.LightSteelBlue)
        ' The light rectangle spans y 95 to 230, behind the lower three rows only. Every
        ' coordinate is multiplied by is_PDA_VGA, so all drawing scales together.
        gr.FillRectangle(Ext_Pen3, 15 * is_PDA_VGA, 95 * is_PDA_VGA, 210 * is_PDA_VGA, 135 * is_PDA_VGA)
        ' Each label sits at a row's y, and its value is drawn 11 units lower in the 16-point
        ' font.
        gr.DrawString(Language(168) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 50 * is_PDA_VGA)
        gr.DrawString(Language(203) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 100 * is_PDA_VGA)
        gr.DrawString(Language(234) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 145 * is_PDA_VGA)
        gr.DrawString(Language(233) & ":", C_Font2, Ext_Pen1, 20 * is_PDA_VGA, 190 * is_PDA_VGA)
        gr.DrawString(CStr(act_speed), C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 61 * is_PDA_VGA)
        gr.DrawString(CStr(route_lgt), C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 111 * is_PDA_VGA)
        gr.DrawString(CStr(tot_lgt), C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 156 * is_PDA_VGA)
        gr.DrawString(CStr(arrival_time), C_Font1, Ext_Pen1, 55 * is_PDA_VGA, 201 * is_PDA_VGA)
        ' The image is set before the Graphics is disposed; the bitmap itself stays alive until
        ' the next call disposes it.
        Grey_panel_pic.Image = bitmap_offscreen_tc
        gr.Dispose()
        C_Font1.Dispose()
        C_Font2.Dispose()
        Ext_Pen1.Dispose()
        Ext_Pen3.Dispose()

    End Sub

    ''' <summary>
    ''' Marks the fix as lost and blanks satellite slots 1 to 12, refreshes the display, then
    ''' disables itself, so it acts once each time it is enabled.
    ''' </summary>
    Private Sub Timer6_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer6.Tick
        Dim i As Integer
        GPS_Fix = Language(89)
        For i = 1 To 12
            GPS_SV_ID(i) = ""
            GPS_SV_SNR(i) = ""
        Next
        Display_Data()
        Me.Timer6.Enabled = False
    End Sub

    ''' <summary>
    ''' When a file is chosen, logging is switched on: the replay file name is cleared, NMEA_active
    ''' is set, and MenuItem173 becomes an enabled Stop item.
    ''' </summary>
    Private Sub MenuItem138_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem138.Click

        If Me.SaveFileDialog5.ShowDialog() = DialogResult.OK Then
            Me.nmea_log_filename = Me.SaveFileDialog5.FileName
            Me.nmea_replay_filename = ""
            Me.NMEA_active = True
            MsgBox("NMEA " & Language(245) & ": " & Language(20))
            Me.MenuItem173.Text = "Stop"
            Me.MenuItem173.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Opens the file in append mode for each sentence and closes it again, so each line is on disk
    ''' once the call returns. A "$" is put before the text. Any write error is swallowed, which
    ''' loses only that line.
    ''' </summary>
    Sub NMEA_logging(ByVal GPS_sent As String)
        If Me.nmea_log_filename.Trim <> "" And Me.NMEA_active Then
            Try


                Dim log_writer As System.IO.StreamWriter = New System.IO.StreamWriter(nmea_log_filename, True)
                ' Write the Log file
                log_writer.WriteLine("$" & GPS_sent)

                log_writer.Close()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Starts the port search: stops reading and shows the Start button, opens port 1 at 4800 baud,
    ''' shows an empty progress bar, then arms Timer7 to judge the result.
    ''' </summary>
    Private Sub MenuItem139_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem139.Click
        p_found = False
        probe_port = 1
        Me.GPS_StopRead()
        Me.Start_butt.Visible = True
        Me.Stop_butt.Visible = False

        Me.Port = probe_port
        Me.objParser.ComPort = Me.Port
        Me.objParser.BaudRate = "4800"
        ' A failure to open the port is ignored; that port then delivers nothing, and the next
        ' Timer7 tick moves on.
        Try
            Me.objParser.PortEnabled = True
        Catch ex As Exception

        End Try
        Me.ProgressBar2.Value = 0
        Me.ProgressBar2.Visible = True

        Me.Timer7.Enabled = True


    End Sub

    ''' <summary>
    ''' Disables itself first, so each tick judges exactly one port; it is re-armed only when
    ''' another port is tried.
    ''' </summary>
    Private Sub Timer7_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer7.Tick
        Me.Timer7.Enabled = False
        ' A port counts as found when either GPRMC_poi or GPGGA_poi is above -1 by the time the
        ' tick fires.
        If GPRMC_poi > -1 Or GPGGA_poi > -1 Then

            p_found = True
            Me.ProgressBar2.Visible = False
            GPS_StopRead()
            Me.MenuItem9.Checked = False
            Me.MenuItem10.Checked = False
            Me.MenuItem11.Checked = False
            Me.MenuItem12.Checked = False
            Me.MenuItem13.Checked = False
            Me.MenuItem14.Checked = False
            Me.MenuItem15.Checked = False
            Me.MenuItem16.Checked = False
            ' Only ports 1 to 8 have a menu item, so a GPS found on port 9 or 10 leaves every port
            ' item unchecked.
            If Port = 1 Then
                Me.MenuItem9.Checked = True
            End If
            If Port = 2 Then
                Me.MenuItem10.Checked = True
            End If
            If Port = 3 Then
                Me.MenuItem11.Checked = True
            End If
            If Port = 4 Then
                Me.MenuItem12.Checked = True
            End If
            If Port = 5 Then
                Me.MenuItem13.Checked = True
            End If
            If Port = 6 Then
                Me.MenuItem14.Checked = True
            End If
            If Port = 7 Then
                Me.MenuItem15.Checked = True
            End If
            If Port = 8 Then
                Me.MenuItem16.Checked = True
            End If
            ' The baud rate found is always 4800, since that is the only rate the probe tries, and
            ' MenuItem18 is checked to match.
            Me.BRate = "4800"

            Me.MenuItem18.Checked = True
            ' probe_port equals Port here, since every probe step assigns one to the other.
            MsgBox(Language(235) & probe_port.ToString & ".", MsgBoxStyle.Information, Language(236))
        Else

            ' probe_port runs from 1 to 10, so the bar reaches 100 after the tenth port fails.
            Me.ProgressBar2.Value = (probe_port * 10)
            probe_port = probe_port + 1

            ' All ten ports have failed: the search stops and the port setting falls back to 1
            ' with its menu item checked.
            If probe_port = 11 Then
                Me.ProgressBar2.Visible = False
                GPS_StopRead()
                MsgBox(Language(237), MsgBoxStyle.Information, Language(238))
                Me.MenuItem9.Checked = True
                Me.MenuItem10.Checked = False

                Me.MenuItem11.Checked = False
                Me.MenuItem12.Checked = False
                Me.MenuItem13.Checked = False
                Me.MenuItem14.Checked = False
                Me.MenuItem15.Checked = False
                Me.MenuItem16.Checked = False
                Port = 1

            Else
                ' Closes the port that failed before opening the next, and re-arms the timer; the
                ' timer interval is how long each port gets.
                GPS_StopRead()

                Me.Port = probe_port

                Me.objParser.ComPort = Me.Port
                Me.objParser.BaudRate = "4800"
                Try
                    Me.objParser.PortEnabled = True
                Catch ex As Exception

                End Try

                Me.Timer7.Enabled = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the waypoint list panel for list type 1. When that type is already active, the list is
    ''' only sized and shown here; otherwise only the two combo boxes are set, to type 1 and the
    ''' current subtype.
    ''' </summary>
    Private Sub MenuItem140_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem140.Click

        Get_pos_in_progress = False
        Me.Hide_All(False)
        Me.Panel1.Visible = True
        Me.Grey_panel_pic.Visible = True
        Me.Label12.Visible = True
        Me.Cancel_Save.Visible = True
        Me.Find_butt.Visible = True
        Me.Locate_butt.Visible = True
        ' These are base values; they are multiplied by is_PDA_VGA wherever they are applied to
        ' the list.
        Me.l_height = 152
        Me.l_top = 47
        Me.OK_View.Visible = True
        If Me.active_wp_type <> 1 Then
            Me.active_wp_type = 1
            Me.ComboBox2.SelectedIndex = Me.active_wp_type
            Me.ComboBox3.SelectedIndex = Me.active_wp_subtype
        Else


            Me.ListView1.Height = Me.l_height * is_PDA_VGA
            Me.ListView1.Top = Me.l_top * is_PDA_VGA
            Me.ListView1.Visible = True

        End If
        Me.ComboBox2.Visible = True
        Me.ComboBox3.Visible = True

    End Sub

    ''' <summary>
    ''' Imports waypoints from a GPX file. The stored waypoints are parsed first, and only once,
    ''' because of is_waypoints_loaded, so the new file adds to them rather than standing alone.
    ''' </summary>
    Private Sub MenuItem151_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem151.Click

        If Me.OpenFileDialog5.ShowDialog() = DialogResult.OK Then
            If Not Me.is_waypoints_loaded Then
                Parse_My_waypoints_from_gpx(Me.ProgressBar1)
                Me.is_waypoints_loaded = True


            End If
            Append_My_waypoints_from_gpx(Me.ProgressBar1, Me.OpenFileDialog5.FileName)
            ' Write_wp_to_gpx is called with an empty name and 1 right after the append, before
            ' any list or map refresh.
            Write_wp_to_gpx("", 1)

            If Me.active_wp_type = 0 Then

                ' ListView1_upload runs only when list type 0 is shown, and the list gets back the
                ' visibility it had before the upload.
                Dim is_listview_visible As Boolean
                is_listview_visible = Me.ListView1.Visible
                Me.ListView1_upload()
                Me.ListView1.Visible = is_listview_visible

            End If
            ' The map is redrawn only when it is on screen, so the new waypoints appear at once.
            If Me.Map_Base.Visible Then
                Me.Display_Map()
            End If


        End If
    End Sub

    Private Sub MenuItem158_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem158.Click

        Dim T_line() As String
        Dim Tr_data As String
        If Me.OpenFileDialog3.ShowDialog() = DialogResult.OK Then

            If Me.OpenFileDialog3.FileName.ToLower.EndsWith("trk") = True Then
                track_loaded_as_auto = False
                Dim sr As System.IO.StreamReader = Nothing
                Try
                    sr = New System.IO.StreamReader(Me.OpenFileDialog3.FileName)
                    ' The first line is always skipped, and the second one too if the first
                    ' contains "GPS". "Auto" in that header marks the track so it is not offered
                    ' for simplification. In an empty file ReadLine returns Nothing and IndexOf
                    ' throws, so nothing is loaded and the error is shown.
                    Tr_data = sr.ReadLine
                    If Tr_data.IndexOf("GPS") > -1 Then
                        If Tr_data.IndexOf("Auto") > -1 Then
                            track_loaded_as_auto = True
                        End If
                        Tr_data = sr.ReadLine
                    End If
                    Do
                        Tr_data = sr.ReadLine
                        If Not Tr_data Is Nothing Then
                            T_line = Tr_data.Split(Chr(59))
                            ' Growth is one slot at a time. For example, with Track_dim_max 100
                            ' and t_max 99, the upper bound becomes 101, Track_dim_max becomes
                            ' 101, and t_max moves to 100.
                            If Me.t_max = Me.Track_dim_max - 1 Then
                                ReDim Preserve Me.T_positions(Me.Track_dim_max + 1)
                                Me.Track_dim_max = Me.Track_dim_max + 1
                            End If
                            Me.t_max = Me.t_max + 1
                            Me.T_positions(Me.t_max).lat = Convert.ToDouble(T_line(0).Replace(".", Form1.Decimal_digit))

                            Me.T_positions(Me.t_max).lon = Convert.ToDouble(T_line(1).Replace(".", Form1.Decimal_digit))

                            Me.T_positions(Me.t_max).alt = Convert.ToDouble(T_line(2).Replace(".", Form1.Decimal_digit))

                            Me.T_positions(Me.t_max).speed = Convert.ToDouble(T_line(3).Replace(".", Form1.Decimal_digit))
                            ' The date is first read as a whole-number timestamp; if that fails,
                            ' it is parsed as date text and converted by Date_to_TS. If both fail,
                            ' the outer Catch ends the load.
                            Try
                                Me.T_positions(Me.t_max).rec_date = Convert.ToInt64(T_line(4))
                            Catch ex4 As Exception
                                Me.T_positions(Me.t_max).rec_date = Date_to_TS(Convert.ToDateTime(T_line(4)))

                            End Try
                        End If


                    Loop Until Tr_data Is Nothing

                    sr.Close()
                    If Me.active_wp_type = 3 Then

                        Dim is_listview_visible As Boolean
                        is_listview_visible = Me.ListView1.Visible
                        Me.ListView1_upload()
                        Me.ListView1.Visible = is_listview_visible

                    End If
                Catch ex As Exception
                    ' The slot of the line that failed holds no whole point, so it is dropped.
                    If Not Tr_data Is Nothing Then Me.t_max = Me.t_max - 1
                    If Not sr Is Nothing Then sr.Close()
                    MsgBox(ex.Message)
                End Try


            End If
            ' GPX tracks go to Parse_trackpoints_from_gpx with 1; a name cannot match both
            ' endings, so only one loader runs.
            If Me.OpenFileDialog3.FileName.ToLower.EndsWith("gpx") Then
                Parse_trackpoints_from_gpx(ProgressBar2, Me.OpenFileDialog3.FileName, 1)
                If Me.active_wp_type = 3 Then

                    Dim is_listview_visible As Boolean
                    is_listview_visible = Me.ListView1.Visible
                    Me.ListView1_upload()
                    Me.ListView1.Visible = is_listview_visible

                End If
            End If
            ' Simplification is offered only for more than two points, a track not marked Auto,
            ' and a Tr_interval of 0.
            If t_max > 2 And Not Me.track_loaded_as_auto And Me.Tr_interval = 0 Then
                Dim simpl_track As MsgBoxResult
                simpl_track = MsgBox(Language(225), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Language(115))
                If simpl_track = MsgBoxResult.Yes Then
                    Track_simplify()
                End If

            End If
            ' These steps run after any chosen file, even one that failed or had neither ending.
            ' Length and average speed are recomputed, the map is redrawn when visible, and the
            ' track computer is redrawn when Label14 shows its title.
            Track_Length_Calc()
            Average_Speed_Calc()
            If Me.Map_Base.Visible Then
                Me.Display_Map()
            End If
            If Me.Label14.Text = Language(50) + " " + Language(200) Then
                Me.Display_tc()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads a route and, unlike the track loader, replaces the old one once the user confirms.
    ''' Target_type is reset to 0, so Display_rc stops showing distance left and arrival until a
    ''' route target is set again.
    ''' </summary>
    Private Sub MenuItem145_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem145.Click
        Dim R_line() As String
        Dim Tr_data As String
        If Me.OpenFileDialog6.ShowDialog() = DialogResult.OK Then


            Dim answer As MsgBoxResult
            answer = MsgBox(Language(221), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Language(115))
            If answer = MsgBoxResult.Yes Then

                Me.r_max = 0
                Me.Target_type = 0
                ' The .trk reader skips the header the same way as the track loader, but ignores
                ' any "Auto" mark.
                If Me.OpenFileDialog6.FileName.ToLower.EndsWith("trk") = True Then

                    Dim sr As System.IO.StreamReader = Nothing
                    Try
                        sr = New System.IO.StreamReader(Me.OpenFileDialog6.FileName)
                        Tr_data = sr.ReadLine
                        If Tr_data.IndexOf("GPS") > -1 Then
                            Tr_data = sr.ReadLine
                        End If
                        Do
                            Tr_data = sr.ReadLine
                            If Not Tr_data Is Nothing Then
                                R_line = Tr_data.Split(Chr(59))
                                Dim brng1 As Double
                                Dim brng2 As Double
                                Dim x_dist As Double
                                ' Thinning starts only once three points are stored, so points 1
                                ' to 3 always go in unchecked. From then on, each new line decides
                                ' whether point r_max-1 survives, using legs r_max-2 to r_max-1
                                ' and r_max-1 to r_max. Point 1 is never removed.
                                If r_max > 2 Then
                                    ' Atan2 of these terms gives the bearing of the leg from the
                                    ' first point to the second, in radians from -pi to pi; it is
                                    ' turned to whole degrees below.
                                    brng1 = Math.Atan2(-1 * Math.Sin(ToRadians(Me.R_positions(r_max - 2).lon - Me.R_positions(r_max - 1).lon)) * Math.Cos(ToRadians(Me.R_positions(r_max - 1).lat)), Math.Cos(ToRadians(Me.R_positions(r_max - 2).lat)) * Math.Sin(ToRadians(Me.R_positions(r_max - 1).lat)) - Math.Sin(ToRadians(Me.R_positions(r_max - 2).lat)) * Math.Cos(ToRadians(Me.R_positions(r_max - 1).lat)) * Math.Cos(ToRadians(Me.R_positions(r_max - 2).lon - Me.R_positions(r_max - 1).lon)))

                                    brng1 = Math.Round((brng1 * 180 / Math.PI), 0)

                                    brng2 = Math.Atan2(-1 * Math.Sin(ToRadians(Me.R_positions(r_max - 1).lon - Me.R_positions(r_max).lon)) * Math.Cos(ToRadians(Me.R_positions(r_max).lat)), Math.Cos(ToRadians(Me.R_positions(r_max - 1).lat)) * Math.Sin(ToRadians(Me.R_positions(r_max).lat)) - Math.Sin(ToRadians(Me.R_positions(r_max - 1).lat)) * Math.Cos(ToRadians(Me.R_positions(r_max).lat)) * Math.Cos(ToRadians(Me.R_positions(r_max - 1).lon - Me.R_positions(r_max).lon)))

                                    ' A leg heading due east gives 90 and one heading due south
                                    ' gives 180; a turn from 90 to 100 is 10 degrees, under the 15
                                    ' limit.
                                    brng2 = Math.Round((brng2 * 180 / Math.PI), 0)
                                    x_dist = GPS_Distance(Me.R_positions(r_max - 2).lat, Me.R_positions(r_max - 2).lon, Me.R_positions(r_max - 1).lat, Me.R_positions(r_max - 1).lon)
                                    If Unit <> 0 Then
                                        ' Under Units 1 and 2 the distance comes back in feet.
                                        ' Dividing by 3.2808399 brings it to meters before the 25
                                        ' threshold, so 82 ft becomes about 25 m.
                                        x_dist = x_dist / 3.2808399
                                    End If

                                    ' Drop the middle point r_max-1 when the two legs meeting
                                    ' there turn by less than 15 degrees (around the circle, so
                                    ' 179 and -179 are 2 apart) and its speed differs from the
                                    ' point before by less than 25, or when the leg into
                                    ' it is shorter than 25. Point r_max is copied over it and
                                    ' r_max is not advanced, so the incoming line is then stored
                                    ' in slot r_max.
                                    If (Math.Abs(Math.IEEERemainder(brng1 - brng2, 360)) < 15 And Math.Abs(Me.R_positions(r_max - 2).speed - Me.R_positions(r_max - 1).speed) < 25) Or x_dist < 25 Then

                                        ' After the copy, slot r_max holds a duplicate that the
                                        ' incoming line overwrites below. The moved point's name
                                        ' is renumbered to its new index.
                                        Me.R_positions(r_max - 1) = Me.R_positions(r_max)
                                        Me.R_positions(r_max - 1).name = Language(171) & " (" + (r_max - 1).ToString + ")"
                                    Else
                                        ' The route array grows one slot at a time, as the track
                                        ' array does, before r_max advances.
                                        If Me.r_max = Me.R_dim_max - 1 Then
                                            ReDim Preserve Me.R_positions(Me.R_dim_max + 1)
                                            Me.R_dim_max = Me.R_dim_max + 1


                                        End If
                                        Me.r_max = Me.r_max + 1


                                    End If

                                Else

                                    If Me.r_max = Me.R_dim_max - 1 Then
                                        ReDim Preserve Me.R_positions(Me.R_dim_max + 1)
                                        Me.R_dim_max = Me.R_dim_max + 1


                                    End If
                                    Me.r_max = Me.r_max + 1


                                End If

                                Me.R_positions(Me.r_max).lat = Convert.ToDouble(R_line(0).Replace(".", Form1.Decimal_digit))

                                Me.R_positions(Me.r_max).lon = Convert.ToDouble(R_line(1).Replace(".", Form1.Decimal_digit))

                                Me.R_positions(Me.r_max).alt = Convert.ToDouble(R_line(2).Replace(".", Form1.Decimal_digit))

                                Me.R_positions(Me.r_max).speed = Convert.ToDouble(R_line(3).Replace(".", Form1.Decimal_digit))


                                ' Every stored point is tagged Routepoint, with desc Trackpoint,
                                ' and named with Language(171) plus its index, such as "(5)". A
                                ' point moved by thinning is renamed to its new index.
                                Me.R_positions(Me.r_max).type = "Routepoint"
                                Me.R_positions(Me.r_max).name = Language(171) & " (" + Me.r_max.ToString + ")"
                                Me.R_positions(Me.r_max).desc = "Trackpoint"
                                Try
                                    Me.R_positions(Me.r_max).rec_date = Convert.ToInt64(R_line(4))
                                Catch ex As Exception
                                    Me.R_positions(Me.r_max).rec_date = Date_to_TS(Convert.ToDateTime(R_line(4)))
                                End Try

                            End If

                        Loop Until Tr_data Is Nothing

                        sr.Close()
                        ' List type 4 is the list MenuItem149 shows, so it is refreshed only when
                        ' that view is selected, keeping its visibility.
                        If Me.active_wp_type = 4 Then

                            Dim is_listview_visible As Boolean
                            is_listview_visible = Me.ListView1.Visible
                            Me.ListView1_upload()
                            Me.ListView1.Visible = is_listview_visible

                        End If

                    Catch ex As Exception
                        ' The slot of the line that failed holds no whole point, so it is dropped.
                        If Not Tr_data Is Nothing Then Me.r_max = Me.r_max - 1
                        If Not sr Is Nothing Then sr.Close()
                        MsgBox(ex.Message)
                    End Try
                End If
                ' GPX routes go to Parse_routepoints_from_gpx with 0, after the old route was
                ' already cleared above.
                If Me.OpenFileDialog6.FileName.ToLower.EndsWith("gpx") Then

                    Parse_routepoints_from_gpx(Me.ProgressBar2, Me.OpenFileDialog6.FileName, 0)

                    If Me.active_wp_type = 4 Then

                        Dim is_listview_visible As Boolean
                        is_listview_visible = Me.ListView1.Visible
                        Me.ListView1_upload()
                        Me.ListView1.Visible = is_listview_visible

                    End If
                End If

                ' These refreshes run after any confirmed load, even one that failed. The route
                ' computer is redrawn only when Label14 shows its title.
                If Me.Map_Base.Visible Then
                    Me.Display_Map()
                End If
                If Me.Label14.Text = Language(218) + " " + Language(200) Then
                    Me.Display_rc()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows the list panel for type 4, the route list that the route loader refreshes; otherwise
    ''' it works the same as MenuItem140.
    ''' </summary>
    Private Sub MenuItem149_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem149.Click

        Get_pos_in_progress = False
        Me.Hide_All(False)
        Me.Panel1.Visible = True
        Me.Grey_panel_pic.Visible = True
        Me.Label12.Visible = True

        Me.Cancel_Save.Visible = True
        Me.Find_butt.Visible = True
        Me.Locate_butt.Visible = True

        Me.l_height = 152
        Me.l_top = 47
        Me.OK_View.Visible = True
        If Me.active_wp_type <> 4 Then
            Me.active_wp_type = 4
            Me.ComboBox2.SelectedIndex = Me.active_wp_type
            Me.ComboBox3.SelectedIndex = Me.active_wp_subtype
        Else

            Me.ListView1.Height = Me.l_height * is_PDA_VGA
            Me.ListView1.Top = Me.l_top * is_PDA_VGA
            Me.ListView1.Visible = True
        End If
        Me.ComboBox2.Visible = True
        Me.ComboBox3.Visible = True

    End Sub

    ''' <summary>
    ''' Saves the route under the chosen name, and passes the dialog's FilterIndex so that
    ''' Write_route_to_gpx works from the filter picked.
    ''' </summary>
    Private Sub MenuItem146_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem146.Click

        If Me.SaveFileDialog6.ShowDialog() = DialogResult.OK Then
            If Me.SaveFileDialog6.FileName <> "" Then

                Write_route_to_gpx(Me.SaveFileDialog6.FileName, Me.SaveFileDialog6.FilterIndex)

            End If
        End If


    End Sub


End Class
