' Declares part of the Form1 window class: field references to picture boxes, menu items, text
' boxes, a toolbar with its buttons and image list, timers, and open and save file dialogs. Each
' field is Friend and WithEvents, so any code in the same assembly can reach the control, and
' methods of the class can bind to its events with a Handles clause naming the field. Each field
' holds Nothing until a control is assigned to it. Assigning a new control attaches those Handles
' handlers to it, and detaches them from the control the field held before.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents OK_DigitCompass As System.Windows.Forms.PictureBox
    Friend WithEvents Compass_big As System.Windows.Forms.PictureBox
    Friend WithEvents Zoom_Compass As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' MenuItem belongs to the older MainMenu and ContextMenu classes, and a menu command is
    ''' handled through its Click event.
    ''' </summary>
    Friend WithEvents MenuItem141 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The file name a dialog holds should be read only after ShowDialog returns DialogResult.OK,
    ''' because the user may have cancelled.
    ''' </summary>
    Friend WithEvents SaveFileDialog4 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItem142 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem143 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents Terra_About As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem38 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem39 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem83 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem84 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem85 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem51 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem145 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem146 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem147 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem149 As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Find_butt As System.Windows.Forms.PictureBox
    Friend WithEvents Locate_butt As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem68 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' ToolBarButton has no Click event of its own, so a press on any of these buttons arrives
    ''' through ToolBar1's ButtonClick event. Its event arguments say which button was pressed.
    ''' </summary>
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents MenuItem86 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' When this list is set as a toolbar's ImageList, each button's ImageIndex picks its picture
    ''' from it.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem150 As System.Windows.Forms.MenuItem
    Friend WithEvents Butt_3D As System.Windows.Forms.PictureBox
    Friend WithEvents Butt_2D As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, and only while Enabled is true. Its
    ''' handler can therefore touch these controls without marshalling calls.
    ''' </summary>
    Friend WithEvents Timer6 As System.Windows.Forms.Timer
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem138 As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog5 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItem139 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer7 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem140 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem151 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem152 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem153 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem154 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem155 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem156 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog5 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuItem158 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem159 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem160 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem161 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog6 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog6 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItem162 As System.Windows.Forms.MenuItem

End Class
