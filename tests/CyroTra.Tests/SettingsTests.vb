Imports System.IO

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class SettingsTests

    Private form As CyroTra.Frmmain

    <TearDown>
    Public Sub Close()
        If form IsNot Nothing Then form.Dispose()
        form = Nothing
    End Sub

    Private Sub Fill(ByVal ip As String, ByVal mac As String)
        form.TxtIp.Text = ip
        form.TxtGateway.Text = "10.0.0.1"
        form.TxtServerip.Text = "10.0.0.2"
        form.TxtSubmask.Text = "255.255.255.0"
        form.TxtMac.Text = mac
    End Sub

    <Test>
    Public Sub Start_loads_the_saved_settings_and_shows_the_ATC1000_fields()
        File.WriteAllLines(Side("CyroTra.ini"), {"ip=10.0.0.7", "gateway=10.0.0.1", "serverip=10.0.0.2", "submask=255.255.255.0",
                                                 "mac=00:11:22:33:44:55", "tftp512=True", "atc1000=True", "atcip=127.0.0.1", "atcport=4001"})
        form = Start()
        Assert.AreEqual("10.0.0.7", form.TxtIp.Text)
        Assert.AreEqual("00:11:22:33:44:55", form.TxtMac.Text)
        Assert.IsTrue(form.Chk512.Checked)
        Assert.AreEqual("4001", form.TxtATCport.Text)
        Assert.IsTrue(form.TxtATCip.Visible)
        Assert.IsFalse(CBool(Field(form, "B_settings_NOK")))
    End Sub

    <Test>
    Public Sub Search_lists_the_serial_ports()
        form = Start()
        form.CmbPort.Items.Clear()
        form.CmdSearchCom.PerformClick()
        CollectionAssert.AreEquivalent(IO.Ports.SerialPort.GetPortNames(), form.CmbPort.Items)
        Assert.IsTrue(form.CmdSearchCom.Enabled)
    End Sub

    <Test>
    Public Sub Save_writes_the_settings_that_the_next_start_loads_and_logs_it()
        form = Start()
        Fill("192.168.1.20", "00:AA:BB:CC:DD:EE")
        form.CmdSave.PerformClick()
        form.Dispose()
        form = Start()
        Assert.AreEqual("192.168.1.20", form.TxtIp.Text)
        Assert.AreEqual("00:AA:BB:CC:DD:EE", form.TxtMac.Text)
        Dim last As String = File.ReadAllLines(Side("CyroTra.log")).Last()
        StringAssert.IsMatch("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Save button pressed$", last)
    End Sub

    <Test>
    Public Sub Check_settings_refuses_each_malformed_field()
        form = Start()
        Fill("192.168.001.010", "00:aa:BB:cc:DD:ee")
        Run(form, "Check_settings")
        Assert.IsFalse(CBool(Field(form, "B_settings_NOK")), "valid settings")
        For Each box As TextBox In {form.TxtIp, form.TxtGateway, form.TxtServerip, form.TxtSubmask}
            For Each bad As String In {"", "10.0.0", "10.0.0.256", "10.0.0.1x"}
                Dim good As String = box.Text
                box.Text = bad
                Run(form, "Check_settings")
                Assert.IsTrue(CBool(Field(form, "B_settings_NOK")), box.Name & " " & bad)
                box.Text = good
            Next
        Next
        For Each bad As String In {"00:11:22:33:44", "00-11-22-33-44-55", "00:11:22:33:44:5G", "0:11:22:33:44:55"}
            form.TxtMac.Text = bad
            Run(form, "Check_settings")
            Assert.IsTrue(CBool(Field(form, "B_settings_NOK")), bad)
        Next
    End Sub

    <Test>
    Public Sub GetCRC32_gives_the_standard_CRC32()
        form = Start()
        Dim name As String = Path.GetTempFileName()
        File.WriteAllText(name, "123456789")
        Assert.AreEqual("CBF43926", form.GetCRC32(name))
        Assert.AreEqual("CBF43926", form.GetCRC32_bootarg(Text.Encoding.ASCII.GetBytes("123456789")))
        Assert.AreEqual("", form.GetCRC32(name & ".missing"))
    End Sub

    <Test>
    Public Sub Exit_saves_the_settings_and_ends_the_program()
        Dim dir As String = Path.GetDirectoryName(GetType(CyroTra.Frmmain).Assembly.Location)
        Dim ini As String = Path.Combine(dir, "CyroTra.ini")
        File.WriteAllLines(ini, {"ip=10.0.0.9", "gateway=10.0.0.1", "serverip=10.0.0.2", "submask=255.255.255.0", "mac=00:11:22:33:44:55"})
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(dir, "CyroTra.exe") & """") With {.UseShellExecute = False})
        Try
            ' Mono gives each control an X window named by its caption.
            Dim window As String = ""
            Dim stopAt As DateTime = Now.AddSeconds(30)
            Do While window = "" And Now < stopAt
                Threading.Thread.Sleep(500)
                window = Shell("xdotool search --onlyvisible --name ^Exit$").Trim()
            Loop
            Shell("xdotool mousemove --window " & window & " 10 10 click 1")
            Assert.IsTrue(program.WaitForExit(20000), "the program did not end: " & window)
            StringAssert.Contains("ip=10.0.0.9", File.ReadAllText(ini))
            StringAssert.Contains("tftp512=False", File.ReadAllText(ini))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub

    Private Shared Function Shell(ByVal command As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("sh", "-c '" & command & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

End Class
