Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection

''' <summary>
''' Drives Frmmain on the test thread as the program would: shows it, pumps its messages and closes
''' the message boxes it opens (on Mono a message box is a Form in Application.OpenForms).
''' </summary>
Module Driver

    Public ReadOnly Messages As New List(Of String)
    Private WithEvents Closer As Timer
    Private saved As Form

    Public Function Side(ByVal name As String) As String
        Return Path.Combine(Application.StartupPath, name)
    End Function

    Public Function Start() As CyroTra.Frmmain
        Messages.Clear()
        If Closer Is Nothing Then
            Closer = New Timer With {.Interval = 100}
            Closer.Start()
        End If
        Dim form As New CyroTra.Frmmain
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        Dim box As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
        Dim dialog As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
        If box IsNot Nothing Then
            Dim text As String = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            Messages.Add(text)
            ' Yes to a question, OK to a notice: the first button the box holds.
            box.DialogResult = If(text.Contains("?"), DialogResult.Yes, DialogResult.OK)
            box.Close()
        ElseIf dialog IsNot Nothing And dialog IsNot saved Then
            ' A file dialog takes the name the program offers, once, after this tick.
            saved = dialog
            dialog.BeginInvoke(New MethodInvoker(AddressOf Buttons(dialog).First(Function(b) b.Text = "Save").PerformClick))
        End If
    End Sub

    Private Function Buttons(ByVal c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button).Concat(c.Controls.Cast(Of Control).SelectMany(AddressOf Buttons))
    End Function

    ''' <summary>Pumps the form's messages until the condition holds; fails after the timeout.</summary>
    Public Sub Pump(ByVal until As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim stopAt As DateTime = Now.AddSeconds(seconds)
        Do Until until()
            If Now > stopAt Then Assert.Fail("timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    ''' <summary>Selects a tab as a click does and waits until its controls exist, as they do once seen.</summary>
    Public Sub ShowTab(ByVal form As CyroTra.Frmmain, ByVal page As TabPage)
        form.TabControl1.SelectedTab = page
        Pump(Function() Created(page))
    End Sub

    Private Function Created(ByVal c As Control) As Boolean
        Return c.IsHandleCreated AndAlso c.Controls.Cast(Of Control).Where(Function(x) x.Visible).All(AddressOf Created)
    End Function

    ''' <summary>Sends a command as the program does and pumps until the box's prompt is back.</summary>
    Public Function Ask(ByVal form As CyroTra.Frmmain, ByVal command As String) As String
        form.TxtSerial.Text = ""
        Run(form, "Serial_Write", command & vbLf)
        Pump(Function() form.Prompt())
        Return form.TxtSerial.Text
    End Function

    Public Function Field(ByVal form As CyroTra.Frmmain, ByVal name As String) As Object
        Return GetType(CyroTra.Frmmain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Public Sub SetField(ByVal form As CyroTra.Frmmain, ByVal name As String, ByVal value As Object)
        GetType(CyroTra.Frmmain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    Public Function Run(ByVal form As CyroTra.Frmmain, ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(CyroTra.Frmmain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(form, args)
    End Function

End Module
