' Map-screen handlers for the partial Form1: switching the map between a short and a tall layout,
' recentring on a tapped point, taking two calibration points, copying the map target into the
' navigation target, toggling display options, and opening the add-waypoint panel. The pan offsets
' cx/cy, the scale factors Pix_x_2_Lon/Pix_y_2_Lat, Map_scale and the last tap Tap_x/Tap_y are
' shared with Display_Map, which every view change calls last. The tap-based menu handlers read
' Tap_x/Tap_y as they stand, so the tap must already be recorded. Datum_f picks which Fill_Target
' routine writes a coordinate into the entry panel.
Imports System
Imports System.IO.Ports
Imports System.IO.File
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic.ControlChars
Imports System.IO.IsolatedStorage
Imports System.BitConverter
Imports System.Media

Imports OpenNETCF
Imports OpenNETCF.Threading
Imports OpenNetCF.IO
Imports OpenNETCF.Windows.Forms

Imports GpsToolsNETcf
Imports GpsToolsNETcf.GPS
Imports GpsToolsNETcf.GpsToolsVB
Imports GpsToolsNETcf.Maps
Imports GpsToolsNETcf.TimeZone
Imports GpsToolsNETcf.Plotting
Imports GpsToolsNETcf.ESRI_SHP

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Signed decimal degrees built from the degree/minute/second boxes by the calibration
    ''' handlers; they keep their previous values if parsing throws.
    ''' </summary>
    Public Calib_Lon As Double
    Public Calib_Lat As Double
    ''' <summary>
    ''' Either 0 or 1, flipped by MenuItem54, whose check mark mirrors it.
    ''' </summary>
    Public Show_direction As Byte
    ''' <summary>
    ''' Either 0 or 1, flipped by MenuItem56; these handlers only store it and trigger no redraw.
    ''' </summary>
    Public Averaging As Byte
    ''' <summary>
    ''' Set to 0 by Map_UP_Click (short map, PictureBox1 shown) and to 1 by Map_DOWN_Click (tall
    ''' map).
    ''' </summary>
    Public Map_view_size As Byte
    ''' <summary>
    ''' Reset to 0 whenever the add-waypoint panel is opened through MenuItem65_Click.
    ''' </summary>
    Public Add_Mod_type As Byte

#Region " Windows Form Designer generated code "

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem54 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem56 As System.Windows.Forms.MenuItem
    Friend WithEvents Map_UP As System.Windows.Forms.PictureBox
    Friend WithEvents Map_Down As System.Windows.Forms.PictureBox
    Friend WithEvents OK_Add As System.Windows.Forms.PictureBox
    Friend WithEvents Map_Zoom_in As System.Windows.Forms.PictureBox
    Friend WithEvents Map_Zoom_out As System.Windows.Forms.PictureBox
    Friend WithEvents Map_pan As System.Windows.Forms.PictureBox
    Friend WithEvents Map_tap As System.Windows.Forms.PictureBox
    Friend WithEvents Area_add As System.Windows.Forms.PictureBox
    Friend WithEvents Area_Rec As System.Windows.Forms.PictureBox
    Friend WithEvents Area_End As System.Windows.Forms.PictureBox

#End Region

    ''' <summary>
    ''' Shrinks the map to the short layout while keeping the same geographic point at its centre,
    ''' then redraws.
    ''' </summary>
    Private Sub Map_UP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Map_UP.Click
        Dim tmplat, tmplon As Double

        ' Inverts cy = H/2 - (Map_lat_ref - lat) * Pix_y_2_Lat to get the latitude now at the
        ' vertical centre; this must happen before Height changes, because H is read from the live
        ' control.
        tmplat = Map_lat_ref - ((Map_Base.Size.Height / 2) - cy) / Pix_y_2_Lat
        tmplon = ((Map_Base.Size.Width / 2) - cx) / Pix_x_2_Lon + Map_lon_ref

        Map_UP.Visible = False
        ' The toolbar buttons sit 20 units above the map's bottom edge (162 - 142), scaled by
        ' is_PDA_VGA like the height.
        Map_Base.Height = 162 * is_PDA_VGA
        PictureBox1.Visible = True
        Map_Down.Visible = True

        Map_Zoom_in.Top = 142 * is_PDA_VGA
        Map_Zoom_out.Top = 142 * is_PDA_VGA
        Map_tap.Top = 142 * is_PDA_VGA
        Map_pan.Top = 142 * is_PDA_VGA
        Area_add.Top = 142 * is_PDA_VGA
        Area_Rec.Top = 142 * is_PDA_VGA
        Area_End.Top = 142 * is_PDA_VGA
        Butt_3D.Top = 142 * is_PDA_VGA
        Butt_2D.Top = 142 * is_PDA_VGA

        Map_view_size = 0

        'Re-allign to desired postion
        cx = (Map_Base.Size.Width / 2) - (tmplon - Map_lon_ref) * Pix_x_2_Lon
        ' Only the height changed, so cx comes back unchanged and cy moves by half the height
        ' difference: going from 252 to 162 with is_PDA_VGA = 1 gives cy_new = cy_old - 45.
        cy = (Map_Base.Size.Height / 2) - (Map_lat_ref - tmplat) * Pix_y_2_Lat

        Display_Map()

    End Sub

    ''' <summary>
    ''' Mirror of Map_UP_Click: hides PictureBox1, makes the map tall and keeps the centre
    ''' coordinate.
    ''' </summary>
    Private Sub Map_DOWN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Map_Down.Click
        Dim tmplat, tmplon As Double

        ' Centre coordinate is captured at the old height, for the same reason as in Map_UP_Click.
        tmplat = Map_lat_ref - ((Map_Base.Size.Height / 2) - cy) / Pix_y_2_Lat
        tmplon = ((Map_Base.Size.Width / 2) - cx) / Pix_x_2_Lon + Map_lon_ref

        PictureBox1.Visible = False
        Map_Down.Visible = False
        Map_Base.Height = 252 * is_PDA_VGA
        Map_UP.Visible = True

        Map_Zoom_in.Top = 232 * is_PDA_VGA
        Map_Zoom_out.Top = 232 * is_PDA_VGA
        Map_tap.Top = 232 * is_PDA_VGA
        Map_pan.Top = 232 * is_PDA_VGA
        Area_add.Top = 232 * is_PDA_VGA
        Area_Rec.Top = 232 * is_PDA_VGA
        Area_End.Top = 232 * is_PDA_VGA
        Butt_3D.Top = 232 * is_PDA_VGA
        Butt_2D.Top = 232 * is_PDA_VGA

        Map_view_size = 1

        'Re-allign to desired postion
        cx = (Map_Base.Size.Width / 2) - (tmplon - Map_lon_ref) * Pix_x_2_Lon
        ' Going from 162 back to 252 at scale 1 raises cy by 45, undoing Map_UP_Click exactly.
        cy = (Map_Base.Size.Height / 2) - (Map_lat_ref - tmplat) * Pix_y_2_Lat

        Display_Map()

    End Sub
    ''' <summary>
    ''' Pans so that the tapped pixel lands at the map centre; with width 240 and Tap_x = 200, cx
    ''' drops by 80 and the tapped point moves to x = 120.
    ''' </summary>
    Private Sub MenuItem75_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem75.Click

        cx = (Map_Base.Size.Width / 2) - Tap_x + cx
        cy = (Map_Base.Size.Height / 2) - Tap_y + cy
        Display_Map()

    End Sub

    ''' <summary>
    ''' Starts calibration point 1: records the tapped map position, then opens the coordinate panel
    ''' so the matching real coordinate can be entered or taken from GPS.
    ''' </summary>
    Private Sub MenuItem73_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem73.Click

        ' Removes the pan offset and divides by Map_scale, giving a position in unscaled map-image
        ' units rather than screen pixels.
        CSet1_x = (Tap_x - cx) / Map_scale
        CSet1_y = (Tap_y - cy) / Map_scale

        ' Map_set_mode tells later handlers which calibration point (1 or 2) the panel is filling.
        Map_set_mode = 1

        Hide_All(False)
        Label14.Text = Language(136)
        Panel1.Visible = True

        Grey_panel_pic.Visible = True
        OK_Target.Visible = True
        Find_butt.Visible = True
        Locate_butt.Visible = True
        Cancel.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        Label16.Visible = True
        Label17.Visible = True

        ' All seven entry boxes are reset to "0" before any GPS or typed value is written into
        ' them.
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"

        Redraw_pos_box()

        l_height = 91
        l_top = 106

        ' A value of -1 means no waypoint type is chosen yet; type 0 is selected in the combo
        ' boxes instead of showing ListView1.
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

        ' GPS data is used when GPS_Active is set and either GPS_Fix differs from the Language(89)
        ' text or Number_of_data is positive; otherwise the coordinate comes from the text boxes.
        If ((GPS_Fix <> Language(89)) Or Number_of_data > 0) And GPS_Active Then
            'GPS Position

            If Number_of_data < 3 Then
                ' Below 3 samples the raw GPS fix overwrites Pos_Lat_Valid/Pos_Lon_Valid; from 3
                ' on, the values already held there are used unchanged.
                Pos_Lat_Valid = GPS_Lat
                Pos_Lon_Valid = GPS_Lon
            End If

            ' Datum_f 0 selects Fill_Target, 1 selects Fill_Target_Short, and any other value
            ' selects Fill_Target_Deg.
            If Datum_f = 0 Then
                Fill_Target(Pos_Lat_Valid, Pos_Lon_Valid)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Pos_Lat_Valid, Pos_Lon_Valid)
            Else
                Fill_Target_Deg(Pos_Lat_Valid, Pos_Lon_Valid)
            End If

        Else

            Dim tmp_calib_lat_deg, tmp_calib_lat_min, tmp_calib_lat_sec As Double
            Dim negative_lat, negative_lon As Boolean
            Dim tmp_calib_lon_min, tmp_calib_lon_sec, tmp_calib_lon_deg As Double

            negative_lat = False
            negative_lon = False

            Try

                If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = Nothing Then
                    tmp_calib_lat_deg = 0
                Else
                    ' The text is checked for a leading minus because "-0" parses to 0 and would
                    ' otherwise lose its sign.
                    If TextBox3.Text.Substring(0, 1) = "-" Then
                        negative_lat = True
                    End If
                    tmp_calib_lat_deg = Convert.ToDouble(TextBox3.Text)
                End If

                If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = Nothing Then
                    tmp_calib_lat_min = 0
                Else
                    tmp_calib_lat_min = Convert.ToDouble(TextBox4.Text)
                End If

                If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = Nothing Then
                    tmp_calib_lat_sec = 0
                Else
                    tmp_calib_lat_sec = Convert.ToDouble(TextBox5.Text)
                End If

                If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = Nothing Then
                    tmp_calib_lon_deg = 0
                Else
                    If TextBox8.Text.Substring(0, 1) = "-" Then
                        negative_lon = True
                    End If
                    tmp_calib_lon_deg = Convert.ToDouble(TextBox8.Text)
                End If

                If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = Nothing Then
                    tmp_calib_lon_min = 0
                Else
                    tmp_calib_lon_min = Convert.ToDouble(TextBox7.Text)
                End If

                If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = Nothing Then
                    tmp_calib_lon_sec = 0
                Else
                    tmp_calib_lon_sec = Convert.ToDouble(TextBox6.Text)
                End If

                ' The parts are summed as magnitudes and the sign is applied afterwards: "-0",
                ' "30", "0" gives 0 + 30/60 + 0 = 0.5, which becomes -0.5.
                Calib_Lat = Math.Abs(tmp_calib_lat_deg) + (Math.Abs(tmp_calib_lat_min) / 60) + (Math.Abs(tmp_calib_lat_sec) / 3600)
                Calib_Lon = Math.Abs(tmp_calib_lon_deg) + (Math.Abs(tmp_calib_lon_min) / 60) + (Math.Abs(tmp_calib_lon_sec) / 3600)

                If tmp_calib_lat_deg < 0 Or negative_lat = True Then
                    Calib_Lat = -1 * Calib_Lat
                End If
                If tmp_calib_lon_deg < 0 Or negative_lon = True Then
                    Calib_Lon = -1 * Calib_Lon
                End If

                If Datum_f = 0 Then
                    Fill_Target(Calib_Lat, Calib_Lon)
                ElseIf Datum_f = 1 Then
                    Fill_Target_Short(Calib_Lat, Calib_Lon)
                Else
                    Fill_Target_Deg(Calib_Lat, Calib_Lon)
                End If

            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Same flow as MenuItem73_Click but for calibration point 2, with its own label text and CSet2
    ''' values.
    ''' </summary>
    Private Sub MenuItem74_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem74.Click

        ' The tap is converted to unscaled map-image units, as for point 1.
        CSet2_x = (Tap_x - cx) / Map_scale
        CSet2_y = (Tap_y - cy) / Map_scale

        ' Mode 2 marks the panel as entering the second calibration point.
        Map_set_mode = 2


        Hide_All(False)
        Label14.Text = Language(137)
        Panel1.Visible = True

        Grey_panel_pic.Visible = True
        OK_Target.Visible = True
        Find_butt.Visible = True
        Locate_butt.Visible = True
        Cancel.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        Label16.Visible = True
        Label17.Visible = True

        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"

        Redraw_pos_box()

        l_height = 91
        l_top = 106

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


        If ((GPS_Fix <> Language(89)) Or Number_of_data > 0) And GPS_Active Then
            'GPS Position

            If Number_of_data < 3 Then
                Pos_Lat_Valid = GPS_Lat
                Pos_Lon_Valid = GPS_Lon
            End If

            If Datum_f = 0 Then
                Fill_Target(Pos_Lat_Valid, Pos_Lon_Valid)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Pos_Lat_Valid, Pos_Lon_Valid)
            Else
                Fill_Target_Deg(Pos_Lat_Valid, Pos_Lon_Valid)
            End If

        Else

            Dim tmp_calib_lat_deg, tmp_calib_lat_min, tmp_calib_lat_sec As Double
            Dim negative_lat, negative_lon As Boolean
            Dim tmp_calib_lon_min, tmp_calib_lon_sec, tmp_calib_lon_deg As Double

            negative_lat = False
            negative_lon = False

            Try

                If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = Nothing Then
                    tmp_calib_lat_deg = 0
                Else
                    If TextBox3.Text.Substring(0, 1) = "-" Then
                        negative_lat = True
                    End If
                    tmp_calib_lat_deg = Convert.ToDouble(TextBox3.Text)
                End If

                If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = Nothing Then
                    tmp_calib_lat_min = 0
                Else
                    tmp_calib_lat_min = Convert.ToDouble(TextBox4.Text)
                End If

                If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = Nothing Then
                    tmp_calib_lat_sec = 0
                Else
                    tmp_calib_lat_sec = Convert.ToDouble(TextBox5.Text)
                End If

                If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = Nothing Then
                    tmp_calib_lon_deg = 0
                Else
                    If TextBox8.Text.Substring(0, 1) = "-" Then
                        negative_lon = True
                    End If
                    tmp_calib_lon_deg = Convert.ToDouble(TextBox8.Text)
                End If

                If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = Nothing Then
                    tmp_calib_lon_min = 0
                Else
                    tmp_calib_lon_min = Convert.ToDouble(TextBox7.Text)
                End If

                If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = Nothing Then
                    tmp_calib_lon_sec = 0
                Else
                    tmp_calib_lon_sec = Convert.ToDouble(TextBox6.Text)
                End If

                Calib_Lat = Math.Abs(tmp_calib_lat_deg) + (Math.Abs(tmp_calib_lat_min) / 60) + (Math.Abs(tmp_calib_lat_sec) / 3600)
                Calib_Lon = Math.Abs(tmp_calib_lon_deg) + (Math.Abs(tmp_calib_lon_min) / 60) + (Math.Abs(tmp_calib_lon_sec) / 3600)

                If tmp_calib_lat_deg < 0 Or negative_lat = True Then
                    Calib_Lat = -1 * Calib_Lat
                End If
                If tmp_calib_lon_deg < 0 Or negative_lon = True Then
                    Calib_Lon = -1 * Calib_Lon
                End If

                If Datum_f = 0 Then
                    Fill_Target(Calib_Lat, Calib_Lon)
                ElseIf Datum_f = 1 Then
                    Fill_Target_Short(Calib_Lat, Calib_Lon)
                Else
                    Fill_Target_Deg(Calib_Lat, Calib_Lon)
                End If

            Catch ex As Exception
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Copies the map's selected target (label, coordinate and type) into the active navigation
    ''' target, shows it in the panel fields, then redraws.
    ''' </summary>
    Private Sub MenuItem71_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem71.Click

        Way_Label = Map_target_label
        Try
            Target_Lat = Map_target_lat
            Target_Lon = Map_target_lon
            Target_type = Map_target_type
            ' isTarget is set inside the Try, so an exception raised while filling still leaves
            ' the copied target active.
            isTarget = True

            If Datum_f = 0 Then
                Fill_Target(Target_Lat, Target_Lon)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Target_Lat, Target_Lon)
            Else
                Fill_Target_Deg(Target_Lat, Target_Lon)
            End If

        Catch ex As Exception
        End Try

        Display_Map()

    End Sub

    ''' <summary>
    ''' Toggles the direction display; a redraw happens only when the map control is visible.
    ''' </summary>
    Private Sub MenuItem54_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem54.Click

        If Show_direction = 1 Then
            Show_direction = 0
            MenuItem54.Checked = False
        Else
            Show_direction = 1
            MenuItem54.Checked = True
        End If
        If Map_Base.Visible = True Then
            Display_Map()
        End If
    End Sub

    ''' <summary>
    ''' Toggles Averaging and its check mark without redrawing.
    ''' </summary>
    Private Sub MenuItem56_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem56.Click
        If Averaging = 1 Then
            Averaging = 0
            MenuItem56.Checked = False
        Else
            Averaging = 1
            MenuItem56.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' Opens the add-waypoint panel, reached from two menu items, prefilled with the current GPS
    ''' position when one is available.
    ''' </summary>
    Private Sub MenuItem65_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem65.Click, MenuItem157.Click

        'Tunning alternative Target (WayPoint)
        Get_pos_in_progress = False

        Hide_All(False)

        Panel1.Visible = True

        Grey_panel_pic.Visible = True

        Label12.Text = Language(111)

        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"
        TextBox9.Text = "0"

        Redraw_pos_box()

        ' Check if GPS receiver or simulator is connected
        If ((GPS_Fix <> Language(89)) Or Number_of_data > 0) And GPS_Active Then
            'GPS Position

            If Number_of_data < 3 Then  'Average position is not used for accuracy < 3
                ' Altitude is also refreshed here, unlike in the calibration handlers.
                Pos_Lat_Valid = GPS_Lat
                Pos_Lon_Valid = GPS_Lon
                Pos_Alt_Valid = GPS_Alt
            End If

            If Datum_f = 0 Then
                Fill_Target(Pos_Lat_Valid, Pos_Lon_Valid)
            ElseIf Datum_f = 1 Then
                Fill_Target_Short(Pos_Lat_Valid, Pos_Lon_Valid)
            Else
                Fill_Target_Deg(Pos_Lat_Valid, Pos_Lon_Valid)
            End If

        End If

        If Unit = 0 Then
            Label13.Text = "m"
        Else
            Label13.Text = "ft"
        End If

        ' TextBox9 is always overwritten with Pos_Alt_Valid, so without GPS it shows the last held
        ' altitude, not the "0" written above.
        If Unit = 0 Then 'meter
            TextBox9.Text = Math.Round(Pos_Alt_Valid, 2).ToString 'rounded to 2 decimals
        Else
            ' Metres are converted to feet at 3.2808399 ft per metre, so 100 m shows as 328.08.
            TextBox9.Text = Math.Round(Pos_Alt_Valid * 3.2808399, 2).ToString ' convert to feet and rounded to 2 decimals
        End If

        Label13.Visible = True 'm/ft unit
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

        ' Set only after the panel is fully shown and filled.
        Add_Mod_type = 0

    End Sub

End Class
