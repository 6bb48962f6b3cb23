' Stand-in for the three online map servers BrabeNex downloads a map around the position from
' (Display_Map, Map_Zoom_in_Click): the TerraServer WMS GetMap query (www.terraserver-usa.com
' /ogcmap.ashx), the Expedia map by centre and altitude (www.expedia.com/pub/agent.dll) and the
' Hungarian map by corners (terkepek.hu/get.php). It listens on 127.0.0.1, port = first argument
' (default 8123), and prints "listening" once ready. The program reaches it as its web proxy
' (http_proxy=http://127.0.0.1:8123), so a query is answered by its path whatever the host.
' Each answer is a JPEG of the requested size showing a graticule of the requested area with the
' latitude and longitude of its lines. A query it cannot read gets a plain-text reply with status
' 200, as the WMS servers report errors, so the program meets a reply that is not a picture.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module MapServer

    ' A TcpListener rather than an HttpListener: Mono's HttpListener turns away a proxy request for another
    ' host unless it listens on all interfaces.
    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 0, Integer.Parse(args(0)), 8123))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Try
                    Answer(stream)
                Catch ex As IOException
                End Try
            End Using
        Loop
    End Sub

    Function Num(ByVal text As String) As Double
        Return Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ' Reads "GET <absolute URL or path> HTTP/1.x" and the headers, and writes the reply.
    Sub Answer(ByVal stream As NetworkStream)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine = reader.ReadLine()
        Do While reader.ReadLine() <> ""
        Loop
        Dim body As Byte(), type = "image/jpeg"
        Try
            Dim url As New Uri(New Uri("http://127.0.0.1/"), requestLine.Split(" "c)(1))
            Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each pair In url.Query.TrimStart("?"c).Split("&"c)
                Dim kv = pair.Split({"="c}, 2)
                q(Uri.UnescapeDataString(kv(0))) = If(kv.Length > 1, Uri.UnescapeDataString(kv(1)), "")
            Next
            Dim west, south, east, north As Double, width, height As Integer
            Select Case url.AbsolutePath.ToLowerInvariant()
                Case "/ogcmap.ashx" ' BBOX=west,south,east,north&width=W&height=H
                    Dim b = q("BBOX").Split(","c)
                    If b.Length <> 4 Then Throw New FormatException("BBOX needs west,south,east,north")
                    west = Num(b(0)) : south = Num(b(1)) : east = Num(b(2)) : north = Num(b(3))
                    width = Integer.Parse(q("width")) : height = Integer.Parse(q("height"))
                Case "/pub/agent.dll" ' CenP=lat,lon&Alti=N&Size=W,H: N x 830 m across (111195 m a degree), as the program calibrates it
                    Dim c = q("CenP").Split(","c), s = q("Size").Split(","c)
                    Dim lat = Num(c(0)), lon = Num(c(1)), half = Num(q("Alti")) * 830 / 2 / 111195
                    width = Integer.Parse(s(0)) : height = Integer.Parse(s(1))
                    south = lat - half : north = lat + half
                    west = lon - half / Math.Cos(lat * Math.PI / 180) : east = lon + half / Math.Cos(lat * Math.PI / 180)
                Case "/get.php" ' x1,x2 = south,north latitude; y1,y2 = west,east longitude; size=5 is 700 x 700
                    If q("size") <> "5" Then Throw New FormatException("size must be 5")
                    south = Num(q("x1")) : west = Num(q("y1")) : north = Num(q("x2")) : east = Num(q("y2"))
                    width = 700 : height = 700
                Case Else
                    Throw New FormatException("no map service here")
            End Select
            If Not (east > west And north > south) Then Throw New FormatException("empty area")
            body = Draw(west, south, east, north, width, height)
        Catch ex As Exception
            body = Encoding.UTF8.GetBytes("cannot read the map query: " & ex.Message & vbLf)
            type = "text/plain"
        End Try
        Dim head = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: " & type & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub

    ' Lines every 1, 2 or 5 x 10^k degrees, about five across the larger span.
    Function Draw(ByVal west As Double, ByVal south As Double, ByVal east As Double, ByVal north As Double, ByVal width As Integer, ByVal height As Integer) As Byte()
        Dim rough = Math.Max(east - west, north - south) / 5
        Dim step10 = Math.Pow(10, Math.Floor(Math.Log10(rough)))
        Dim stepDeg = step10 * If(rough >= 5 * step10, 5, If(rough >= 2 * step10, 2, 1))
        Dim fmt = "0." & New String("0"c, Math.Max(1, CInt(-Math.Floor(Math.Log10(stepDeg)))))
        Using bmp As New Bitmap(width, height), g = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, 8), ms As New MemoryStream()
            g.Clear(Color.Beige)
            For i = CLng(Math.Ceiling(west / stepDeg)) To CLng(Math.Floor(east / stepDeg))
                Dim lon = i * stepDeg, x = CSng((lon - west) / (east - west) * width)
                g.DrawLine(Pens.Gray, x, 0, x, height)
                g.DrawString(Math.Abs(lon).ToString(fmt, CultureInfo.InvariantCulture) & If(lon < 0, "W", "E"), font, Brushes.Blue, x + 2, 2)
            Next
            For i = CLng(Math.Ceiling(south / stepDeg)) To CLng(Math.Floor(north / stepDeg))
                Dim lat = i * stepDeg, y = CSng((north - lat) / (north - south) * height)
                g.DrawLine(Pens.Gray, 0, y, width, y)
                g.DrawString(Math.Abs(lat).ToString(fmt, CultureInfo.InvariantCulture) & If(lat < 0, "S", "N"), font, Brushes.DarkRed, 2, y + 2)
            Next
            bmp.Save(ms, ImageFormat.Jpeg)
            Return ms.ToArray()
        End Using
    End Function

End Module
