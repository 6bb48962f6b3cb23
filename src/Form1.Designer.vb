Partial Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' The growth code keeps UBound(X_positions) = X_dim_max and uses slots 1 to x_max;
        ' Timer2 fills T_positions up to Track_dim_max and then counts the track as full.
        M_dim_max = 100
        ReDim M_positions(M_dim_max)
        G_dim_max = 100
        ReDim G_positions(G_dim_max)
        P_dim_max = 50
        ReDim P_positions(P_dim_max)
        Track_dim_max = 5000
        ReDim T_positions(Track_dim_max)
        R_dim_max = 100
        ReDim R_positions(R_dim_max)
        ' Form1_Load and ComboBox2 walk the icon types from 0 to 50.
        ReDim Icon_type(50)
        ' Five queued sentences of each kind, indexes 0 to 4.
        ReDim GPRMC_Sentence(4)
        ReDim GPGGA_Sentence(4)
        ReDim GPGSA_Sentence(4)
        ReDim GPGSV_Sentence(4)
        ReDim GPVTG_Sentence(4)
        ' Satellites 1 to 12.
        ReDim GPS_SV_ID(12)
        ReDim GPS_SV_SNR(12)
        ' ProcessDirectory grows the map list; index 0 is read even while it is empty.
        ReDim Available_maps_name(0)
        ReDim Available_maps_lon_min(0)
        ReDim Available_maps_lon_max(0)
        ReDim Available_maps_lat_min(0)
        ReDim Available_maps_lat_max(0)
        ReDim Available_maps_scale(0)
        Area_dim_max = 100
        ReDim Area_point_lon(Area_dim_max)
        ReDim Area_point_lat(Area_dim_max)
        ReDim Area_point_alt(Area_dim_max)
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.MenuItem54 = New System.Windows.Forms.MenuItem
        Me.MenuItem56 = New System.Windows.Forms.MenuItem
        Me.Map_UP = New System.Windows.Forms.PictureBox
        Me.Map_Down = New System.Windows.Forms.PictureBox
        Me.OK_Add = New System.Windows.Forms.PictureBox
        Me.Map_Zoom_in = New System.Windows.Forms.PictureBox
        Me.Map_Zoom_out = New System.Windows.Forms.PictureBox
        Me.Map_pan = New System.Windows.Forms.PictureBox
        Me.Map_tap = New System.Windows.Forms.PictureBox
        Me.Area_add = New System.Windows.Forms.PictureBox
        Me.Area_Rec = New System.Windows.Forms.PictureBox
        Me.Area_End = New System.Windows.Forms.PictureBox
        Me.MenuItem77 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog3 = New System.Windows.Forms.OpenFileDialog
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuItem80 = New System.Windows.Forms.MenuItem
        Me.MenuItem81 = New System.Windows.Forms.MenuItem
        Me.MenuItem82 = New System.Windows.Forms.MenuItem
        Me.MenuItem87 = New System.Windows.Forms.MenuItem
        Me.MenuItem88 = New System.Windows.Forms.MenuItem
        Me.MenuItem89 = New System.Windows.Forms.MenuItem
        Me.MenuItem90 = New System.Windows.Forms.MenuItem
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OK_DigitCompass = New System.Windows.Forms.PictureBox
        Me.Compass_big = New System.Windows.Forms.PictureBox
        Me.Zoom_Compass = New System.Windows.Forms.PictureBox
        Me.MenuItem141 = New System.Windows.Forms.MenuItem
        Me.SaveFileDialog4 = New System.Windows.Forms.SaveFileDialog
        Me.MenuItem142 = New System.Windows.Forms.MenuItem
        Me.MenuItem143 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.Terra_About = New System.Windows.Forms.PictureBox
        Me.MenuItem38 = New System.Windows.Forms.MenuItem
        Me.MenuItem39 = New System.Windows.Forms.MenuItem
        Me.MenuItem83 = New System.Windows.Forms.MenuItem
        Me.MenuItem84 = New System.Windows.Forms.MenuItem
        Me.MenuItem85 = New System.Windows.Forms.MenuItem
        Me.MenuItem51 = New System.Windows.Forms.MenuItem
        Me.MenuItem145 = New System.Windows.Forms.MenuItem
        Me.MenuItem146 = New System.Windows.Forms.MenuItem
        Me.MenuItem147 = New System.Windows.Forms.MenuItem
        Me.MenuItem149 = New System.Windows.Forms.MenuItem
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.Find_butt = New System.Windows.Forms.PictureBox
        Me.Locate_butt = New System.Windows.Forms.PictureBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.MenuItem68 = New System.Windows.Forms.MenuItem
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.MenuItem86 = New System.Windows.Forms.MenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.MenuItem150 = New System.Windows.Forms.MenuItem
        Me.Butt_3D = New System.Windows.Forms.PictureBox
        Me.Butt_2D = New System.Windows.Forms.PictureBox
        Me.Timer6 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.MenuItem138 = New System.Windows.Forms.MenuItem
        Me.SaveFileDialog5 = New System.Windows.Forms.SaveFileDialog
        Me.MenuItem139 = New System.Windows.Forms.MenuItem
        Me.Timer7 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuItem140 = New System.Windows.Forms.MenuItem
        Me.MenuItem151 = New System.Windows.Forms.MenuItem
        Me.MenuItem152 = New System.Windows.Forms.MenuItem
        Me.MenuItem153 = New System.Windows.Forms.MenuItem
        Me.MenuItem154 = New System.Windows.Forms.MenuItem
        Me.MenuItem155 = New System.Windows.Forms.MenuItem
        Me.MenuItem156 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog5 = New System.Windows.Forms.OpenFileDialog
        Me.MenuItem158 = New System.Windows.Forms.MenuItem
        Me.MenuItem159 = New System.Windows.Forms.MenuItem
        Me.MenuItem160 = New System.Windows.Forms.MenuItem
        Me.MenuItem161 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog6 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog6 = New System.Windows.Forms.SaveFileDialog
        Me.MenuItem162 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.Zoom_In = New System.Windows.Forms.PictureBox
        Me.Timer5 = New System.Windows.Forms.Timer(Me.components)
        Me.i_connect = New System.Windows.Forms.PictureBox
        Me.MenuItem137 = New System.Windows.Forms.MenuItem
        Me.MenuItem136 = New System.Windows.Forms.MenuItem
        Me.MenuItem135 = New System.Windows.Forms.MenuItem
        Me.MenuItem134 = New System.Windows.Forms.MenuItem
        Me.MenuItem133 = New System.Windows.Forms.MenuItem
        Me.MenuItem132 = New System.Windows.Forms.MenuItem
        Me.MenuItem131 = New System.Windows.Forms.MenuItem
        Me.MenuItem130 = New System.Windows.Forms.MenuItem
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.MenuItem32 = New System.Windows.Forms.MenuItem
        Me.MenuItem35 = New System.Windows.Forms.MenuItem
        Me.MenuItem36 = New System.Windows.Forms.MenuItem
        Me.MenuItem37 = New System.Windows.Forms.MenuItem
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.MenuItem41 = New System.Windows.Forms.MenuItem
        Me.MenuItem42 = New System.Windows.Forms.MenuItem
        Me.MenuItem43 = New System.Windows.Forms.MenuItem
        Me.MenuItem46 = New System.Windows.Forms.MenuItem
        Me.MenuItem47 = New System.Windows.Forms.MenuItem
        Me.MenuItem50 = New System.Windows.Forms.MenuItem
        Me.MenuItem52 = New System.Windows.Forms.MenuItem
        Me.MenuItem60 = New System.Windows.Forms.MenuItem
        Me.MenuItem66 = New System.Windows.Forms.MenuItem
        Me.MenuItem67 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.MenuItem61 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem64 = New System.Windows.Forms.MenuItem
        Me.MenuItem65 = New System.Windows.Forms.MenuItem
        Me.MenuItem73 = New System.Windows.Forms.MenuItem
        Me.MenuItem74 = New System.Windows.Forms.MenuItem
        Me.MenuItem55 = New System.Windows.Forms.MenuItem
        Me.MenuItem129 = New System.Windows.Forms.MenuItem
        Me.MenuItem76 = New System.Windows.Forms.MenuItem
        Me.MenuItem78 = New System.Windows.Forms.MenuItem
        Me.Track_OK = New System.Windows.Forms.PictureBox
        Me.MenuItem79 = New System.Windows.Forms.MenuItem
        Me.Main_menu = New System.Windows.Forms.PictureBox
        Me.MenuItem95 = New System.Windows.Forms.MenuItem
        Me.Arr_left = New System.Windows.Forms.PictureBox
        Me.Arr_right = New System.Windows.Forms.PictureBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.MenuItem98 = New System.Windows.Forms.MenuItem
        Me.MenuItem99 = New System.Windows.Forms.MenuItem
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.Reg_OK = New System.Windows.Forms.PictureBox
        Me.MenuItem100 = New System.Windows.Forms.MenuItem
        Me.MenuItem101 = New System.Windows.Forms.MenuItem
        Me.Reg_Base = New System.Windows.Forms.PictureBox
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem102 = New System.Windows.Forms.MenuItem
        Me.MenuItem103 = New System.Windows.Forms.MenuItem
        Me.MenuItem104 = New System.Windows.Forms.MenuItem
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuItem105 = New System.Windows.Forms.MenuItem
        Me.MenuItem108 = New System.Windows.Forms.MenuItem
        Me.MenuItem107 = New System.Windows.Forms.MenuItem
        Me.MenuItem109 = New System.Windows.Forms.MenuItem
        Me.MenuItem110 = New System.Windows.Forms.MenuItem
        Me.MenuItem106 = New System.Windows.Forms.MenuItem
        Me.MenuItem113 = New System.Windows.Forms.MenuItem
        Me.MenuItem114 = New System.Windows.Forms.MenuItem
        Me.MenuItem115 = New System.Windows.Forms.MenuItem
        Me.MenuItem116 = New System.Windows.Forms.MenuItem
        Me.MenuItem117 = New System.Windows.Forms.MenuItem
        Me.MenuItem118 = New System.Windows.Forms.MenuItem
        Me.MenuItem119 = New System.Windows.Forms.MenuItem
        Me.MenuItem120 = New System.Windows.Forms.MenuItem
        Me.MenuItem121 = New System.Windows.Forms.MenuItem
        Me.MenuItem122 = New System.Windows.Forms.MenuItem
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog4 = New System.Windows.Forms.OpenFileDialog
        Me.MenuItem123 = New System.Windows.Forms.MenuItem
        Me.SaveFileDialog3 = New System.Windows.Forms.SaveFileDialog
        Me.MenuItem124 = New System.Windows.Forms.MenuItem
        Me.MenuItem125 = New System.Windows.Forms.MenuItem
        Me.MenuItem126 = New System.Windows.Forms.MenuItem
        Me.MenuItem127 = New System.Windows.Forms.MenuItem
        Me.MenuItem128 = New System.Windows.Forms.MenuItem
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.MenuItem33 = New System.Windows.Forms.MenuItem
        Me.MenuItem34 = New System.Windows.Forms.MenuItem
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Map_Base = New System.Windows.Forms.PictureBox
        Me.Map_Ok = New System.Windows.Forms.PictureBox
        Me.Pos_view_back = New System.Windows.Forms.PictureBox
        Me.OK_View = New System.Windows.Forms.PictureBox
        Me.Cancel_View = New System.Windows.Forms.PictureBox
        Me.Cancel_Save = New System.Windows.Forms.PictureBox
        Me.Save = New System.Windows.Forms.PictureBox
        Me.Grey_panel_pic = New System.Windows.Forms.PictureBox
        Me.Stop_butt = New System.Windows.Forms.PictureBox
        Me.Start_butt = New System.Windows.Forms.PictureBox
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.OK_Getpos = New System.Windows.Forms.PictureBox
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.ComboBox3 = New System.Windows.Forms.ComboBox
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.ComboBox4 = New System.Windows.Forms.ComboBox
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.Label14 = New System.Windows.Forms.Label
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.MenuItem40 = New System.Windows.Forms.MenuItem
        Me.MenuItem44 = New System.Windows.Forms.MenuItem
        Me.MenuItem45 = New System.Windows.Forms.MenuItem
        Me.MenuItem48 = New System.Windows.Forms.MenuItem
        Me.MenuItem49 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.About_screen = New System.Windows.Forms.PictureBox
        Me.Cancel = New System.Windows.Forms.PictureBox
        Me.OK_Target = New System.Windows.Forms.PictureBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Grey_panel_pic_small = New System.Windows.Forms.PictureBox
        Me.DigitCompass_base = New System.Windows.Forms.PictureBox
        Me.Map_label = New System.Windows.Forms.MenuItem
        Me.Map_label2 = New System.Windows.Forms.MenuItem
        Me.Map_label3 = New System.Windows.Forms.MenuItem
        Me.Map_label4 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem70 = New System.Windows.Forms.MenuItem
        Me.MenuItem71 = New System.Windows.Forms.MenuItem
        Me.MenuItem72 = New System.Windows.Forms.MenuItem
        Me.MenuItem75 = New System.Windows.Forms.MenuItem
        Me.MenuItem96 = New System.Windows.Forms.MenuItem
        Me.MenuItem97 = New System.Windows.Forms.MenuItem
        Me.MenuItem111 = New System.Windows.Forms.MenuItem
        Me.MenuItem112 = New System.Windows.Forms.MenuItem
        Me.MenuItem59 = New System.Windows.Forms.MenuItem
        Me.MenuItem63 = New System.Windows.Forms.MenuItem
        Me.MenuItem163 = New System.Windows.Forms.MenuItem
        Me.MenuItem171 = New System.Windows.Forms.MenuItem
        Me.MenuItem172 = New System.Windows.Forms.MenuItem
        Me.MenuItem173 = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog7 = New System.Windows.Forms.OpenFileDialog
        Me.Timer8 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuItem174 = New System.Windows.Forms.MenuItem
        Me.MenuItem175 = New System.Windows.Forms.MenuItem
        Me.MenuItem176 = New System.Windows.Forms.MenuItem
        Me.MenuItem177 = New System.Windows.Forms.MenuItem
        Me.MenuItem178 = New System.Windows.Forms.MenuItem
        Me.MenuItem179 = New System.Windows.Forms.MenuItem
        Me.MenuItem180 = New System.Windows.Forms.MenuItem
        Me.MenuItem62 = New System.Windows.Forms.MenuItem
        Me.ContextMenu3 = New System.Windows.Forms.ContextMenu
        Me.MenuItem69 = New System.Windows.Forms.MenuItem
        Me.MenuItem91 = New System.Windows.Forms.MenuItem
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Direction_indicator = New System.Windows.Forms.PictureBox
        Me.MenuItem92 = New System.Windows.Forms.MenuItem
        Me.MenuItem93 = New System.Windows.Forms.MenuItem
        Me.Timer9 = New System.Windows.Forms.Timer(Me.components)
        Me.Route_show_butt = New System.Windows.Forms.PictureBox
        Me.Track_show_butt = New System.Windows.Forms.PictureBox
        Me.MenuItem57 = New System.Windows.Forms.MenuItem
        Me.MenuItem58 = New System.Windows.Forms.MenuItem
        Me.MenuItem94 = New System.Windows.Forms.MenuItem
        Me.MenuItem144 = New System.Windows.Forms.MenuItem
        Me.MenuItem148 = New System.Windows.Forms.MenuItem
        Me.MenuItem157 = New System.Windows.Forms.MenuItem
        Me.MenuItem164 = New System.Windows.Forms.MenuItem
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.Select_fb = New System.Windows.Forms.PictureBox
        Me.MenuItem165 = New System.Windows.Forms.MenuItem
        Me.MenuItem166 = New System.Windows.Forms.MenuItem
        Me.MenuItem167 = New System.Windows.Forms.MenuItem
        Me.MenuItem53 = New System.Windows.Forms.MenuItem
        Me.Timer10 = New System.Windows.Forms.Timer(Me.components)
        Me.Label29 = New System.Windows.Forms.Label
        Me.MenuItem168 = New System.Windows.Forms.MenuItem
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem86, Me.MenuItem66, Me.MenuItem85})
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem75, Me.MenuItem70, Me.MenuItem91, Me.MenuItem71, Me.MenuItem97, Me.MenuItem96, Me.MenuItem112, Me.MenuItem72})
        '
        'ContextMenu3
        '
        Me.ContextMenu3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem157, Me.MenuItem164, Me.MenuItem175, Me.MenuItem176, Me.MenuItem177, Me.MenuItem62, Me.MenuItem178, Me.MenuItem179, Me.MenuItem180})
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem41, Me.MenuItem46, Me.MenuItem42})
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Menu"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.MenuItem32, Me.MenuItem47, Me.MenuItem43})
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Settings"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 10
        Me.MenuItem3.Text = "Online map"
        '
        'MenuItem6
        '
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.MenuItem102, Me.MenuItem103, Me.MenuItem104, Me.MenuItem106, Me.MenuItem124, Me.MenuItem125, Me.MenuItem126, Me.MenuItem128, Me.MenuItem129, Me.MenuItem167})
        Me.MenuItem6.Index = 0
        Me.MenuItem6.Text = "Language"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.RadioCheck = True
        Me.MenuItem7.Text = "English"
        '
        'MenuItem8
        '
        Me.MenuItem8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9, Me.MenuItem10, Me.MenuItem11, Me.MenuItem12, Me.MenuItem13, Me.MenuItem14, Me.MenuItem15, Me.MenuItem16})
        Me.MenuItem8.Index = 8
        Me.MenuItem8.Text = "Port"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 0
        Me.MenuItem9.RadioCheck = True
        Me.MenuItem9.Text = "COM1"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 1
        Me.MenuItem10.RadioCheck = True
        Me.MenuItem10.Text = "COM2"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.RadioCheck = True
        Me.MenuItem11.Text = "COM3"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 3
        Me.MenuItem12.RadioCheck = True
        Me.MenuItem12.Text = "COM4"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 4
        Me.MenuItem13.RadioCheck = True
        Me.MenuItem13.Text = "COM5"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 5
        Me.MenuItem14.RadioCheck = True
        Me.MenuItem14.Text = "COM6"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 6
        Me.MenuItem15.RadioCheck = True
        Me.MenuItem15.Text = "COM7"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 7
        Me.MenuItem16.RadioCheck = True
        Me.MenuItem16.Text = "COM8"
        '
        'MenuItem17
        '
        Me.MenuItem17.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem18, Me.MenuItem20, Me.MenuItem40, Me.MenuItem21, Me.MenuItem22, Me.MenuItem23})
        Me.MenuItem17.Index = 9
        Me.MenuItem17.Text = "Baud rate"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 0
        Me.MenuItem18.RadioCheck = True
        Me.MenuItem18.Text = "4800"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 1
        Me.MenuItem20.RadioCheck = True
        Me.MenuItem20.Text = "9600"
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 3
        Me.MenuItem21.RadioCheck = True
        Me.MenuItem21.Text = "19200"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 4
        Me.MenuItem22.RadioCheck = True
        Me.MenuItem22.Text = "38400"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 5
        Me.MenuItem23.RadioCheck = True
        Me.MenuItem23.Text = "57600"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 4
        Me.MenuItem24.Text = "-"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 1
        Me.MenuItem25.Text = "Open map..."
        '
        'MenuItem30
        '
        Me.MenuItem30.Index = 2
        Me.MenuItem30.Text = "Reset averaging"
        '
        'MenuItem31
        '
        Me.MenuItem31.Index = 0
        Me.MenuItem31.Text = "Waypoints"
        '
        'MenuItem32
        '
        Me.MenuItem32.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem33, Me.MenuItem34, Me.MenuItem58})
        Me.MenuItem32.Index = 1
        Me.MenuItem32.Text = "Units"
        '
        'MenuItem33
        '
        Me.MenuItem33.Index = 0
        Me.MenuItem33.RadioCheck = True
        Me.MenuItem33.Text = "Metric (m, km)"
        '
        'MenuItem34
        '
        Me.MenuItem34.Index = 1
        Me.MenuItem34.RadioCheck = True
        Me.MenuItem34.Text = "Imperial (ft, mile)"
        '
        'MenuItem35
        '
        Me.MenuItem35.Index = 7
        Me.MenuItem35.Text = "-"
        '
        'MenuItem36
        '
        Me.MenuItem36.Index = 5
        Me.MenuItem36.Text = "Target..."
        '
        'MenuItem37
        '
        Me.MenuItem37.Index = 6
        Me.MenuItem37.Text = "Compass"
        '
        'MenuItem38
        '
        Me.MenuItem38.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem39, Me.MenuItem83})
        Me.MenuItem38.Index = 11
        Me.MenuItem38.Text = "Online map type"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 12
        Me.MenuItem5.Text = "About online map"
        '
        'MenuItem39
        '
        Me.MenuItem39.Index = 0
        Me.MenuItem39.RadioCheck = True
        Me.MenuItem39.Text = "Aerial photo (DOQ)"
        '
        'MenuItem40
        '
        Me.MenuItem40.Index = 2
        Me.MenuItem40.RadioCheck = True
        Me.MenuItem40.Text = "14400"
        '
        'MenuItem41
        '
        Me.MenuItem41.Index = 1
        Me.MenuItem41.Text = "-"
        '
        'MenuItem42
        '
        Me.MenuItem42.Index = 3
        Me.MenuItem42.Text = "About"
        '
        'MenuItem43
        '
        Me.MenuItem43.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem44, Me.MenuItem45})
        Me.MenuItem43.Index = 3
        Me.MenuItem43.Text = "Sound"
        '
        'MenuItem44
        '
        Me.MenuItem44.Index = 0
        Me.MenuItem44.RadioCheck = True
        Me.MenuItem44.Text = "Sound off"
        '
        'MenuItem45
        '
        Me.MenuItem45.Index = 1
        Me.MenuItem45.RadioCheck = True
        Me.MenuItem45.Text = "Sonar sound"
        '
        'MenuItem46
        '
        Me.MenuItem46.Index = 2
        Me.MenuItem46.Text = "Help"
        '
        'MenuItem47
        '
        Me.MenuItem47.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem48, Me.MenuItem49, Me.MenuItem68})
        Me.MenuItem47.Index = 2
        Me.MenuItem47.Text = "Coordinate format"
        '
        'MenuItem48
        '
        Me.MenuItem48.Index = 0
        Me.MenuItem48.RadioCheck = True
        Me.MenuItem48.Text = "dd°mm'ss"""
        '
        'MenuItem49
        '
        Me.MenuItem49.Index = 1
        Me.MenuItem49.RadioCheck = True
        Me.MenuItem49.Text = "dd°mm.mmm'"
        '
        'MenuItem52
        '
        Me.MenuItem52.Index = 3
        Me.MenuItem52.Text = "Load geocaches..."
        '
        'MenuItem53
        '
        Me.MenuItem53.Index = 8
        Me.MenuItem53.Text = "Auto flip"
        '
        'MenuItem54
        '
        Me.MenuItem54.Index = 0
        Me.MenuItem54.Text = "Direction"
        '
        'MenuItem55
        '
        Me.MenuItem55.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem54, Me.MenuItem63, Me.MenuItem94, Me.MenuItem93, Me.MenuItem148, Me.MenuItem168})
        Me.MenuItem55.Index = 9
        Me.MenuItem55.Text = "Show"
        '
        'MenuItem56
        '
        Me.MenuItem56.Index = 3
        Me.MenuItem56.Text = "Averaging"
        '
        'MenuItem57
        '
        Me.MenuItem57.Index = 7
        Me.MenuItem57.Text = "Route computer"
        '
        'MenuItem58
        '
        Me.MenuItem58.Index = 2
        Me.MenuItem58.RadioCheck = True
        Me.MenuItem58.Text = "Nautical (ft, n.mile)"
        '
        'MenuItem59
        '
        Me.MenuItem59.Index = 4
        Me.MenuItem59.Text = "Center on GPS"
        '
        'MenuItem61
        '
        Me.MenuItem61.Index = 0
        Me.MenuItem61.Text = "Show map"
        '
        'MenuItem62
        '
        Me.MenuItem62.Index = 5
        Me.MenuItem62.Text = "Copy to waypoints"
        '
        'MenuItem63
        '
        Me.MenuItem63.Index = 1
        Me.MenuItem63.Text = "Waypoints"
        '
        'MenuItem64
        '
        Me.MenuItem64.Index = 3
        Me.MenuItem64.Text = "Zoom 1:1"
        '
        'MenuItem65
        '
        Me.MenuItem65.Index = 2
        Me.MenuItem65.Text = "New waypoint"
        '
        'MenuItem66
        '
        Me.MenuItem66.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem61, Me.MenuItem25, Me.MenuItem166, Me.MenuItem64, Me.MenuItem59, Me.MenuItem127, Me.MenuItem111, Me.MenuItem150, Me.MenuItem53, Me.MenuItem55, Me.MenuItem3, Me.MenuItem38, Me.MenuItem5})
        Me.MenuItem66.Index = 2
        Me.MenuItem66.Text = "Map"
        '
        'MenuItem67
        '
        Me.MenuItem67.Index = 1
        Me.MenuItem67.Text = "Current position"
        '
        'MenuItem68
        '
        Me.MenuItem68.Index = 2
        Me.MenuItem68.RadioCheck = True
        Me.MenuItem68.Text = "dd.ddddd°"
        '
        'MenuItem69
        '
        Me.MenuItem69.Index = 6
        Me.MenuItem69.Text = "Show route"
        '
        'MenuItem70
        '
        Me.MenuItem70.Index = 1
        Me.MenuItem70.Text = "Add waypoint here"
        '
        'MenuItem71
        '
        Me.MenuItem71.Index = 3
        Me.MenuItem71.Text = "Go to here"
        '
        'MenuItem72
        '
        Me.MenuItem72.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem73, Me.MenuItem74})
        Me.MenuItem72.Index = 7
        Me.MenuItem72.Text = "Calibrate"
        '
        'MenuItem73
        '
        Me.MenuItem73.Index = 0
        Me.MenuItem73.Text = "Calibration point 1"
        '
        'MenuItem74
        '
        Me.MenuItem74.Index = 1
        Me.MenuItem74.Text = "Calibration point 2"
        '
        'MenuItem75
        '
        Me.MenuItem75.Index = 0
        Me.MenuItem75.Text = "Center here"
        '
        'MenuItem76
        '
        Me.MenuItem76.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem77, Me.MenuItem78, Me.MenuItem158, Me.MenuItem92, Me.MenuItem100, Me.MenuItem143, Me.MenuItem101, Me.MenuItem79})
        Me.MenuItem76.Index = 5
        Me.MenuItem76.Text = "Track"
        '
        'MenuItem77
        '
        Me.MenuItem77.Index = 0
        Me.MenuItem77.Text = "Show track"
        '
        'MenuItem78
        '
        Me.MenuItem78.Index = 1
        Me.MenuItem78.Text = "Open track..."
        '
        'MenuItem79
        '
        Me.MenuItem79.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem162, Me.MenuItem80, Me.MenuItem81, Me.MenuItem82, Me.MenuItem87, Me.MenuItem88, Me.MenuItem89, Me.MenuItem90})
        Me.MenuItem79.Index = 7
        Me.MenuItem79.Text = "Interval"
        '
        'MenuItem80
        '
        Me.MenuItem80.Index = 1
        Me.MenuItem80.RadioCheck = True
        Me.MenuItem80.Text = "1 s"
        '
        'MenuItem81
        '
        Me.MenuItem81.Index = 2
        Me.MenuItem81.RadioCheck = True
        Me.MenuItem81.Text = "2 s"
        '
        'MenuItem82
        '
        Me.MenuItem82.Index = 3
        Me.MenuItem82.RadioCheck = True
        Me.MenuItem82.Text = "5 s"
        '
        'MenuItem83
        '
        Me.MenuItem83.Index = 1
        Me.MenuItem83.RadioCheck = True
        Me.MenuItem83.Text = "Topo map (DRG)"
        '
        'MenuItem85
        '
        Me.MenuItem85.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem31, Me.MenuItem140, Me.MenuItem65, Me.MenuItem52, Me.MenuItem151, Me.MenuItem76, Me.MenuItem144, Me.MenuItem57, Me.MenuItem107, Me.MenuItem141})
        Me.MenuItem85.Index = 3
        Me.MenuItem85.Text = "Navigation"
        '
        'MenuItem86
        '
        Me.MenuItem86.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem95, Me.MenuItem67, Me.MenuItem30, Me.MenuItem56, Me.MenuItem24, Me.MenuItem36, Me.MenuItem37, Me.MenuItem35, Me.MenuItem8, Me.MenuItem17, Me.MenuItem139, Me.MenuItem171})
        Me.MenuItem86.Index = 1
        Me.MenuItem86.Text = "GPS"
        '
        'MenuItem87
        '
        Me.MenuItem87.Index = 4
        Me.MenuItem87.RadioCheck = True
        Me.MenuItem87.Text = "10 s"
        '
        'MenuItem88
        '
        Me.MenuItem88.Index = 5
        Me.MenuItem88.RadioCheck = True
        Me.MenuItem88.Text = "30 s"
        '
        'MenuItem89
        '
        Me.MenuItem89.Index = 6
        Me.MenuItem89.RadioCheck = True
        Me.MenuItem89.Text = "1 min"
        '
        'MenuItem90
        '
        Me.MenuItem90.Index = 7
        Me.MenuItem90.RadioCheck = True
        Me.MenuItem90.Text = "5 min"
        '
        'MenuItem91
        '
        Me.MenuItem91.Index = 2
        Me.MenuItem91.Text = "Add route point here"
        '
        'MenuItem92
        '
        Me.MenuItem92.Index = 3
        Me.MenuItem92.Text = "Simplify track"
        '
        'MenuItem93
        '
        Me.MenuItem93.Index = 3
        Me.MenuItem93.Text = "Labels"
        '
        'MenuItem94
        '
        Me.MenuItem94.Index = 2
        Me.MenuItem94.Text = "Icons"
        '
        'MenuItem95
        '
        Me.MenuItem95.Index = 0
        Me.MenuItem95.Text = "Get position"
        '
        'MenuItem96
        '
        Me.MenuItem96.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem98, Me.MenuItem99})
        Me.MenuItem96.Index = 5
        Me.MenuItem96.Text = "Measure"
        '
        'MenuItem97
        '
        Me.MenuItem97.Index = 4
        Me.MenuItem97.Text = "Locate..."
        '
        'MenuItem98
        '
        Me.MenuItem98.Index = 0
        Me.MenuItem98.Text = "Distance"
        '
        'MenuItem99
        '
        Me.MenuItem99.Index = 1
        Me.MenuItem99.Text = "GPS"
        '
        'MenuItem100
        '
        Me.MenuItem100.Index = 4
        Me.MenuItem100.Text = "-"
        '
        'MenuItem101
        '
        Me.MenuItem101.Index = 6
        Me.MenuItem101.Text = "Auto-save track"
        '
        'MenuItem102
        '
        Me.MenuItem102.Index = 1
        Me.MenuItem102.RadioCheck = True
        Me.MenuItem102.Text = "Magyar"
        '
        'MenuItem103
        '
        Me.MenuItem103.Index = 2
        Me.MenuItem103.RadioCheck = True
        Me.MenuItem103.Text = "Deutsch"
        '
        'MenuItem104
        '
        Me.MenuItem104.Index = 3
        Me.MenuItem104.RadioCheck = True
        Me.MenuItem104.Text = "Français"
        '
        'MenuItem106
        '
        Me.MenuItem106.Index = 4
        Me.MenuItem106.RadioCheck = True
        Me.MenuItem106.Text = "Polski"
        '
        'MenuItem107
        '
        Me.MenuItem107.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem130, Me.MenuItem108, Me.MenuItem131, Me.MenuItem137})
        Me.MenuItem107.Index = 8
        Me.MenuItem107.Text = "Partners"
        '
        'MenuItem108
        '
        Me.MenuItem108.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem109, Me.MenuItem110})
        Me.MenuItem108.Index = 1
        Me.MenuItem108.Text = "Share mode"
        '
        'MenuItem109
        '
        Me.MenuItem109.Index = 0
        Me.MenuItem109.RadioCheck = True
        Me.MenuItem109.Text = "Share mode 1"
        '
        'MenuItem110
        '
        Me.MenuItem110.Index = 1
        Me.MenuItem110.RadioCheck = True
        Me.MenuItem110.Text = "Share mode 2"
        '
        'MenuItem111
        '
        Me.MenuItem111.Index = 6
        Me.MenuItem111.Text = "Blank map"
        '
        'MenuItem112
        '
        Me.MenuItem112.Index = 6
        Me.MenuItem112.Text = "Geo"
        '
        'MenuItem124
        '
        Me.MenuItem124.Index = 5
        Me.MenuItem124.RadioCheck = True
        Me.MenuItem124.Text = "Español"
        '
        'MenuItem125
        '
        Me.MenuItem125.Index = 6
        Me.MenuItem125.RadioCheck = True
        Me.MenuItem125.Text = "Italiano"
        '
        'MenuItem126
        '
        Me.MenuItem126.Index = 7
        Me.MenuItem126.RadioCheck = True
        Me.MenuItem126.Text = "Nederlands"
        '
        'MenuItem127
        '
        Me.MenuItem127.Index = 5
        Me.MenuItem127.Text = "Auto-select map"
        '
        'MenuItem128
        '
        Me.MenuItem128.Index = 8
        Me.MenuItem128.RadioCheck = True
        Me.MenuItem128.Text = "Русский"
        '
        'MenuItem129
        '
        Me.MenuItem129.Index = 9
        Me.MenuItem129.RadioCheck = True
        Me.MenuItem129.Text = "Svenska"
        '
        'MenuItem130
        '
        Me.MenuItem130.Index = 0
        Me.MenuItem130.Text = "Show partners"
        '
        'MenuItem131
        '
        Me.MenuItem131.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem132, Me.MenuItem133, Me.MenuItem134, Me.MenuItem135, Me.MenuItem136})
        Me.MenuItem131.Index = 2
        Me.MenuItem131.Text = "Share interval"
        '
        'MenuItem132
        '
        Me.MenuItem132.Index = 0
        Me.MenuItem132.RadioCheck = True
        Me.MenuItem132.Text = "5 s"
        '
        'MenuItem133
        '
        Me.MenuItem133.Index = 1
        Me.MenuItem133.RadioCheck = True
        Me.MenuItem133.Text = "10 s"
        '
        'MenuItem134
        '
        Me.MenuItem134.Index = 2
        Me.MenuItem134.RadioCheck = True
        Me.MenuItem134.Text = "30 s"
        '
        'MenuItem135
        '
        Me.MenuItem135.Index = 3
        Me.MenuItem135.RadioCheck = True
        Me.MenuItem135.Text = "1 min"
        '
        'MenuItem136
        '
        Me.MenuItem136.Index = 4
        Me.MenuItem136.RadioCheck = True
        Me.MenuItem136.Text = "5 min"
        '
        'MenuItem137
        '
        Me.MenuItem137.Index = 3
        Me.MenuItem137.Text = "-"
        '
        'MenuItem138
        '
        Me.MenuItem138.Index = 0
        Me.MenuItem138.Text = "Log to file..."
        '
        'MenuItem139
        '
        Me.MenuItem139.Index = 10
        Me.MenuItem139.Text = "Find GPS port"
        '
        'MenuItem140
        '
        Me.MenuItem140.Index = 1
        Me.MenuItem140.Text = "Geocaches"
        '
        'MenuItem141
        '
        Me.MenuItem141.Index = 9
        Me.MenuItem141.Text = "Save waypoints as..."
        '
        'MenuItem143
        '
        Me.MenuItem143.Index = 5
        Me.MenuItem143.Text = "Record track"
        '
        'MenuItem144
        '
        Me.MenuItem144.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem149, Me.MenuItem147, Me.MenuItem145, Me.MenuItem161, Me.MenuItem146, Me.MenuItem163, Me.MenuItem69})
        Me.MenuItem144.Index = 6
        Me.MenuItem144.Text = "Route"
        '
        'MenuItem145
        '
        Me.MenuItem145.Index = 2
        Me.MenuItem145.Text = "Open route..."
        '
        'MenuItem146
        '
        Me.MenuItem146.Index = 4
        Me.MenuItem146.Text = "Save route..."
        '
        'MenuItem147
        '
        Me.MenuItem147.Index = 1
        Me.MenuItem147.Text = "New route point"
        '
        'MenuItem148
        '
        Me.MenuItem148.Index = 4
        Me.MenuItem148.Text = "Calibration points"
        '
        'MenuItem149
        '
        Me.MenuItem149.Index = 0
        Me.MenuItem149.Text = "Route points"
        '
        'MenuItem150
        '
        Me.MenuItem150.Index = 7
        Me.MenuItem150.Text = "3D view"
        '
        'MenuItem151
        '
        Me.MenuItem151.Index = 4
        Me.MenuItem151.Text = "Import waypoints..."
        '
        'MenuItem157
        '
        Me.MenuItem157.Index = 0
        Me.MenuItem157.Text = "New waypoint"
        '
        'MenuItem158
        '
        Me.MenuItem158.Index = 2
        Me.MenuItem158.Text = "Append track..."
        '
        'MenuItem161
        '
        Me.MenuItem161.Index = 3
        Me.MenuItem161.Text = "Append route..."
        '
        'MenuItem162
        '
        Me.MenuItem162.Index = 0
        Me.MenuItem162.RadioCheck = True
        Me.MenuItem162.Text = "Auto"
        '
        'MenuItem163
        '
        Me.MenuItem163.Index = 5
        Me.MenuItem163.Text = "Clear route"
        '
        'MenuItem164
        '
        Me.MenuItem164.Index = 1
        Me.MenuItem164.Text = "New route point"
        '
        'MenuItem166
        '
        Me.MenuItem166.Index = 2
        Me.MenuItem166.Text = "Map folder..."
        '
        'MenuItem167
        '
        Me.MenuItem167.Index = 10
        Me.MenuItem167.RadioCheck = True
        Me.MenuItem167.Text = "Dansk"
        '
        'MenuItem168
        '
        Me.MenuItem168.Index = 5
        Me.MenuItem168.Text = "Lat/Lon"
        '
        'MenuItem171
        '
        Me.MenuItem171.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem138, Me.MenuItem172, Me.MenuItem173, Me.MenuItem174})
        Me.MenuItem171.Index = 11
        Me.MenuItem171.Text = "NMEA"
        '
        'MenuItem172
        '
        Me.MenuItem172.Index = 1
        Me.MenuItem172.Text = "Replay file..."
        '
        'MenuItem173
        '
        Me.MenuItem173.Enabled = False
        Me.MenuItem173.Index = 2
        Me.MenuItem173.Text = "Start"
        '
        'MenuItem174
        '
        Me.MenuItem174.Index = 3
        Me.MenuItem174.Text = "Stop"
        '
        'MenuItem175
        '
        Me.MenuItem175.Index = 2
        Me.MenuItem175.Text = "Edit"
        '
        'MenuItem176
        '
        Me.MenuItem176.Index = 3
        Me.MenuItem176.Text = "Delete"
        '
        'MenuItem177
        '
        Me.MenuItem177.Index = 4
        Me.MenuItem177.Text = "Add to route"
        '
        'MenuItem178
        '
        Me.MenuItem178.Index = 6
        Me.MenuItem178.Text = "Move up"
        '
        'MenuItem179
        '
        Me.MenuItem179.Index = 7
        Me.MenuItem179.Text = "Move down"
        '
        'MenuItem180
        '
        Me.MenuItem180.Index = 8
        Me.MenuItem180.Text = "Reverse route"
        '
        'About_screen
        '
        Me.About_screen.Image = New System.Drawing.Bitmap(240, 268)
        Me.About_screen.Location = New System.Drawing.Point(0, 0)
        Me.About_screen.Name = "About_screen"
        Me.About_screen.Size = New System.Drawing.Size(240, 268)
        Me.About_screen.Visible = False
        '
        'Reg_OK
        '
        Me.Reg_OK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Reg_OK.Image = New System.Drawing.Bitmap(56, 20)
        Me.Reg_OK.Location = New System.Drawing.Point(92, 200)
        Me.Reg_OK.Name = "Reg_OK"
        Me.Reg_OK.Size = New System.Drawing.Size(56, 20)
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(20, 60)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.ReadOnly = True
        Me.TextBox10.Size = New System.Drawing.Size(200, 21)
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(20, 110)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(200, 21)
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(20, 160)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(200, 21)
        '
        'Reg_Base
        '
        Me.Reg_Base.Image = New System.Drawing.Bitmap(240, 268)
        Me.Reg_Base.Location = New System.Drawing.Point(0, 0)
        Me.Reg_Base.Name = "Reg_Base"
        Me.Reg_Base.Size = New System.Drawing.Size(240, 268)
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(20, 120)
        Me.ProgressBar1.Maximum = 100
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(200, 14)
        Me.ProgressBar1.Visible = False
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(20, 140)
        Me.ProgressBar2.Maximum = 100
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(200, 14)
        Me.ProgressBar2.Visible = False
        '
        'Direction_indicator
        '
        Me.Direction_indicator.Image = New System.Drawing.Bitmap(32, 32)
        Me.Direction_indicator.Location = New System.Drawing.Point(206, 2)
        Me.Direction_indicator.Name = "Direction_indicator"
        Me.Direction_indicator.Size = New System.Drawing.Size(32, 32)
        Me.Direction_indicator.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Direction_indicator.Visible = False
        '
        'Start_butt
        '
        Me.Start_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Start_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Start_butt.Location = New System.Drawing.Point(181, 200)
        Me.Start_butt.Name = "Start_butt"
        Me.Start_butt.Size = New System.Drawing.Size(55, 20)
        '
        'Stop_butt
        '
        Me.Stop_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Stop_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Stop_butt.Location = New System.Drawing.Point(181, 200)
        Me.Stop_butt.Name = "Stop_butt"
        Me.Stop_butt.Size = New System.Drawing.Size(55, 20)
        Me.Stop_butt.Visible = False
        '
        'OK_Getpos
        '
        Me.OK_Getpos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OK_Getpos.Image = New System.Drawing.Bitmap(55, 20)
        Me.OK_Getpos.Location = New System.Drawing.Point(92, 70)
        Me.OK_Getpos.Name = "OK_Getpos"
        Me.OK_Getpos.Size = New System.Drawing.Size(55, 20)
        Me.OK_Getpos.Visible = False
        '
        'Arr_left
        '
        Me.Arr_left.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Arr_left.Image = New System.Drawing.Bitmap(20, 20)
        Me.Arr_left.Location = New System.Drawing.Point(0, 0)
        Me.Arr_left.Name = "Arr_left"
        Me.Arr_left.Size = New System.Drawing.Size(20, 20)
        Me.Arr_left.Visible = False
        '
        'Arr_right
        '
        Me.Arr_right.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Arr_right.Image = New System.Drawing.Bitmap(20, 20)
        Me.Arr_right.Location = New System.Drawing.Point(22, 0)
        Me.Arr_right.Name = "Arr_right"
        Me.Arr_right.Size = New System.Drawing.Size(20, 20)
        Me.Arr_right.Visible = False
        '
        'Zoom_In
        '
        Me.Zoom_In.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Zoom_In.Image = New System.Drawing.Bitmap(20, 20)
        Me.Zoom_In.Location = New System.Drawing.Point(44, 0)
        Me.Zoom_In.Name = "Zoom_In"
        Me.Zoom_In.Size = New System.Drawing.Size(20, 20)
        Me.Zoom_In.Visible = False
        '
        'i_connect
        '
        Me.i_connect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.i_connect.Image = New System.Drawing.Bitmap(20, 20)
        Me.i_connect.Location = New System.Drawing.Point(66, 0)
        Me.i_connect.Name = "i_connect"
        Me.i_connect.Size = New System.Drawing.Size(20, 20)
        Me.i_connect.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Image = New System.Drawing.Bitmap(20, 20)
        Me.PictureBox3.Location = New System.Drawing.Point(88, 0)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox3.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.OK_View)
        Me.Panel1.Controls.Add(Me.OK_Target)
        Me.Panel1.Controls.Add(Me.OK_Add)
        Me.Panel1.Controls.Add(Me.Save)
        Me.Panel1.Controls.Add(Me.Pos_view_back)
        Me.Panel1.Controls.Add(Me.Track_OK)
        Me.Panel1.Controls.Add(Me.Select_fb)
        Me.Panel1.Controls.Add(Me.Find_butt)
        Me.Panel1.Controls.Add(Me.Locate_butt)
        Me.Panel1.Controls.Add(Me.Track_show_butt)
        Me.Panel1.Controls.Add(Me.Route_show_butt)
        Me.Panel1.Controls.Add(Me.Cancel_Save)
        Me.Panel1.Controls.Add(Me.Cancel)
        Me.Panel1.Controls.Add(Me.Cancel_View)
        Me.Panel1.Controls.Add(Me.ComboBox2)
        Me.Panel1.Controls.Add(Me.ComboBox3)
        Me.Panel1.Controls.Add(Me.TextBox2)
        Me.Panel1.Controls.Add(Me.TextBox3)
        Me.Panel1.Controls.Add(Me.TextBox4)
        Me.Panel1.Controls.Add(Me.TextBox5)
        Me.Panel1.Controls.Add(Me.TextBox8)
        Me.Panel1.Controls.Add(Me.TextBox7)
        Me.Panel1.Controls.Add(Me.TextBox6)
        Me.Panel1.Controls.Add(Me.TextBox9)
        Me.Panel1.Controls.Add(Me.ComboBox4)
        Me.Panel1.Controls.Add(Me.TextBox12)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.ListView1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.Label25)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Controls.Add(Me.Label27)
        Me.Panel1.Controls.Add(Me.Label28)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label29)
        Me.Panel1.Controls.Add(Me.TreeView1)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Controls.Add(Me.Label21)
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.Label23)
        Me.Panel1.Controls.Add(Me.Label24)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.ListBox1)
        Me.Panel1.Controls.Add(Me.Compass_big)
        Me.Panel1.Controls.Add(Me.Grey_panel_pic)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 268)
        Me.Panel1.Visible = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.OK_DigitCompass)
        Me.Panel3.Controls.Add(Me.Zoom_Compass)
        Me.Panel3.Controls.Add(Me.DigitCompass_base)
        Me.Panel3.Controls.Add(Me.Grey_panel_pic_small)
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(240, 268)
        Me.Panel3.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = New System.Drawing.Bitmap(240, 106)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 162)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(240, 106)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Map_Ok)
        Me.Panel2.Controls.Add(Me.Map_Down)
        Me.Panel2.Controls.Add(Me.Map_UP)
        Me.Panel2.Controls.Add(Me.Map_Zoom_in)
        Me.Panel2.Controls.Add(Me.Map_Zoom_out)
        Me.Panel2.Controls.Add(Me.Map_tap)
        Me.Panel2.Controls.Add(Me.Map_pan)
        Me.Panel2.Controls.Add(Me.Area_add)
        Me.Panel2.Controls.Add(Me.Area_Rec)
        Me.Panel2.Controls.Add(Me.Area_End)
        Me.Panel2.Controls.Add(Me.Butt_3D)
        Me.Panel2.Controls.Add(Me.Butt_2D)
        Me.Panel2.Controls.Add(Me.Map_Base)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(240, 268)
        Me.Panel2.Visible = False
        '
        'Main_menu
        '
        Me.Main_menu.Image = New System.Drawing.Bitmap(240, 162)
        Me.Main_menu.Location = New System.Drawing.Point(0, 0)
        Me.Main_menu.Name = "Main_menu"
        Me.Main_menu.Size = New System.Drawing.Size(240, 162)
        '
        'OK_View
        '
        Me.OK_View.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OK_View.Image = New System.Drawing.Bitmap(55, 20)
        Me.OK_View.Location = New System.Drawing.Point(4, 246)
        Me.OK_View.Name = "OK_View"
        Me.OK_View.Size = New System.Drawing.Size(55, 20)
        Me.OK_View.Visible = False
        '
        'OK_Target
        '
        Me.OK_Target.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OK_Target.Image = New System.Drawing.Bitmap(55, 20)
        Me.OK_Target.Location = New System.Drawing.Point(4, 246)
        Me.OK_Target.Name = "OK_Target"
        Me.OK_Target.Size = New System.Drawing.Size(55, 20)
        Me.OK_Target.Visible = False
        '
        'OK_Add
        '
        Me.OK_Add.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OK_Add.Image = New System.Drawing.Bitmap(55, 20)
        Me.OK_Add.Location = New System.Drawing.Point(4, 246)
        Me.OK_Add.Name = "OK_Add"
        Me.OK_Add.Size = New System.Drawing.Size(55, 20)
        Me.OK_Add.Visible = False
        '
        'Save
        '
        Me.Save.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Save.Image = New System.Drawing.Bitmap(55, 20)
        Me.Save.Location = New System.Drawing.Point(4, 246)
        Me.Save.Name = "Save"
        Me.Save.Size = New System.Drawing.Size(55, 20)
        Me.Save.Visible = False
        '
        'Pos_view_back
        '
        Me.Pos_view_back.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pos_view_back.Image = New System.Drawing.Bitmap(55, 20)
        Me.Pos_view_back.Location = New System.Drawing.Point(4, 246)
        Me.Pos_view_back.Name = "Pos_view_back"
        Me.Pos_view_back.Size = New System.Drawing.Size(55, 20)
        Me.Pos_view_back.Visible = False
        '
        'Track_OK
        '
        Me.Track_OK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Track_OK.Image = New System.Drawing.Bitmap(55, 20)
        Me.Track_OK.Location = New System.Drawing.Point(4, 246)
        Me.Track_OK.Name = "Track_OK"
        Me.Track_OK.Size = New System.Drawing.Size(55, 20)
        Me.Track_OK.Visible = False
        '
        'Select_fb
        '
        Me.Select_fb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Select_fb.Image = New System.Drawing.Bitmap(55, 20)
        Me.Select_fb.Location = New System.Drawing.Point(4, 246)
        Me.Select_fb.Name = "Select_fb"
        Me.Select_fb.Size = New System.Drawing.Size(55, 20)
        Me.Select_fb.Visible = False
        '
        'Find_butt
        '
        Me.Find_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Find_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Find_butt.Location = New System.Drawing.Point(63, 246)
        Me.Find_butt.Name = "Find_butt"
        Me.Find_butt.Size = New System.Drawing.Size(55, 20)
        Me.Find_butt.Visible = False
        '
        'Locate_butt
        '
        Me.Locate_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Locate_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Locate_butt.Location = New System.Drawing.Point(122, 246)
        Me.Locate_butt.Name = "Locate_butt"
        Me.Locate_butt.Size = New System.Drawing.Size(55, 20)
        Me.Locate_butt.Visible = False
        '
        'Track_show_butt
        '
        Me.Track_show_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Track_show_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Track_show_butt.Location = New System.Drawing.Point(122, 246)
        Me.Track_show_butt.Name = "Track_show_butt"
        Me.Track_show_butt.Size = New System.Drawing.Size(55, 20)
        Me.Track_show_butt.Visible = False
        '
        'Route_show_butt
        '
        Me.Route_show_butt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Route_show_butt.Image = New System.Drawing.Bitmap(55, 20)
        Me.Route_show_butt.Location = New System.Drawing.Point(122, 246)
        Me.Route_show_butt.Name = "Route_show_butt"
        Me.Route_show_butt.Size = New System.Drawing.Size(55, 20)
        Me.Route_show_butt.Visible = False
        '
        'Cancel_Save
        '
        Me.Cancel_Save.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Cancel_Save.Image = New System.Drawing.Bitmap(55, 20)
        Me.Cancel_Save.Location = New System.Drawing.Point(181, 246)
        Me.Cancel_Save.Name = "Cancel_Save"
        Me.Cancel_Save.Size = New System.Drawing.Size(55, 20)
        Me.Cancel_Save.Visible = False
        '
        'Cancel
        '
        Me.Cancel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Cancel.Image = New System.Drawing.Bitmap(55, 20)
        Me.Cancel.Location = New System.Drawing.Point(181, 246)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(55, 20)
        Me.Cancel.Visible = False
        '
        'Cancel_View
        '
        Me.Cancel_View.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Cancel_View.Image = New System.Drawing.Bitmap(55, 20)
        Me.Cancel_View.Location = New System.Drawing.Point(181, 246)
        Me.Cancel_View.Name = "Cancel_View"
        Me.Cancel_View.Size = New System.Drawing.Size(55, 20)
        Me.Cancel_View.Visible = False
        '
        'ComboBox2
        '
        Me.ComboBox2.Items.AddRange(New Object() {"Waypoints", "Geocaches", "Partners", "Track points", "Route points"})
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(4, 24)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(114, 21)
        Me.ComboBox2.Visible = False
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.Location = New System.Drawing.Point(122, 24)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(114, 21)
        Me.ComboBox3.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(72, 24)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(164, 21)
        Me.TextBox2.Visible = False
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(72, 48)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(52, 21)
        Me.TextBox3.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(128, 48)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(52, 21)
        Me.TextBox4.Visible = False
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(184, 48)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(52, 21)
        Me.TextBox5.Visible = False
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(72, 70)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(52, 21)
        Me.TextBox8.Visible = False
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(128, 70)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(52, 21)
        Me.TextBox7.Visible = False
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(184, 70)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(52, 21)
        Me.TextBox6.Visible = False
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(72, 92)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(60, 21)
        Me.TextBox9.Visible = False
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.Location = New System.Drawing.Point(72, 116)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(164, 21)
        Me.ComboBox4.Visible = False
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(72, 140)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(164, 21)
        Me.TextBox12.Visible = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(4, 2)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(232, 18)
        Me.Label12.Text = ""
        Me.Label12.Visible = False
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(4, 2)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(232, 18)
        Me.Label14.Text = ""
        Me.Label14.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(4, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 16)
        Me.Label4.Text = "Name:"
        Me.Label4.Visible = False
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(4, 26)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 16)
        Me.Label9.Text = "Average of"
        Me.Label9.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(72, 26)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 16)
        Me.Label10.Text = ""
        Me.Label10.Visible = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(140, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(96, 16)
        Me.Label11.Text = "fixes"
        Me.Label11.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 16)
        Me.Label1.Text = "Latitude:"
        Me.Label1.Visible = False
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(4, 50)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(66, 16)
        Me.Label15.Text = "Latitude:"
        Me.Label15.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(72, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(164, 16)
        Me.Label5.Text = ""
        Me.Label5.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 16)
        Me.Label2.Text = "Longitude:"
        Me.Label2.Visible = False
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(4, 72)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(66, 16)
        Me.Label16.Text = "Longitude:"
        Me.Label16.Visible = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(72, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(164, 16)
        Me.Label6.Text = ""
        Me.Label6.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 16)
        Me.Label3.Text = "Altitude:"
        Me.Label3.Visible = False
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(72, 94)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(164, 16)
        Me.Label7.Text = ""
        Me.Label7.Visible = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(136, 94)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 16)
        Me.Label13.Text = "m"
        Me.Label13.Visible = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 90)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(232, 16)
        Me.Label17.Text = "or pick a point:"
        Me.Label17.Visible = False
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(4, 118)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(66, 16)
        Me.Label25.Text = "Type:"
        Me.Label25.Visible = False
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(72, 118)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(164, 16)
        Me.Label26.Text = ""
        Me.Label26.Visible = False
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(4, 142)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(66, 16)
        Me.Label27.Text = "Notes:"
        Me.Label27.Visible = False
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(72, 142)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(164, 16)
        Me.Label28.Text = ""
        Me.Label28.Visible = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 166)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(232, 16)
        Me.Label8.Text = "(averaged position)"
        Me.Label8.Visible = False
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(4, 2)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(232, 16)
        Me.Label29.Text = "\"
        Me.Label29.Visible = False
        '
        'ListView1
        '
        Me.ListView1.Columns.Add("#", 30, System.Windows.Forms.HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("Name", 110, System.Windows.Forms.HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("Info", 96, System.Windows.Forms.HorizontalAlignment.Left)
        Me.ListView1.ContextMenu = Me.ContextMenu3
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(0, 47)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(240, 152)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.Visible = False
        '
        'TreeView1
        '
        Me.TreeView1.ImageList = Me.ImageList3
        Me.TreeView1.Location = New System.Drawing.Point(0, 20)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(240, 222)
        Me.TreeView1.Visible = False
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(4, 184)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(100, 16)
        Me.Label18.Text = ""
        Me.Label18.Visible = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(4, 192)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(100, 16)
        Me.Label19.Text = ""
        Me.Label19.Visible = False
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(4, 200)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(100, 16)
        Me.Label20.Text = ""
        Me.Label20.Visible = False
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(4, 208)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(100, 16)
        Me.Label21.Text = ""
        Me.Label21.Visible = False
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(4, 216)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(100, 16)
        Me.Label22.Text = ""
        Me.Label22.Visible = False
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(4, 224)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(100, 16)
        Me.Label23.Text = ""
        Me.Label23.Visible = False
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(4, 232)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(100, 16)
        Me.Label24.Text = ""
        Me.Label24.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(120, 184)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(116, 21)
        Me.TextBox1.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(120, 206)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(116, 30)
        Me.ListBox1.Visible = False
        '
        'Compass_big
        '
        Me.Compass_big.Image = New System.Drawing.Bitmap(240, 244)
        Me.Compass_big.Location = New System.Drawing.Point(0, 0)
        Me.Compass_big.Name = "Compass_big"
        Me.Compass_big.Size = New System.Drawing.Size(240, 244)
        Me.Compass_big.Visible = False
        '
        'Grey_panel_pic
        '
        Me.Grey_panel_pic.Image = New System.Drawing.Bitmap(240, 268)
        Me.Grey_panel_pic.Location = New System.Drawing.Point(0, 0)
        Me.Grey_panel_pic.Name = "Grey_panel_pic"
        Me.Grey_panel_pic.Size = New System.Drawing.Size(240, 268)
        Me.Grey_panel_pic.Visible = False
        '
        'Map_Ok
        '
        Me.Map_Ok.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_Ok.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_Ok.Location = New System.Drawing.Point(220, 142)
        Me.Map_Ok.Name = "Map_Ok"
        Me.Map_Ok.Size = New System.Drawing.Size(20, 20)
        Me.Map_Ok.Visible = False
        '
        'Map_Down
        '
        Me.Map_Down.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_Down.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_Down.Location = New System.Drawing.Point(198, 142)
        Me.Map_Down.Name = "Map_Down"
        Me.Map_Down.Size = New System.Drawing.Size(20, 20)
        Me.Map_Down.Visible = False
        '
        'Map_UP
        '
        Me.Map_UP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_UP.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_UP.Location = New System.Drawing.Point(198, 232)
        Me.Map_UP.Name = "Map_UP"
        Me.Map_UP.Size = New System.Drawing.Size(20, 20)
        Me.Map_UP.Visible = False
        '
        'Map_Zoom_in
        '
        Me.Map_Zoom_in.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_Zoom_in.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_Zoom_in.Location = New System.Drawing.Point(0, 142)
        Me.Map_Zoom_in.Name = "Map_Zoom_in"
        Me.Map_Zoom_in.Size = New System.Drawing.Size(20, 20)
        Me.Map_Zoom_in.Visible = False
        '
        'Map_Zoom_out
        '
        Me.Map_Zoom_out.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_Zoom_out.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_Zoom_out.Location = New System.Drawing.Point(22, 142)
        Me.Map_Zoom_out.Name = "Map_Zoom_out"
        Me.Map_Zoom_out.Size = New System.Drawing.Size(20, 20)
        Me.Map_Zoom_out.Visible = False
        '
        'Map_tap
        '
        Me.Map_tap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_tap.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_tap.Location = New System.Drawing.Point(44, 142)
        Me.Map_tap.Name = "Map_tap"
        Me.Map_tap.Size = New System.Drawing.Size(20, 20)
        Me.Map_tap.Visible = False
        '
        'Map_pan
        '
        Me.Map_pan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Map_pan.Image = New System.Drawing.Bitmap(20, 20)
        Me.Map_pan.Location = New System.Drawing.Point(66, 142)
        Me.Map_pan.Name = "Map_pan"
        Me.Map_pan.Size = New System.Drawing.Size(20, 20)
        Me.Map_pan.Visible = False
        '
        'Area_add
        '
        Me.Area_add.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Area_add.Image = New System.Drawing.Bitmap(20, 20)
        Me.Area_add.Location = New System.Drawing.Point(88, 142)
        Me.Area_add.Name = "Area_add"
        Me.Area_add.Size = New System.Drawing.Size(20, 20)
        Me.Area_add.Visible = False
        '
        'Area_Rec
        '
        Me.Area_Rec.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Area_Rec.Image = New System.Drawing.Bitmap(20, 20)
        Me.Area_Rec.Location = New System.Drawing.Point(110, 142)
        Me.Area_Rec.Name = "Area_Rec"
        Me.Area_Rec.Size = New System.Drawing.Size(20, 20)
        Me.Area_Rec.Visible = False
        '
        'Area_End
        '
        Me.Area_End.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Area_End.Image = New System.Drawing.Bitmap(20, 20)
        Me.Area_End.Location = New System.Drawing.Point(132, 142)
        Me.Area_End.Name = "Area_End"
        Me.Area_End.Size = New System.Drawing.Size(20, 20)
        Me.Area_End.Visible = False
        '
        'Butt_3D
        '
        Me.Butt_3D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Butt_3D.Image = New System.Drawing.Bitmap(20, 20)
        Me.Butt_3D.Location = New System.Drawing.Point(154, 142)
        Me.Butt_3D.Name = "Butt_3D"
        Me.Butt_3D.Size = New System.Drawing.Size(20, 20)
        Me.Butt_3D.Visible = False
        '
        'Butt_2D
        '
        Me.Butt_2D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Butt_2D.Image = New System.Drawing.Bitmap(20, 20)
        Me.Butt_2D.Location = New System.Drawing.Point(176, 142)
        Me.Butt_2D.Name = "Butt_2D"
        Me.Butt_2D.Size = New System.Drawing.Size(20, 20)
        Me.Butt_2D.Visible = False
        '
        'Terra_About
        '
        Me.Terra_About.Image = New System.Drawing.Bitmap(240, 268)
        Me.Terra_About.Location = New System.Drawing.Point(0, 0)
        Me.Terra_About.Name = "Terra_About"
        Me.Terra_About.Size = New System.Drawing.Size(240, 268)
        Me.Terra_About.Visible = False
        '
        'Map_Base
        '
        Me.Map_Base.Image = New System.Drawing.Bitmap(240, 162)
        Me.Map_Base.Location = New System.Drawing.Point(0, 0)
        Me.Map_Base.Name = "Map_Base"
        Me.Map_Base.Size = New System.Drawing.Size(240, 162)
        Me.Map_Base.Visible = False
        '
        'OK_DigitCompass
        '
        Me.OK_DigitCompass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OK_DigitCompass.Image = New System.Drawing.Bitmap(55, 20)
        Me.OK_DigitCompass.Location = New System.Drawing.Point(4, 246)
        Me.OK_DigitCompass.Name = "OK_DigitCompass"
        Me.OK_DigitCompass.Size = New System.Drawing.Size(55, 20)
        Me.OK_DigitCompass.Visible = False
        '
        'Zoom_Compass
        '
        Me.Zoom_Compass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Zoom_Compass.Image = New System.Drawing.Bitmap(55, 20)
        Me.Zoom_Compass.Location = New System.Drawing.Point(181, 246)
        Me.Zoom_Compass.Name = "Zoom_Compass"
        Me.Zoom_Compass.Size = New System.Drawing.Size(55, 20)
        Me.Zoom_Compass.Visible = False
        '
        'DigitCompass_base
        '
        Me.DigitCompass_base.Image = New System.Drawing.Bitmap(240, 240)
        Me.DigitCompass_base.Location = New System.Drawing.Point(0, 0)
        Me.DigitCompass_base.Name = "DigitCompass_base"
        Me.DigitCompass_base.Size = New System.Drawing.Size(240, 240)
        Me.DigitCompass_base.Visible = False
        '
        'Grey_panel_pic_small
        '
        Me.Grey_panel_pic_small.Image = New System.Drawing.Bitmap(240, 268)
        Me.Grey_panel_pic_small.Location = New System.Drawing.Point(0, 0)
        Me.Grey_panel_pic_small.Name = "Grey_panel_pic_small"
        Me.Grey_panel_pic_small.Size = New System.Drawing.Size(240, 268)
        Me.Grey_panel_pic_small.Visible = False
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton6, Me.ToolBarButton3, Me.ToolBarButton2, Me.ToolBarButton4, Me.ToolBarButton1})
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = Me.ImageList1
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        '
        'ImageList2
        '
        Me.ImageList2.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        Me.ImageList2.Images.Add(New System.Drawing.Bitmap(32, 32))
        '
        'ImageList3
        '
        Me.ImageList3.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList3.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add(New System.Drawing.Bitmap(16, 16))
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 1000
        '
        'Timer3
        '
        Me.Timer3.Interval = 10000
        '
        'Timer6
        '
        Me.Timer6.Interval = 5000
        '
        'Timer7
        '
        Me.Timer7.Interval = 2000
        '
        'Timer8
        '
        Me.Timer8.Interval = 1000
        '
        'Timer9
        '
        Me.Timer9.Interval = 700
        '
        'Timer10
        '
        Me.Timer10.Interval = 400
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Geocaches (*.loc;*.gpx)|*.loc;*.gpx|All files (*.*)|*.*"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.Filter = "Maps (*.jpg;*.jpeg;*.bmp;*.png;*.gif;*.gtm)|*.jpg;*.jpeg;*.bmp;*.png;*.gif;*.gtm|All files (*.*)|*.*"
        '
        'OpenFileDialog3
        '
        Me.OpenFileDialog3.Filter = "Tracks (*.trk;*.gpx)|*.trk;*.gpx|All files (*.*)|*.*"
        '
        'OpenFileDialog5
        '
        Me.OpenFileDialog5.Filter = "Waypoints (*.gpx)|*.gpx|All files (*.*)|*.*"
        '
        'OpenFileDialog6
        '
        Me.OpenFileDialog6.Filter = "Routes (*.trk;*.gpx)|*.trk;*.gpx|All files (*.*)|*.*"
        '
        'OpenFileDialog7
        '
        Me.OpenFileDialog7.Filter = "NMEA logs (*.txt;*.nmea;*.log)|*.txt;*.nmea;*.log|All files (*.*)|*.*"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Track (*.trk)|*.trk"
        '
        'SaveFileDialog4
        '
        Me.SaveFileDialog4.Filter = "GPX waypoints (*.gpx)|*.gpx"
        '
        'SaveFileDialog5
        '
        Me.SaveFileDialog5.Filter = "NMEA log (*.txt)|*.txt"
        '
        'SaveFileDialog6
        '
        Me.SaveFileDialog6.Filter = "GPX route (*.gpx)|*.gpx|Track file (*.trk)|*.trk"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.About_screen)
        Me.Controls.Add(Me.Terra_About)
        Me.Controls.Add(Me.Reg_OK)
        Me.Controls.Add(Me.TextBox10)
        Me.Controls.Add(Me.TextBox11)
        Me.Controls.Add(Me.TextBox13)
        Me.Controls.Add(Me.Reg_Base)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.Direction_indicator)
        Me.Controls.Add(Me.Start_butt)
        Me.Controls.Add(Me.Stop_butt)
        Me.Controls.Add(Me.OK_Getpos)
        Me.Controls.Add(Me.Arr_left)
        Me.Controls.Add(Me.Arr_right)
        Me.Controls.Add(Me.Zoom_In)
        Me.Controls.Add(Me.i_connect)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Main_menu)
        Me.Controls.Add(Me.ToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "BrabeNex"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MenuItem163 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem171 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem172 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem173 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog7 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Timer8 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem174 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem175 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem176 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem177 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem178 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem179 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem180 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem62 As System.Windows.Forms.MenuItem
    Public WithEvents ContextMenu3 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem69 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem91 As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents Direction_indicator As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem92 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem93 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer9 As System.Windows.Forms.Timer
    Friend WithEvents Route_show_butt As System.Windows.Forms.PictureBox
    Friend WithEvents Track_show_butt As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem57 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem58 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem94 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem144 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem148 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem157 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem164 As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Select_fb As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem165 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem166 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem167 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem53 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer10 As System.Windows.Forms.Timer
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents MenuItem168 As System.Windows.Forms.MenuItem
End Class
