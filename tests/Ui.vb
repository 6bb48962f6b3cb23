Imports System.IO
Imports System.Reflection

''' <summary>
''' Drives Form1 as a user does: starts it as Sub Main does, presses its picture buttons and
''' answers the message boxes and file dialogs that the code opens (Mono's own forms).
''' </summary>
Public Module Ui

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Creates and shows Form1, so that Form1_Load runs; with demo, enters the 14-day demo through Reg_OK.</summary>
    Public Function Start(Optional ByVal demo As Boolean = True) As Form1
        Directory.CreateDirectory("\Windows")
        Dim form As New Form1()
        ' Mono's file dialog opens in the folder it was last used in and reads the start of each
        ' file there; a named pipe that a dotnet process leaves in the temp folder blocks that read
        ' for good. So every dialog starts in the test folder; the typed path may lead anywhere.
        For Each dialog As FieldInfo In GetType(Form1).GetFields(Flags)
            If GetType(FileDialog).IsAssignableFrom(dialog.FieldType) Then CType(dialog.GetValue(form), FileDialog).InitialDirectory = AppDomain.CurrentDomain.BaseDirectory
        Next
        form.Show()
        Application.DoEvents()
        If demo Then
            form.TextBox11.Text = "wrong"
            form.TextBox13.Text = "wrong"
            Answering(Sub() Click(form.Reg_OK))
        End If
        Return form
    End Function

    ''' <summary>A tap on a control: its Click event, as for the picture buttons.</summary>
    Public Sub Click(ByVal control As Control)
        GetType(Control).GetMethod("OnClick", Flags).Invoke(control, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>Calls a method of Form1 that other code reaches only from inside the form.</summary>
    Public Function Invoke(ByVal form As Form1, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, Flags).Invoke(form, args)
    End Function

    Public Function Field(ByVal form As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(form)
    End Function

    Public Sub SetField(ByVal form As Form1, ByVal name As String, ByVal value As Object)
        GetType(Form1).GetField(name, Flags).SetValue(form, value)
    End Sub

    Public Function TempFile(ByVal extension As String) As String
        Return Path.Combine(Path.GetTempPath(), "brabenex_" & Guid.NewGuid().ToString("N") & extension)
    End Function

    ''' <summary>
    ''' Runs action. Each message box it shows is answered with reply (Yes, also for a plain OK box)
    ''' and its prompt is returned as "prompt|title"; each file dialog takes the next of paths, or is
    ''' cancelled when none is left.
    ''' </summary>
    Public Function Answering(ByVal action As Action, ByVal ParamArray paths() As String) As List(Of String)
        Return Answering(action, DialogResult.Yes, paths)
    End Function

    Public Function Answering(ByVal action As Action, ByVal reply As DialogResult, ByVal ParamArray paths() As String) As List(Of String)
        Dim shown As New List(Of String)
        Dim next_path As Integer = 0
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                        If Not box.Modal OrElse Not box.Visible Then Continue For
                        Dim owner As FieldInfo = box.GetType().GetField("owner", Flags)
                        If owner Is Nothing Then
                            shown.Add(box.GetType().GetField("msgbox_text", Flags).GetValue(box) & "|" & box.Text)
                            box.DialogResult = reply
                        Else
                            Dim dialog As Object = owner.GetValue(box)
                            Dim button As String = "cancelButton"
                            If next_path < paths.Length Then
                                GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dialog).Text = paths(next_path)
                                next_path += 1
                                button = "openSaveButton"
                            End If
                            CType(GetType(FileDialog).GetField(button, Flags).GetValue(dialog), Button).PerformClick()
                        End If
                    Next
                End Sub
            t.Start()
            action()
        End Using
        Application.DoEvents()
        Return shown
    End Function

End Module
