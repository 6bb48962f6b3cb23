' Declares the main form's shared state: controls bound to event handlers (menu items, picture
' boxes, timers, labels, text boxes, a list box and file dialogs), then public fields holding
' coordinates, display colours, sample arrays, bitmaps and display and sharing settings, plus one
' native kernel call. Nothing here runs on its own. No field has an initializer, so numbers start
' at 0, Booleans at False, and strings, arrays, bitmaps and forms at Nothing until other code
' assigns them. Every control field is Friend WithEvents, so methods with Handles clauses attach
' to whatever instance the field currently holds.
Imports GpsToolsNETcf

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new PictureBox here moves every Handles-bound
    ''' handler from the old instance to the new one.
    ''' </summary>
    Friend WithEvents Zoom_In As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers may touch controls
    ''' directly. It fires only while Enabled is True.
    ''' </summary>
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents i_connect As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem137 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem136 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem135 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem134 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem133 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem132 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem131 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem130 As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' MainMenu1 is the form's menu bar. A MenuItem field shows up only once it sits in this menu's
    ''' MenuItems collection or in another item's.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem35 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem37 As System.Windows.Forms.MenuItem
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents MenuItem41 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem42 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem43 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem46 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem47 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem50 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem52 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem60 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem66 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem67 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem61 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem64 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem65 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem73 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem74 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem55 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem129 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem76 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem78 As System.Windows.Forms.MenuItem
    Friend WithEvents Track_OK As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem79 As System.Windows.Forms.MenuItem
    Friend WithEvents Main_menu As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem95 As System.Windows.Forms.MenuItem
    Friend WithEvents Arr_left As System.Windows.Forms.PictureBox
    Friend WithEvents Arr_right As System.Windows.Forms.PictureBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents MenuItem98 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem99 As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Reg_OK As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem100 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem101 As System.Windows.Forms.MenuItem
    Friend WithEvents Reg_Base As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem102 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem103 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem104 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem105 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem108 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem107 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem109 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem110 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem106 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem113 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem114 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem115 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem116 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem117 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem118 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem119 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem120 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem121 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem122 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    ''' <summary>
    ''' A dialog only yields a path in FileName, which is meaningful after ShowDialog returns OK.
    ''' </summary>
    Friend WithEvents SaveFileDialog2 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog4 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuItem123 As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog3 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItem124 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem125 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem126 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem127 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem128 As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Each coordinate is held twice, as a Double and as a String. Nothing here keeps the two in
    ''' step, so code that changes one must change the other.
    ''' </summary>
    Public GPS_Lat_deg As Double
    Public GPS_Lat_Str As String
    Public GPS_Lon_deg As Double
    Public GPS_Lon_Str As String
    Public GPS_PDOP As String
    Public GPS_HDOP As String
    Public GPS_VDOP As String
    Public GPS_Sat_Num As String
    Public GPS_SM_No As String
    Public GPS_SM_TNo As String
    ''' <summary>
    ''' Declared without bounds, GPS_Ch_AS is Nothing until it is assigned or ReDim'd. Indexing it
    ''' earlier throws NullReferenceException.
    ''' </summary>
    Public GPS_Ch_AS() As String
    Public GPS_Variation As String
    Public is_GPS_Reading As Boolean
    Public Color_Sat_base As System.Drawing.Color
    Public Color_Sat_view As System.Drawing.Color
    Public Color_Sat_active As System.Drawing.Color
    Public Color_Orange As System.Drawing.Color
    Public Color_White As System.Drawing.Color
    Public Color_LBlue As System.Drawing.Color
    Public Active_Color As System.Drawing.Color 'to store the active color for satellite signals
    Public Fix_Text As String
    Public Lat_Text As String
    Public Lon_Text As String
    Public Alt_Text As String
    Public Pos_Text As String
    Public Pre_Text As String
    Public DOP_Text As String
    ''' <summary>
    ''' Pos_Lat, Pos_Lon and Pos_Alt likewise start as Nothing, and Num_of_samples starts at 0. Code
    ''' that fills them must size the arrays first.
    ''' </summary>
    Public Pos_Lat() As Double
    Public Pos_Lon() As Double
    Public Pos_Alt() As Double
    Public Num_of_samples As Integer
    Public Scale_Factor As Integer
    Public Bitmap_original As System.Drawing.Bitmap
    Public Bitmap_original_target As System.Drawing.Bitmap
    Public Pos_Lon_meter As Double
    Public Pos_Lat_meter As Double
    Public Mypos_num As Integer
    ''' <summary>
    ''' Byte fields hold 0 to 255. With Visual Basic's default overflow checking, storing 256 raises
    ''' OverflowException rather than wrapping to 0.
    ''' </summary>
    Public ThreeD_req As Byte

    Public bitmap_offscreen As Bitmap
    Public button_offscreen As Bitmap

    Public Refresh_rate As Integer
    Public start_first As Boolean
    Public Show_partners As Byte
    Public Averaging_map As Integer
    Public Track_lap As Integer
    Public Dist_pix As Double
    Public Dist_track_lon As Double
    Public Dist_track_lat As Double

    ''' <summary>
    ''' Dim at class level declares a Private field. So regnum_key, like Dev_ID and ac_key below, is
    ''' reachable only inside Form1's partial parts, unlike the Public fields around it.
    ''' </summary>
    Dim regnum_key As String
    Public RPNString_o As String
    Public RPNString_o2 As String
    Public RPNString_o3 As String

    Public Start_time As String
    Public Lang_file As String
    Public Share As Byte
    Public Share_type As Byte
    Public Sh_interval As Byte
    Dim Dev_ID As String
    ''' <summary>
    ''' With no As clause this field is typed Object and starts as Nothing. Arithmetic or
    ''' comparisons on it are late-bound and resolved at run time. P_dim_max below is declared the
    ''' same way.
    ''' </summary>
    Public Area_dim_max
    Public Area_point_lon() As Double
    Public Area_point_lat() As Double
    Public Area_point_alt() As Double
    Public Area_point_num As Integer
    Public Area_calc_status As Byte
    Public Show_Area_calc As Boolean
    Public Original_Averaging As Byte
    Public Poly_Area As Double
    Public Poly_Perimeter As Double
    Public Auto_select As Integer
    Public P_dim_max
    Public Terra_map_type As Byte
    Public Terra_map_type_String As String

    Public timage_width As Integer
    Public timage_height As Integer
    Dim ac_key As String

    ''' <summary>
    ''' Shared fields exist once per class rather than once per form. Every Form1 instance, and any
    ''' code writing Form1.search_string, sees the same value. dist_f and humap_sid behave alike.
    ''' </summary>
    Public Shared search_string As String
    Public Shared dist_f As Double
    Public find_mode As Byte

    Public valid_lat_lon As Boolean
    Public Show_route As Byte
    Public Show_label As Byte
    Public Show_icon As Byte
    Public Direction_indicator_index As Integer
    Public nearest_route_point As Double
    Public was_key_zoom_out As Boolean

    Public GPGGA_present As Boolean
    Public Show_calib_points As Byte
    Public Map_folder As String
    Public World_map_coverage As Byte
    Public Turn_off_state As Byte
    Public Shared humap_sid As String
    Public Auto_Flip As Byte
    Public is_icon_big As Byte
    Public show_latlon As Byte
    ''' <summary>
    ''' These are private compile-time constants with the distinct values 0, 1 and 2, fixed at build
    ''' time.
    ''' </summary>
    Private Const icoOpen As Integer = 0
    Private Const icoClose As Integer = 1
    Private Const icoFile As Integer = 2

    ''' <summary>
    ''' Unlike the constants above, these are mutable Integer fields. Each is 0 until something
    ''' assigns it at run time.
    ''' </summary>
    Private METHOD_BUFFERED As Integer
    Private FILE_ANY_ACCESS As Integer
    Private FILE_DEVICE_HAL As Integer
    ''' <summary>
    ''' These references to the Form3 and Form4 instances stay Nothing until code creates the forms.
    ''' </summary>
    Public frmFind As Form3
    Public frmDist As Form4

    ''' <summary>
    ''' P/Invoke into the Windows CE kernel library. The input buffer is an IntPtr, so callers may
    ''' pass IntPtr.Zero with nInBufSize 0. The Byte array is marshalled as a pointer to its first
    ''' element, so nOutBufSize must not exceed its length. The byte count comes back through ByRef
    ''' lpBytesReturned, and a False result means the call failed.
    ''' </summary>
    Public Declare Function KernelIoControl Lib "CoreDll.dll" (ByVal dwIoControlCode As Integer, ByVal lpInBuf As IntPtr, ByVal nInBufSize As Integer, ByVal lpOutBuf() As Byte, ByVal nOutBufSize As Integer, ByRef lpBytesReturned As Integer) As Boolean

End Class
