Imports System.IO

''' <summary>
''' These tests cover settings, ports, CRC and shutdown. Most drive the form in-process through
''' Start; the last three run CyroTra.exe under Mono as its own process, clicking its buttons in the
''' X display with xdotool and reading its log.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class SettingsTests

    Private form As CyroTra.Frmmain

    <TearDown>
    Public Sub Close()
        ' Tests that start a form keep it here so it is disposed even when an assertion fails.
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
        ' There is one key=value line per setting, and atc1000=True is what makes the ATC1000
        ' fields visible.
        File.WriteAllLines(Side("CyroTra.ini"), {"ip=10.0.0.7", "gateway=10.0.0.1", "serverip=10.0.0.2", "submask=255.255.255.0",
                                                 "mac=00:11:22:33:44:55", "tftp512=True", "atc1000=True", "atcip=127.0.0.1", "atcport=4001"})
        form = Start()
        Assert.AreEqual("10.0.0.7", form.TxtIp.Text)
        Assert.AreEqual("00:11:22:33:44:55", form.TxtMac.Text)
        Assert.IsTrue(form.Chk512.Checked)
        Assert.AreEqual("4001", form.TxtATCport.Text)
        Assert.IsTrue(form.TxtATCip.Visible)
        ' The loaded settings also pass the form's own check.
        Assert.IsFalse(CBool(Field(form, "B_settings_NOK")))
    End Sub

    <Test>
    Public Sub Search_lists_the_serial_ports()
        form = Start()
        ' The list is emptied first so the search alone must refill it with exactly the system's
        ' port names.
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
        ' Disposing the form and starting again shows the values came back from the saved ini, not
        ' from the open form.
        form.Dispose()
        form = Start()
        Assert.AreEqual("192.168.1.20", form.TxtIp.Text)
        Assert.AreEqual("00:AA:BB:CC:DD:EE", form.TxtMac.Text)
        Dim last As String = File.ReadAllLines(Side("CyroTra.log")).Last()
        ' Each log line starts with a date and time in yyyy-MM-dd HH:mm:ss form.
        StringAssert.IsMatch("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Save button pressed$", last)
    End Sub

    <Test>
    Public Sub Check_settings_refuses_each_malformed_field()
        form = Start()
        ' Leading zeros in an address and mixed-case MAC digits are both accepted.
        Fill("192.168.001.010", "00:aa:BB:cc:DD:ee")
        Run(form, "Check_settings")
        Assert.IsFalse(CBool(Field(form, "B_settings_NOK")), "valid settings")
        For Each box As TextBox In {form.TxtIp, form.TxtGateway, form.TxtServerip, form.TxtSubmask}
            ' Each bad value goes into one box at a time while the other fields stay valid, and
            ' the good text is put back afterwards. An empty value, three parts, a part above 255
            ' and a trailing letter must all be refused.
            For Each bad As String In {"", "10.0.0", "10.0.0.256", "10.0.0.1x"}
                Dim good As String = box.Text
                box.Text = bad
                Run(form, "Check_settings")
                Assert.IsTrue(CBool(Field(form, "B_settings_NOK")), box.Name & " " & bad)
                box.Text = good
            Next
        Next
        ' Five groups, hyphens, a non-hex digit and a one-digit group are each refused.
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
        ' CBF43926 is the well-known CRC-32 check value of the ASCII text 123456789, whether read
        ' from a file or given as bytes.
        Assert.AreEqual("CBF43926", form.GetCRC32(name))
        Assert.AreEqual("CBF43926", form.GetCRC32_bootarg(Text.Encoding.ASCII.GetBytes("123456789")))
        ' A missing file gives an empty string rather than an error.
        Assert.AreEqual("", form.GetCRC32(name & ".missing"))
    End Sub

    <Test>
    Public Sub Exit_while_connected_saves_the_settings_and_ends_the_program()
        ' The ini beside the assembly is the one the separate process reads and writes.
        Dim ini As String = Path.Combine(Dir, "CyroTra.ini")
        Using box As New Box(serial:=True)
            Dim program As Process = Connected("mono", Exe, "printenv netmask")
            Try
                Click("Exit")
                Assert.IsTrue(program.WaitForExit(20000), "the program did not end")
                ' Exit while connected must write the serial port the box used, the MAC read from
                ' it and the 512-block setting.
                StringAssert.Contains("port=/dev/ttyUSB" & box.Port, File.ReadAllText(ini))
                StringAssert.Contains("mac=00:1A:2B:3C:4D:5E", File.ReadAllText(ini))
                StringAssert.Contains("tftp512=False", File.ReadAllText(ini))
            Finally
                ' The process is killed if it is still running, so a failed test leaves no program
                ' behind.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Test>
    Public Sub A_lost_serial_port_ends_the_console_and_not_the_program()
        Using box As New Box(serial:=True)
            Dim program As Process = Connected("mono", Exe, "printenv netmask")
            Try
                ' pkill -f matches the link path anywhere in a full command line. This ends the
                ' process behind the box's serial port while the program is still using it.
                Process.Start("pkill", "-f ""link=/dev/ttyUSB" & box.Port & ",""").WaitForExit()
                ' Five seconds give the program time to notice the lost port before it is checked.
                Threading.Thread.Sleep(5000)
                Assert.IsFalse(program.HasExited, "the program ended")
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Test>
    Public Sub Connect_without_the_right_to_a_raw_socket_keeps_the_program_running()
        Using box As New Box()
            ' As a user without administrator rights: no raw sockets.
            Dim program As Process = Connected("setpriv", "--bounding-set -net_raw mono " & Exe, "Start Tftp listener thread")
            Try
                Threading.Thread.Sleep(3000)
                Assert.IsFalse(program.HasExited, "the program ended")
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(CyroTra.Frmmain).Assembly.Location)
    ''' <summary>
    ''' The path is quoted so a directory with spaces stays one argument.
    ''' </summary>
    Private Shared ReadOnly Exe As String = """" & Path.Combine(Dir, "CyroTra.exe") & """"

    ''' <summary>
    ''' Starts the program as its own process with the box's settings, clicks Connect and waits
    ''' until the log shows the text, e.g. "printenv netmask", the last of the box settings read.
    ''' The message boxes on the install files, which are missing here, are closed on the way.
    ''' </summary>
    Private Shared Function Connected(ByVal command As String, ByVal args As String, ByVal until As String) As Process
        Dim log As String = Path.Combine(Dir, "CyroTra.log")
        ' The ini is copied over the one beside the program and the log is deleted, so the wait
        ' below sees only this run's text.
        File.Copy(Side("CyroTra.ini"), Path.Combine(Dir, "CyroTra.ini"), True)
        File.Delete(log)
        Dim program As Process = Process.Start(New ProcessStartInfo(command, args) With {.UseShellExecute = False})
        Click("Connect")
        Dim stopAt As DateTime = Now.AddSeconds(30)
        ' The loop ends on the log text, on the program exiting, or after 30 seconds without
        ' failing; the caller's assertions decide the outcome.
        Do Until (File.Exists(log) AndAlso File.ReadAllText(log).Contains(until)) Or program.HasExited Or Now > stopAt
            ' With seconds set to 0 the stop time has already passed, so Click tries once per
            ' pass, closing any OK box shown in the meantime.
            Click("OK", 0)
        Loop
        Return program
    End Function

    ''' <summary>Clicks the button of that caption once it shows: Mono gives each control an X window named by its caption.</summary>
    Private Shared Sub Click(ByVal caption As String, Optional ByVal seconds As Integer = 30)
        Dim stopAt As DateTime = Now.AddSeconds(seconds)
        Do
            ' The caption is anchored with ^ and $ so only a window of that exact name matches. %1
            ' is the first window found, clicked 10 pixels in from its corner.
            Dim xdotool As Process = Process.Start("xdotool", "search --onlyvisible --name ^" & caption & "$ mousemove --window %1 10 10 click 1")
            xdotool.WaitForExit()
            ' A nonzero exit code means no such window exists yet, so the search is tried again
            ' every half second until the time runs out.
            If xdotool.ExitCode = 0 Then Exit Do
            Threading.Thread.Sleep(500)
        Loop While Now < stopAt
    End Sub

End Class
