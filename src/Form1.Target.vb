' Backs the target-entry screen and several menu commands of the main form. OK_Target_Click reads
' degrees, minutes and seconds from six text boxes and builds signed decimal coordinates.
' Map_set_mode then decides whether they become the navigation target or calibration point 1 or 2
' of a map. MenuItem36 opens the entry screen, and the OK or Cancel buttons close it, returning to
' the map when Map_invoke is set or to the compass view when Menu_invoke is set. Other handlers
' start and stop the NmeaParser port, pick the baud rate, sonar sound and coordinate format, and
' load geocaching waypoint files.
Imports System.Data.OleDb
Imports GpsToolsNETcf
Imports Microsoft.WindowsCE.Forms
Imports System.Net.Sockets
Imports System.IO
Imports OpenNETcf.IO
Imports OpenNETcf.Win32
Imports OpenNETCF.Resources

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Serial NMEA parser from GpsToolsNETcf; GPS_StartRead and GPS_StopRead set its port and baud
    ''' rate and switch PortEnabled.
    ''' </summary>
    Public WithEvents objParser As NmeaParser

    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem40 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem44 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem45 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem48 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem49 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents About_screen As System.Windows.Forms.PictureBox
    Friend WithEvents Cancel As System.Windows.Forms.PictureBox
    Friend WithEvents OK_Target As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Grey_panel_pic_small As System.Windows.Forms.PictureBox
    Friend WithEvents DigitCompass_base As System.Windows.Forms.PictureBox

