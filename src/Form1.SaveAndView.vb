' Handles the main form's screens for saving, viewing and browsing positions, and the switch
' between metric and imperial units. Saving takes two clicks on the Save control. The first click,
' with saveGetPos set, lays out the save panel. The second appends the entry to M_positions,
' writes it to the GPX store and returns to the main view. Whether the raw GPS fix or the position
' built from collected data is shown and stored depends on Number_of_data reaching 3. OK_View
' reads the selected ListView1 row, uses its first column as an index into whichever position
' array active_wp_type selects, and shows the entry on the map or in the label panel.
Imports System
Imports System.Convert
Imports System.Math
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports OpenNETCF.IO.Serial
Imports Microsoft.Win32
Imports Microsoft.WindowsCE.Forms

Imports GpsToolsNETcf.Win32
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem34 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Map_Base As System.Windows.Forms.PictureBox
    Friend WithEvents Map_Ok As System.Windows.Forms.PictureBox
    Friend WithEvents Pos_view_back As System.Windows.Forms.PictureBox
    Friend WithEvents OK_View As System.Windows.Forms.PictureBox
    Friend WithEvents Cancel_View As System.Windows.Forms.PictureBox
    Friend WithEvents Cancel_Save As System.Windows.Forms.PictureBox
    Friend WithEvents Save As System.Windows.Forms.PictureBox
    Friend WithEvents Grey_panel_pic As System.Windows.Forms.PictureBox
    Friend WithEvents Stop_butt As System.Windows.Forms.PictureBox
    Friend WithEvents Start_butt As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents OK_Getpos As System.Windows.Forms.PictureBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox

#End Region

