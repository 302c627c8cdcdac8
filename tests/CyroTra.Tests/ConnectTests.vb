Imports System.IO

''' <summary>Jobs 4 to 11 against the stand-in box.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ConnectTests

    ''' <summary>
    ''' Set by each test and released in Close, which runs after every test.
    ''' </summary>
    Private box As Box
    Private form As CyroTra.Frmmain

    <TearDown>
    Public Sub Close()
        ' Disconnect runs before the form is disposed, so the link is shut down before the box's
        ' processes are killed.
        If form IsNot Nothing Then
            Run(form, "Disconnect")
            form.Dispose()
            form = Nothing
        End If
        ' Checked for Nothing because a test can fail before assigning box.
        If box IsNot Nothing Then box.Dispose()
        box = Nothing
    End Sub

    <Test>
    Public Sub Connect_through_the_ATC1000_reads_the_box()
        box = New Box()
        form = box.Connect()
        Assert.IsTrue(form.GroupBox2.Enabled)
        Assert.IsFalse(form.CmdStart.Enabled)
        Assert.AreEqual("127.0.0.1", form.TextBox5.Text)
        Assert.AreEqual("255.255.255.0", form.TextBox2.Text)
        Assert.AreEqual("00:1A:2B:3C:4D:5E", form.TextBox1.Text)
        Assert.AreEqual("FFFFFFFF", form.TxtCReseller.Text)
        ' With the default "maxi" mode the flag stays False; the serial test below uses "orig"
        ' mode and expects True.
        Assert.IsFalse(CBool(Field(form, "b_AT700_org")))
    End Sub

    <Test>
    Public Sub Connect_through_the_serial_port_finds_the_original_uboot()
        box = New Box("orig", serial:=True)
        form = box.Connect()
        ' The port box shows the pty link that Box wrote into the settings as port=.
        Assert.AreEqual("/dev/ttyUSB" & box.Port, form.CmbPort.Text)
        Assert.AreEqual("127.0.0.1", form.TextBox3.Text)
        Assert.IsTrue(CBool(Field(form, "b_AT700_org")))
    End Sub

    <Test>
    Public Sub Connect_refuses_an_empty_IP_address()
        box = New Box()
        ' Empties only the value of the ip= line and rewrites the file before the window starts,
        ' so Start reads the blank address.
        File.WriteAllLines(Side("CyroTra.ini"), File.ReadAllLines(Side("CyroTra.ini")).Select(Function(l) If(l.StartsWith("ip="), "ip=", l)))
        form = Start()
        form.CmdStart.PerformClick()
        Pump(Function() Messages.Count > 0)
        StringAssert.Contains("Please check your settings", Messages(0))
        ' A refused connect leaves Start enabled and never sets the client field.
        Assert.IsTrue(form.CmdStart.Enabled)
        Assert.IsNull(Field(form, "client"))
    End Sub

    <Test>
    Public Sub Console_reaches_the_window_and_the_log_line_by_line()
        box = New Box()
        form = box.Connect()
        ' Deleted so that the log check at the end only sees lines from this test.
        File.Delete(Side("CyroTra.log"))
        form.TxtSerial.Text = ""
        ' vbLf ends the command line, so the box echoes the command and replies.
        Run(form, "Serial_Write", "printenv bootcmd" & vbLf)
        ' Unpumped, the receive thread waits in Invoke, and the rest of the reply comes in one read.
        Threading.Thread.Sleep(500)
        Pump(Function() form.Prompt())
        ' In the window, both the echo and the reply end in a line feed.
        StringAssert.Contains("printenv bootcmd" & vbLf & "bootcmd=bootm a0040000" & vbLf, form.TxtSerial.Text)
        ' The log holds back the text after a read's first line feed until the next read, here
        ' the echo of a lone "p".
        Run(form, "Serial_Write", "p")
        Pump(Function() form.TxtSerial.Text.EndsWith("p"))
        ' "rintenv ipaddr" finishes the "p" into a full printenv; the read that follows flushes
        ' the held-back text into the log.
        Ask(form, "rintenv ipaddr")
        Pump(Function() File.ReadAllText(Side("CyroTra.log")).Contains("bootcmd=bootm a0040000"))
    End Sub

    <Test>
    Public Sub Read_shows_the_box_settings()
        box = New Box()
        form = box.Connect()
        Ask(form, "setenv gatewayip 127.0.0.9")
        form.CmdRead.PerformClick()
        Pump(Function() form.TextBox2.Text <> "")
        Assert.AreEqual("127.0.0.9", form.TextBox4.Text)
        Assert.AreEqual("127.0.0.1", form.TextBox3.Text)
        Assert.AreEqual("00:1A:2B:3C:4D:5E", form.TextBox1.Text)
        ' A box that stops answering ends the read after its time-out, with the group usable again.
        Process.Start("pkill", "-STOP -f ""BoxStub.exe " & box.Port & " """).WaitForExit()
        ' PerformClick returns only once the read has given up; the box is then resumed so Close
        ' can disconnect normally.
        form.CmdRead.PerformClick()
        Process.Start("pkill", "-CONT -f ""BoxStub.exe " & box.Port & " """).WaitForExit()
        Assert.AreEqual("", form.TextBox5.Text)
        Assert.IsTrue(form.GroupBox8.Enabled)
    End Sub

    <Test>
    Public Sub Read_MAC_takes_the_readenv_reply()
        box = New Box()
        form = box.Connect()
        ' Cleared so that Pump only succeeds on a value that came from the reply.
        form.TxtMac.Text = ""
        form.CmdMac.PerformClick()
        Pump(Function() form.TxtMac.Text <> "")
        Assert.AreEqual("00:1A:2B:3C:4D:5E", form.TxtMac.Text)
    End Sub

    <Test>
    Public Sub Write_one_setting_sets_and_saves_it_on_the_box()
        box = New Box()
        form = box.Connect()
        form.TxtGateway.Text = "127.0.0.5"
        ' The click sets gatewayip and saves it; the reset below shows that the value outlives a
        ' reboot.
        form.CmdReadGate.PerformClick()
        Run(form, "Serial_Write", "reset" & vbLf)
        Pump(Function() form.TxtSerial.Text.Contains("autoboot"))
        ' An empty line answers the autoboot text and brings the prompt back before printenv is
        ' sent.
        Ask(form, "")
        StringAssert.Contains("gatewayip=127.0.0.5", Ask(form, "printenv gatewayip"))
    End Sub

    <Test>
    Public Sub Write_all_lists_and_sends_the_five_settings()
        box = New Box()
        form = box.Connect()
        form.TxtMac.Text = "00:1A:2B:3C:4D:99"
        form.TxtSubmask.Text = "255.255.0.0"
        form.CmdAll.PerformClick()
        ' Six non-empty lines in the status box, one of them the setenv for the new MAC checked
        ' next.
        Assert.AreEqual(6, form.TxtStatus14.Lines.Count(Function(l) l <> ""))
        StringAssert.Contains("setenv ethaddr 00:1A:2B:3C:4D:99", form.TxtStatus14.Text)
        StringAssert.Contains("ethaddr=00:1A:2B:3C:4D:99", Ask(form, "printenv"))
        StringAssert.Contains("netmask=255.255.0.0", form.TxtSerial.Text)
        Assert.IsTrue(form.GroupBox8.Enabled)
    End Sub

    <Test>
    Public Sub Boot_runs_the_bootcmd_until_a_reboot_brings_the_prompt_back()
        box = New Box()
        form = box.Connect()
        Dim booted As Boolean
        ' A WinForms timer ticks on the UI thread while CmdBoot's click handler is still waiting,
        ' so every 100 ms it checks for the kernel start text, records that Boot is disabled
        ' during the boot, and clicks Reboot to end the wait.
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick, Sub()
                                   If form.TxtSerial.Text.Contains("Starting kernel ...") Then
                                       watch.Stop()
                                       booted = Not form.CmdBoot.Enabled
                                       form.CmdReboot.PerformClick()
                                   End If
                               End Sub
        watch.Start()
        ' Boot waits for a prompt that the running kernel never gives, until Reboot connects again.
        form.CmdBoot.PerformClick()
        ' booted stays False if the tick never saw the kernel text before Boot returned.
        Assert.IsTrue(booted)
        Assert.IsTrue(form.CmdBoot.Enabled)
    End Sub

    <Test>
    Public Sub Reboot_resets_the_box_and_connects_again()
        box = New Box()
        form = box.Connect()
        ' Cleared so that Pump only succeeds after the settings are read again following the
        ' reconnect.
        form.TextBox5.Text = ""
        form.CmdReboot.PerformClick()
        Pump(Function() CBool(Field(form, "B_Connect")) And form.TextBox5.Text <> "" And form.TxtCLoader.Text <> "")
        ' The log line shows that the reconnect sent its stop to interrupt the boot.
        StringAssert.Contains("Send first stop", File.ReadAllText(Side("CyroTra.log")))
        Assert.IsTrue(form.CmdReboot.Enabled)
        Assert.IsFalse(form.CmdStart.Enabled)
    End Sub

    <Test>
    Public Sub Disconnect_stops_a_read_of_the_box_settings_that_is_due()
        box = New Box()
        form = box.Connect()
        ' As after a fresh connect, the read is due when Reboot's Disconnect shuts the link.
        form.Timer2.Enabled = True
        ' While the thread sleeps no messages are pumped, so Timer2 cannot tick, and Disconnect
        ' alone must disable it.
        Threading.Thread.Sleep(100)
        Run(form, "Disconnect")
        Assert.IsFalse(form.Timer2.Enabled)
        ' Disposed and cleared here so that Close does not call Disconnect a second time.
        form.Dispose()
        form = Nothing
    End Sub

End Class
