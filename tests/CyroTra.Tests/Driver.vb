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
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" Then
                Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                Messages.Add(text)
                ' Yes to a question, OK to a notice: the first button the box holds.
                f.DialogResult = If(text.Contains("?"), DialogResult.Yes, DialogResult.OK)
                f.Close()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Pumps the form's messages until the condition holds; fails after the timeout.</summary>
    Public Sub Pump(ByVal until As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim stopAt As DateTime = Now.AddSeconds(seconds)
        Do Until until()
            If Now > stopAt Then Assert.Fail("timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Public Function Field(ByVal form As CyroTra.Frmmain, ByVal name As String) As Object
        Return GetType(CyroTra.Frmmain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Public Function Run(ByVal form As CyroTra.Frmmain, ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(CyroTra.Frmmain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(form, args)
    End Function

End Module
