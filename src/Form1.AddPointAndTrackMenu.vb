' Handles the form's add, load, delete and track-interval commands. Confirming the entry screen
' turns degree, minute and second fields into signed decimal coordinates, then appends a mark or
' route point or overwrites one. Loading a track refills T_positions from a .trk or .gpx file.
' Deleting removes the list's selected rows from the array shown. Marks, routes and tracks live in
' arrays paired with a last-used index (m_max, r_max, t_max) and a capacity (M_dim_max, R_dim_max,
' Track_dim_max). ListView1_upload rebuilds the list from whichever array active_wp_type selects,
' and callers restore the list's visibility afterwards.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports OpenNETCF.Win32
Imports GpsToolsNETcf
Imports System.Threading


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper bound used to grow T_positions while a track file is read; it rises by one each time
    ''' t_max reaches Track_dim_max - 1.
    ''' </summary>
    Public Track_dim_max 'determine maximum array size to keep tracks, or trip data
    ''' <summary>
    ''' Set outside this file; in modify mode OK_Add_Click writes the edited fields into M_positions
    ''' or R_positions at this index.
    ''' </summary>
    Public m_index As Integer 'Index of location to modify in GUI calls
    ''' <summary>
    ''' Set only when a .trk header line contains both "GPS" and "Auto"; a True value stops the
    ''' simplify prompt after loading.
    ''' </summary>
    Public track_loaded_as_auto As Boolean 'Was the track loaded as automatic track? True = automatic

