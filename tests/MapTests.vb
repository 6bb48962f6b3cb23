Imports System.Diagnostics
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Opening, calibrating, viewing and tapping maps. Most tests use a 400 x 300 map at 100 px per
''' degree of longitude and 400 of latitude, top-left 45.5N 9E, centred (cx -80, cy -69) in the 240 x 162 view.
''' </summary>
Public Class MapTests

    ''' <summary>
    ''' OnMouseDown, OnMouseMove, OnMouseUp and OnKeyDown are protected members of Control, so the
    ''' reflection lookup needs NonPublic as well as Instance.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    ''' <summary>
    ''' The lines are two pixel points, (100,200) and (300,600), then their places 10.0E 45.0N and
    ''' 12.0E 44.0N, then width and height. 200 px over 2° gives 100 px per degree east, and 400 px
    ''' over 1° gives 400 per degree north. The top-left corner is 10 - 100/100 = 9E and 45 +
    ''' 200/400 = 45.5N. A width and height of 0 are taken from the picture.
    ''' </summary>
    Private Shared ReadOnly Calibration() As String = {"100", "200", "300", "600", "10.0", "45.0", "12.0", "44.0", "0", "0"}

    ''' <summary>
    ''' Makes a single-colour PNG at a fresh temp path. The .gmi beside it is written only when
    ''' lines are passed, so without them the map opens uncalibrated.
    ''' </summary>
    Private Shared Function NewMap(ByVal w As Integer, ByVal h As Integer, ByVal colour As Color, ByVal ParamArray gmi() As String) As String
        Dim file As String = TempFile(".png")
        Using bmp As New Bitmap(w, h), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(colour)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        If gmi.Length > 0 Then IO.File.WriteAllLines(Path.ChangeExtension(file, ".gmi"), gmi)
        Return file
    End Function

    ''' <summary>
    ''' File.Delete does nothing for a missing file, so this also suits maps made without a .gmi.
    ''' </summary>
    Private Shared Sub Delete(ByVal map As String)
        IO.File.Delete(map)
        IO.File.Delete(Path.ChangeExtension(map, ".gmi"))
    End Sub

    ''' <summary>Starts the program with the 400 x 300 map open and runs test on it.</summary>
    Private Shared Sub WithMap(ByVal test As Action(Of Form1, String))
        ' Opening the green 400 x 300 map must show no message. Both of its files are deleted
        ' however the test ends.
        Dim map As String = NewMap(400, 300, Color.Green, Calibration)
        Try
            Using form As Form1 = Ui.Start()
                Assert.Empty(OpenMap(form, map))
                test(form, map)
            End Using
        Finally
            Delete(map)
        End Try
    End Sub

    Private Shared Function OpenMap(ByVal form As Form1, ByVal map As String) As List(Of String)
        Return Answering(Sub() form.MenuItem25.PerformClick(), map)
    End Function

    Private Shared Function Msg(ByVal i As Integer, ByVal title As Integer) As String
        Return Form1.Language(i) & "|" & Form1.Language(title)
    End Function

    ''' <summary>
    ''' ToArgb compares colour values only, since Color equality also compares names; a read-back
    ''' pixel never carries the name "Green".
    ''' </summary>
    Private Shared Function Pixel(ByVal form As Form1, ByVal x As Integer, ByVal y As Integer) As Integer
        Return CType(form.Map_Base.Image, Bitmap).GetPixel(x, y).ToArgb()
    End Function

    ''' <summary>Latitude and longitude at the centre of the view.</summary>
    Private Shared Function Centre(ByVal form As Form1) As Double()
        ' cx and cy are the map's offset in the view. For a 240 x 162 view with cx -80 and cy -69:
        ' 45.5 - (81 + 69)/400 = 45.125 and (120 + 80)/100 + 9 = 11.0. Rounding to six places
        ' hides floating-point noise.
        Return {Math.Round(form.Map_lat_ref - (form.Map_Base.Height / 2 - form.cy) / form.Pix_y_2_Lat, 6),
                Math.Round((form.Map_Base.Width / 2 - form.cx) / form.Pix_x_2_Lon + form.Map_lon_ref, 6)}
    End Function

    Private Shared Sub Mouse(ByVal form As Form1, ByVal kind As String, ByVal x As Integer, ByVal y As Integer)
        ' Calls Control.OnMouse plus Down, Move or Up on Map_Base. That raises its mouse event as
        ' a real press would.
        GetType(Control).GetMethod("OnMouse" & kind, Flags).Invoke(form.Map_Base, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' A tap in tap mode 1. Returns the texts of the context menu it pops up; the menu is emptied as
    ''' it pops up, since Mono would otherwise hold the test in the menu's own message loop.
    ''' </summary>
    Private Shared Function Tap(ByVal form As Form1, ByVal x As Integer, ByVal y As Integer) As String()
        Dim shown() As String = {}
        ' The handler records the items when the menu pops up. It is removed right after the
        ' press, so a tap that pops nothing returns an empty array.
        Dim popup As EventHandler = Sub()
                                        shown = form.ContextMenu1.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text).ToArray()
                                        form.ContextMenu1.MenuItems.Clear()
                                    End Sub
        AddHandler form.ContextMenu1.Popup, popup
        Mouse(form, "Down", x, y)
        RemoveHandler form.ContextMenu1.Popup, popup
        Return shown
    End Function

    ''' <summary>A GPS fix as the receiver sends it, decoded and shown by the GPS loop (Timer1).</summary>
    Private Shared Sub Fix(ByVal form As Form1, ByVal lat As Double, ByVal lon As Double, Optional ByVal course As Double = 0)
        ' Degrees are the whole part and minutes the fraction × 60 of the absolute value, and the
        ' sign becomes S or W. 45.1 gives "45", "06.0000" and N; -40 gives "40", "00.0000" and S.
        ' The course is written with one decimal.
        Dim nmea As String = String.Format(CultureInfo.InvariantCulture, "$GPRMC,120000,A,{0:00}{1:00.0000},{2},{3:000}{4:00.0000},{5},0.0,{6:0.0},010124,,*00" & vbCrLf,
            Math.Floor(Math.Abs(lat)), (Math.Abs(lat) Mod 1) * 60, If(lat < 0, "S", "N"), Math.Floor(Math.Abs(lon)), (Math.Abs(lon) Mod 1) * 60, If(lon < 0, "W", "E"), course)
        Invoke(form, "objParser_SentenceReceived", New GpsToolsNETcf.NmeaSentence(nmea))
        ' Timer1 must decode the fix without showing any message.
        Assert.Empty(Answering(Sub() Invoke(form, "Timer1_Tick", Nothing, EventArgs.Empty)))
    End Sub

    ''' <summary>Runs test on the map above with the stand-in map server as web proxy and online maps on.</summary>
    Private Shared Sub WithMapServer(ByVal test As Action(Of Form1))
        Dim bin As New DirectoryInfo(Path.GetDirectoryName(GetType(MapTests).Assembly.Location)) ' tests/bin/<configuration>/net48
        ' Four parents lead from net48 up to the folder holding tests and stubs. The server's
        ' build folder reuses this build's configuration and framework names.
        Dim exe As String = Path.Combine(bin.Parent.Parent.Parent.Parent.FullName, "stubs", "MapServer", "bin", bin.Parent.Name, bin.Name, "MapServer.exe")
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
        Try
            ' ReadLine runs on a task, so the wait can give up after 20 s instead of blocking the
            ' test. The server prints its port after the last ":" of that first line.
            Dim first_line = Threading.Tasks.Task.Run(Function() server.StandardOutput.ReadLine())
            Assert.True(first_line.Wait(20000), "the map server did not start")
            ' The default proxy is taken from http_proxy only once per process, so it is set here.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & first_line.Result.Split(":"c).Last())
            WithMap(Sub(form, map)
                        form.MenuItem59.PerformClick() ' centred on the GPS position
                        ' MenuItem127, then MenuItem3, whose check mark confirms that online maps
                        ' are on.
                        form.MenuItem127.PerformClick()
                        form.MenuItem3.PerformClick()
                        Assert.True(form.MenuItem3.Checked)
                        test(form)
                    End Sub)
        Finally
            ' Restores the earlier proxy and stops the server even when the test fails.
            WebRequest.DefaultWebProxy = proxy
            server.Kill()
            server.WaitForExit(5000)
        End Try
    End Sub

