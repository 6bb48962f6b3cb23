Imports System.IO

Public Class StartTests

    <Fact>
    Public Sub Start_shows_the_registration_screen_with_the_device_id_and_the_menus_blank_and_disabled()
        ' With demo False, Start only creates and shows the form, so Form1_Load has run but Reg_OK
        ' has not yet been pressed.
        Using form As Form1 = Ui.Start(demo:=False)
            Assert.Same(form.MainMenu1, form.Menu)
            Assert.True(form.Reg_Base.Visible)
            Assert.True(form.Reg_OK.Visible)
            Assert.True(form.TextBox11.Visible)
            Assert.True(form.TextBox13.Visible)
            ' The shown id must be four upper-case letters or digits, a dash, then four more.
            Assert.Matches("^[0-9A-Z]{4}-[0-9A-Z]{4}$", form.TextBox10.Text)
            ' Before registration, each of the three top menu items must have empty text and be
            ' disabled.
            For Each item As MenuItem In New MenuItem() {form.MenuItem66, form.MenuItem85, form.MenuItem86}
                Assert.Equal("", item.Text)
                Assert.False(item.Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Reg_OK_with_a_wrong_code_enters_the_demo_and_shows_the_main_screen()
        ' The device's \Windows folder; under MONO_IOMAP it is /Windows.
        Directory.CreateDirectory("\Windows")
        ' The Finally block deletes the marker only when it was absent before, so a file that
        ' existed earlier is kept.
        Dim had_marker As Boolean = File.Exists("\Windows\decwini.inf")
        Try
            Using form As Form1 = Ui.Start(demo:=False)
                form.TextBox11.Text = "wrong"
                form.TextBox13.Text = "wrong"
                ' Answering replies Yes to each box and returns "prompt|title", so the demo notice
                ' is found by its prefix.
                Dim shown As List(Of String) = Answering(Sub() Click(form.Reg_OK))
                Assert.Contains(shown, Function(text) text.StartsWith("DEMO mode!"))
                For Each item As MenuItem In New MenuItem() {form.MenuItem66, form.MenuItem85, form.MenuItem86}
                    Assert.True(item.Enabled)
                Next
                Assert.Equal("GPS", form.MenuItem86.Text)
                Assert.False(form.MenuItem78.Enabled)
                Assert.False(form.Reg_Base.Visible)
                Assert.False(form.TextBox10.Visible)
                Assert.True(form.Main_menu.Visible)
            End Using
        Finally
            If Not had_marker Then File.Delete("\Windows\decwini.inf")
        End Try
    End Sub

End Class
