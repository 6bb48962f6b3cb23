Option Strict Off
Option Explicit On

''' <summary>
''' Find by name: the text typed here goes to Form1.search_string when OK closes the form.
''' </summary>
Public Class Form3
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New System.Windows.Forms.TextBox
    Friend WithEvents OK_butt As New System.Windows.Forms.Button
    Friend WithEvents Cancel_butt As New System.Windows.Forms.Button

    ''' <summary>
    ''' The box starts with the current Form1.search_string, so the dialog reopens showing the last
    ''' search. Setting AcceptButton and CancelButton lets Enter press OK and Escape press Cancel.
    ''' </summary>
    Public Sub New()
        Text = "Find"
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        ClientSize = New System.Drawing.Size(200, 70)
        TextBox1.SetBounds(8, 8, 184, 20)
        TextBox1.Text = Form1.search_string
        OK_butt.SetBounds(8, 38, 88, 24)
        OK_butt.Text = "OK"
        Cancel_butt.SetBounds(104, 38, 88, 24)
        Cancel_butt.Text = "Cancel"
        Controls.AddRange(New System.Windows.Forms.Control() {TextBox1, OK_butt, Cancel_butt})
        AcceptButton = OK_butt
        CancelButton = Cancel_butt
        ' With DialogResult set on both buttons, a dialog shown with ShowDialog closes with that
        ' result without further code. The OK Click handler runs before it returns, so the text is
        ' already stored when the caller sees OK.
        OK_butt.DialogResult = System.Windows.Forms.DialogResult.OK
        Cancel_butt.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Overridable so a derived dialog can store the typed text elsewhere. Only the OK click calls
    ''' it, so Cancel or closing the window leaves the stored value as it was.
    ''' </summary>
    Protected Overridable Sub Take_value()
        Form1.search_string = TextBox1.Text
    End Sub

    Private Sub OK_butt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_butt.Click
        Take_value()
    End Sub
End Class