#Region "Open and calibrate"

    <Fact>
    Public Sub A_picture_with_its_gmi_opens_calibrated_and_centred_on_the_map_screen()
        WithMap(
            Sub(form, map)
                Assert.True(form.Map_Base.Visible)
                Assert.True(form.Map_calibrated)
                ' These values follow from Calibration: a reference of 45.5N 9E, 100 px per degree
                ' east and 400 north. The centre, worked as in Centre, is 45.125N 11E.
                Assert.Equal({45.5, 9.0, 100.0, 400.0}, {form.Map_lat_ref, form.Map_lon_ref, form.Pix_x_2_Lon, form.Pix_y_2_Lat})
                Assert.Equal({45.125, 11.0}, Centre(form))
                Assert.Equal(Color.Green.ToArgb(), Pixel(form, 30, 60))
                ' A width of 0 is taken from the picture, and the .gmi is written again with it.
                Assert.Equal({"400", "300", map}, IO.File.ReadAllLines(Path.ChangeExtension(map, ".gmi")).Skip(8))
            End Sub)
        ' The main menu's map button opens the picker while no map is set yet: a picture in a
        ' folder with a dot in its name finds its .gmi, and a picture that does not load beside
        ' its .gmi gives the map error instead of ending the program (also through MenuItem25).
        Dim folder As String = TempFile(".v2")
        Dim good As String = Path.Combine(folder, "map.png")
        Dim bad As String = Path.Combine(folder, "bad.png")
        Directory.CreateDirectory(folder)
        Try
            ' The good picture is made without a .gmi and moved in, and Calibration is written
            ' beside it as its .gmi.
            IO.File.Move(NewMap(400, 300, Color.Green), good)
            IO.File.WriteAllLines(Path.ChangeExtension(good, ".gmi"), Calibration)
            ' The bad picture is text under a .png name with a valid .gmi, so only the picture
            ' load fails.
            IO.File.WriteAllText(bad, "not a picture")
            IO.File.WriteAllLines(Path.ChangeExtension(bad, ".gmi"), Calibration)
            Using form As Form1 = Ui.Start()
                Dim pick = Function(file As String) As List(Of String)
                               ' Resetting Map_fname to this text counts as no map being set, so
                               ' each press on the main menu opens the picker. The press point
                               ' (150, 60) is scaled by is_PDA_VGA.
                               form.Map_fname = "Map name here..."
                               Dim vga As Integer = form.is_PDA_VGA
                               Return Answering(Sub() GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(form.Main_menu, {New MouseEventArgs(MouseButtons.Left, 1, 150 * vga, 60 * vga, 0)}), file)
                           End Function
                Assert.Empty(pick(good))
                Assert.True(form.Map_calibrated)
                Assert.Equal({45.5, 9.0}, {form.Map_lat_ref, form.Map_lon_ref})
                ' Message 109 under title 102 comes both from the picker and from MenuItem25.
                Assert.Equal({Msg(109, 102)}, pick(bad))
                Assert.Equal({Msg(109, 102)}, OpenMap(form, bad))
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub A_gtm_map_is_shown_through_the_window_of_its_picture_around_the_centre()
        ' Header: its length, then the ten calibration lines; the picture follows. Left half red, right blue.
        Dim file As String = TempFile(".gtm")
        ' The header starts and ends with a line feed and is 45 characters long. That length is
        ' written in digits before it, and the PNG bytes follow. The calibration gives 100 and 400
        ' px per degree, as before, for a 600 x 800 picture.
        Dim header As String = vbLf & String.Join(vbLf, {"100", "200", "300", "600", "10.0", "45.0", "12.0", "44.0", "600", "800"}) & vbLf
        Using bmp As New Bitmap(600, 800), g As Graphics = Graphics.FromImage(bmp), picture As New MemoryStream()
            g.Clear(Color.Blue)
            ' Red covers x 0 to 299, so the colour changes at map x 300, the picture's middle.
            g.FillRectangle(Brushes.Red, 0, 0, 300, 800)
            bmp.Save(picture, Imaging.ImageFormat.Png)
            IO.File.WriteAllBytes(file, System.Text.Encoding.ASCII.GetBytes(header.Length & header).Concat(picture.ToArray()).ToArray())
        End Using
        Try
            Using form As Form1 = Ui.Start()
                Assert.Empty(OpenMap(form, file))
                Assert.Equal(1, form.map_from_GTM)
                Assert.True(form.Map_calibrated)
                ' Only a 240 x 320 window is loaded, from map x 180 (the view's left edge) on.
                Assert.Equal(New Size(240, 320), form.MyMap.Size)
                ' The window starts at map x 180, so view x 100 is map x 280, which is red, and
                ' view x 140 is map x 320, which is blue. The map's middle sits at view x 120, the
                ' view's centre.
                Assert.Equal(180, form.gtm_px)
                Assert.Equal(Color.Red.ToArgb(), Pixel(form, 100, 60))
                Assert.Equal(Color.Blue.ToArgb(), Pixel(form, 140, 60))
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Two_tapped_reference_points_calibrate_the_map_and_are_kept_in_its_gmi()
        Dim map As String = NewMap(400, 300, Color.Green)
        Try
            Using form As Form1 = Ui.Start()
                ' Without a .gmi the map opens uncalibrated with message 172.
                Assert.Equal({Msg(172, 102)}, OpenMap(form, map))
                Assert.False(form.Map_calibrated)
                ' Each point is set by tapping the place, choosing the item for reference point 1
                ' or 2, typing whole degrees, and confirming with OK_Target.
                Dim point = Function(item As MenuItem, x As Integer, y As Integer, lat As String, lon As String) As List(Of String)
                                Tap(form, x, y)
                                item.PerformClick()
                                form.TextBox3.Text = lat : form.TextBox8.Text = lon
                                Return Answering(Sub() Click(form.OK_Target))
                            End Function
                ' Screen (20, 31) is map pixel (100, 100); screen (220, 131) is (300, 200).
                Assert.Equal({Msg(103, 104)}, point(form.MenuItem73, 20, 31, "46", "10"))
                ' The first point gives message 103 and the second message 105, after which the
                ' map counts as calibrated.
                Assert.Equal({Msg(105, 104)}, point(form.MenuItem74, 220, 131, "45", "12"))
                Assert.True(form.Map_calibrated)
                Assert.True(form.Map_Base.Visible)
                ' For each point the .gmi gets the pixel, then longitude before latitude, followed
                ' by the picture's size and path. The result is 200 px over 2° east and 100 px
                ' over 1° north.
                Assert.Equal({"100", "100", "300", "200", "10", "46", "12", "45", "400", "300", map}, IO.File.ReadAllLines(Path.ChangeExtension(map, ".gmi")))
            End Using
        Finally
            Delete(map)
        End Try
    End Sub

