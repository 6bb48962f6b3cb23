Imports System.IO
Imports System.Reflection

''' <summary>
''' Own waypoints, the point lists, geocaches and the list handlers, driven as a user does.
''' mypos.gpx beside the program is put back as it was.
''' </summary>
Public Class WaypointTests

    ''' <summary>
    ''' The same flags as in Ui, so that non-public members of the framework's ContextMenu and
    ''' Control are reached in Tap.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private Shared ReadOnly MyPos As String = Path.Combine(Form1.GetAppPath(), "mypos.gpx")
    ''' <summary>
    ''' Home carries altitude, time, type and description. Hotel has only a name and type, and its
    ''' 32-character name is longer than the detail label shows. Cache has type Geocache and an
    ''' altitude that later travels to the route.
    ''' </summary>
    Private Const Home As String = "<wpt lat=""47.4979"" lon=""19.0402""><ele>105.2</ele><time>2006-07-13T15:38:35Z</time><name>Home</name><type>Home</type><desc>front door</desc></wpt>"
    Private Const Hotel As String = "<wpt lat=""47.5"" lon=""19.05""><name>A very long waypoint name indeed</name><type>Hotel</type></wpt>"
    Private Const Cache As String = "<wpt lat=""47.51"" lon=""19.06""><ele>120.5</ele><name>GC1A2B3</name><desc>Nice cache</desc><type>Geocache</type></wpt>"

