' Loads points from GPX files into two shared point lists and fills the waypoint-subtype list for
' the chosen waypoint type. Track points go into T_positions, counted by t_max with capacity
' Track_dim_max. Track or route points go into R_positions, counted by r_max with capacity
' R_dim_max; in that list a run of nearly straight or closely spaced track points is thinned. Both
' parsers work the same way: they read the whole file, rewrite its XML declaration, walk the nodes
' with on/off flags for the open child element, write values into the newest slot and move a
' progress bar. The combo-box handler rebuilds ComboBox3 from ComboBox2's index.
Option Explicit On 

Imports GpsToolsNETcf.Util
Imports System.Xml
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports GpsToolsNETcf.GPS
Imports GpsToolsNETcf.GPS.NmeaSentences
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "

#End Region

    ''' <summary>
    ''' Names offered in ComboBox3 after its first entry when waypoint type 0 is selected; empty
    ''' entries are skipped there.
    ''' </summary>
    Public Icon_type() As String

    ''' <summary>
    ''' Reads every trkpt of a GPX file into T_positions, taking lat/lon attributes and ele, speed
    ''' and time child text, and sets track_loaded_as_auto when an interval element holds "auto".
    ''' Parse errors are shown in a message box rather than thrown.
    ''' </summary>
    Private Sub Parse_trackpoints_from_gpx(ByVal PrgBar As ProgressBar, ByVal filename As String, ByVal app_mode As Byte)
        Dim strmReader As StreamReader
        Dim xmlFile As XmlTextReader = Nothing
        Dim File_in_uso As String
        Dim i_tmp As Integer
        Dim content As String
        Dim file_length As Integer
        Dim inTrackpoint, inName, inEle, inDesc, inTime, inSpeed, inInterval, inType As Boolean
        Dim fInfo As FileInfo

        File_in_uso = filename
        PrgBar.Value = 0
        PrgBar.Visible = True
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The file is read whole into a string so its declaration can be rewritten before
            ' parsing, and it is always decoded as UTF-8 whatever its own declaration says.
            strmReader = New StreamReader(File_in_uso, System.Text.Encoding.UTF8)
            content = strmReader.ReadToEnd()
            strmReader.Close()
            ' Drops a declaration at the start, up to and including the first ">", and puts a
            ' UTF-8 declaration in its place (or in front of a file without one), matching how the
            ' text was decoded above. With no ">" at all, IndexOf gives -1 and the whole text is
            ' kept.
            content = "<?xml version=""1.0"" encoding=""utf-8""?>" + content.Substring(If(content.TrimStart.StartsWith("<?xml"), content.IndexOf(">") + 1, 0))
            xmlFile = New XmlTextReader(content, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, XmlSpace.Default, System.Text.Encoding.UTF8))
            ' With no resolver, no external DTD or entity is fetched while reading.
            xmlFile.XmlResolver = Nothing
            '--------------------------------
            fInfo = New FileInfo(File_in_uso)
            ' The byte size is used only for the size guard and for scaling the progress bar.
            file_length = fInfo.Length
            '--------------------------------
            If app_mode = 0 Then t_max = 0
            ' In the line above, app_mode 0 sets t_max back to 0 so this file replaces the held
            ' track; any other value appends after the points already there. Each flag goes on at
            ' its element's start tag and off at its end tag, so a text node is routed by the
            ' flags still on.
            inTrackpoint = False : inName = False : inType = False : inEle = False : inDesc = False : inTime = False : inSpeed = False : inInterval = False
            ' Files of 10 bytes or fewer are skipped, which also keeps the progress divisor away
            ' from zero.
            If file_length > 10 Then
                While xmlFile.Read()
                    Select Case xmlFile.NodeType
                        Case XmlNodeType.Element ' The node is an element.
                            If xmlFile.Name.ToLower = "trkpt" Then
                                ' When the last free slot is reached the array is enlarged before
                                ' t_max moves on. For example, with Track_dim_max 100 and t_max
                                ' 99, the upper bound becomes 101, Track_dim_max becomes 101 and
                                ' the point goes to slot 100.
                                If t_max = Track_dim_max - 1 Then
                                    ReDim Preserve T_positions(Track_dim_max + 1)
                                    Track_dim_max = Track_dim_max + 1
                                End If
                                ' t_max is raised before writing, so after a reset the first point
                                ' lands in slot 1 and slot 0 is not filled here.
                                t_max = t_max + 1
                                T_positions(t_max).alt = 0
                                T_positions(t_max).speed = 0
                                T_positions(t_max).rec_date = 0
                                inTrackpoint = True
                                If xmlFile.HasAttributes Then
                                    For i_tmp = 0 To xmlFile.AttributeCount - 1
                                        xmlFile.MoveToAttribute(i_tmp)
                                        ' The dot in the attribute is swapped for Decimal_digit
                                        ' before CDbl, which parses with the current culture's
                                        ' separator.
                                        If xmlFile.Name.ToLower = "lat" Then T_positions(t_max).lat = CDbl(xmlFile.Value.Replace(".", Decimal_digit)) 'LATITUDE
                                        If xmlFile.Name.ToLower = "lon" Then T_positions(t_max).lon = CDbl(xmlFile.Value.Replace(".", Decimal_digit)) 'LONGITUDE
                                    Next i_tmp
                                    xmlFile.MoveToElement()
                                End If
                            End If
                            If xmlFile.Name.ToLower = "name" Then inName = True
                            If xmlFile.Name.ToLower = "type" Then inType = True
                            If xmlFile.Name.ToLower = "ele" Then inEle = True
                            If xmlFile.Name.ToLower = "desc" Then inDesc = True
                            If xmlFile.Name.ToLower = "time" Then inTime = True
                            If xmlFile.Name.ToLower = "speed" Then inSpeed = True
                            If xmlFile.Name.ToLower = "interval" Then inInterval = True
                        Case XmlNodeType.Text
                            ' Text is used only inside a trkpt, so a time or ele under metadata or
                            ' elsewhere in the file is ignored.
                            If inTrackpoint = True Then
                                ' The flag is only ever set to True here; resetting it is left to
                                ' other code.
                                If inInterval = True AndAlso xmlFile.Value.ToLower = "auto" Then track_loaded_as_auto = True
                                If inEle = True Then T_positions(t_max).alt = xmlFile.Value.Replace(".", Decimal_digit)
                                If inSpeed = True Then T_positions(t_max).speed = xmlFile.Value.Replace(".", Decimal_digit)
                                ' A time is first read as an integer timestamp; if that fails it
                                ' is read as date text, with every "T" turned into a space and
                                ' every "Z" removed, so a value shaped like yyyy-mm-ddThh:mm:ssZ
                                ' becomes yyyy-mm-dd hh:mm:ss before Date_to_TS converts it.
                                If inTime = True Then
                                    Try
                                        T_positions(t_max).rec_date = System.Convert.ToInt64(xmlFile.Value)
                                    Catch e As Exception
                                        T_positions(t_max).rec_date = Date_to_TS(System.Convert.ToDateTime(xmlFile.Value.Replace("T", " ").Replace("Z", "")))

                                    End Try

                                End If
                            End If
                        ' These node kinds take no action; only elements, text and end tags change
                        ' state.
                        Case XmlNodeType.ProcessingInstruction
                        Case XmlNodeType.Comment
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.EntityReference
                        Case XmlNodeType.EndElement
                            If xmlFile.Name.ToLower = "trkpt" Then inTrackpoint = False
                            If xmlFile.Name.ToLower = "name" Then inName = False
                            If xmlFile.Name.ToLower = "type" Then inType = False
                            If xmlFile.Name.ToLower = "ele" Then inEle = False
                            If xmlFile.Name.ToLower = "desc" Then inDesc = False
                            If xmlFile.Name.ToLower = "speed" Then inSpeed = False
                            If xmlFile.Name.ToLower = "time" Then inTime = False
                            If xmlFile.Name.ToLower = "interval" Then inInterval = False
                    End Select
                    If xmlFile.LineNumber / (file_length / 4000) < 100 Then
                        PrgBar.Value = xmlFile.LineNumber / (file_length / 4000)
                    Else
                        PrgBar.Value = 100
                    End If
                End While
            End If
        Catch e As Exception
            ' Points added before the error stay in T_positions and are counted in t_max.
            MsgBox(e.Message)
        Finally
            ' The reader is closed whether or not parsing failed. If the file could not be opened,
            ' the reader was never created and this block is skipped.
            If xmlFile IsNot Nothing Then
                xmlFile.Close()
                PrgBar.Value = 100
            End If
            Cursor.Current = Cursors.Default
        End Try

        PrgBar.Visible = False
    End Sub

    ''' <summary>
    ''' Reads trkpt and rtept elements of a GPX file into R_positions, taking lat/lon, ele, speed,
    ''' time, name, desc and type. When a trkpt arrives and more than two points are held, the three
    ''' newest stored points are tested and the middle one is dropped if the path barely turns or
    ''' the points are close.
    ''' </summary>
    Private Sub Parse_routepoints_from_gpx(ByVal PrgBar As ProgressBar, ByVal filename As String, ByVal app_mode As Byte)
        Dim strmReader As StreamReader
        Dim xmlFile As XmlTextReader = Nothing
        Dim File_in_uso As String
        Dim i_tmp As Integer
        Dim content As String
        Dim file_length As Integer
        Dim inTrackpoint, inName, inEle, inDesc, inTime, inSpeed, inType As Boolean
        Dim fInfo As FileInfo
        Dim heading_from_prec, heading_to_actual, distance_prec_act As Double

        File_in_uso = filename
        PrgBar.Value = 0
        PrgBar.Visible = True
        Try
            Cursor.Current = Cursors.WaitCursor
            strmReader = New StreamReader(File_in_uso, System.Text.Encoding.UTF8)
            content = strmReader.ReadToEnd()
            strmReader.Close()
            content = "<?xml version=""1.0"" encoding=""utf-8""?>" + content.Substring(If(content.TrimStart.StartsWith("<?xml"), content.IndexOf(">") + 1, 0))
            xmlFile = New XmlTextReader(content, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, XmlSpace.Default, System.Text.Encoding.UTF8))
            xmlFile.XmlResolver = Nothing
            '--------------------------------
            fInfo = New FileInfo(File_in_uso)
            file_length = fInfo.Length
            '--------------------------------
            If app_mode = 0 Then r_max = 0
            ' app_mode 0 reset r_max in the line above; other values append, so the thinning test
            ' can also compare against points loaded earlier.
            inTrackpoint = False : inName = False : inType = False : inEle = False : inDesc = False : inTime = False : inSpeed = False
            If file_length > 10 Then
                While xmlFile.Read()
                    Select Case xmlFile.NodeType
                        Case XmlNodeType.Element ' The node is an element.
                            ' Both element kinds create a point. Only the incoming element's name
                            ' decides whether thinning runs, so the stored points being compared
                            ' may themselves have come from rtept elements.
                            If xmlFile.Name.ToLower = "trkpt" Or xmlFile.Name.ToLower = "rtept" Then
                                ' At this start tag r_max is still the previous point, whose
                                ' attributes are already read. The test therefore looks at slots
                                ' r_max-2, r_max-1 and r_max, and r_max > 2 keeps r_max-2 at slot
                                ' 1 or above.
                                If r_max > 2 And xmlFile.Name.ToLower = "trkpt" Then

                                    ' Initial great-circle bearing in whole degrees, from -180 to
                                    ' 180: heading_from_prec runs from r_max-2 to r_max-1, and
                                    ' heading_to_actual from r_max-1 to r_max.
                                    heading_from_prec = Math.Round(Math.Atan2(-Math.Sin(ToRadians(R_positions(r_max - 2).lon - R_positions(r_max - 1).lon)) * Math.Cos(ToRadians((R_positions(r_max - 1).lat))), Math.Cos(ToRadians((R_positions(r_max - 2).lat))) * Math.Sin(ToRadians((R_positions(r_max - 1).lat))) - Math.Sin(ToRadians((R_positions(r_max - 2).lat))) * Math.Cos(ToRadians((R_positions(r_max - 1).lat))) * Math.Cos(ToRadians((R_positions(r_max - 2).lon - R_positions(r_max - 1).lon)))) * 180 / Math.PI, 0)
                                    heading_to_actual = Math.Round(Math.Atan2(-Math.Sin(ToRadians(R_positions(r_max - 1).lon - R_positions(r_max).lon)) * Math.Cos(ToRadians((R_positions(r_max).lat))), Math.Cos(ToRadians((R_positions(r_max - 1).lat))) * Math.Sin(ToRadians((R_positions(r_max).lat))) - Math.Sin(ToRadians((R_positions(r_max - 1).lat))) * Math.Cos(ToRadians((R_positions(r_max).lat))) * Math.Cos(ToRadians((R_positions(r_max - 1).lon - R_positions(r_max).lon)))) * 180 / Math.PI, 0)
                                    ' The distance is measured between the first two of the three
                                    ' points, not to the newest.
                                    distance_prec_act = GPS_Distance(R_positions(r_max - 2).lat, R_positions(r_max - 2).lon, R_positions(r_max - 1).lat, R_positions(r_max - 1).lon)
                                    ' 3.2808399 is the number of feet in a metre.
                                    If Unit = 1 Then distance_prec_act = distance_prec_act / 3.2808399

                                    ' Example: bearings of 90 and 95 differ by 5, below 15, and
                                    ' speeds of 40 and 45 differ by 5, below 25, so the middle
                                    ' point goes. A gap under 25 drops it regardless of heading or
                                    ' speed.
                                    If (Math.Abs(heading_from_prec - heading_to_actual) < 15 And Math.Abs(R_positions(r_max - 2).speed - R_positions(r_max - 1).speed) < 25) Or distance_prec_act < 25 Then

                                        ' The newest point moves down over the middle one and
                                        ' r_max is not raised. The incoming element's attributes
                                        ' and child values are then written into slot r_max, so
                                        ' the list keeps the same count with the middle point
                                        ' removed.
                                        R_positions(r_max - 1) = R_positions(r_max)
                                        ' A moved point that still carries its generated name is
                                        ' renumbered to its new slot, so the default names keep
                                        ' matching their indexes.
                                        If R_positions(r_max).name = Language(171) & " (" & r_max.ToString & ")" Then R_positions(r_max - 1).name = Language(171) & " (" & (r_max - 1).ToString & ")"

                                    Else

                                        ' The same growth rule as for tracks: the array is
                                        ' enlarged by one slot each time the last free slot is
                                        ' reached.
                                        If r_max = R_dim_max - 1 Then
                                            ReDim Preserve R_positions(R_dim_max + 1)
                                            R_dim_max = R_dim_max + 1
                                        End If
                                        r_max = r_max + 1
                                        R_positions(r_max).alt = 0
                                        R_positions(r_max).speed = 0
                                        R_positions(r_max).rec_date = 0
                                        R_positions(r_max).type = "Waypoint"
                                        ' Each new point gets a default type, and a name built
                                        ' from Language(171) and its index, for example "<text>
                                        ' (7)"; a later name or type element in the point replaces
                                        ' these.
                                        R_positions(r_max).name = Language(171) & " (" & r_max.ToString & ")"
                                        ' "Trackpoint" marks points added through the thinning
                                        ' branch; points added in the other branch get an empty
                                        ' desc unless the file supplies one.
                                        R_positions(r_max).desc = "Trackpoint"

                                    End If
                                Else
                                    If r_max = R_dim_max - 1 Then
                                        ReDim Preserve R_positions(R_dim_max + 1)
                                        R_dim_max = R_dim_max + 1
                                    End If
                                    r_max = r_max + 1
                                    R_positions(r_max).alt = 0
                                    R_positions(r_max).speed = 0
                                    R_positions(r_max).rec_date = 0
                                    R_positions(r_max).type = "Waypoint"
                                    R_positions(r_max).name = Language(171) & " (" & r_max.ToString & ")"
                                    R_positions(r_max).desc = ""

                                End If

                                inTrackpoint = True
                                If xmlFile.HasAttributes Then
                                    For i_tmp = 0 To xmlFile.AttributeCount - 1
                                        xmlFile.MoveToAttribute(i_tmp)
                                        If xmlFile.Name.ToLower = "lat" Then R_positions(r_max).lat = CDbl(xmlFile.Value.Replace(".", Decimal_digit)) 'LATITUDE
                                        If xmlFile.Name.ToLower = "lon" Then R_positions(r_max).lon = CDbl(xmlFile.Value.Replace(".", Decimal_digit)) 'LONGITUDE
                                    Next i_tmp
                                    xmlFile.MoveToElement()
                                End If
                            End If
                            If xmlFile.Name.ToLower = "name" Then inName = True
                            If xmlFile.Name.ToLower = "type" Then inType = True
                            If xmlFile.Name.ToLower = "ele" Then inEle = True
                            If xmlFile.Name.ToLower = "desc" Then inDesc = True
                            If xmlFile.Name.ToLower = "time" Then inTime = True
                            If xmlFile.Name.ToLower = "speed" Then inSpeed = True
                            If xmlFile.Name.ToLower = "desc" Then inDesc = True
                        Case XmlNodeType.Text
                            If inTrackpoint = True Then
                                If inEle = True Then R_positions(r_max).alt = xmlFile.Value.Replace(".", Decimal_digit)
                                If inSpeed = True Then R_positions(r_max).speed = xmlFile.Value.Replace(".", Decimal_digit)
                                If inTime = True Then
                                    Try
                                        R_positions(r_max).rec_date = System.Convert.ToInt64(xmlFile.Value)
                                    Catch e As Exception
                                        R_positions(r_max).rec_date = Date_to_TS(System.Convert.ToDateTime(xmlFile.Value.Replace("T", " ").Replace("Z", "")))
                                    End Try
                                End If
                                ' Text in name, desc or type replaces the defaults set when the
                                ' point was created.
                                If inName = True Then R_positions(r_max).name = xmlFile.Value
                                If inDesc = True Then R_positions(r_max).desc = xmlFile.Value
                                If inType = True Then R_positions(r_max).type = xmlFile.Value
                            End If
                        ' CDATA sections are accepted for name, desc and type, but not for ele,
                        ' speed or time.
                        Case XmlNodeType.CDATA
                            If inTrackpoint = True Then
                                If inName = True Then R_positions(r_max).name = xmlFile.Value
                                If inDesc = True Then R_positions(r_max).desc = xmlFile.Value
                                If inType = True Then R_positions(r_max).type = xmlFile.Value
                            End If
                        Case XmlNodeType.ProcessingInstruction
                        Case XmlNodeType.Comment
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.EntityReference
                        Case XmlNodeType.EndElement
                            ' Either closing tag ends the point, so text after it no longer goes
                            ' into the slot.
                            If xmlFile.Name.ToLower = "trkpt" Or xmlFile.Name.ToLower = "rtept" Then inTrackpoint = False
                            If xmlFile.Name.ToLower = "name" Then inName = False
                            If xmlFile.Name.ToLower = "type" Then inType = False
                            If xmlFile.Name.ToLower = "ele" Then inEle = False
                            If xmlFile.Name.ToLower = "desc" Then inDesc = False
                            If xmlFile.Name.ToLower = "speed" Then inSpeed = False
                            If xmlFile.Name.ToLower = "time" Then inTime = False
                    End Select

                    If xmlFile.LineNumber / (file_length / 4000) < 100 Then
                        PrgBar.Value = xmlFile.LineNumber / (file_length / 4000)
                    Else
                        PrgBar.Value = 100
                    End If
                End While

            End If
        Catch e As Exception
            MsgBox(e.Message)
        Finally
            If xmlFile IsNot Nothing Then
                xmlFile.Close()
                PrgBar.Value = 100
            End If
            Cursor.Current = Cursors.Default
        End Try

        PrgBar.Visible = False

    End Sub

    ''' <summary>
    ''' Sets the active waypoint type from ComboBox2, resets the subtype to 0 and refills ComboBox3
    ''' with the subtypes allowed for that type.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged

        active_wp_type = ComboBox2.SelectedIndex
        active_wp_subtype = 0
        ' Type 0 lists the generic entry Language(212) and then every non-empty icon name, so
        ' entry n+1 of ComboBox3 is Icon_type(n).
        If active_wp_type = 0 Then
            ComboBox3.Items.Clear()
            ComboBox3.Items.Insert(0, Language(212))
            ' The loop runs to 50, so Icon_type needs at least 51
            ' entries. Insert at i + 1 requires every earlier entry to be non-empty; empty entries
            ' may appear only after all filled ones, otherwise Insert throws.
            For i As Byte = 0 To 50
                If Icon_type(i) <> "" Then ComboBox3.Items.Insert(i + 1, Icon_type(i))
            Next

        End If

        ' Types 1 and 4 get the same two entries: the combined Language(207)/214/206 text first,
        ' then Language(206) alone.
        If active_wp_type = 1 Then
            ComboBox3.Items.Clear()
            ComboBox3.Items.Insert(0, Language(207) & Language(214) & Language(206))
            ComboBox3.Items.Insert(1, Language(206))
        End If
        If active_wp_type = 2 Then
            ComboBox3.Items.Clear()
            ComboBox3.Items.Insert(0, Language(207) & Language(214) & Language(213))
            ComboBox3.Items.Insert(1, Language(207))
        End If
        ' Type 3 has a single entry. For any index other than 0 to 4, ComboBox3 keeps its previous
        ' items.
        If active_wp_type = 3 Then
            ComboBox3.Items.Clear()
            ComboBox3.Items.Insert(0, Language(212))
        End If
        If active_wp_type = 4 Then
            ComboBox3.Items.Clear()
            ComboBox3.Items.Insert(0, Language(207) & Language(214) & Language(206))
            ComboBox3.Items.Insert(1, Language(206))
        End If

        ' This always selects the first entry. Because Clear left no selection, this is a change
        ' and raises ComboBox3.SelectedIndexChanged.
        ComboBox3.SelectedIndex = active_wp_subtype
    End Sub

End Class
