Imports GpsToolsNETcf
Imports System.Math 
Imports System.IO
Imports Microsoft.WindowsCE.Forms
Imports System.Data.SqlTypes
Imports OpenNETCF.IO.Serial
Imports System.Drawing.Printing 'For printing
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public GPS_Centered As Byte
    Public Blank_map_res_x, Blank_map_res_y As Integer
    Public Geo_mode As Byte

    Friend WithEvents MenuItem59 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem63 As System.Windows.Forms.MenuItem

    Public Sub Map_settings() ' Configure the map according to the geographical reference read and the scale desired

        MenuItem3.Checked = False ' If another reading has to be done , uncheck the menu
      
        Terra_image_mode = 0
        ' A latitude of 255 marks a reference point as not yet read, so nothing is recalculated
        ' until both points are set.
        If Not Set1_lat = 255 And Not Set2_lat = 255 Then ' Verify that the geographichal reference is complete
            Try
                ' The Doubles make a zero span give Infinity or NaN rather than an exception, so
                ' the explicit check below is what rejects coincident points.
                Pix_x_2_Lon = Abs(Set1_x - Set2_x) / Abs(Set1_lon - Set2_lon) 'Calculate the resolution in pixel for degree
                Pix_y_2_Lat = Abs(Set1_y - Set2_y) / Abs(Set1_lat - Set2_lat)

                If Abs(Set1_x - Set2_x) = 0 Or Abs(Set1_y - Set2_y) = 0 Or Abs(Set1_lon - Set2_lon) = 0 Or Abs(Set1_lat - Set2_lat) = 0 Or Abs(Set1_lon - Set2_lon) = 0 Then
                    MsgBox(Language(110), MsgBoxStyle.Exclamation, Language(102)) 'Verify that the reference is correct
                    Set1_lat = 255
                    Set2_lat = 255
                    Pix_x_2_Lon = 4096
                    Pix_y_2_Lat = 4096
                    Map_calibrated = False
                Else
                    ' Uses the unscaled resolution, before Map_scale is applied below. Example:
                    ' points (100,200) at 10°E 45°N and (300,600) at 12°E 44°N give 100 and 400 px
                    ' per degree, so the origin is 45.5°N, 9°E. Latitude is added because y grows
                    ' downward.
                    Map_lat_ref = Set1_lat + Set1_y / Pix_y_2_Lat ' Geographical coordinate of the top-left corner
                    Map_lon_ref = Set1_lon - Set1_x / Pix_x_2_Lon

                    Map_calibrated = True
                    ' Rescaled only after the origin is fixed, so the origin is independent of the
                    ' chosen scale.
                    Pix_x_2_Lon = Abs(Set1_x - Set2_x) * Map_scale / Abs(Set1_lon - Set2_lon) 'Calculate the resolution in pixel for degree
                    Pix_y_2_Lat = Abs(Set1_y - Set2_y) * Map_scale / Abs(Set1_lat - Set2_lat)
                    MenuItem70.Enabled = True
                    MenuItem91.Enabled = True

                    MenuItem71.Enabled = True
                    MenuItem96.Enabled = True
                    If Geo_mode = 1 Then
                        MenuItem112.Enabled = True
                    End If
                    MenuItem97.Enabled = True
                End If

            Catch
                MsgBox(Language(110), MsgBoxStyle.Exclamation, Language(102)) 'Verify that the reference is correct
            End Try
            Try  ' regenerate gmi file (to make sure set1 and set 2 are always in separate lines!).
                If Me.Map_calibrated = True And map_from_GTM = 0 Then
                    ' The .gmi name is the map name cut at its last "." and is overwritten each
                    ' time.
                    Dim Mystream As StreamWriter = New StreamWriter(Map_fname.Remove(Map_fname.LastIndexOf("."), Map_fname.Length - Map_fname.LastIndexOf(".")) & ".gmi", False)
                    Mystream.WriteLine(Set1_x)
                    Mystream.WriteLine(Set1_y)
                    Mystream.WriteLine(Set2_x)
                    Mystream.WriteLine(Set2_y)
                    ' Coordinates are always written with "." as the decimal separator, whatever
                    ' the local one is.
                    Mystream.WriteLine(Replace(Set1_lon, Decimal_digit, "."))
                    Mystream.WriteLine(Replace(Set1_lat, Decimal_digit, "."))
                    Mystream.WriteLine(Replace(Set2_lon, Decimal_digit, "."))
                    Mystream.WriteLine(Replace(Set2_lat, Decimal_digit, "."))
                    Mystream.WriteLine(Me.Map_width.ToString)
                    Mystream.WriteLine(Me.Map_height.ToString)
                    Mystream.WriteLine(Map_fname)
                    Mystream.Close()

                End If
            Catch

            End Try

        End If
        Exit Sub
    End Sub

    Public Sub Blank_Map_settings()
        ' A blank map has no reference points: its origin is 0,0 and its resolution comes only
        ' from the settings.
        Pix_x_2_Lon = Blank_map_res_x * Map_scale
        Pix_y_2_Lat = Blank_map_res_y * Map_scale
        Map_lat_ref = 0
        Map_lon_ref = 0
        Map_calibrated = True
       

        MenuItem70.Enabled = True
        MenuItem91.Enabled = True

        MenuItem71.Enabled = True
        MenuItem96.Enabled = True
        If Geo_mode = 1 Then
            MenuItem112.Enabled = True
        End If
        MenuItem97.Enabled = True

    End Sub

    Private Sub MenuItem59_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem59.Click
        If GPS_Centered = 1 Then
            GPS_Centered = 0
            MenuItem59.Checked = False
        Else
            GPS_Centered = 1
            MenuItem59.Checked = True

        End If
        ' Redraw only when the map is on screen; otherwise the new setting takes effect on the
        ' next display.
        If Map_Base.Visible = True Then
            Display_Map()
        End If
    End Sub

  
   
    Private Sub MenuItem63_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem63.Click

        If Map_waypoints = 1 Then
            Map_waypoints = 0
            MenuItem63.Checked = False
        Else
            Map_waypoints = 1
            MenuItem63.Checked = True

        End If
        If Map_Base.Visible = True Then Display_Map()

    End Sub

End Class