#End Region

#Region "Map view"

    <Fact>
    Public Sub Zoom_and_resize_keep_the_centre_and_an_arrow_key_pans_50_pixels()
        WithMap(
            Sub(form, map)
                ' Zooming in doubles the scale and the pixels per degree, 100 to 200, while the
                ' centre stays at 45.125N 11E.
                Click(form.Map_Zoom_in)
                Assert.Equal({2.0, 200.0}, {form.Map_scale, form.Pix_x_2_Lon})
                Assert.Equal({45.125, 11.0}, Centre(form))
                Click(form.Map_Zoom_out)
                Assert.Equal({1.0, 100.0}, {form.Map_scale, form.Pix_x_2_Lon})
                ' Map_Down makes the view 90 px taller, 162 to 252, and shows Map_UP. The centre
                ' is unchanged, so cy must have grown by 45.
                Click(form.Map_Down)
                Assert.Equal(252, form.Map_Base.Height)
                Assert.True(form.Map_UP.Visible)
                Assert.Equal({45.125, 11.0}, Centre(form))
                Click(form.Map_UP)
                Assert.Equal(162, form.Map_Base.Height)
                ' A Right arrow pans 50 px, and 50 / 100 px per degree moves the centre 0.5° east,
                ' 11.0 to 11.5.
                GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(form, {New KeyEventArgs(Keys.Right)})
                Assert.Equal({45.125, 11.5}, Centre(form))
            End Sub)
    End Sub

    <Fact>
    Public Sub Map_view_items_switch_perspective_flip_and_overlays()
        WithMap(
            Sub(form, map)
                Assert.True(form.Butt_3D.Visible)
                Click(form.Butt_3D)
                ' CInt(True) is -1 in Visual Basic, so -CInt of a check mark gives 1 or 0 to
                ' compare with the integer field.
                Assert.Equal({1, 1}, {form.is_map_perspective, -CInt(form.MenuItem150.Checked)})
                Assert.True(form.Butt_2D.Visible)
                Assert.False(form.Butt_3D.Visible)
                Click(form.Butt_2D)
                Assert.Equal({0, 0}, {form.is_map_perspective, -CInt(form.MenuItem150.Checked)})
                Assert.True(form.Butt_3D.Visible)
                ' MenuItem150 toggles the same perspective as the two buttons.
                form.MenuItem150.PerformClick()
                Assert.Equal({1, 1}, {form.is_map_perspective, -CInt(form.MenuItem150.Checked)})
                form.MenuItem150.PerformClick()

                ' Heading south: with auto-flip on, the map turns upside down.
                Fix(form, 45.1, 11, 180)
                ' The fix lies at 45.1N 11E, map pixel (200, 160), heading 180, and map x 200 is
                ' the view's centre column. Without auto-flip the angle stays 0.
                Assert.Equal(0, form.Map_rotate_angle)
                Using g As Graphics = Graphics.FromImage(form.MyMap)
                    g.FillRectangle(Brushes.Red, 0, 0, 200, 300) ' the half west of the view's centre
                End Using
                form.MenuItem53.PerformClick()
                Assert.Equal({1, 1, 180}, {form.Auto_Flip, -CInt(form.MenuItem53.Checked), form.Map_rotate_angle})
                ' With the picture turned 180° about the centre, the red west half now lies east:
                ' view x 210 is red and view x 30 is green.
                Assert.Equal({Color.Green.ToArgb(), Color.Green.ToArgb(), Color.Red.ToArgb(), Color.Red.ToArgb()},
                             {Pixel(form, 30, 30), Pixel(form, 30, 130), Pixel(form, 210, 60), Pixel(form, 210, 130)})
                form.MenuItem53.PerformClick()

                ' The centre's latitude and longitude are shown in a white box at the top.
                Assert.Equal(Color.White.ToArgb(), Pixel(form, 112, 13))
                ' Auto-flip is off again, so view x 112 is map x 192, inside the red half, and the
                ' white box is gone from (112, 13).
                form.MenuItem168.PerformClick()
                Assert.Equal({0, 0}, {form.show_latlon, -CInt(form.MenuItem168.Checked)})
                Assert.Equal(Color.Red.ToArgb(), Pixel(form, 112, 13))
                ' MenuItem94 and MenuItem148 each set their field to 0 along with the check mark.
                form.MenuItem94.PerformClick()
                Assert.Equal({0, 0}, {form.Show_icon, -CInt(form.MenuItem94.Checked)})
                form.MenuItem148.PerformClick()
                Assert.Equal({0, 0}, {form.Show_calib_points, -CInt(form.MenuItem148.Checked)})
            End Sub)
    End Sub

    <Fact>
    Public Sub Timer10_a_press_held_past_it_pans_by_the_drag_a_short_one_recentres()
        WithMap(
            Sub(form, map)
                Click(form.Map_pan)
                ' Map_pan selects tap mode 4 and swaps the pan button for Map_tap.
                Assert.Equal({4, 0, 1}, {form.Map_tap_mode, -CInt(form.Map_pan.Visible), -CInt(form.Map_tap.Visible)})
                Mouse(form, "Down", 100, 50)
                ' A press starts Timer10. The press becomes long only if Timer10 ticks before
                ' release.
                Assert.True(form.Timer10.Enabled)
                Mouse(form, "Up", 100, 50)
                ' A short press recentres on (100, 50). The offset grows by (120 - 100, 81 - 50) =
                ' (20, 31), from (-80, -69) to (-60, -38).
                Assert.Equal({-60L, -38L}, {form.cx, form.cy})
                Mouse(form, "Down", 100, 50)
                Invoke(form, "Timer10_Tick", Nothing, EventArgs.Empty)
                ' The tick stops Timer10 and turns the press into a drag.
                Assert.False(form.Timer10.Enabled)
                Mouse(form, "Move", 130, 60)
                Mouse(form, "Move", 160, 70)
                ' The map follows the pointer: (160, 70) - (100, 50) = (60, 20), added to (-60,
                ' -38), gives (0, -18). The view's centre pixel is black meanwhile.
                Assert.Equal({0L, -18L}, {form.cx, form.cy})
                Assert.Equal(Color.Black.ToArgb(), Pixel(form, form.Map_Base.Width \ 2, form.Map_Base.Height \ 2))
                Mouse(form, "Up", 160, 70)
                ' Releasing after the drag adds nothing more.
                Assert.Equal({0L, -18L}, {form.cx, form.cy})
                Mouse(form, "Down", 100, 50)
                Invoke(form, "Timer10_Tick", Nothing, EventArgs.Empty)
                Mouse(form, "Up", 130, 50)
                ' A long press released 30 px to the right, with no move events, still pans by the
                ' difference: cx goes from 0 to 30.
                Assert.Equal({30L, -18L}, {form.cx, form.cy})
                ' Map_tap returns to tap mode 1.
                Click(form.Map_tap)
                Assert.Equal({1, 1}, {form.Map_tap_mode, -CInt(form.Map_pan.Visible)})
            End Sub)
    End Sub

