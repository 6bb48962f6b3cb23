Imports System.IO
Imports System.Reflection

''' <summary>
''' Waypoint, geocache and route files, the point list and leaving a screen: the rules the list,
''' file and screen jobs rest on, through the form's own readers and handlers.
''' </summary>
Public Class FilesTests

    <Fact>
    Public Sub Marks_written_as_GPX_come_back_whole_through_the_waypoint_reader()
        Dim file As String = TempFile(".gpx")
        ' Element 0 stays empty; the points sit at indexes 1 to m_max, as the form's lists are
        ' filled from 1.
        Dim marks(2) As Position_data
        marks(1).lat = 47.123456 : marks(1).lon = -19.5 : marks(1).alt = 120.25
        ' The ampersand and angle bracket must be escaped when written and restored when read; the
        ' empty description checks that an empty element is kept.
        marks(1).name = "Tom & Jerry <1>" : marks(1).desc = "" : marks(1).type = "Geocache"
        marks(2).lat = -33.25 : marks(2).lon = 151.125 : marks(2).alt = 0
        marks(2).name = "Home" : marks(2).desc = "second" : marks(2).type = ""
        Using form As New Form1()
            ' Takes the character after the "1" in (1.1).ToString(), which is the current
            ' culture's decimal separator, for example "." when 1.1 prints as "1.1".
            Form1.Decimal_digit = (1.1).ToString().Substring(1, 1)
            SetField(form, "M_positions", marks)
            form.m_max = 2
            form.Write_wp_to_gpx(file, 1)

            form.Geocaching_fname = file
            ' G_dim_max of 2 with an array of indexes 0 to 2 leaves room for exactly the two
            ' points written.
            form.G_dim_max = 2
            SetField(form, "G_positions", New Position_data(2) {})
            Invoke(form, "Parse_GC_waypoints_from_gpx", New ProgressBar())
            Dim read() As Position_data = Field(form, "G_positions")

            Assert.Equal(2, form.g_max)
            ' The last argument compares to 6 decimal places.
            Assert.Equal(47.123456, read(1).lat, 6)
            Assert.Equal(-19.5, read(1).lon, 6)
            Assert.Equal(120.25, read(1).alt, 6)
            ' Escaped markup comes back as typed; an empty description stays empty instead of
            ' taking the text of the next element.
            Assert.Equal("Tom & Jerry <1>", read(1).name)
            Assert.Equal("", read(1).desc)
            Assert.Equal("Geocache", read(1).type)
            Assert.Equal(-33.25, read(2).lat, 6)
            Assert.Equal("Home", read(2).name)
            Assert.Equal("second", read(2).desc)
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub A_loc_file_replaces_the_geocache_list_with_code_title_and_place()
        Dim file As String = TempFile(".loc")
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf &
            "<loc version=""1.0"" src=""Groundspeak""><waypoint><name id=""GC1A2B3""><![CDATA[Old Mill by Ann & Bob]]></name>" &
            "<coord lat=""47.5025"" lon=""-19.0401""/><type>Geocache</type><link text=""Cache Details"">http://example.org/GC1A2B3</link></waypoint>" &
            "<waypoint><name id=""GC9Z"">Plain title</name><coord lat=""-33.25"" lon=""151.125""/><type>Geocache</type>" &
            "<link text=""Cache Details"">http://example.org/GC9Z</link></waypoint></loc>")
        ' Three old entries with altitude 5 and description "old" show whether the reader replaces
        ' the list or adds to it.
        Dim old(4) As Position_data
        For i As Integer = 1 To 3
            old(i).name = "old" & i : old(i).desc = "old" : old(i).alt = 5
        Next
        Using form As New Form1()
            Form1.Decimal_digit = (1.1).ToString().Substring(1, 1)
            SetField(form, "G_positions", old)
            form.G_dim_max = 4
            form.g_max = 3
            form.Geocaching_fname = file
            Invoke(form, "Parse_GC_waypoints_from_loc", New ProgressBar())
            Dim read() As Position_data = Field(form, "G_positions")

            ' g_max falling from 3 to 2 shows the list was replaced.
            Assert.Equal(2, form.g_max)
            Assert.Equal("GC1A2B3", read(1).name)
            ' The id attribute becomes the name and the CDATA title becomes the description, with
            ' its ampersand read as it stands.
            Assert.Equal("Old Mill by Ann & Bob", read(1).desc)
            Assert.Equal(47.5025, read(1).lat, 6)
            Assert.Equal(-19.0401, read(1).lon, 6)
            Assert.Equal("Geocache", read(1).type)
            ' The altitude 5 of the old entry at this index is overwritten with 0.
            Assert.Equal(0.0, read(1).alt)
            Assert.Equal("GC9Z", read(2).name)
            Assert.Equal("Plain title", read(2).desc)
            Assert.Equal(151.125, read(2).lon, 6)
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub The_list_holds_the_array_index_that_the_list_handlers_act_on()
        Dim marks(3) As Position_data
        marks(1).type = "Home" : marks(2).type = "Waypoint" : marks(3).type = "Home"
        Dim route(3) As Route_data
        route(1).name = "A" : route(2).name = "B" : route(3).name = "C"
        Using form As New Form1()
            form.ListView1 = New ListView()
            form.is_PDA_VGA = 1 : form.l_height = 152 : form.l_top = 47
            form.Icon_type = New String() {"Waypoint", "Geocache", "Home"}
            SetField(form, "M_positions", marks)
            form.m_max = 3
            ' Subtype 3 is the third icon type, "Home".
            form.active_wp_type = 0 : form.active_wp_subtype = 3
            ' Only points of the selected type are listed, and column 0 holds their array index,
            ' so the Home points at 1 and 3 show "1" and "3", not their list positions.
            form.ListView1_upload()
            Assert.Equal(2, form.ListView1.Items.Count)
            Assert.Equal("1", form.ListView1.Items(0).Text)
            Assert.Equal("3", form.ListView1.Items(1).Text)
            Assert.Equal(47, form.ListView1.Top)
            Assert.Equal(152, form.ListView1.Height)

            ' Moving the last route point up goes through the menu handler, which reads column 0.
            SetField(form, "R_positions", route)
            form.r_max = 3
            ' Type 4 with subtype 0 lists the route points from R_positions.
            form.active_wp_type = 4 : form.active_wp_subtype = 0
            form.ListView1_upload()
            ' Row 2 is the third route point, "C".
            form.ListView1.Items(2).Selected = True
            ' Assigning a new MenuItem to the WithEvents property moves the Handles wiring onto
            ' it, so PerformClick reaches the form's handler.
            form.MenuItem178 = New MenuItem()
            form.MenuItem178.PerformClick()
            Dim moved() As Route_data = Field(form, "R_positions")
            ' Moving C up swaps it with B, and the refreshed list shows C in the second row.
            Assert.Equal("ACB", moved(1).name & moved(2).name & moved(3).name)
            Assert.Equal("C", form.ListView1.Items(1).SubItems(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Leaving_a_screen_ends_locate_and_modify_mode_and_keeps_the_map_return_until_the_main_screen()
        Using form As New Form1()
            ' Every writable Control-typed property that Form1 declares gets a new instance, so
            ' Hide_All meets no control that is Nothing.
            For Each p As PropertyInfo In GetType(Form1).GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                If GetType(Control).IsAssignableFrom(p.PropertyType) AndAlso p.CanWrite Then p.SetValue(form, Activator.CreateInstance(p.PropertyType), Nothing)
            Next
            ' Language is set to a table of 246 empty entries only when none has been loaded yet.
            If Form1.Language Is Nothing Then Form1.Language = New String(245) {}
            form.isLocate = True : form.isModify = True : form.saveGetPos = True : form.Map_invoke = True
            form.Label14.Text = "Track computer"

            ' Leaving a screen without returning to the main one clears the three modes but keeps
            ' Map_invoke.
            form.Hide_All(False)
            Assert.False(form.isLocate)
            Assert.False(form.isModify)
            Assert.False(form.saveGetPos)
            Assert.True(form.Map_invoke)
            Assert.False(form.Main_menu.Visible)
            Assert.False(form.ListView1.Visible)
            Assert.NotEqual("Track computer", form.Label14.Text)

            ' Returning to the main screen also clears Map_invoke and shows the main menu.
            form.Hide_All(True)
            Assert.False(form.Map_invoke)
            Assert.True(form.Main_menu.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Coordinate_boxes_the_format_hides_read_zero_and_shown_ones_keep_their_text()
        Using form As New Form1()
            form.is_PDA_VGA = 1
            form.TextBox3 = New TextBox() : form.TextBox4 = New TextBox() : form.TextBox5 = New TextBox()
            form.TextBox6 = New TextBox() : form.TextBox7 = New TextBox() : form.TextBox8 = New TextBox()
            form.TextBox3.Text = "47" : form.TextBox4.Text = "30.5" : form.TextBox5.Text = "12"
            form.TextBox8.Text = "19" : form.TextBox7.Text = "15.25" : form.TextBox6.Text = "33"
            ' Datum_f is shared by every form, so the Finally block puts it back to 0 even when
            ' Redraw_pos_box throws.
            Try
                Form1.Datum_f = 1
                form.Redraw_pos_box()
            Finally
                Form1.Datum_f = 0
            End Try
            ' With Datum_f set to 1, the seconds boxes TextBox5 and TextBox6 are hidden and read
            ' "0", while the degree and minute boxes keep what was typed.
            Assert.Equal("47 30.5 0 19 15.25 0", String.Join(" ", form.TextBox3.Text, form.TextBox4.Text, form.TextBox5.Text, form.TextBox8.Text, form.TextBox7.Text, form.TextBox6.Text))
            Assert.True(form.TextBox4.Visible)
            Assert.False(form.TextBox5.Visible)
            Assert.False(form.TextBox6.Visible)
        End Using
    End Sub

End Class