#Region "Public Var"

    ''' <summary>
    ''' Last fix values read from the GPS. The Shared latitude and longitude are the ones stored
    ''' when fewer than three data points have been collected.
    ''' </summary>
    Public GPS_UTC As Date
    Public Shared GPS_Lat As Double
    Public Shared GPS_Lon As Double
    Public GPS_Alt As Double
    Public GPS_Fix As String
    ''' <summary>
    ''' Once this reaches 3, the Pos_*_Valid values replace the raw GPS fix in both the displays and
    ''' saved waypoints. Below 3 the save form shows the Language(90) text instead of coordinates.
    ''' </summary>
    Public Number_of_data As Integer 'Number of data used to define position
    Public Pos_Lat_Valid As Double
    Public Pos_Lon_Valid As Double
    Public Pos_Alt_Valid As Double
    Public Dist As Double
    Public GPS_Valid_Data As Integer
    Public Shared Unit As Byte
    Public Shared Datum_f As Byte
    Public GPS_Active As Boolean
    Public isLocate As Boolean
    Public showLocate As Boolean
    ''' <summary>
    ''' Set when the next Save click should open the save panel rather than store the entry.
    ''' Save_Click and Cancel_Save_Click clear it, and Cancel_View_Click reads it to return to the
    ''' get-position screen.
    ''' </summary>
    Public saveGetPos As Boolean
	Private Get_pos_in_progress As Boolean
    ''' <summary>
    ''' Chooses the array that OK_View reads: 0 M_positions, 1 G_positions, 2 P_positions, 3
    ''' T_positions, 4 R_positions.
    ''' </summary>
    Public active_wp_type As Integer
    Public active_wp_subtype As Byte
	''' <summary>
	''' l_height and l_top are ListView1's base height and top before scaling by is_PDA_VGA. m_max
	''' is the index of the last used slot in M_positions.
	''' </summary>
	Public l_height, l_top, m_max As Integer
    ''' <summary>
    ''' Capacity counter for M_positions. Save_Click grows the array whenever m_max reaches
    ''' M_dim_max - 1.
    ''' </summary>
    Public M_dim_max As Object
    Public Track_length As Double
    Public Save_pos_active As Boolean
    Public is_PDA_VGA As Byte
    Private M_positions() As Position_data 'store all measured positions
    Private G_positions() As Position_data 'store all geocache positions
    Private P_positions() As Partner_data  'store all partner positions
    Private T_positions() As Track_data
    Private R_positions() As Route_data
    Public Shared Language() As String

#End Region


#Region "Locate"

    ''' <summary>
    ''' The first click (saveGetPos set) builds the save form and a later click stores the entry.
    ''' Clearing saveGetPos at the start of the first branch is what sends the next click into the
    ''' storing branch.
    ''' </summary>
    Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save.Click
        Dim old_view As Boolean
        If saveGetPos Then
            saveGetPos = False
            Hide_All(False)
            Panel1.Visible = True
            Grey_panel_pic.Visible = True
            Label1.Visible = True : Label2.Visible = True : Label3.Visible = True : Label4.Visible = True
            ' With fewer than three collected data points there is no derived position, so the
            ' placeholder text is shown. Save is made visible only in the Else branch, once a
            ' derived position exists.
            If Number_of_data < 3 Then
                Label5.Text = Language(90) : Label6.Text = Language(90) : Label7.Text = Language(90)
            Else
                ' The formatter follows Datum_f. Its second argument is 1 for latitude and 2 for
                ' longitude.
                If Datum_f = 0 Then
                    Label5.Text = Long_Format(Pos_Lat_Valid, 1, 0) : Label6.Text = Long_Format(Pos_Lon_Valid, 2, 0)
                ElseIf Datum_f = 1 Then
                    Label5.Text = Short_Format(Pos_Lat_Valid, 1, 0) : Label6.Text = Short_Format(Pos_Lon_Valid, 2, 0)
                Else
                    Label5.Text = Short_Format_Deg(Pos_Lat_Valid, 1, 0) : Label6.Text = Short_Format_Deg(Pos_Lon_Valid, 2, 0)
                End If

                ' Altitude is kept in metres and any non-zero Unit shows feet, e.g. 100 m becomes
                ' 328.08 ft.
                If Unit = 0 Then
                    Label7.Text = Round(Pos_Alt_Valid, 2).ToString & " m"
                Else
                    Label7.Text = Round(Pos_Alt_Valid * 3.2808399, 2).ToString & " ft"
                End If
                Save.Visible = True
            End If
            Label12.Text = Language(74) : Label12.Visible = True
            Label5.Visible = True : Label6.Visible = True : Label7.Visible = True
            Label8.Visible = True : Label25.Visible = True : Label27.Visible = True
            ' Reset the type choice so each new save starts from the first entry in ComboBox4.
            ComboBox4.SelectedIndex = 0
            ComboBox4.Visible = True : TextBox12.Visible = True : TextBox2.Visible = True
            Cancel_Save.Visible = True
        Else
            ' The array grows before m_max is incremented. With M_dim_max = 10 and m_max = 9, it
            ' is redimensioned to upper bound 11, M_dim_max becomes 11 and the new entry goes into
            ' slot 10, so the writes below stay in range.
            If m_max = M_dim_max - 1 Then
                ReDim Preserve M_positions(M_dim_max + 1)
                M_dim_max = M_dim_max + 1
            End If
            m_max = m_max + 1
            ' Stores the same position the save form showed: the raw GPS fix below three data
            ' points, otherwise the derived Pos_*_Valid position.
            If Number_of_data < 3 Then
                M_positions(m_max).lat = GPS_Lat
                M_positions(m_max).lon = GPS_Lon
                M_positions(m_max).alt = GPS_Alt
            Else
                M_positions(m_max).lat = Pos_Lat_Valid
                M_positions(m_max).lon = Pos_Lon_Valid
                M_positions(m_max).alt = Pos_Alt_Valid
            End If
            M_positions(m_max).name = TextBox2.Text
            M_positions(m_max).type = ComboBox4.Text
            M_positions(m_max).desc = TextBox12.Text
            ' The GPS UTC time becomes the record date unless GPS_Fix equals the Language(89)
            ' text, in which case the device clock supplies it.
            If GPS_Fix <> Language(89) Then
                M_positions(m_max).rec_date = Date_to_TS(GPS_UTC)
            Else
                M_positions(m_max).rec_date = Date_to_TS(Now)
            End If
            ' Persist the new waypoint before refreshing any view that reads from it.
            Write_wp_to_gpx("", 1)
            ' Only the list for type 0 is rebuilt here. Its visibility is restored afterwards so
            ' the refresh neither shows nor hides it.
            If active_wp_type = 0 Then
                old_view = ListView1.Visible
                ListView1_upload()
                ListView1.Visible = old_view
            End If
            Get_pos_in_progress = False
            Display_Data()

            Get_pos_in_progress = False
            ' Resume GPS reading if it was paused for this save.
            If Save_pos_active Then
                GPS_Active = True
            End If
            Hide_All(True)
        End If
    End Sub

    ''' <summary>
    ''' Abandons a save or view and clears the pending flags. If a save paused GPS reading, it
    ''' resumes it and clears Save_pos_active. It then returns to the map in locate mode, or to the
    ''' main view otherwise.
    ''' </summary>
    Private Sub Cancel_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Save.Click
        If saveGetPos Then
            saveGetPos = False
        End If
        Get_pos_in_progress = False
        If Save_pos_active Then
            GPS_Active = True
            Save_pos_active = False
        End If
        ' In locate mode the map screen is rebuilt: Display_Map draws it, and Display_map_frame
        ' runs after the map controls are made visible.
        If isLocate Then
            Hide_All(False)
            Display_Map()
            Panel2.Visible = True
            Map_Ok.Visible = True
            Map_Base.Visible = True

            Display_map_frame()
        Else
            Hide_All(True)
        End If
    End Sub

    ''' <summary>
    ''' Discards the collected position data so the next position starts from zero samples. The
    ''' labels get the placeholder text, and Save is hidden because nothing can be stored from this
    ''' data.
    ''' </summary>
    Private Sub MenuItem30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem30.Click
        Number_of_data = 0
        Pos_Lat_Valid = 0
        Pos_Lon_Valid = 0
        Pos_Alt_Valid = 0
        Dist = 0
        Display_Data()
        Label5.Text = Language(90) : Label6.Text = Language(90) : Label7.Text = Language(90)
        Label10.Text = 0
        Save.Visible = False
    End Sub

