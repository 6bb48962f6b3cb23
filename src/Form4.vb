Option Strict Off
Option Explicit On

''' <summary>
''' Distance: the number typed here goes to Form1.dist_f when OK closes the form; text that is
''' not a number leaves dist_f as it was.
''' </summary>
Public Class Form4
    Inherits Form3

    Public Sub New()
        Text = "Distance"
        TextBox1.Text = Form1.dist_f.ToString()
    End Sub

    Protected Overrides Sub Take_value()
        If IsNumeric(TextBox1.Text) Then Form1.dist_f = CDbl(TextBox1.Text)
    End Sub
End Class