#End Region

    'global variables
    Public Port As Integer
    ''' <summary>
    ''' Kept as a string and passed to objParser.BaudRate when reading starts; MenuItem40 sets it to
    ''' "14400".
    ''' </summary>
    Public BRate As String
    Public Sonar_Sound As Integer 'sonar increasing sound
    Public isTarget As Boolean 'something was launched as target
    ''' <summary>
    ''' Reset to 0 every time the compass view is entered or left.
    ''' </summary>
    Public Target_Dir As Short 'if 360 then degrees
    ''' <summary>
    ''' Signed decimal degrees: negative for south latitude and west longitude, as built by
    ''' OK_Target_Click and MenuItem36_Click.
    ''' </summary>
    Public Target_Lon As Double
    Public Target_Lat As Double
    Public Target_read As Boolean
    Public Way_Label As String ' displays target name
    Public Geocaching_fname As String 'read geocaching loc or gpx file name from here
    Public Map_calibrated As Boolean 'true, when this piece of map is calibrated
    ''' <summary>
    ''' OK_Target_Click resets it to 0 at the end of a run that throws no exception.
    ''' </summary>
    Public Map_set_mode As Byte 'invoke map set up - 1,2, targetting - 0
    ''' <summary>
    ''' Set1/Set2 fields hold the accepted calibration points; the CSet fields hold candidates,
    ''' which are copied into them only after a range check.
    ''' </summary>
    Public Set1_x As Integer
    Public Set1_y As Integer
    Public Set2_x As Integer
    Public Set2_y As Integer
    ''' <summary>
    ''' Pixel positions on the map for the calibration candidates; OK_Target_Click copies them into
    ''' Set1_x/Set2_x unchanged.
    ''' </summary>
    Public CSet1_x As Integer
    Public CSet1_y As Integer
    Public CSet2_x As Integer
    Public CSet2_y As Integer
    Public Set1_lat As Double
    Public Set1_lon As Double
    Public Set2_lat As Double
    Public Set2_lon As Double
    Public CSet1_lat As Double
    Public CSet1_lon As Double
    Public CSet2_lat As Double
    Public CSet2_lon As Double
    ''' <summary>
    ''' True when the target entry was opened from the position view; OK_Target_Click then returns
    ''' to the compass screen.
    ''' </summary>
    Public Menu_invoke As Boolean
    ''' <summary>
    ''' When True, Cancel and Pos_view_back return to the map screen instead of the main screen.
    ''' </summary>
    Public Map_invoke As Boolean
    Public isModify As Boolean '=true when modifying point

    ''' <summary>
    ''' OK_Target_Click also sets 2 when the target comes from the route list (active_wp_type 4).
    ''' </summary>
    Public Target_type As Integer '0-mine, 1-partner
    Public Target_partner As Integer 'id of partner
    ''' <summary>
    ''' Guards MenuItem52_Click so the user's own GPX waypoints are parsed only once.
    ''' </summary>
    Public is_waypoints_loaded As Boolean

    'waypoints list

    Public Map_target_id As Integer


    ''' <summary>
    ''' Applies the coordinates typed on the entry screen. Any parse error (for example letters in a
    ''' box) lands in the Catch and shows the same message as an out-of-range value; in that case
    ''' the final Map_set_mode reset is skipped, so the mode is kept for another try.
    ''' </summary>
    Private Sub OK_Target_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Target.Click
        Dim Lat_2_f, Lon_2_f As Double
        Dim Lat_minus_sign As Boolean = False
        Dim Lon_minus_sign As Boolean = False

        Dim Calc_Lat_1, Calc_Lat_2, Calc_Lon_1, Calc_Lon_2 As Double
        Try
            'get the formatted output


            If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = Nothing Then
                Calc_Lat_1 = 0
            Else
                ' The minus flag is needed because "-0" parses to 0, which is not below zero. For
                ' example "-0", "30", "0" gives 0 + 30/60 = 0.5, and only the flag turns it into
                ' -0.5. The check looks at the untrimmed first character, but a value such as "
                ' -5" still parses negative.
                If TextBox3.Text.Substring(0, 1) = "-" Then Lat_minus_sign = True
                Calc_Lat_1 = Convert.ToDouble(TextBox3.Text)
            End If

            If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = Nothing Then
                Calc_Lat_2 = 0
            Else
                ' Minutes and seconds are used by absolute value further down, so their sign is
                ' ignored and only the degree box sets the sign.
                Calc_Lat_2 = Convert.ToDouble(TextBox4.Text)
            End If
            If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = Nothing Then
                Lat_2_f = 0
            Else
                Lat_2_f = Convert.ToDouble(TextBox5.Text)
            End If

            If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = Nothing Then
                Calc_Lon_1 = 0
            Else
                If TextBox8.Text.Substring(0, 1) = "-" Then Lon_minus_sign = True
                Calc_Lon_1 = Convert.ToDouble(TextBox8.Text)
            End If

            If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = Nothing Then
                Calc_Lon_2 = 0
            Else
                Calc_Lon_2 = Convert.ToDouble(TextBox7.Text)
            End If
            If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = Nothing Then
                Lon_2_f = 0
            Else
                Lon_2_f = Convert.ToDouble(TextBox6.Text)
            End If

            '****** process what has been obtained **************
            'Targeted
            If Map_set_mode = 0 Then

                'read name of target here 
                Dim row_index As Integer
                ' For Each assigns each selected index to row_index in turn, so with several rows
                ' selected the last one wins. With none selected, Curr_Item stays "" and
                ' Target_type and Target_partner keep their old values.
                Dim selRows As ListView.SelectedIndexCollection
                Dim Curr_Item As String
                selRows = Me.ListView1.SelectedIndices
                Curr_Item = ""
                row_index = -1

                For Each row_index In selRows
                    ' The first sub-item of the row is the key into the collection picked by
                    ' active_wp_type; in case 3 the point has no stored name and is labelled with
                    ' Language(171) plus that key.
                    Select Case active_wp_type
                        Case 0
                            Curr_Item = M_positions(ListView1.Items(row_index).SubItems(0).Text).name
                            Target_type = 0
                        Case 1
                            Curr_Item = G_positions(ListView1.Items(row_index).SubItems(0).Text).name
                            Target_type = 0 'mine in GPS

                        Case 2
                            Curr_Item = P_positions(ListView1.Items(row_index).SubItems(0).Text).name
                            ' The key text is converted implicitly to the integer partner id.
                            Target_partner = ListView1.Items(row_index).SubItems(0).Text
                            Target_type = 1 'partner
                        Case 3
                            Curr_Item = Language(171) & " (" & ListView1.Items(row_index).SubItems(0).Text & ")" ' standard point
                            Target_type = 0 'standard
                        Case 4
                            Curr_Item = R_positions(ListView1.Items(row_index).SubItems(0).Text).name
                            Map_target_id = Convert.ToInt32(ListView1.Items(row_index).SubItems(0).Text)
                            Target_type = 2 'route
                    End Select
                Next

                Way_Label = Curr_Item
                ' Names longer than 16 characters become 14 characters plus "...". A 20-character
                ' name shows as 17 characters, while one of exactly 16 is kept whole.
                If Way_Label.Length > 16 Then Way_Label = Way_Label.Substring(0, 14) & "..."

                ' Degrees + minutes/60 + seconds/3600. For example 48, 30, 36 gives 48 + 0.5 +
                ' 0.01 = 48.51, negated when the degree box was negative.
                Target_Lat = Math.Abs(Calc_Lat_1) + Math.Abs(Calc_Lat_2) / 60 + Math.Abs(Lat_2_f) / 3600
                Target_Lon = Math.Abs(Calc_Lon_1) + Math.Abs(Calc_Lon_2) / 60 + Math.Abs(Lon_2_f) / 3600
                If Calc_Lat_1 < 0 Or Lat_minus_sign Then Target_Lat = -1 * Target_Lat
                If Calc_Lon_1 < 0 Or Lon_minus_sign Then Target_Lon = -1 * Target_Lon

                ' Target_Lat and Target_Lon are already overwritten when this check fails, so they
                ' keep the rejected values. isTarget and the display are left unchanged: the entry
                ' stays open, also when it was opened from the main screen (Menu_invoke).
                If (Target_Lat > 90 Or Target_Lat < -90 Or Target_Lon > 180 Or Target_Lon < -180) Then
                    MsgBox(Language(101), MsgBoxStyle.Exclamation, Language(102))
                    Exit Sub
                Else
                    Hide_All(True)
                    ' Datum_f 0 and 1 pick their own fill routine, and any other value uses
                    ' Fill_Target_Deg; the same choice recurs for every fill below.
                    If Datum_f = 0 Then
                        Fill_Target(Target_Lat, Target_Lon)
                    ElseIf Datum_f = 1 Then
                        Fill_Target_Short(Target_Lat, Target_Lon)
                    Else : Fill_Target_Deg(Target_Lat, Target_Lon)
                    End If
                    ' Only a target that passed the range check sets isTarget, which
                    ' MenuItem37_Click requires before it opens the compass view.
                    isTarget = True
                End If
            End If

            'Map Setup Point 1
            If Map_set_mode = 1 Then
                ' Same conversion as for the target, but into the candidate fields, so an invalid
                ' entry leaves Set1_lat and Set1_lon untouched.
                CSet1_lat = Math.Abs(Calc_Lat_1) + Math.Abs(Calc_Lat_2) / 60 + Math.Abs(Lat_2_f) / 3600
                CSet1_lon = Math.Abs(Calc_Lon_1) + Math.Abs(Calc_Lon_2) / 60 + Math.Abs(Lon_2_f) / 3600
                If Calc_Lat_1 < 0 Or Lat_minus_sign Then CSet1_lat = -1 * CSet1_lat
                If Calc_Lon_1 < 0 Or Lon_minus_sign Then CSet1_lon = -1 * CSet1_lon

                ' On an invalid point there is no Exit Sub, so Map_set_mode is still reset to 0
                ' below. Another OK on the same entry is then treated as target entry.
                If (CSet1_lat > 90 Or CSet1_lat < -90 Or CSet1_lon > 180 Or CSet1_lon < -180) Then
                    MsgBox(Language(101), MsgBoxStyle.Exclamation, Language(102))

                Else

                    Set1_lat = CSet1_lat
                    Set1_lon = CSet1_lon

                    ' The pixel and the coordinates of point 1 are stored together before
                    ' Map_settings runs.
                    Set1_x = CSet1_x
                    Set1_y = CSet1_y
                    Map_settings()
                    Hide_All(True)
                    Panel2.Visible = True
                    'Visible menu
                    Map_Ok.Visible = True
                    Map_Base.Visible = True

                    Display_map_frame()
                    If Map_calibrated = False Then

                        MsgBox(Language(103), MsgBoxStyle.Information, Language(104))
                    Else : MsgBox(Language(105), MsgBoxStyle.Information, Language(104))
                        ' Only the point-1 branch calls ProcessDirectory("/") before redrawing;
                        ' the point-2 branch goes straight to Display_Map.
                        ProcessDirectory("/")
                        Display_Map()
                    End If
                    If Datum_f = 0 Then
                        Fill_Target(Set1_lat, Set1_lon)
                    ElseIf Datum_f = 1 Then
                        Fill_Target_Short(Set1_lat, Set1_lon)
                    Else : Fill_Target_Deg(Set1_lat, Set1_lon)
                    End If
                End If
                ' Cleared whether or not the point was valid.
                Menu_invoke = False
            End If

            'Map Setup Point 2
            If Map_set_mode = 2 Then

                ' Mirrors the point-1 branch for the second calibration point, using the CSet2 and
                ' Set2 fields and message Language(106) while the map is still uncalibrated.
                CSet2_lat = Math.Abs(Calc_Lat_1) + Math.Abs(Calc_Lat_2) / 60 + Math.Abs(Lat_2_f) / 3600
                CSet2_lon = Math.Abs(Calc_Lon_1) + Math.Abs(Calc_Lon_2) / 60 + Math.Abs(Lon_2_f) / 3600
                If Calc_Lat_1 < 0 Or Lat_minus_sign Then CSet2_lat = -1 * CSet2_lat
                If Calc_Lon_1 < 0 Or Lon_minus_sign Then CSet2_lon = -1 * CSet2_lon

                If (CSet2_lat > 90 Or CSet2_lat < -90 Or CSet2_lon > 180 Or CSet2_lon < -180) Then
                    MsgBox(Language(101), MsgBoxStyle.Exclamation, Language(102))

                Else

                    Set2_lat = CSet2_lat
                    Set2_lon = CSet2_lon

                    Set2_x = CSet2_x
                    Set2_y = CSet2_y
                    Map_settings()
                    Hide_All(True)
                    Panel2.Visible = True
                    'Visible menu
                    Map_Ok.Visible = True
                    Map_Base.Visible = True
                    Display_map_frame()
                    If Map_calibrated = False Then
                        MsgBox(Language(106), MsgBoxStyle.Information, Language(104))
                    Else : MsgBox(Language(105), MsgBoxStyle.Information, Language(104))
                        Display_Map()
                    End If
                    If Datum_f = 0 Then
                        Fill_Target(Set2_lat, Set2_lon)
                    ElseIf Datum_f = 1 Then
                        Fill_Target_Short(Set2_lat, Set2_lon)
                    Else : Fill_Target_Deg(Set2_lat, Set2_lon)
                    End If
                End If
                Menu_invoke = False
            End If


            'from menu posview invokation
            If Menu_invoke = True And Map_set_mode = 0 Then

                Get_pos_in_progress = False
                'Transparent tab change in posview
                Hide_All(False)


                'Redraw data on positions page
                Display_Data()
                'Visible menu
                Panel3.Visible = True
                Grey_panel_pic_small.Visible = True
                DigitCompass_base.Visible = True
                OK_DigitCompass.Visible = True
                Zoom_Compass.Visible = True

                'reset data and turn read on - back 
                Number_of_data = 0
                Pos_Lat_Valid = 0
                Pos_Lon_Valid = 0
                Pos_Alt_Valid = 0
                Dist = 0
                Target_Dir = 0
                Target_read = True

                ' A target with no name, for example one typed by hand with nothing selected in
                ' the list, is labelled Language(107).
                If Way_Label.Trim = "" Then Way_Label = Language(107)
                Display_Target()
                If GPS_Active = False Then GPS_StartRead()
                Timer1.Enabled = True

            End If

            ' Reached only when no exception occurred and the target branch did not exit early.
            Map_set_mode = 0

        Catch ex As Exception
            MsgBox(Language(101), MsgBoxStyle.Exclamation, Language(102))
        End Try

    End Sub

    ''' <summary>
    ''' Leaves the entry screen without applying anything. From the map flow it returns to the map
    ''' with Map_set_mode reset to 0; otherwise Hide_All(True) is called. isModify is cleared in
    ''' both cases.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        If Map_invoke = True Then
            Hide_All(False)
            Map_set_mode = 0
            Display_Map()
            'Visible menu
            Panel2.Visible = True
            Map_Ok.Visible = True
            Map_Base.Visible = True
            Display_map_frame()

        Else : Hide_All(True)
        End If

        isModify = False
    End Sub

   
   
    ''' <summary>
    ''' Opens the target-entry screen with all coordinate boxes set to "0". It clears Way_Label and
    ''' Menu_invoke, so an OK that follows is not treated as coming from the position view.
    ''' </summary>
    Private Sub MenuItem36_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem36.Click
        Way_Label = ""
        Menu_invoke = False
        Get_pos_in_progress = False
        'Transparent tab change in posview
        Hide_All(False)
        

        'visible menu
        Panel1.Visible = True
        Grey_panel_pic.Visible = True

        OK_Target.Visible = True
        Cancel.Visible = True
        Find_butt.Visible = True
        Locate_butt.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        Label16.Visible = True
        Label17.Visible = True

        'Reset text boxes
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"


        'Position saved points
        Redraw_pos_box()

        ' Base list size and position for the entry screen, scaled by is_PDA_VGA before use.
        l_height = 91
        l_top = 106

        ' -1 means no waypoint list type has been chosen yet. The first type is then selected in
        ' ComboBox2, and ListView1 is not sized or shown here.
        If active_wp_type = -1 Then
            active_wp_type = 0
            ComboBox2.SelectedIndex = active_wp_type
            ComboBox3.SelectedIndex = active_wp_subtype
        Else
            ListView1.Height = l_height * is_PDA_VGA
            ListView1.Top = l_top * is_PDA_VGA
            ListView1.Visible = True
        End If

        ComboBox3.Visible = True
        ComboBox2.Visible = True


        'test change to text boxes 
        Dim Lat_2_f, Lon_2_f As Double
        Dim Lat_minus_sign As Boolean = False
        Dim Lon_minus_sign As Boolean = False

        Dim Calc_Lat_1, Calc_Lat_2, Calc_Lon_1, Calc_Lon_2 As Double
        Try
            'get the formatted output


            If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = Nothing Then
                Calc_Lat_1 = 0
            Else
                If TextBox3.Text.Substring(0, 1) = "-" Then Lat_minus_sign = True
                Calc_Lat_1 = Convert.ToDouble(TextBox3.Text)
            End If

            If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = Nothing Then
                Calc_Lat_2 = 0
            Else
                Calc_Lat_2 = Convert.ToDouble(TextBox4.Text)
            End If
            If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = Nothing Then
                Lat_2_f = 0
            Else
                Lat_2_f = Convert.ToDouble(TextBox5.Text)
            End If

            If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = Nothing Then
                Calc_Lon_1 = 0
            Else
                If TextBox8.Text.Substring(0, 1) = "-" Then Lon_minus_sign = True
                Calc_Lon_1 = Convert.ToDouble(TextBox8.Text)
            End If

            If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = Nothing Then
                Calc_Lon_2 = 0
            Else
                Calc_Lon_2 = Convert.ToDouble(TextBox7.Text)
            End If
            If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = Nothing Then
                Lon_2_f = 0
            Else
                Lon_2_f = Convert.ToDouble(TextBox6.Text)
            End If

            Target_Lat = Math.Abs(Calc_Lat_1) + Math.Abs(Calc_Lat_2) / 60 + Math.Abs(Lat_2_f) / 3600
            Target_Lon = Math.Abs(Calc_Lon_1) + Math.Abs(Calc_Lon_2) / 60 + Math.Abs(Lon_2_f) / 3600
            If Calc_Lat_1 < 0 Or Lat_minus_sign Then Target_Lat = -1 * Target_Lat
            If Calc_Lon_1 < 0 Or Lon_minus_sign Then Target_Lon = -1 * Target_Lon


            If Datum_f = 0 Then
                Fill_Target(Target_Lat, Target_Lon)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Target_Lat, Target_Lon)
            Else : Fill_Target_Deg(Target_Lat, Target_Lon)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the compass view for the current target only after a target was accepted in
    ''' OK_Target_Click; otherwise it shows Language(108).
    ''' </summary>
    Private Sub MenuItem37_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem37.Click
        If isTarget = True Then
            Get_pos_in_progress = False
            Hide_All(False)

            'Redraw data on positions page
            Display_Data()
            'Visible menu
            Panel3.Visible = True
            Grey_panel_pic_small.Visible = True
            DigitCompass_base.Visible = True
            OK_DigitCompass.Visible = True
            Zoom_Compass.Visible = True

            'reset data and turn read on - back 
            Number_of_data = 0
            Pos_Lat_Valid = 0
            Pos_Lon_Valid = 0
            Pos_Alt_Valid = 0
            Dist = 0
            Target_Dir = 0
            Target_read = True
            If Way_Label.Trim = "" Then Way_Label = Language(107)

            Display_Target()
            If GPS_Active = False Then GPS_StartRead()
            Timer1.Enabled = True
        Else : MsgBox(Language(108), MsgBoxStyle.Exclamation, Language(102))
        End If
    End Sub
    ''' <summary>
    ''' Leaves the compass view: counters are cleared and Target_read turned off, so tracking data
    ''' is no longer collected for the target.
    ''' </summary>
    Private Sub OK_DigitCompass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_DigitCompass.Click
        Number_of_data = 0
        Pos_Lat_Valid = 0
        Pos_Lon_Valid = 0
        Pos_Alt_Valid = 0
        Dist = 0
        Target_Dir = 0
        Target_read = False

        Display_Data()
        Hide_All(True)
    End Sub

    ''' <summary>
    ''' Port settings are only applied in GPS_StartRead, so the port is stopped first. It is
    ''' restarted with the new rate only if one of the GPS screens (OK_Getpos, DigitCompass_base or
    ''' Compass_big) is showing.
    ''' </summary>
    Private Sub MenuItem40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem40.Click

        'if getting position in progress or pos view then reload
        GPS_StopRead()
        Start_butt.Visible = True
        Stop_butt.Visible = False

        BRate = "14400"
        ' The baud-rate items act as a radio group: all are unchecked and only this one is
        ' checked.
        MenuItem18.Checked = False
        MenuItem20.Checked = False
        MenuItem21.Checked = False
        MenuItem22.Checked = False
        MenuItem23.Checked = False
        MenuItem40.Checked = True
        If OK_Getpos.Visible = True Or DigitCompass_base.Visible = True Or Compass_big.Visible = True Then
            GPS_StartRead()
            Start_butt.Visible = False
            Stop_butt.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' The serial port is configured only when no NMEA replay is running, that is when the replay
    ''' file name is empty or NMEA_active is False. Errors while opening the port are swallowed, but
    ''' GPS_Active is set True in every case, including replay and failure.
    ''' </summary>
    Public Sub GPS_StartRead()
        If nmea_replay_filename = "" Or NMEA_active = False Then
            Try

                objParser.ComPort = Port
                objParser.BaudRate = BRate
                objParser.PortEnabled = True
            Catch ex As Exception
            End Try

        End If
        GPS_Active = True
    End Sub
    ''' <summary>
    ''' Closes the serial port under the same replay condition as GPS_StartRead, shows any error
    ''' message, and always clears GPS_Active.
    ''' </summary>
    Public Sub GPS_StopRead()
        If nmea_replay_filename = "" Or NMEA_active = False Then
            Try
                objParser.PortEnabled = False
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        GPS_Active = False
    End Sub

    ''' <summary>
    ''' Toggles the About picture: it shows it when hidden and otherwise calls Hide_All(True), which
    ''' is also what clicking the picture does.
    ''' </summary>
    Private Sub MenuItem42_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem42.Click

        If About_screen.Visible = False Then
            Get_pos_in_progress = False
            Hide_All(False)
            About_screen.Visible = True


        Else : Hide_All(True)
        End If

    End Sub

    Private Sub About_screen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles About_screen.Click
        Hide_All(True)
    End Sub

    ''' <summary>
    ''' Sonar_Sound 0 and 1 are chosen by these two mutually exclusive menu items.
    ''' </summary>
    Private Sub MenuItem44_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem44.Click
        MenuItem44.Checked = True
        MenuItem45.Checked = False
        Sonar_Sound = 0

    End Sub

    Private Sub MenuItem45_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem45.Click
        MenuItem44.Checked = False
        MenuItem45.Checked = True
        Sonar_Sound = 1
    End Sub

 
    ''' <summary>
    ''' Datum_f 0 selects the full format. Refresh_data redraws the shown values in it.
    ''' </summary>
    Private Sub MenuItem48_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem48.Click
        MenuItem48.Checked = True
        MenuItem49.Checked = False
        MenuItem68.Checked = False
        Datum_f = 0
        Refresh_data()
    End Sub

    ''' <summary>
    ''' Datum_f 1 selects the format that uses Fill_Target_Short; MenuItem48 and MenuItem68 are
    ''' unchecked so only one format item stays checked.
    ''' </summary>
    Private Sub MenuItem49_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem49.Click
        MenuItem48.Checked = False
        MenuItem68.Checked = False
        MenuItem49.Checked = True
        Datum_f = 1
        Refresh_data()
    End Sub

    Private Sub MenuItem46_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem46.Click
        ' Opens help.htm from the application folder in iexplore.exe through OpenNETCF's
        ' Process.Start.
        OpenNETCF.Diagnostics.Process.Start("iexplore.exe", GetAppPath() & "\help.htm")
    End Sub

    

    ''' <summary>
    ''' Loads waypoints from a chosen geocaching file by its extension. The match is
    ''' case-insensitive and has no dot, so any name ending in "loc" or "gpx" is parsed. Cancelling
    ''' the dialog changes nothing.
    ''' </summary>
    Private Sub MenuItem52_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem52.Click

        Dim list_was_visible As Boolean
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Geocaching_fname = OpenFileDialog1.FileName
            If Geocaching_fname.ToLower.EndsWith("loc") Then
                Parse_GC_waypoints_from_loc(ProgressBar1)
            End If
            If Geocaching_fname.ToLower.EndsWith("gpx") Then
                Parse_GC_waypoints_from_gpx(ProgressBar1)

            End If

            ' The user's own GPX waypoints are parsed with the first file only; later loads skip
            ' this.
            If is_waypoints_loaded = False Then
                Parse_My_waypoints_from_gpx(ProgressBar1)

            End If
            is_waypoints_loaded = True

            ' active_wp_type 1 is the list OK_Target_Click reads from G_positions, so only that
            ' list is reloaded. Its visibility from before ListView1_upload is restored
            ' afterwards.
            If active_wp_type = 1 Then
                list_was_visible = ListView1.Visible
                ListView1_upload()
                ListView1.Visible = list_was_visible
            End If
            If Map_Base.Visible = True Then Display_Map()

        End If

    End Sub

    ''' <summary>
    ''' Shared by the back button and a click on the big compass. Three cases are handled in order:
    ''' the big compass returns to the compass panel; with Map_invoke set the map screen is restored
    ''' and Map_invoke cleared; otherwise the list controls of the saved-position view come back.
    ''' </summary>
    Private Sub Pos_view_back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pos_view_back.Click, Compass_big.Click
        If Compass_big.Visible = True Then
            Panel3.Visible = True
            Panel1.Visible = False
            Compass_big.Visible = False
            Pos_view_back.Visible = False
            Display_Target()
        ElseIf Map_invoke = True Then
            Hide_All(True)
            'Visible menu
            Panel2.Visible = True
            Map_Ok.Visible = True
            Map_Base.Visible = True
            Display_map_frame()
            Display_Map()
            Map_invoke = False
        Else
            OK_View.Visible = True
            Cancel_Save.Visible = True
            Pos_view_back.Visible = False
            Label10.Visible = False
            Label25.Visible = False
            Label26.Visible = False
            Label27.Visible = False
            Label28.Visible = False
            ListView1.Visible = True

            ComboBox2.Visible = True 'visible menu
            ComboBox3.Visible = True
            Find_butt.Visible = True
            Locate_butt.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Waypoint counters are reset only when the map was actually showing; the screen is closed and
    ''' Display_Data is called either way.
    ''' </summary>
    Private Sub Map_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Map_Ok.Click
        If Map_Base.Visible = True Then

            'reset waypoint data 
            Number_of_data = 0
            Pos_Lat_Valid = 0
            Pos_Lon_Valid = 0
            Pos_Alt_Valid = 0
            Dist = 0
        End If

        Hide_All(True)
        Display_Data()
    End Sub

   
End Class