#End Region


    ''' <summary>
    ''' Shows the current position read-only, with the number of collected data points in Label10.
    ''' </summary>
    Private Sub MenuItem67_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem67.Click

        Get_pos_in_progress = False
        Hide_All(False)
        Panel1.Visible = True : Grey_panel_pic.Visible = True
        Label1.Visible = True : Label2.Visible = True : Label3.Visible = True
        ' Below three collected points, the raw fix is shown if at least one valid GPS record
        ' exists, otherwise the placeholder. From three on, the derived position is shown.
        If Number_of_data < 3 Then
            If GPS_Valid_Data > 0 Then
                If Datum_f = 0 Then
                    Label5.Text = Long_Format(GPS_Lat, 1, 0) : Label6.Text = Long_Format(GPS_Lon, 2, 0)
                ElseIf Datum_f = 1 Then
                    Label5.Text = Short_Format(GPS_Lat, 1, 0) : Label6.Text = Short_Format(GPS_Lon, 2, 0)
                Else
                    Label5.Text = Short_Format_Deg(GPS_Lat, 1, 0) : Label6.Text = Short_Format_Deg(GPS_Lon, 2, 0)
                End If

                If Unit = 0 Then
                    Label7.Text = Round(GPS_Alt, 2).ToString & " m"
                Else
                    Label7.Text = Round(GPS_Alt * 3.2808399, 2).ToString & " ft"
                End If
            Else
                Label5.Text = Language(90) : Label6.Text = Language(90) : Label7.Text = Language(90)
            End If

        Else
            If Datum_f = 0 Then
                Label5.Text = Long_Format(Pos_Lat_Valid, 1, 0) : Label6.Text = Long_Format(Pos_Lon_Valid, 2, 0)
            ElseIf Datum_f = 1 Then
                Label5.Text = Short_Format(Pos_Lat_Valid, 1, 0) : Label6.Text = Short_Format(Pos_Lon_Valid, 2, 0)
            Else
                Label5.Text = Short_Format_Deg(Pos_Lat_Valid, 1, 0) : Label6.Text = Short_Format_Deg(Pos_Lon_Valid, 2, 0)
            End If

            If Unit = 0 Then
                Label7.Text = Round(Pos_Alt_Valid, 2).ToString & " m"
            Else
                Label7.Text = Round(Pos_Alt_Valid * 3.2808399, 2).ToString & " ft"
            End If
        End If

        Label5.Visible = True : Label6.Visible = True : Label7.Visible = True
        Label9.Visible = True : Label11.Visible = True : Label10.Text = Number_of_data : Label10.Visible = True
        Cancel_View.Visible = True
    End Sub

    ''' <summary>
    ''' When a save is pending, goes back to the get-position screen with only OK_Getpos offered and
    ''' starts reading the GPS if it is not already active. Otherwise it returns to the main view.
    ''' </summary>
    Private Sub Cancel_View_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_View.Click
        If saveGetPos Then
            Hide_All(False)
            Stop_butt.Visible = False : Start_butt.Visible = False
            OK_Getpos.Visible = True
            If Not GPS_Active Then
                GPS_StartRead()
            End If
        Else
            Hide_All(True)
        End If
    End Sub

#Region "Locate"

    ''' <summary>
    ''' Opens the point browser on type 0. If another type was active, only the combo box indices
    ''' are reset here and ListView1 is neither sized nor shown. Otherwise the list is sized and
    ''' shown directly.
    ''' </summary>
    Private Sub MenuItem31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem31.Click
        Get_pos_in_progress = False
        Hide_All(False)
        Panel1.Visible = True : Grey_panel_pic.Visible = True
        Label12.Visible = True : Cancel_Save.Visible = True
        Find_butt.Visible = True : Locate_butt.Visible = True
        ' Scaled by is_PDA_VGA below, e.g. a factor of 2 gives a 304-pixel-high list at top 94.
        l_height = 152
        l_top = 47
        OK_View.Visible = True
        If active_wp_type <> 0 Then
            active_wp_type = 0
            ComboBox2.SelectedIndex = active_wp_type 'waypoints
            ComboBox3.SelectedIndex = active_wp_subtype
        Else
            ListView1.Height = l_height * is_PDA_VGA
            ListView1.Top = l_top * is_PDA_VGA
            ListView1.Visible = True
        End If

        ComboBox2.Visible = True : ComboBox3.Visible = True
    End Sub


    ''' <summary>
    ''' Reads the selected list row and shows that entry either on the map (locate mode) or in the
    ''' label panel.
    ''' </summary>
    Private Sub OK_View_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_View.Click
        Dim item As Integer
        Dim itemCol As ListView.SelectedIndexCollection = Me.ListView1.SelectedIndices
        Dim lat, lon, alt, speed As Double
        Dim item_name, item_desc, item_time, item_type As String
        ' -1 means no heading. Only the partner case sets it, and a set heading later selects the
        ' speed-and-heading layout.
        Dim heading As Double = -1
        ' item stays -1 when nothing is selected, so the display block below is skipped. With
        ' several rows selected, the values of the last one are kept.
        item = -1
        item_time = ""
        For Each item In itemCol
            Select Case active_wp_type
                Case 0
                    ' The first column's text is parsed as the index into the chosen array, not
                    ' the row's position in the list.
                    lat = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lat
                    lon = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lon
                    alt = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).alt
                    item_name = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).name
                    item_type = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    ' An empty type falls back to a fixed label for the category.
                    If item_type = "" Then
                        item_type = "Waypoint"
                    End If
                    item_desc = M_positions(CInt(ListView1.Items(item).SubItems(0).Text)).desc
                Case 1
                    lat = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lat
                    lon = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lon
                    alt = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).alt
                    item_name = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).name
                    item_type = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    If item_type = "" Then
                        item_type = "Geocache"
                    End If
                    item_desc = G_positions(CInt(ListView1.Items(item).SubItems(0).Text)).desc
                Case 2
                    lat = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lat
                    lon = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lon
                    alt = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).alt
                    item_name = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).name
                    ' Partners and track points relabel the last two rows to show speed with
                    ' heading or end time, instead of type and description.
                    Label4.Text = Language(207) & ":"
                    Label25.Text = Language(168) & ":"
                    Label27.Text = Language(166) & ":"
                    speed = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).speed
                    heading = P_positions(CInt(ListView1.Items(item).SubItems(0).Text)).heading
                Case 3
                    lat = T_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lat
                    lon = T_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lon
                    alt = T_positions(CInt(ListView1.Items(item).SubItems(0).Text)).alt
                    ' Track points are shown as a localized label plus their index.
                    item_name = Language(171) & " (" & ListView1.Items(item).SubItems(0).Text & ")"
                    Label4.Text = Language(207) & ":"
                    Label25.Text = Language(168) & ":" 'Speed
                    Label27.Text = Language(213) & ":" 'End time
                    speed = T_positions(CInt(ListView1.Items(item).SubItems(0).Text)).speed
                    ' item_time is set only here, so a non-blank value selects the
                    ' speed-and-end-time layout below.
                    item_time = TS_to_Date(T_positions(CInt(ListView1.Items(item).SubItems(0).Text)).rec_date, True)
                Case 4
                    lat = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lat
                    lon = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).lon
                    alt = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).alt
                    item_name = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).name
                    item_type = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).type
                    Label4.Text = Language(204) & ":"
                    Label25.Text = Language(205) & ":"
                    Label27.Text = Language(206) & ":"
                    If item_type = "" Then
                        item_type = "Routepoint"
                    End If
                    item_desc = R_positions(CInt(ListView1.Items(item).SubItems(0).Text)).desc
            End Select

        Next
        If item <> -1 Then
            If isLocate Then
                Hide_All(False)
                ' showLocate is true only while Display_Map runs.
                showLocate = True
                Display_Map()
                showLocate = False
                Panel2.Visible = True
                Map_Ok.Visible = True
                Map_Base.Visible = True
                Display_map_frame()
            Else
                OK_View.Visible = False
                Cancel_Save.Visible = False
                Pos_view_back.Visible = True
                ListView1.Visible = False
                ComboBox2.Visible = False
                ComboBox3.Visible = False
                Find_butt.Visible = False
                Locate_butt.Visible = False
                If Datum_f = 0 Then
                    Label5.Text = Long_Format(lat, 1, 0) : Label6.Text = Long_Format(lon, 2, 0)
                ElseIf Datum_f = 1 Then
                    Label5.Text = Short_Format(lat, 1, 0) : Label6.Text = Short_Format(lon, 2, 0)
                Else
                    Label5.Text = Short_Format_Deg(lat, 1, 0) : Label6.Text = Short_Format_Deg(lon, 2, 0)
                End If

                ' If a heading is set, speed and heading are shown. Otherwise a track time shows
                ' speed and end time, and anything else shows type and description. Speed is
                ' treated as km/h: 100 km/h shows as 62.5 mph for Unit 1, or 54 knot otherwise.
                If Unit = 0 Then
                    Label7.Text = Round(alt, 2).ToString & " m"
                    If heading > -1 Then
                        Label26.Text = Round(speed, 2).ToString & " km/h" 'speed
                        Label28.Text = Round(heading, 2).ToString & "°" 'heading
                    ElseIf item_time.Trim <> "" Then
                        Label26.Text = Round(speed, 2).ToString & " km/h" 'speed
                        Label28.Text = item_time
                    Else
                        Label26.Text = item_type
                        Label28.Text = item_desc
                    End If
                ElseIf Unit = 1 Then
                    Label7.Text = Round(alt * 3.2808399, 2).ToString & " ft"
                    If heading > -1 Then
                        Label26.Text = Round(speed / 1.6, 2).ToString & " mph"
                        Label28.Text = Round(heading, 2).ToString & "°" 'heading
                    ElseIf item_time.Trim <> "" Then
                        Label26.Text = Round(speed / 1.6, 2).ToString & " mph"
                        Label28.Text = item_time
                    Else
                        Label26.Text = item_type
                        Label28.Text = item_desc

                    End If
                Else
                    ' Units other than 0 and 1 still show altitude in feet; only the speed
                    ' switches to knots.
                    Label7.Text = Round(alt * 3.2808399, 2).ToString & " ft"
                    If heading > -1 Then
                        Label26.Text = Round(speed / 1.852, 2).ToString & " knot" 'speed
                        Label28.Text = Round(heading, 2).ToString & "°" 'heading
                    ElseIf item_time.Trim <> "" Then
                        Label26.Text = Round(speed / 1.852, 2).ToString & " knot" 'speed
                        Label28.Text = item_time
                    Else
                        Label26.Text = item_type
                        Label28.Text = item_desc
                    End If
                End If
                ' Long names are cut to 20 characters plus an ellipsis, so a 30-character name
                ' becomes 23 characters. Names of 21 to 25 characters are kept whole.
                If item_name.Length > 25 Then
                    item_name = item_name.Substring(0, 20) & "..."
                End If
                Label10.Text = item_name

                Label1.Visible = True : Label2.Visible = True
                Label3.Visible = True : Label4.Visible = True
                Label5.Visible = True : Label6.Visible = True
                Label7.Visible = True
                Label10.Visible = True : Label25.Visible = True
                Label26.Visible = True : Label27.Visible = True
                Label28.Visible = True
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Switches to metric. Track_length is converted from feet only when the previous Unit was
    ''' non-zero, because Units 1 and 2 both keep lengths in feet, e.g. 328.08 ft becomes 100 m.
    ''' </summary>
    Private Sub MenuItem33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem33.Click

        If Unit > 0 Then
            Track_length /= 3.2808399
            If Grey_panel_pic.Visible Then
                ' The value being edited in TextBox9 is converted too. If its text is not a
                ' number, the empty Catch leaves it unchanged, and the label still switches to m.
                Try
                    If TextBox9.Visible Then
                        TextBox9.Text = (Convert.ToDouble(TextBox9.Text) / 3.2808399).ToString
                    End If
                Catch ex As Exception
                End Try

                Label13.Text = "m"
            End If
        End If
        Unit = 0
        MenuItem33.Checked = True : MenuItem34.Checked = False
        MenuItem58.Checked = False
        ' Dist is reset rather than converted, and the displays and any visible map are redrawn in
        ' the new unit.
        Dist = 0
        Display_Data()
        If Map_Base.Visible Then
            Display_Map()
        End If
    End Sub

    ''' <summary>
    ''' Switches to feet and mph. Only a switch from Unit 0 converts Track_length, e.g. 100 m
    ''' becomes 328.08 ft; coming from Unit 2 it is already in feet.
    ''' </summary>
    Private Sub MenuItem34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem34.Click
        If Unit = 0 Then
            Track_length *= 3.2808399
            If Grey_panel_pic.Visible Then
                ' Same conversion for the value being edited; a non-numeric entry is left as it
                ' is.
                Try
                    If TextBox9.Visible Then
                        TextBox9.Text = (Convert.ToDouble(TextBox9.Text) * 3.2808399).ToString
                    End If
                Catch ex As Exception
                End Try

                Label13.Text = "ft"
            End If
        End If
        Unit = 1
        ' MenuItem58 is unchecked so only one unit item shows as checked.
        MenuItem34.Checked = True : MenuItem33.Checked = False
        MenuItem58.Checked = False
        Dist = 0
        Display_Data()
        If Map_Base.Visible Then
            Display_Map()
        End If
    End Sub

End Class