#Region " Windows Form Designer generated code "

    Friend WithEvents MenuItem77 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog3 As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Its Interval is set in milliseconds by the track-interval menu items at the end of this
    ''' file.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem80 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem81 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem82 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem87 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem88 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem89 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem90 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Passed to Parse_trackpoints_from_gpx when a .gpx track is loaded.
    ''' </summary>
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
#End Region

    ''' <summary>
    ''' Add_Mod_type picks marks (0) or route points (any other value), and isModify picks between
    ''' appending a new entry and overwriting the one at m_index.
    ''' </summary>
    Private Sub OK_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Add.Click
        'Same button used for coorrectly entered data when adding or modifying point(s) but different actions are required.
        Dim M_Name As String
        Dim m_Type As String
        Dim m_Desc As String
        Dim x1 As Double      'lat degrees
        Dim x1tam As Double
        Dim x2tam As Double
        Dim x3tam As Double
        Dim y1 As Double    'lon degrees
        Dim y1tam As Double
        Dim y2tam As Double
        Dim y3tam As Double
        Dim z1 As Double    'altitude
        ' These flags keep a minus sign typed on a zero degree value, which the x1tam < 0 test
        ' cannot see: "-0" degrees with 30 minutes gives -0.5, not 0.5.
        Dim s_inv As Boolean
        Dim w_inv As Boolean

        s_inv = False : w_inv = False
        Try
            'Check text box entries for correctness
            If TextBox3.Text.Trim = "" Or TextBox3.Text.Trim = vbNullString Then
                x1tam = 0
            Else
                If TextBox3.Text.Substring(0, 1) = "-" Then s_inv = True
                x1tam = Convert.ToDouble(TextBox3.Text)
            End If
            If TextBox4.Text.Trim = "" Or TextBox4.Text.Trim = vbNullString Then
                x2tam = 0
            Else
                x2tam = Convert.ToDouble(TextBox4.Text)
            End If
            If TextBox5.Text.Trim = "" Or TextBox5.Text.Trim = vbNullString Then
                x3tam = 0
            Else
                x3tam = Convert.ToDouble(TextBox5.Text)
            End If
            If TextBox8.Text.Trim = "" Or TextBox8.Text.Trim = vbNullString Then
                y1tam = 0
            Else
                If TextBox8.Text.Substring(0, 1) = "-" Then w_inv = True
                y1tam = Convert.ToDouble(TextBox8.Text)
            End If
            If TextBox7.Text.Trim = "" Or TextBox7.Text.Trim = vbNullString Then
                y2tam = 0
            Else
                y2tam = Convert.ToDouble(TextBox7.Text)
            End If
            If TextBox6.Text.Trim = "" Or TextBox6.Text.Trim = vbNullString Then
                y3tam = 0
            Else
                y3tam = Convert.ToDouble(TextBox6.Text)
            End If

            'Calculate actual value of lat, lon
            x1 = Math.Abs(x1tam) + Math.Abs(x2tam) / 60 + Math.Abs(x3tam) / 3600
            y1 = Math.Abs(y1tam) + Math.Abs(y2tam) / 60 + Math.Abs(y3tam) / 3600
            ' The altitude box has no blank check, so an empty value throws here and lands in the
            ' Catch with the invalid-input message.
            z1 = Convert.ToDouble(TextBox9.Text)
            ' With Unit above zero the altitude is typed in feet but stored in meters: 1000 ft
            ' becomes about 304.8 m.
            If Unit > 0 Then z1 = z1 / 3.2808399   'convert feet to meters
            M_Name = TextBox2.Text
            m_Type = ComboBox4.Text
            m_Desc = TextBox12.Text
            If x1tam < 0 Or s_inv = True Then
                x1 = -1 * x1
            End If
            If y1tam < 0 Or w_inv = True Then
                y1 = -1 * y1
            End If
            ' The range test runs after the sign is applied, so 90° 0' 1" (about 90.00028) is
            ' rejected, and nothing has been stored yet.
            If x1 > 90 Or x1 < -90 Or y1 > 180 Or y1 < -180 Then
                MsgBox(Language(101), vbExclamation, Language(102))
                Exit Sub
            End If

            If isModify = False Then
                If Add_Mod_type = 0 Then 'Mark
                    ' When the last used index is one below the tracked capacity the array gains
                    ' one slot before the append. With capacity 10 and m_max 9, the upper bound
                    ' becomes 11 and the capacity 11, and the entry goes to index 10.
                    If m_max = M_dim_max - 1 Then
                        ReDim Preserve M_positions(M_dim_max + 1)
                        M_dim_max = M_dim_max + 1
                    End If
                    m_max = m_max + 1
                    M_positions(m_max).lat = x1
                    M_positions(m_max).lon = y1
                    M_positions(m_max).alt = z1
                    If M_Name <> "" Then
                        M_positions(m_max).name = M_Name
                    Else 'use generic name
                        ' Unnamed marks get the localized generic name plus their index, e.g.
                        ' "(5)" for the fifth slot.
                        M_positions(m_max).name = Language(30) & " (" & m_max.ToString & ")"
                    End If
                    M_positions(m_max).type = m_Type
                    M_positions(m_max).desc = m_Desc
                    ' The GPS UTC time stamps the entry unless GPS_Fix equals the Language(89)
                    ' text; in that case the device clock is used.
                    If GPS_Fix <> Language(89) Then
                        M_positions(m_max).rec_date = Date_to_TS(GPS_UTC)
                    Else
                        M_positions(m_max).rec_date = Date_to_TS(Now)
                    End If
                    ' Only the marks are rewritten to the GPX store here; the route branch below
                    ' writes nothing to disk.
                    Write_wp_to_gpx("", 1)
                    ' The list is rebuilt only when it currently shows marks, and its visibility
                    ' is saved and restored because the rebuild may change it.
                    If active_wp_type = 0 Then ' add new location to screen if marks database selected for display
                        Dim vis As Boolean = ListView1.Visible
                        ListView1_upload()
                        ListView1.Visible = vis
                    End If
                    ' Without a map caller the screen returns to the marks list through
                    ' MenuItem31_Click; the map case is handled after both branches.
                    If Map_invoke = False Then 'from locate or find
                        Hide_All(True)
                        MenuItem31_Click(sender, e)
                    End If
                Else 'route
                    If r_max = R_dim_max - 1 Then
                        ReDim Preserve R_positions(R_dim_max + 1)
                        R_dim_max = R_dim_max + 1
                    End If
                    r_max = r_max + 1
                    R_positions(r_max).lat = x1
                    R_positions(r_max).lon = y1
                    R_positions(r_max).alt = z1
                    If M_Name <> "" Then
                        R_positions(r_max).name = M_Name
                    Else 'use generic name
                        R_positions(r_max).name = Language(171) & " (" & r_max.ToString & ")"
                    End If
                    R_positions(r_max).type = m_Type
                    R_positions(r_max).desc = m_Desc
                    If GPS_Fix <> Language(89) Then
                        R_positions(r_max).rec_date = Date_to_TS(GPS_UTC)
                    Else
                        R_positions(r_max).rec_date = Date_to_TS(Now)
                    End If
                    If active_wp_type = 4 Then
                        Dim vis As Boolean = ListView1.Visible
                        ListView1_upload()
                        ListView1.Visible = vis
                    End If
                    If Map_invoke = False Then 'from locate or find
                        Hide_All(True)
                        ' Route entries return to their own list screen through MenuItem149_Click.
                        MenuItem149_Click(sender, e)
                    End If
                End If
                ' When the entry came from the map, the map and its frame are redrawn with the
                ' base and OK controls visible.
                If Map_invoke = True Then
                    Hide_All(False)
                    Display_Map()
                    Panel2.Visible = True
                    Map_Ok.Visible = True
                    Map_Base.Visible = True
                    Display_map_frame()
                End If
            Else  'isModify
                'return to Locate menu
                If Add_Mod_type = 0 Then
                    ' Unlike an append, an empty name is stored as typed here and gets no generic
                    ' replacement.
                    M_positions(m_index).lat = x1
                    M_positions(m_index).lon = y1
                    M_positions(m_index).alt = z1
                    M_positions(m_index).name = M_Name
                    M_positions(m_index).type = m_Type
                    M_positions(m_index).desc = m_Desc
                    If GPS_Fix <> Language(89) Then
                        M_positions(m_index).rec_date = Date_to_TS(GPS_UTC)
                    Else
                        M_positions(m_index).rec_date = Date_to_TS(Now)
                    End If
                    Write_wp_to_gpx("", 1)
                Else
                    R_positions(m_index).lat = x1
                    R_positions(m_index).lon = y1
                    R_positions(m_index).alt = z1
                    R_positions(m_index).name = M_Name
                    R_positions(m_index).type = m_Type
                    R_positions(m_index).desc = m_Desc
                    If GPS_Fix <> Language(89) Then
                        R_positions(m_index).rec_date = Date_to_TS(GPS_UTC)
                    Else
                        R_positions(m_index).rec_date = Date_to_TS(Now)
                    End If
                End If

                ' Marks (0) and routes (4) are the two list types this edit can change, so only
                ' they trigger a rebuild.
                If active_wp_type = 4 Or active_wp_type = 0 Then
                    Dim vis As Boolean = ListView1.Visible
                    ListView1_upload()
                    ListView1.Visible = vis
                End If
                Hide_All(False)
                Panel1.Visible = True
                Grey_panel_pic.Visible = True
                Label12.Visible = True
                Cancel_Save.Visible = True
                Find_butt.Visible = True
                Locate_butt.Visible = True
                ' Base list size and position, scaled by is_PDA_VGA below for high-resolution
                ' screens.
                l_height = 152 : l_top = 47
                OK_View.Visible = True
                ' A value of -1 is replaced by the marks type before the combo boxes are set. Only
                ' in the other case is the list resized and shown directly.
                If active_wp_type = -1 Then
                    active_wp_type = 0
                    ComboBox2.SelectedIndex = active_wp_type 'fix for locate display
                    ComboBox3.SelectedIndex = active_wp_subtype
                Else
                    ListView1.Height = l_height * is_PDA_VGA
                    ListView1.Top = l_top * is_PDA_VGA
                    ListView1.Visible = True
                End If
                ComboBox2.Visible = True
                ComboBox3.Visible = True
            End If
        Catch f As Exception
            ' Parsing happens before any array is written, so a field that fails to convert leaves
            ' the stored data unchanged.
            MsgBox(Language(101), vbExclamation, Language(102))
        End Try

    End Sub

    '***************************EVENTS**************************
    Private Sub MenuItem77_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem77.Click
        ' Show_track is switched between 1 and 0 with the menu check mark kept in step, and the
        ' map is redrawn only if it is on screen.
        If Show_track = 1 Then
            Show_track = 0
            MenuItem77.Checked = False
        Else
            Show_track = 1
            MenuItem77.Checked = True
        End If
        If Map_Base.Visible = True Then Display_Map()
    End Sub
    ''' <summary>
    ''' Loads a track, replacing the current one. Rows of a .trk file are "lat;lon;alt;speed;time".
    ''' Afterwards it offers simplification, recomputes length and average speed, and refreshes the
    ''' map and the Language(50) &amp; " " &amp; Language(200) screen.
    ''' </summary>
    Private Sub MenuItem78_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem78.Click
        Dim converted_lines() As String
        Dim cont_inoutstr As String
        Dim readpos_fromtst As StreamReader = Nothing
        Dim flag As MsgBoxResult
        If OpenFileDialog3.ShowDialog() = DialogResult.OK Then
            flag = MsgBox(Language(114), vbYesNo + vbQuestion, Language(115))
            If flag = vbYes Then
                ' The old track is dropped before the file is read, so a failed read leaves only
                ' the rows parsed so far.
                t_max = 0 ' Rest max value
                track_loaded_as_auto = False
                ' The extension test has no leading dot, so any name ending in "trk" takes this
                ' path.
                If OpenFileDialog3.FileName.ToLower.EndsWith("trk") Then
                    Try
                        readpos_fromtst = New StreamReader(OpenFileDialog3.FileName)
                        cont_inoutstr = readpos_fromtst.ReadLine() 'skips header
                        ' An empty file gives Nothing here. The exception is shown below,
                        ' leaving t_max at 0.
                        If cont_inoutstr.IndexOf("GPS") > -1 Then
                            If cont_inoutstr.IndexOf("Auto") > -1 Then track_loaded_as_auto = True
                            cont_inoutstr = readpos_fromtst.ReadLine()
                        End If
                        ' Add following line to skip a header row when it is saved with a header row in a Pocket_Tuner file
                        Do
                            cont_inoutstr = readpos_fromtst.ReadLine()
                            If Not cont_inoutstr Is Nothing Then
                                converted_lines = cont_inoutstr.Split(";"c)
                                ' The array grows one slot at a time in the same way as the marks
                                ' array when adding a point.
                                If (t_max = Track_dim_max - 1) Then
                                    ReDim Preserve T_positions(Track_dim_max + 1)
                                    Track_dim_max = Track_dim_max + 1
                                End If
                                t_max = t_max + 1
                                T_positions(t_max).lat = Convert.ToDouble(converted_lines(0).Replace(".", Decimal_digit))
                                T_positions(t_max).lon = Convert.ToDouble(converted_lines(1).Replace(".", Decimal_digit))
                                T_positions(t_max).alt = Convert.ToDouble(converted_lines(2).Replace(".", Decimal_digit))
                                T_positions(t_max).speed = Convert.ToDouble(converted_lines(3).Replace(".", Decimal_digit))
                                ' The time column is read first as a numeric timestamp; if that
                                ' fails it is parsed as date text and converted by Date_to_TS.
                                Try
                                    T_positions(t_max).rec_date = Convert.ToInt64(converted_lines(4))
                                Catch f As Exception
                                    T_positions(t_max).rec_date = Date_to_TS(Convert.ToDateTime(converted_lines(4)))
                                End Try
                            End If
                        Loop Until cont_inoutstr Is Nothing
                        readpos_fromtst.Close()
                        If active_wp_type = 3 Then
                            Dim vis As Boolean = ListView1.Visible
                            ListView1_upload()
                            ListView1.Visible = vis
                        End If
                    Catch f As Exception
                        ' t_max keeps its count, which includes the row being parsed when the
                        ' error occurred.
                        If Not readpos_fromtst Is Nothing Then readpos_fromtst.Close()
                        MsgBox(f.Message)
                    End Try
                End If
                If OpenFileDialog3.FileName.ToLower.EndsWith("gpx") Then
                    ' GPX parsing, progress reporting and filling of T_positions are left to
                    ' Parse_trackpoints_from_gpx.
                    Parse_trackpoints_from_gpx(ProgressBar2, OpenFileDialog3.FileName, 0)
                    If active_wp_type = 3 Then
                        Dim vis As Boolean = ListView1.Visible
                        ListView1_upload()
                        ListView1.Visible = vis
                    End If
                End If
                ' Simplification is offered only for more than two points, for a track not marked
                ' as automatic, and while Tr_interval is still 0, meaning none of the interval
                ' items below has set it.
                If t_max > 2 And Not track_loaded_as_auto And Tr_interval = 0 Then
                    flag = MsgBox(Language(225), vbYesNo + vbQuestion, Language(115))
                    If flag = vbYes Then Track_simplify()
                End If
                Track_Length_Calc()
                Average_Speed_Calc()
                If Map_Base.Visible = True Then
                    Display_Map()
                End If
                If Label14.Text = Language(50) & " " & Language(200) Then Display_tc()
            End If
        End If
    End Sub
    Private Sub Track_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Track_OK.Click
        Hide_All(True)
    End Sub
    ''' <summary>
    ''' ComboBox2 index 0 deletes marks, 3 track points and 4 route points; only the marks are saved
    ''' back to GPX afterwards.
    ''' </summary>
    Private Sub Del_butt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim flag As MsgBoxResult
        Dim selected_items As System.Windows.Forms.ListView.SelectedIndexCollection
        Dim item_selected As Integer
        Dim descindex_selected As Integer
        Dim old_vis As Boolean 'to ignore DrawSubItem events when refreshing display
        Dim m As Integer
        Dim j As Integer
        Dim k As Integer

        flag = MsgBox(Language(117), vbYesNo + vbQuestion, Language(115))
        If flag = vbYes Then
            selected_items = ListView1.SelectedIndices()
            item_selected = -1
            If ComboBox2.SelectedIndex = 0 Then
                ' The rows, and so the selected ones, hold their indexes in rising order; going from
                ' the last selected one down, each shift moves no entry that is still to be deleted.
                For item_selected = selected_items.Count - 1 To 0 Step -1
                    ' The first column holds the array index, not the row position. For selected
                    ' indexes 2 and 5, deleting 5 first keeps 2 correct; deleting 2 first would
                    ' move entry 5 to 4.
                    descindex_selected = CInt(ListView1.Items(selected_items(item_selected)).SubItems(0).Text)
                    'remove in master data structure
                    For m = descindex_selected To m_max - 1
                        ' Each entry above the deleted one moves down a slot; the old last slot
                        ' keeps a copy but lies beyond the new m_max, so it is ignored.
                        M_positions(m) = M_positions(m + 1) 'prior way mixed types and generated error (N.B. Pocket Tuner does not have problem)
                    Next
                    m_max = m_max - 1
                Next
                Write_wp_to_gpx("", 1)
            End If
            If ComboBox2.SelectedIndex = 3 Then
                For item_selected = selected_items.Count - 1 To 0 Step -1
                    descindex_selected = CInt(ListView1.Items(selected_items(item_selected)).SubItems(0).Text)
                    'remove in master data structure
                    For j = descindex_selected To t_max - 1
                        T_positions(j) = T_positions(j + 1)
                    Next
                    t_max = t_max - 1
                Next
            End If
            If ComboBox2.SelectedIndex = 4 Then
                For item_selected = selected_items.Count - 1 To 0 Step -1
                    descindex_selected = CInt(ListView1.Items(selected_items(item_selected)).SubItems(0).Text)
                    'remove in master data structure
                    For k = descindex_selected To r_max - 1
                        R_positions(k) = R_positions(k + 1)
                    Next
                    r_max = r_max - 1
                Next
            End If
            'Remove from screen using same index values currently stored in ListView1
            old_vis = ListView1.Visible
            ' Rebuilding from the arrays renumbers the first column, so the remaining rows again
            ' match the shifted indexes.
            ListView1_upload()
            ListView1.Visible = old_vis
        End If
    End Sub
    'Event to set track interval

    Private Sub MenuItem80_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem80.Click
        ' Each interval item clears the other checks, checks itself, sets Timer2 in milliseconds
        ' and stores an ordinal code in Tr_interval: 1 s gives 1, 2 s gives 2.
        track_int_menu_clear()
        MenuItem80.Checked = True
        Timer2.Interval = 1000 '1 Sec
        Tr_interval = 1
    End Sub
    Private Sub MenuItem81_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem81.Click
        track_int_menu_clear()
        MenuItem81.Checked = True
        Timer2.Interval = 2000 '2 Sec
        Tr_interval = 2
    End Sub
    Private Sub MenuItem82_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem82.Click
        track_int_menu_clear()
        MenuItem82.Checked = True
        Timer2.Interval = 5000 '5 Sec
        ' The code is a position in the menu, not seconds: 5 s is stored as 3.
        Tr_interval = 3
    End Sub


    Private Sub MenuItem87_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem87.Click
        track_int_menu_clear()
        MenuItem87.Checked = True '10 Sec
        Timer2.Interval = 10000
        ' 10 s gives code 4, 30 s gives 5 and 1 minute gives 6.
        Tr_interval = 4
    End Sub
    Private Sub MenuItem88_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem88.Click
        track_int_menu_clear()
        MenuItem88.Checked = True '30 Sec
        Timer2.Interval = 30000
        Tr_interval = 5
    End Sub
    Private Sub MenuItem89_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem89.Click
        track_int_menu_clear()
        MenuItem89.Checked = True '1 Min
        Timer2.Interval = 60000
        Tr_interval = 6
    End Sub
    Private Sub MenuItem90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem90.Click
        track_int_menu_clear()
        MenuItem90.Checked = True '5 Min
        Timer2.Interval = 300000
        ' The longest interval, 5 minutes, is 300000 ms with code 7.
        Tr_interval = 7
    End Sub

End Class           'form1
