Imports System.IO
Imports System.Reflection

Public Class StartTests

    ' Sub Main hands a new Form1 to Application.Run; the test creates and shows it the same way
    ' and lets Form1_Load run.
    Private Shared Function Start() As Form1
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub Start_shows_the_registration_screen_with_the_device_id_and_the_menus_blank_and_disabled()
        Using form As Form1 = Start()
            Assert.Same(form.MainMenu1, form.Menu)
            Assert.True(form.Reg_Base.Visible)
            Assert.True(form.Reg_OK.Visible)
            Assert.True(form.TextBox11.Visible)
            Assert.True(form.TextBox13.Visible)
            Assert.Matches("^[0-9A-Z]{4}-[0-9A-Z]{4}$", form.TextBox10.Text)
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
        Dim had_marker As Boolean = File.Exists("\Windows\decwini.inf")
        Try
            Using form As Form1 = Start()
                form.TextBox11.Text = "wrong"
                form.TextBox13.Text = "wrong"
                Dim shown As New List(Of String)
                Using closer As New Timer()
                    closer.Interval = 100
                    AddHandler closer.Tick,
                        Sub()
                            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                If box IsNot form Then
                                    shown.AddRange(Texts_of(box))
                                    box.Close()
                                End If
                            Next
                        End Sub
                    closer.Start()
                    GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.Reg_OK, New Object() {EventArgs.Empty})
                End Using
                Assert.Contains("DEMO mode!", shown)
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

    ' The message box is a form of the Windows Forms library; its text is held in one of its fields.
    Private Shared Function Texts_of(ByVal box As Form) As List(Of String)
        Dim texts As New List(Of String) From {box.Text}
        For Each field As FieldInfo In box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If field.FieldType Is GetType(String) Then texts.Add(CStr(field.GetValue(box)))
        Next
        Return texts
    End Function

End Class
