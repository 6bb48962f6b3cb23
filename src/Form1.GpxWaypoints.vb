Imports System
Imports GpsToolsNETcf
Imports OpenNETCF.IO.Serial
Imports OpenNETCF.Win32
Imports System.IO.Ports

Imports System.Runtime.InteropServices
Imports OpenNETCF.IO
Imports System.IO
Imports System.Text
Imports OpenNETCF.WindowsCE.Forms
Imports OpenNETCF.WindowsCE
Imports OpenNETCF.Drawing
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public G_dim_max

    ''' <summary>
    ''' Reads every wpt of the file at Geocaching_fname into G_positions from index 1 and sets g_max
    ''' to their count. Errors end the load without notice, keeping what was read.
    ''' </summary>
    Private Sub Parse_GC_waypoints_from_gpx(ByVal PrgBar As System.Windows.Forms.ProgressBar)
        Dim myXmlReader As XmlTextReader = Nothing
        Dim myCount, iLoop, len As Integer
        Dim s_name, s_ele, s_desc, s_type As Boolean
        Dim fi As FileInfo
        Dim NewResult As Boolean
        Dim Fsr As StreamReader

        PrgBar.Value = 0
        PrgBar.Visible = True
        ' Creating a new XmlTextReader instance
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Fsr = New StreamReader(Geocaching_fname, System.Text.Encoding.UTF8)
            Dim ReadData As String = Fsr.ReadToEnd
            Fsr.Close()
            ' When the text starts with a declaration, everything up to and including its ">" is
            ' dropped; a fixed UTF-8 declaration is put in front, so the parser never sees the
            ' file's own one. A file that starts with its root element is kept whole. If the text
            ' holds no ">", IndexOf gives -1 and Substring(0) keeps the whole text.
            ReadData = "<?xml version=""1.0"" encoding=""utf-8""?>" & ReadData.Substring(If(ReadData.TrimStart.StartsWith("<?xml"), ReadData.IndexOf(">") + 1, 0))
            myXmlReader = New XmlTextReader(ReadData, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, System.Xml.XmlSpace.Default, System.Text.Encoding.UTF8))
            ' With no resolver, external DTDs or entities named in the file are not fetched.
            myXmlReader.XmlResolver = Nothing

            ' The size comes from the file on disk, not the edited text. Files of 10 bytes or less
            ' are read but not parsed, which leaves the count at zero.
            fi = New FileInfo(Geocaching_fname)
            len = fi.Length
            ' Resetting the count makes this load replace the previous geocache points. Slots
            ' above the new g_max keep old data but lie outside the count.
            g_max = 0
            ' All four flags are still False here, and VB compares from left to right. (False =
            ' False) is True, True = False is False, and False = False is True, so NewResult
            ' starts as Not True = False. Text that comes before the first wpt is therefore
            ' ignored.
            NewResult = Not (s_name = s_type = s_ele = s_desc)

            ' Verify if we need to read the XML steam
            If len > 10 Then
                ' Read the stream
                While myXmlReader.Read()
                    Select Case myXmlReader.NodeType
                        ' Found a beginning node (node without </name>)
                        Case XmlNodeType.Element
                            ' Name is the qualified name, lowercased, so "WPT" matches but a
                            ' prefixed "gpx:wpt" does not. rtept and trkpt elements are not read
                            ' as waypoints.
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                ' The array must already hold index G_dim_max - 1 before this
                                ' call. When g_max reaches that slot, the upper bound becomes
                                ' G_dim_max + 1 and G_dim_max follows it. From then on the array
                                ' grows by one slot per waypoint, and each ReDim Preserve copies
                                ' it.
                                If g_max = (G_dim_max - 1) Then
                                    ReDim Preserve G_positions(G_dim_max + 1)
                                    G_dim_max = G_dim_max + 1
                                End If

                                ' The count is raised before use, so the first waypoint lands at
                                ' index 1 and index 0 stays unused. g_max ends equal to the number
                                ' of waypoints read.
                                g_max = g_max + 1
                                ' Slots may hold data from an earlier load, so these fields are
                                ' cleared. A waypoint without name, ele, desc or type keeps these
                                ' defaults.
                                G_positions(g_max).name = ""
                                G_positions(g_max).alt = 0
                                G_positions(g_max).desc = ""
                                G_positions(g_max).type = ""
                                NewResult = True 'Waypoint started

                                ' Verify if there are attributes associated
                                ' to the current node
                                If myXmlReader.HasAttributes Then
                                    ' Get the count of attributes
                                    myCount = myXmlReader.AttributeCount
                                    For iLoop = 0 To myCount - 1
                                        ' Move to the specific attribute index
                                        myXmlReader.MoveToAttribute(iLoop)
                                        If (myXmlReader.Name.ToLower = "lat") Then
                                            ' GPX writes a dot, and CDbl parses with the device's
                                            ' culture, so the dot is first swapped for
                                            ' Decimal_digit. With Decimal_digit = "," the value
                                            ' "47.25" becomes "47,25" and parses as 47.25.
                                            ' Decimal_digit must be set before any load.
                                            G_positions(g_max).lat = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                        If (myXmlReader.Name.ToLower = "lon") Then
                                            G_positions(g_max).lon = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                    Next
                                    ' Move to the element node where this attribute
                                    ' collection is associated
                                    myXmlReader.MoveToElement()
                                End If
                            End If
                            ' Name refers to the element again here because the attribute loop
                            ' ended with MoveToElement. These flags are set wherever such an
                            ' element appears, but its text is stored only while NewResult is
                            ' True, between <wpt> and </wpt>.
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = True
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = True
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = True
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = True
                            End If
                        Case XmlNodeType.Text ' Text inside of the (node without </name>)
                            If NewResult Then
                                If s_name Then ' Name of waypoint
                                    G_positions(g_max).name = myXmlReader.Value
                                End If
                                If s_ele Then ' Elevation
                                    ' A non-numeric elevation ends the load through the outer
                                    ' Catch, leaving g_max at the waypoints read so far, the
                                    ' current one included.
                                    G_positions(g_max).alt = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                End If
                                If s_desc Then ' Description
                                    G_positions(g_max).desc = myXmlReader.Value
                                End If
                                If s_type Then ' Type
                                    G_positions(g_max).type = myXmlReader.Value
                                End If
                            End If
                        ' CDATA sets only name, type and desc, so an elevation given as CDATA is
                        ' not read. If an element holds both text and CDATA, the later node wins.
                        Case XmlNodeType.CDATA 'CDATA-node with text
                            If NewResult Then
                                If s_name Then ' Name of waypoint
                                    G_positions(g_max).name = myXmlReader.Value
                                End If
                                If s_type Then ' Type
                                    G_positions(g_max).type = myXmlReader.Value
                                End If
                                If s_desc Then ' Description
                                    G_positions(g_max).desc = myXmlReader.Value
                                End If
                            End If
                        ' These node kinds carry no waypoint data and are passed over.
                        Case XmlNodeType.ProcessingInstruction
                        Case XmlNodeType.Comment
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.EntityReference
                        Case XmlNodeType.EndElement ' Nodename of the end (</name>)
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                ' After </wpt>, text no longer goes to this slot until the next
                                ' <wpt> starts a new one.
                                NewResult = False
                            End If
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = False
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = False
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = False
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = False
                            End If
                    End Select
                    'Find the lines in the file and the %-value
                    ' Set the ProgressBar
                    If myXmlReader.LineNumber / (len / 4000) < 100 Then
                        PrgBar.Value = (myXmlReader.LineNumber / (len / 4000))
                    Else
                        PrgBar.Value = 100
                    End If
                End While
            End If
        Catch ex As Exception
            ' An error occured
        Finally
            ' The bar is set to 100 only when the reader was created. If opening or reading the
            ' file failed first, it keeps its last value until hidden. The cursor is restored in
            ' every case.
            If Not (myXmlReader Is Nothing) Then
                myXmlReader.Close()
                PrgBar.Value = 100
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        ' The bar is hidden after every outcome. Callers can tell a failed load from a short one
        ' only by the count.
        PrgBar.Visible = False
    End Sub

    ''' <summary>
    ''' Adds the wpt elements of filename after the current M_positions entries and raises m_max.
    ''' Time values go into rec_date.
    ''' </summary>
    Private Sub Append_My_waypoints_from_gpx(ByVal PrgBar As System.Windows.Forms.ProgressBar, ByVal filename As String)
        Dim myXmlReader As XmlTextReader = Nothing
        Dim myCount, iLoop, len As Integer
        Dim fullpath As String
        Dim s_name, s_ele, s_time, s_desc, s_type As Boolean
        Dim fi As FileInfo
        Dim NewResult As Boolean
        Dim Fsr As StreamReader

        fullpath = filename

        PrgBar.Value = 0
        PrgBar.Visible = True
        ' Creating a new XmlTextReader instance
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Fsr = New StreamReader(fullpath, System.Text.Encoding.UTF8)
            Dim ReadData As String = Fsr.ReadToEnd
            Fsr.Close()
            ' As in the other parsers, a declaration at the start (the text up to the first ">") is
            ' replaced by a fixed one. The StreamReader has already decoded the file as UTF-8.
            ReadData = "<?xml version=""1.0"" encoding=""utf-7""?>" & ReadData.Substring(If(ReadData.TrimStart.StartsWith("<?xml"), ReadData.IndexOf(">") + 1, 0))
            myXmlReader = New XmlTextReader(ReadData, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, System.Xml.XmlSpace.Default, System.Text.Encoding.UTF7))
            myXmlReader.XmlResolver = Nothing

            fi = New FileInfo(fullpath)
            len = fi.Length
            ' This is the same chain as in the other parsers. With every flag False it gives Not
            ' True, so NewResult starts False and nothing is stored before the first wpt element.
            NewResult = Not (s_name = s_type = s_ele = s_time)

            ' Verify if we need to read the XML steam
            If len > 10 Then
                ' Read the stream
                While myXmlReader.Read()
                    Select Case myXmlReader.NodeType
                        ' Found a beginning node (node without </name>)
                        Case XmlNodeType.Element
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                If m_max = (M_dim_max - 1) Then
                                    ReDim Preserve M_positions(M_dim_max + 1)
                                    M_dim_max = M_dim_max + 1
                                End If

                                ' m_max is not reset in this method, so appended waypoints follow
                                ' those already loaded. M_positions and M_dim_max must still match
                                ' m_max from the earlier load.
                                m_max = m_max + 1
                                M_positions(m_max).name = ""
                                M_positions(m_max).alt = 0
                                M_positions(m_max).rec_date = 0
                                M_positions(m_max).desc = ""
                                M_positions(m_max).type = ""
                                NewResult = True 'Waypoint started

                                ' Verify if there are attributes associated
                                ' to the current node
                                If myXmlReader.HasAttributes Then
                                    ' Get the count of attributes
                                    myCount = myXmlReader.AttributeCount
                                    For iLoop = 0 To myCount - 1
                                        ' Move to the specific attribute index
                                        myXmlReader.MoveToAttribute(iLoop)
                                        If (myXmlReader.Name.ToLower = "lat") Then
                                            M_positions(m_max).lat = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                        If (myXmlReader.Name.ToLower = "lon") Then
                                            M_positions(m_max).lon = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                    Next
                                    ' Move to the element node where this attribute
                                    ' collection is associated
                                    myXmlReader.MoveToElement()
                                End If
                            End If
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = True
                            End If
                            If myXmlReader.Name.ToLower = "time" Then ' Waypoint time
                                s_time = True
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = True
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = True
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = True
                            End If
                        Case XmlNodeType.Text ' Text inside of the (node without </name>)
                            If NewResult Then
                                If s_time Then ' Time of waypoint
                                    Try
                                        ' The value is tried as an Int64 first and read as a date
                                        ' only if that throws. For example, "2006-07-13T15:38:35Z"
                                        ' becomes "2006-07-13 15:38:35" before Convert.ToDateTime.
                                        M_positions(m_max).rec_date = Convert.ToInt64(myXmlReader.Value)
                                    Catch ex As Exception  'incoming formats: 2006-07-13T15:38:35Z, or ticks
                                        ' If this conversion also throws, the exception reaches
                                        ' the outer Catch and the whole load stops. Waypoints read
                                        ' so far, including the current one, stay counted in
                                        ' m_max.
                                        M_positions(m_max).rec_date = Date_to_TS(Convert.ToDateTime(myXmlReader.Value.Replace("T", " ").Replace("Z", "")))
                                    End Try
                                End If
                                If s_name Then ' Name of waypoint
                                    M_positions(m_max).name = myXmlReader.Value
                                End If
                                If s_ele Then ' Elevation
                                    M_positions(m_max).alt = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                End If
                                If s_type Then ' Type of waypoint
                                    M_positions(m_max).type = myXmlReader.Value
                                End If
                                If s_desc Then ' Description
                                    M_positions(m_max).desc = myXmlReader.Value
                                End If
                            End If
                        Case XmlNodeType.CDATA 'CDATA-node with text
                            If NewResult Then
                                ' CDATA sets only desc, type and name; time and elevation are read
                                ' from plain text alone.
                                If s_desc Then ' Description
                                    M_positions(m_max).desc = myXmlReader.Value
                                End If
                                If s_type Then ' Type of waypoint
                                    M_positions(m_max).type = myXmlReader.Value
                                End If
                                If s_name Then ' Name of waypoint
                                    M_positions(m_max).name = myXmlReader.Value
                                End If
                            End If
                        Case XmlNodeType.ProcessingInstruction
                        Case XmlNodeType.Comment
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.EntityReference
                        Case XmlNodeType.EndElement ' Nodename of the end (</name>)
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                NewResult = False
                            End If
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = False
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = False
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = False
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = False
                            End If
                            If myXmlReader.Name.ToLower = "time" Then ' Waypoint time
                                s_time = False
                            End If
                    End Select
                    'Find the lines in the file and the %-value
                    ' Set the ProgressBar
                    If myXmlReader.LineNumber / (len / 4000) < 100 Then
                        PrgBar.Value = (myXmlReader.LineNumber / (len / 4000))
                    Else
                        PrgBar.Value = 100
                    End If
                End While
            End If
        Catch ex As Exception
            ' An error occured
            MsgBox(ex.Message)
        Finally
            If Not (myXmlReader Is Nothing) Then
                myXmlReader.Close()
                PrgBar.Value = 100
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        PrgBar.Visible = False
    End Sub

    ''' <summary>
    ''' Reloads M_positions from mypos.gpx, replacing earlier entries from index 1 and setting m_max
    ''' to the number read.
    ''' </summary>
    Private Sub Parse_My_waypoints_from_gpx(ByVal PrgBar As System.Windows.Forms.ProgressBar)
        Dim myXmlReader As XmlTextReader = Nothing
        Dim myCount, iLoop, len As Integer
        Dim fullpath As String
        Dim s_name, s_ele, s_time, s_desc, s_type As Boolean
        Dim fi As FileInfo
        Dim NewResult As Boolean
        Dim Fsr As StreamReader
        Dim App_Path As String

        App_Path = GetAppPath()
        ' The saved waypoints always come from mypos.gpx in the application folder.
        fullpath = App_Path & "\mypos.gpx"

        PrgBar.Value = 0
        PrgBar.Visible = True
        ' Creating a new XmlTextReader instance
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Fsr = New StreamReader(fullpath, System.Text.Encoding.UTF8)
            Dim ReadData As String = Fsr.ReadToEnd
            Fsr.Close()
            ' A declaration at the start (the text up to the first ">") is replaced by a fixed
            ' UTF-8 one, which is put in front of a file without one. If there is no ">", the
            ' whole text is kept.
            ReadData = "<?xml version=""1.0"" encoding=""utf-8""?>" & ReadData.Substring(If(ReadData.TrimStart.StartsWith("<?xml"), ReadData.IndexOf(">") + 1, 0))
            myXmlReader = New XmlTextReader(ReadData, XmlNodeType.Document, New XmlParserContext(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, System.Xml.XmlSpace.Default, System.Text.Encoding.UTF8))
            myXmlReader.XmlResolver = Nothing

            fi = New FileInfo(fullpath)
            len = fi.Length
            ' Resetting the count makes this load replace earlier saved waypoints. Slots above the
            ' new m_max keep old data but lie outside the count.
            m_max = 0
            ' With every flag False this gives Not True, so NewResult starts False until the first
            ' wpt element.
            NewResult = Not (s_name = s_type = s_ele = s_time)

            ' Verify if we need to read the XML steam
            If len > 10 Then
                ' Read the stream
                While myXmlReader.Read()
                    Select Case myXmlReader.NodeType
                        ' Found a beginning node (node without </name>)
                        Case XmlNodeType.Element
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                If m_max = (M_dim_max - 1) Then
                                    ReDim Preserve M_positions(M_dim_max + 1)
                                    M_dim_max = M_dim_max + 1
                                End If

                                m_max = m_max + 1
                                M_positions(m_max).name = ""
                                M_positions(m_max).alt = 0
                                M_positions(m_max).rec_date = 0
                                M_positions(m_max).desc = ""
                                M_positions(m_max).type = ""
                                NewResult = True 'Waypoint started

                                ' Verify if there are attributes associated
                                ' to the current node
                                If myXmlReader.HasAttributes Then
                                    ' Get the count of attributes
                                    myCount = myXmlReader.AttributeCount
                                    For iLoop = 0 To myCount - 1
                                        ' Move to the specific attribute index
                                        myXmlReader.MoveToAttribute(iLoop)
                                        If (myXmlReader.Name.ToLower = "lat") Then
                                            M_positions(m_max).lat = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                        If (myXmlReader.Name.ToLower = "lon") Then
                                            M_positions(m_max).lon = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                        End If
                                    Next
                                    ' Move to the element node where this attribute
                                    ' collection is associated
                                    myXmlReader.MoveToElement()
                                End If
                            End If
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = True
                            End If
                            If myXmlReader.Name.ToLower = "time" Then ' Waypoint time
                                s_time = True
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = True
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = True
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = True
                            End If
                        Case XmlNodeType.Text ' Text inside of the (node without </name>)
                            If NewResult Then
                                If s_time Then ' Time of waypoint
                                    Try
                                        M_positions(m_max).rec_date = Convert.ToInt64(myXmlReader.Value)
                                    Catch ex As Exception  'incoming formats: 2006-07-13T15:38:35Z, or ticks
                                        ' A time that is neither an Int64 nor a date ends the load
                                        ' through the outer Catch, keeping the waypoints read so
                                        ' far.
                                        M_positions(m_max).rec_date = Date_to_TS(Convert.ToDateTime(myXmlReader.Value.Replace("T", " ").Replace("Z", "")))
                                    End Try
                                End If
                                If s_name Then ' Name of waypoint
                                    M_positions(m_max).name = myXmlReader.Value
                                End If
                                If s_ele Then ' Elevation
                                    M_positions(m_max).alt = CDbl(myXmlReader.Value.Replace(".", Decimal_digit))
                                End If
                                If s_type Then ' Type of waypoint
                                    M_positions(m_max).type = myXmlReader.Value
                                End If
                                If s_desc Then ' Description
                                    M_positions(m_max).desc = myXmlReader.Value
                                End If
                            End If
                        Case XmlNodeType.CDATA 'CDATA-node with text
                            If NewResult Then
                                If s_desc Then ' Description
                                    M_positions(m_max).desc = myXmlReader.Value
                                End If
                                If s_type Then ' Type of waypoint
                                    M_positions(m_max).type = myXmlReader.Value
                                End If
                                If s_name Then ' Name of waypoint
                                    M_positions(m_max).name = myXmlReader.Value
                                End If
                            End If
                        Case XmlNodeType.ProcessingInstruction
                        Case XmlNodeType.Comment
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.EntityReference
                        Case XmlNodeType.EndElement ' Nodename of the end (</name>)
                            If myXmlReader.Name.ToLower = "wpt" Then ' Waypoint
                                NewResult = False
                            End If
                            If myXmlReader.Name.ToLower = "name" Then ' Waypoint name
                                s_name = False
                            End If
                            If myXmlReader.Name.ToLower = "type" Then ' Waypoint type
                                s_type = False
                            End If
                            If myXmlReader.Name.ToLower = "ele" Then ' Altitude
                                s_ele = False
                            End If
                            If myXmlReader.Name.ToLower = "desc" Then ' Description
                                s_desc = False
                            End If
                            If myXmlReader.Name.ToLower = "time" Then ' Waypoint time
                                s_time = False
                            End If
                    End Select
                    'Find the lines in the file and the %-value
                    ' Set the ProgressBar
                    If myXmlReader.LineNumber / (len / 4000) < 100 Then
                        PrgBar.Value = (myXmlReader.LineNumber / (len / 4000))
                    Else
                        PrgBar.Value = 100
                    End If
                End While
            End If
        Catch ex As Exception
            ' An error occured
        Finally
            If Not (myXmlReader Is Nothing) Then
                myXmlReader.Close()
                PrgBar.Value = 100
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        PrgBar.Visible = False
    End Sub

End Class