#End Region

#Region "Map folder and blank map"

    <Fact>
    Public Sub The_map_of_the_chosen_folder_is_loaded_when_the_position_moves_onto_it()
        Dim folder As String = TempFile(".maps") ' a dot in the folder name
        Try
            WithMap(
                Sub(form, map)
                    ' Map B, made after the start: 200 x 200 px over 19..21E, 48..46N.
                    Directory.CreateDirectory(folder)
                    Dim other As String = Path.Combine(folder, "b.png")
                    Using b As New Bitmap(200, 200)
                        b.Save(other, Imaging.ImageFormat.Png)
                    End Using
                    ' Pixel (0,0) lies at 19E 48N and (200,200) at 21E 46N, 100 px per degree both
                    ' ways, with the picture's path as the last line.
                    IO.File.WriteAllLines(Path.Combine(folder, "b.gmi"), {"0", "0", "200", "200", "19.0", "48.0", "21.0", "46.0", "200", "200", other})

                    Assert.Same(form.MenuItem66, form.MenuItem166.Parent)
                    ' MenuItem166 sits under MenuItem66 and opens the folder tree.
                    form.MenuItem166.PerformClick()
                    Assert.True(form.TreeView1.Visible)
                    Dim node As TreeNode = form.TreeView1.Nodes(0)
                    ' Starts at the tree's first node and expands one level per path segment until
                    ' it reaches the folder's node.
                    For Each name As String In folder.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                        node.Expand()
                        node = node.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = name)
                    Next
                    form.TreeView1.SelectedNode = node
                    Click(form.Select_fb)
                    ' Map_folder may use "\" as separator, so "/" is put in its place before
                    ' comparing. Available_maps_num counts B alone.
                    Assert.Equal(folder, form.Map_folder.Replace("\", "/"))
                    Assert.Equal(1, form.Available_maps_num)
                    Assert.True(form.Main_menu.Visible)

                    ' MenuItem61 must show no message; MenuItem59 and MenuItem127 follow as in
                    ' WithMapServer.
                    Assert.Empty(Answering(Sub() form.MenuItem61.PerformClick()))
                    form.MenuItem59.PerformClick()
                    form.MenuItem127.PerformClick()
                    ' 47N 20E lies outside the open map, which spans 44.75 to 45.5N and 9 to 13E,
                    ' but inside B. B is loaded with reference 48N 19E and centred on the fix.
                    Fix(form, 47, 20)
                    Assert.Equal(other, form.Map_fname)
                    Assert.Equal({48.0, 19.0, 100.0}, {form.Map_lat_ref, form.Map_lon_ref, form.Pix_x_2_Lon})
                    Assert.Equal({47.0, 20.0}, Centre(form))
                    Assert.True(form.Map_Base.Visible)
                End Sub)
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub The_blank_map_is_a_white_canvas_that_turns_heading_up_and_gives_the_map_back()
        WithMap(
            Sub(form, map)
                form.MenuItem111.PerformClick()
                Assert.True(form.Map_Base.Visible)
                ' The blank map has its own pixels per degree and a white picture.
                Assert.Equal({86700.0, 120000.0}, {form.Pix_x_2_Lon, form.Pix_y_2_Lat})
                Assert.Equal(Color.White.ToArgb(), Pixel(form, 30, 60))
                form.MenuItem53.PerformClick()
                ' With auto-flip on, a fix with course 90 turns the blank map by 90.
                Fix(form, 0.0001, 0.0001, 90)
                Assert.Equal(90, form.Map_rotate_angle)
                form.MenuItem53.PerformClick()
                ' A second click of MenuItem111 leaves the blank map, and the old calibration and
                ' green picture come back.
                form.MenuItem111.PerformClick()
                Assert.Equal({0, 100.0, 400.0}, {form.Blank_map, form.Pix_x_2_Lon, form.Pix_y_2_Lat})
                Assert.Equal(Color.Green.ToArgb(), Pixel(form, 30, 60))
            End Sub)
    End Sub

    <Fact>
    Public Sub Icons_beside_the_program_stand_for_the_waypoints_until_MenuItem94_turns_them_off()
        Dim icons As String = Path.Combine(Form1.GetAppPath(), "Icons")
        Directory.CreateDirectory(icons)
        Using icon As New Bitmap(9, 9), g As Graphics = Graphics.FromImage(icon)
            g.Clear(Color.Blue)
            icon.SetPixel(0, 0, Color.Magenta) ' the colour key, drawn transparent
            icon.Save(Path.Combine(icons, "Hotel.png"), Imaging.ImageFormat.Png)
        End Using
        Try
            WithMap(
                Sub(form, map)
                    Dim marks() As Position_data = Field(form, "M_positions")
                    ' Type Hotel at 45.1N 10.5E is map pixel (150, 160), which becomes view (70,
                    ' 91) after the (-80, -69) offset.
                    marks(1).name = "" : marks(1).type = "Hotel" : marks(1).lat = 45.1 : marks(1).lon = 10.5
                    form.m_max = 1
                    ' After the first click, (66, 87), the icon's top-left corner, is white and
                    ' the point itself green. After the second click the icon is drawn there, blue
                    ' at (70, 91).
                    form.MenuItem94.PerformClick()
                    Assert.Equal({Color.White.ToArgb(), Color.Green.ToArgb()}, {Pixel(form, 66, 87), Pixel(form, 70, 91)})
                    form.MenuItem94.PerformClick()
                    Assert.Equal(Color.Blue.ToArgb(), Pixel(form, 70, 91))
                End Sub)
        Finally
            Directory.Delete(icons, True)
        End Try
    End Sub

    <Fact>
    Public Sub A_tap_offers_the_finer_map_of_the_place_and_Map_label4_opens_it_centred_there()
        Dim folder As String = TempFile("")
        Try
            WithMap(
                Sub(form, map)
                    ' Map B: 200 x 200 px over 10..11E, 45.2..45.0N, twice as fine as the open map.
                    Directory.CreateDirectory(folder)
                    Dim other As String = Path.Combine(folder, "b.png")
                    Using b As New Bitmap(200, 200)
                        b.Save(other, Imaging.ImageFormat.Png)
                    End Using
                    ' 200 px over 1° east and over 0.2° north give 200 and 1000 px per degree. No
                    ' path line is given.
                    IO.File.WriteAllLines(Path.Combine(folder, "b.gmi"), {"0", "0", "200", "200", "10.0", "45.2", "11.0", "45.0", "200", "200"})
                    ' ProcessDirectory takes in the maps of the folder.
                    form.ProcessDirectory(folder)
                    ' View (70, 91) is 45.1N 10.5E, inside B, so the tap's menu lists "b".
                    Assert.Contains("b", Tap(form, 70, 91))
                    form.Map_label4.PerformClick()
                    Assert.Equal(other, form.Map_fname)
                    ' 0.2 computed as 45.2 - 45.0 is not exact in floating point, hence the
                    ' rounding.
                    Assert.Equal({200.0, 1000.0}, {form.Pix_x_2_Lon, Math.Round(form.Pix_y_2_Lat, 6)})
                    Assert.Equal({45.1, 10.5}, Centre(form))
                End Sub)
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

#End Region

#Region "Online maps"

    <Fact>
    Public Sub A_position_outside_the_map_downloads_a_map_calibrated_to_the_requested_area()
        WithMapServer(
            Sub(form)
                ' 47N 19E lies outside the open map, so the server is asked for one.
                Fix(form, 47, 19)
                ' 500 px wide; 500 / 100 px per degree = 5 degrees square around the position; the
                ' height grows with latitude: 500 + 60 + (47 - 30) * 9 = 713.
                Assert.Equal(New Size(500, 713), form.MyMap.Size)
                ' Terra_image_mode 1 marks the online picture in use.
                Assert.Equal(1, form.Terra_image_mode)
                Assert.True(form.Map_calibrated)
                ' The area reaches 2.5° to either side: 47 + 2.5 = 49.5N at the top and 19 - 2.5 =
                ' 16.5E at the left.
                Assert.Equal({49.5, 16.5}, {form.Map_lat_ref, form.Map_lon_ref})
                ' 713 px span 5° of latitude, so Pix_y_2_Lat is 713 / 5 = 142.6, and 500 px at 100
                ' per degree span 5° east.
                Assert.Equal({44.5, 21.5}, {Math.Round(form.Map_lat_ref - 713 / form.Pix_y_2_Lat, 6), Math.Round(form.Map_lon_ref + 500 / form.Pix_x_2_Lon, 6)})
                Assert.True(form.Map_Base.Visible)
                ' Browsed by hand (not following the GPS) and zoomed in to 4 times (400 px per degree),
                ' the third source gives 700 x 700 px over 1.75 times its +-0.009748 E by +-0.00674 N,
                ' drawn at scale 1.
                form.MenuItem59.PerformClick()
                form.World_map_coverage = 2
                ' Two zoom clicks take the scale from 1 to 4. The new picture is then drawn at
                ' scale 1.
                Click(form.Map_Zoom_in)
                Click(form.Map_Zoom_in)
                Assert.Equal(New Size(700, 700), form.MyMap.Size)
                ' Half of 700 is 350 px. Divided by pixels per degree it gives the half-extent,
                ' which is 1.75 times 0.009748° east and 1.75 times 0.00674° north.
                Assert.Equal({1.0, 1.75, 1.75}, {form.Map_scale, Math.Round(350 / form.Pix_x_2_Lon / 0.009748, 6), Math.Round(350 / form.Pix_y_2_Lat / 0.00674, 6)})
            End Sub)
        ' With a decimal comma in the culture the query still writes its numbers with ".".
        Dim culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes 47,5 with a comma, yet the results must equal those above.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            WithMapServer(
                Sub(form)
                    Fix(form, 47, 19)
                    Assert.Equal(New Size(500, 713), form.MyMap.Size)
                    Assert.Equal({49.5, 16.5}, {form.Map_lat_ref, form.Map_lon_ref})
                End Sub)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub A_reply_that_is_not_a_picture_switches_online_maps_off()
        WithMapServer(
            Sub(form)
                ' So far south the height asked for is 500 + 60 + (-40 - 30) * 9 = -70: the server answers in text.
                Fix(form, -40, 19)
                ' The text reply sets Terra_image_mode to 0 and clears MenuItem3. The calibration
                ' stays that of the old map.
                Assert.Equal(0, form.Terra_image_mode)
                Assert.False(form.MenuItem3.Checked)
                Assert.True(form.Map_calibrated)
                Assert.Equal({45.5, 9.0}, {form.Map_lat_ref, form.Map_lon_ref})
                ' The old map stays and is drawn on the next fix.
                Fix(form, -40, 19.1)
                ' The next fix, with online maps off, redraws the old 400 x 300 picture.
                Assert.Equal(New Size(400, 300), form.MyMap.Size)
                Assert.True(form.Map_Base.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub Online_map_items_set_the_layer_and_show_and_hide_the_online_map_picture()
        Using form As Form1 = Ui.Start()
            form.MenuItem83.PerformClick()
            ' MenuItem83 and MenuItem39 exclude each other, and each sets its own layer string.
            Assert.Equal({False, True}, {form.MenuItem39.Checked, form.MenuItem83.Checked})
            Assert.Equal("DRG", form.Terra_map_type_String)
            form.MenuItem39.PerformClick()
            Assert.Equal({True, False}, {form.MenuItem39.Checked, form.MenuItem83.Checked})
            Assert.Equal("DOQ", form.Terra_map_type_String)
            form.MenuItem3.PerformClick()
            form.MenuItem3.PerformClick()
            ' Two clicks of MenuItem3 leave online maps off: mode 0 and unchecked.
            Assert.Equal({0, 0}, {form.Terra_image_mode, -CInt(form.MenuItem3.Checked)})
            Assert.Same(form.MenuItem66, form.MenuItem5.Parent)
            ' MenuItem5 shows Terra_About in place of the main menu, and a click on it goes back.
            form.MenuItem5.PerformClick()
            Assert.True(form.Terra_About.Visible)
            Assert.False(form.Main_menu.Visible)
            Click(form.Terra_About)
            Assert.False(form.Terra_About.Visible)
            Assert.True(form.Main_menu.Visible)
        End Using
    End Sub

#End Region

#Region "Taps and measuring"

    <Fact>
    Public Sub A_tap_on_a_waypoint_names_it_and_a_tap_beside_it_takes_that_place()
        WithMap(
            Sub(form, map)
                Dim marks() As Position_data = Field(form, "M_positions")
                ' The waypoint sits at the view centre, 45.125N 11E, view (120, 81). The tap at
                ' (124, 77) is 4 px off each way and still hits it.
                marks(1).name = "Old Mill" : marks(1).lat = 45.125 : marks(1).lon = 11 : marks(1).alt = 120
                form.m_max = 1
                Dim items() As String = Tap(form, 124, 77)
                ' The first three texts are the name, the altitude in metres and a "-" separator,
                ' and the waypoint becomes the map target.
                Assert.Equal({"Old Mill", "120 m", "-"}, items.Take(3))
                Assert.Equal("Old Mill", form.Map_target_label)
                Assert.Equal({45.125, 11.0}, {form.Map_target_lat, form.Map_target_lon})

                ' Empty ground: the place itself becomes the target, and "centre here" moves it to the middle.
                Tap(form, 20, 31)
                ' (20, 31) is map pixel (100, 100), which is 45.5 - 100/400 = 45.25N and 9 +
                ' 100/100 = 10E; on empty ground the label is Language(107).
                Assert.Equal(Form1.Language(107), form.Map_target_label)
                Assert.Equal({45.25, 10.0}, {form.Map_target_lat, form.Map_target_lon})
                Assert.True(form.MenuItem70.Enabled)
                ' MenuItem75 moves the tapped place to the centre of the view.
                form.MenuItem75.PerformClick()
                Assert.Equal({45.25, 10.0}, Centre(form))
            End Sub)
    End Sub

    <Fact>
    Public Sub Drags_in_measure_mode_add_up_until_the_GPS_mode_resets_them()
        WithMap(
            Sub(form, map)
                Dim drag = Sub(x As Integer, y As Integer, x2 As Integer, y2 As Integer)
                               ' Measure mode is chosen again before each drag, since the mode
                               ' falls back to 1 after one.
                               form.MenuItem98.PerformClick()
                               Mouse(form, "Down", x, y)
                               Mouse(form, "Move", x2, y2)
                               Mouse(form, "Up", x2, y2)
                           End Sub
                ' 123 px count as 100 (1.23 px each); the end is kept as a point: map pixel (223, 109).
                drag(20, 40, 143, 40)
                Assert.Equal(1, form.Map_tap_mode)
                ' The kept end point is map pixel (143 + 80, 40 + 69) = (223, 109). That gives
                ' 45.5 - 109/400 = 45.2275 and 9 + 223/100 = 11.23.
                Assert.Equal(100.0, form.Dist_pix, 6)
                Assert.Equal({45.2275, 11.23}, {Math.Round(form.Dist_track_lat, 6), Math.Round(form.Dist_track_lon, 6)})
                ' A second 123 px drag, this time vertical, adds 100 more, 200 in all.
                drag(143, 20, 143, 143)
                Assert.Equal(200.0, form.Dist_pix, 6)
                ' MenuItem99 sets the sum and the kept point back to 0.
                form.MenuItem99.PerformClick()
                Assert.Equal({0.0, 0.0}, {form.Dist_pix, form.Dist_track_lon})
            End Sub)
    End Sub

#End Region

End Class