#Region "Helpers"

    ''' <summary>
    ''' Gpx(Home) gives the declaration, a line break, then "&lt;gpx&gt;", the mark and
    ''' "&lt;/gpx&gt;" on one line. Save_waypoints_as compares mypos.gpx with this exact text, so
    ''' the layout must match what the program writes back.
    ''' </summary>
    Private Shared Function Gpx(ByVal ParamArray wpts() As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<gpx>" & String.Join(vbCrLf, wpts) & "</gpx>"
    End Function

    ''' <summary>Runs test on a started form, with mypos.gpx holding stored (Nothing: no file).</summary>
    Private Shared Sub WithMyPos(ByVal stored As String, ByVal test As Action(Of Form1))
        ' Nothing records that no file existed, so Finally deletes whatever the test left;
        ' otherwise the exact saved bytes are written back.
        Dim saved() As Byte = Nothing
        If File.Exists(MyPos) Then saved = File.ReadAllBytes(MyPos)
        Try
            If stored Is Nothing Then File.Delete(MyPos) Else File.WriteAllText(MyPos, stored)
            ' Start is called with its default demo True, so each test begins on the main screen
            ' after the demo notice.
            Using form As Form1 = Ui.Start()
                test(form)
            End Using
        Finally
            If saved Is Nothing Then File.Delete(MyPos) Else File.WriteAllBytes(MyPos, saved)
        End Try
    End Sub

    ''' <summary>The own waypoints as the program reads mypos.gpx back (in a fresh form).</summary>
    Private Shared Function Stored() As Position_data()
        ' The form is created but never shown, so Form1_Load does not run. Only the parse call
        ' fills M_positions from the file.
        Using again As New Form1()
            Invoke(again, "Parse_My_waypoints_from_gpx", again.ProgressBar1)
            ' Slot 0 is skipped and slots 1 to m_max hold the marks. With one stored mark, m_max
            ' is 1 and only element 1 is returned.
            Return CType(Field(again, "M_positions"), Position_data()).Skip(1).Take(again.m_max).ToArray()
        End Using
    End Function

    ''' <summary>Loads a geocache file through the menu; the first load also reads mypos.gpx.</summary>
    Private Shared Sub LoadGeocaches(ByVal form As Form1, ByVal extension As String, ByVal content As String)
        ' A unique temp name keeps runs apart. The file is deleted in Finally even when the load
        ' or a later step fails.
        Dim file As String = TempFile(extension)
        IO.File.WriteAllText(file, content)
        Try
            ' The path answers the first file dialog that MenuItem52 opens; any further dialog is
            ' cancelled.
            Answering(Sub() form.MenuItem52.PerformClick(), file)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Each coordinate comes as degrees, minutes and seconds. The longitude boxes run TextBox8, 7,
    ''' 6, the reverse of the latitude ones. For example, {"-19", "0", "36"} is read as -19.01.
    ''' </summary>
    Private Shared Sub Typing(ByVal form As Form1, ByVal lat() As String, ByVal lon() As String, ByVal alt As String, ByVal name As String)
        form.TextBox3.Text = lat(0) : form.TextBox4.Text = lat(1) : form.TextBox5.Text = lat(2)
        form.TextBox8.Text = lon(0) : form.TextBox7.Text = lon(1) : form.TextBox6.Text = lon(2)
        form.TextBox9.Text = alt : form.TextBox2.Text = name
    End Sub

    ''' <summary>
    ''' Column 1 holds the name (column 2 the description), and the names are joined in list order
    ''' with "|".
    ''' </summary>
    Private Shared Function Names(ByVal list As ListView) As String
        Return String.Join("|", list.Items.Cast(Of ListViewItem).Select(Function(row) row.SubItems(1).Text))
    End Function

    ''' <summary>
    ''' A tap on the map (tap mode 1) opens ContextMenu1, whose Show runs its own loop where a forms
    ''' timer does not tick; a pool timer posts the closing to the form. The test then picks the item.
    ''' </summary>
    Private Shared Sub Tap(ByVal form As Form1, ByVal x As Integer, ByVal y As Integer)
        ' Hide is not public, so it is reached by reflection. It is posted through BeginInvoke so
        ' that it runs on the form's thread, inside the menu's own loop.
        Dim close As New MethodInvoker(Sub() GetType(ContextMenu).GetMethod("Hide", Flags).Invoke(form.ContextMenu1, Nothing))
        ' The first tick comes after 200 ms and then every 200 ms until the timer is disposed. Any
        ' exception from posting is swallowed, so a late tick cannot fail on the pool thread.
        Using closer As New Threading.Timer(Sub(state)
                                                Try
                                                    form.BeginInvoke(close)
                                                Catch
                                                End Try
                                            End Sub, Nothing, 200, 200)
            ' OnMouseDown is called directly with a left press at (x, y). The menu's Show blocks
            ' here until the closer hides it, and leaving Using stops further ticks.
            GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(form.Map_Base, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        End Using
    End Sub

    ''' <summary>Runs action; the Find or Distance form (Form3, Form4) it opens gets text and OK.</summary>
    Private Shared Sub Entering(ByVal text As String, ByVal action As Action)
        ' A forms timer still ticks inside the modal loop that action starts, so each open Form3
        ' gets the text and its accept button is pressed.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' ToArray copies OpenForms first, because pressing OK can close
                                   ' the box while the loop runs.
                                   For Each box As Form3 In Application.OpenForms.OfType(Of Form3)().ToArray()
                                       ' Single fails the test if the box has no text box or more
                                       ' than one.
                                       box.Controls.OfType(Of TextBox)().Single().Text = text
                                       box.AcceptButton.PerformClick()
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
    End Sub

#End Region

#Region "Waypoints and geocaches"

    <Fact>
    Public Sub A_typed_waypoint_is_added_after_the_stored_ones_edited_and_deleted_and_kept_in_mypos_gpx()
        WithMyPos(Gpx(Home),
            Sub(form)
                form.MenuItem31.PerformClick()
                form.MenuItem157.PerformClick()
                ' "-0" keeps the southern sign. An empty name becomes Language(30) & " (n)", n counting
                ' the marks in memory: the list has read the stored one.
                Typing(form, {"-0", "30", "0"}, {"19", "3", "0"}, "105", "")
                ' Index 4 is stored as type Home, and the typed parts become -0.5, 19.05 and
                ' 105.0, as checked below.
                form.ComboBox4.SelectedIndex = 4
                form.TextBox12.Text = "gate post"
                Click(form.OK_Add)
                Assert.True(form.ListView1.Visible)
                Assert.Equal("Home|Waypoint (2)", Names(form.ListView1))

                ' MenuItem175 loads the selected mark back into the entry boxes, keeping the "-0"
                ' text. OK_Add then replaces the mark, so the list still has two rows.
                form.ListView1.Items(1).Selected = True
                form.MenuItem175.PerformClick()
                Assert.Equal("-0 30 0", String.Join(" ", form.TextBox3.Text, form.TextBox4.Text, form.TextBox5.Text))
                Assert.Equal("Waypoint (2)", form.TextBox2.Text)
                form.TextBox2.Text = "Gate"
                Click(form.OK_Add)
                Assert.Equal("Home|Gate", Names(form.ListView1))

                form.ListView1.Items(0).Selected = True
                ' The array comparison checks that exactly one confirmation box appeared.
                ' Answering's Yes reply lets the delete go ahead.
                Assert.Equal({"Delete the selected items?|Confirm"}, Answering(Sub() form.MenuItem176.PerformClick()))
                Assert.Equal("Gate", Names(form.ListView1))

                ' mypos.gpx as the program reads it back holds what the list shows.
                Dim mark As Position_data = Stored().Single()
                Assert.Equal("Gate|Home|gate post", String.Join("|", mark.name, mark.type, mark.desc))
                Assert.Equal(-0.5, mark.lat, 6)
                Assert.Equal(19.05, mark.lon, 6)
                Assert.Equal(105.0, mark.alt, 6)
            End Sub)

        ' Two marks selected together are deleted at once.
        WithMyPos(Gpx(Home, Hotel, Cache),
            Sub(form)
                form.MenuItem31.PerformClick()
                form.ListView1.Items(0).Selected = True
                form.ListView1.Items(1).Selected = True
                ' Deleting rows 0 and 1 together leaves only Cache, both in the list and in the
                ' file.
                Answering(Sub() form.MenuItem176.PerformClick())
                Assert.Equal("GC1A2B3", Names(form.ListView1))
                Assert.Equal("GC1A2B3", Stored().Single().name)
            End Sub)
    End Sub

    <Fact>
    Public Sub A_waypoint_added_at_a_tapped_map_point_takes_its_coordinates()
        WithMyPos(Nothing,
            Sub(form)
                form.MenuItem111.PerformClick()
                form.MenuItem61.PerformClick()
                ' The centre is read before the tap. For a tap at (10, 20) with cy = 80, the
                ' latitude would be (80 - 20) / 120000 = 0.0005.
                Dim cx As Long = form.cx, cy As Long = form.cy
                Tap(form, 10, 20)
                ' MenuItem70 is the context menu entry picked after the tap. OK_Add then stores
                ' the point and returns to the map.
                form.MenuItem70.PerformClick()
                Click(form.OK_Add)
                Assert.True(form.Map_Base.Visible)
                ' A blank map has 0°/0° at (cx, cy) and 86700 x 120000 pixels per degree.
                Dim mark As Position_data = Stored().Single()
                Assert.Equal("Waypoint (1)", mark.name)
                Assert.Equal((cy - 20) / 120000.0, mark.lat, 5)
                Assert.Equal((10 - cx) / 86700.0, mark.lon, 5)
            End Sub)
    End Sub

    <Fact>
    Public Sub The_waypoint_list_shows_a_points_details_and_back_returns_to_it()
        WithMyPos(Gpx(Home, Hotel),
            Sub(form)
                ' Loading geocaches also reads mypos.gpx. The own list still shows only Home and
                ' Hotel, and Cache appears once ComboBox2 switches to index 1.
                LoadGeocaches(form, ".gpx", Gpx(Cache))
                form.MenuItem31.PerformClick()
                Assert.Equal("Home|A very long waypoint name indeed", Names(form.ListView1))
                form.ListView1.Items(1).Selected = True
                Click(form.OK_View)
                Assert.False(form.ListView1.Visible)
                ' The 32-character name is cut to its first 20 characters, "A very long waypoint",
                ' followed by "...".
                Assert.Equal("A very long waypoint...", form.Label10.Text)
                Assert.Equal("Hotel", form.Label26.Text)
                Assert.Equal("0 m", form.Label7.Text)
                Assert.Contains("47", form.Label5.Text)

                Click(form.Pos_view_back)
                Assert.True(form.ListView1.Visible)
                form.ComboBox2.SelectedIndex = 1
                Assert.Equal("GC1A2B3", Names(form.ListView1))
            End Sub)
    End Sub

    <Fact>
    Public Sub Locate_from_the_map_centres_the_map_on_the_chosen_point()
        WithMyPos(Gpx(Home, Hotel),
            Sub(form)
                form.MenuItem111.PerformClick()
                form.MenuItem61.PerformClick()
                ' After the tap, MenuItem97 opens the list in locate mode, with its own title in
                ' Label12.
                Tap(form, 100, 50)
                form.MenuItem97.PerformClick()
                Assert.True(form.ListView1.Visible)
                Assert.Equal("Locate on map", form.Label12.Text)
                form.ListView1.Items(1).Selected = True
                Click(form.OK_View)
                Assert.True(form.Map_Base.Visible)
                ' Centring sets cx = width / 2 - lon * 86700, so the point's x equals the middle.
                ' For Hotel, 19.05 * 86700 = 1651635, and on a 240-pixel-wide map cx would be
                ' -1651515. The check rounds to whole pixels.
                Assert.Equal(form.Map_Base.Width / 2 - 19.05 * 86700, form.cx, 0)
                Assert.Equal(form.Map_Base.Height / 2 + 47.5 * 120000, form.cy, 0)
            End Sub)
    End Sub

    <Fact>
    Public Sub Geocaches_load_from_gpx_with_the_own_waypoints_and_a_loc_file_replaces_them()
        WithMyPos(Gpx(Home),
            Sub(form)
                LoadGeocaches(form, ".gpx", Gpx(Cache))
                form.MenuItem140.PerformClick()
                Assert.Equal("GC1A2B3", Names(form.ListView1))
                Assert.Equal("Nice cache", form.ListView1.Items(0).SubItems(2).Text)
                ' m_max stays 1, so the geocaches are kept apart from the single own waypoint.
                Assert.Equal(1, form.m_max)

                ' The upper-case .LOC extension is still read. The name comes from the id
                ' attribute, not the element text, the cache list is replaced rather than
                ' extended, and the own waypoints stay at one.
                LoadGeocaches(form, ".LOC", "<?xml version=""1.0""?><loc><waypoint><name id=""GC9Z"">Old Mill</name><coord lat=""47.6"" lon=""19.1""/><type>Geocache</type></waypoint></loc>")
                Assert.Equal("GC9Z", Names(form.ListView1))
                Assert.Equal(1, form.m_max)

                ' A file that starts with its root element, with no declaration, is read whole.
                LoadGeocaches(form, ".gpx", "<gpx version=""1.1"">" & Cache & Hotel & "</gpx>")
                ' Both points of the file are listed, Hotel included, so this list keeps every
                ' point the file holds.
                Assert.Equal("GC1A2B3|A very long waypoint name indeed", Names(form.ListView1))
            End Sub)
    End Sub

    <Fact>
    Public Sub Imported_waypoints_follow_the_stored_ones_and_are_saved()
        Dim file As String = TempFile(".gpx")
        ' The second point has a CDATA name with an ampersand and a numeric time, which must come
        ' back unescaped and unchanged as rec_date.
        IO.File.WriteAllText(file, Gpx(Hotel, "<wpt lat=""-33.25"" lon=""151.125""><name><![CDATA[Bar & Grill]]></name><time>1152805115</time></wpt>"))
        Try
            WithMyPos(Gpx(Home),
                Sub(form)
                    Answering(Sub() form.MenuItem151.PerformClick(), file)
                    Dim marks() As Position_data = Stored()
                    ' Imported marks are appended after Home in file order, and Home keeps its
                    ' altitude.
                    Assert.Equal("Home|A very long waypoint name indeed|Bar & Grill", String.Join("|", marks.Select(Function(m) m.name)))
                    Assert.Equal(105.2, marks(0).alt, 6)
                    Assert.Equal("Hotel", marks(1).type)
                    Assert.Equal(-33.25, marks(2).lat, 6)
                    Assert.Equal(1152805115L, marks(2).rec_date)

                    ' Also from a file that starts with its root element, with no declaration.
                    IO.File.WriteAllText(file, "<gpx version=""1.1"">" & Cache & Home & "</gpx>")
                    Answering(Sub() form.MenuItem151.PerformClick(), file)
                    ' Skip(3) passes Home, Hotel and Bar & Grill, so the second import is appended
                    ' after the first.
                    Assert.Equal("GC1A2B3|Home", String.Join("|", Stored().Skip(3).Select(Function(m) m.name)))
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub A_listed_geocache_is_copied_into_the_own_waypoints_and_onto_the_route()
        WithMyPos(Nothing,
            Sub(form)
                LoadGeocaches(form, ".gpx", Gpx(Cache))
                form.MenuItem140.PerformClick()
                ' The popup handler is called directly because the menu is never shown. The check
                ' requires exactly these two items, in this order.
                Invoke(form, "ContextMenu3_Popup", form.ContextMenu3, EventArgs.Empty)
                Assert.Equal({form.MenuItem177, form.MenuItem62}, form.ContextMenu3.MenuItems.Cast(Of MenuItem)().ToArray())
                form.ListView1.Items(0).Selected = True
                ' With the row selected, the two items copy the cache into mypos.gpx and onto the
                ' route. Name, type, description, latitude and altitude all carry over.
                form.MenuItem62.PerformClick()
                form.MenuItem177.PerformClick()

                Dim mark As Position_data = Stored().Single()
                Assert.Equal("GC1A2B3|Geocache|Nice cache", String.Join("|", mark.name, mark.type, mark.desc))
                Assert.Equal(47.51, mark.lat, 6)
                Assert.Equal(1, form.r_max)
                ' As with M_positions, slot 0 is unused and the first route point sits at index 1.
                Dim leg As Route_data = CType(Field(form, "R_positions"), Route_data())(1)
                Assert.Equal("GC1A2B3|Geocache", leg.name & "|" & leg.type)
                Assert.Equal(120.5, leg.alt, 6)
            End Sub)
    End Sub

#End Region

#Region "List handlers"

    <Fact>
    Public Sub The_type_filter_shows_only_the_waypoints_of_that_type()
        WithMyPos(Gpx(Home, Hotel),
            Sub(form)
                form.MenuItem31.PerformClick()
                ' Item 0 is "All", then the types of wp_types.txt (defaults: ... Home, Hotel).
                form.ComboBox3.SelectedIndex = 6
                Assert.Equal("A very long waypoint name indeed", Names(form.ListView1))
                Assert.True(form.ListView1.Visible)
                ' Index 0 removes the filter and brings both marks back.
                form.ComboBox3.SelectedIndex = 0
                Assert.Equal("Home|A very long waypoint name indeed", Names(form.ListView1))
            End Sub)
    End Sub

    <Fact>
    Public Sub Find_selects_the_first_point_whose_name_holds_the_text_and_Locate_keeps_the_near_ones()
        ' GPS_Lat and GPS_Lon are shared, so they are restored in Finally for the tests that
        ' follow.
        Dim lat As Double = Form1.GPS_Lat, lon As Double = Form1.GPS_Lon
        Try
            WithMyPos(Gpx(Home, Hotel),
                Sub(form)
                    form.MenuItem31.PerformClick()
                    ' "LONG" matches "A very long …", so the name search ignores case and selects
                    ' row 1.
                    Entering("LONG", Sub() Click(form.Find_butt))
                    Assert.Equal({1}, form.ListView1.SelectedIndices.Cast(Of Integer)().ToArray())

                    ' Home is at the position, the other point about 770 m away.
                    Form1.GPS_Lat = 47.4979 : Form1.GPS_Lon = 19.0402
                    Entering("500", Sub() Click(form.Locate_butt))
                    Assert.Equal("Home", Names(form.ListView1))
                    ' Each Locate starts again from every point: the 1000 m radius brings back
                    ' Hotel after the 500 m one had dropped it.
                    Entering("1000", Sub() Click(form.Locate_butt))
                    Assert.Equal(2, form.ListView1.Items.Count)
                End Sub)
        Finally
            Form1.GPS_Lat = lat : Form1.GPS_Lon = lon
        End Try
    End Sub

    <Fact>
    Public Sub New_route_point_from_the_route_list_menu_is_added_to_the_route()
        WithMyPos(Nothing,
            Sub(form)
                ' MenuItem149 shows the route list and MenuItem164 opens the entry form for a new
                ' route point.
                form.MenuItem149.PerformClick()
                form.MenuItem164.PerformClick()
                Typing(form, {"47", "30", "0"}, {"-19", "0", "36"}, "0", "Bridge")
                Click(form.OK_Add)
                Assert.Equal("Bridge", Names(form.ListView1))
                Dim leg As Route_data = CType(Field(form, "R_positions"), Route_data())(1)
                Assert.Equal(-19.01, leg.lon, 6)
                ' No mypos.gpx exists and m_max stays 0, so the point goes onto the route only.
                Assert.Equal(0, form.m_max)
            End Sub)
    End Sub

    <Fact>
    Public Sub Save_waypoints_as_writes_the_stored_waypoints_to_the_chosen_file()
        Dim file As String = TempFile(".gpx")
        Try
            WithMyPos(Gpx(Home),
                Sub(form)
                    ' Save as sits under MenuItem85, the top menu that the demo enables.
                    Assert.Same(form.MenuItem85, form.MenuItem141.Parent)
                    Answering(Sub() form.MenuItem141.PerformClick(), file)
                    Dim text As String = IO.File.ReadAllText(file)
                    Assert.Contains("<name>Home</name>", text)
                    Assert.Contains("lat=""47.4979"" lon=""19.0402""", text)
                    ' Writing to another file must leave mypos.gpx unchanged, byte for byte.
                    Assert.Equal(Gpx(Home), IO.File.ReadAllText(MyPos))
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub After_a_restart_the_stored_waypoints_are_in_the_list_and_on_the_map()
        WithMyPos(Gpx(Home, Hotel),
            Sub(form)
                form.MenuItem31.PerformClick()
                Assert.Equal("Home|A very long waypoint name indeed", Names(form.ListView1))
            End Sub)
        ' A white 240 x 162 map over 19.0..19.1E, 47.52..47.48N: Home lies at (96, 90).
        Dim map As String = TempFile(".png")
        Using bmp As New Drawing.Bitmap(240, 162)
            bmp.Save(map, Drawing.Imaging.ImageFormat.Png)
        End Using
        ' The .gmi file shares the map's base name. Home's 19.0402 and 47.4979 fall at about x
        ' 96.5 and y 89.5 on the 240 by 162 image.
        File.WriteAllLines(Path.ChangeExtension(map, ".gmi"), {"0", "0", "240", "162", "19.0", "47.52", "19.1", "47.48", "240", "162"})
        Try
            WithMyPos(Gpx(Home),
                Sub(form)
                    ' MenuItem25 loads the map through the file dialog. A green pixel at Home's
                    ' place shows the stored mark drawn after the restart.
                    Answering(Sub() form.MenuItem25.PerformClick(), map)
                    Assert.Equal(Drawing.Color.Green.ToArgb(), CType(form.Map_Base.Image, Drawing.Bitmap).GetPixel(96, 90).ToArgb())
                End Sub)
        Finally
            ' Both the image and its .gmi file are removed even when an assertion fails.
            File.Delete(map) : File.Delete(Path.ChangeExtension(map, ".gmi"))
        End Try
    End Sub

#End Region

End Class
