''' <summary>The console rules the jobs rest on: the prompt check and the printenv parsers.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RulesTests

    Private form As CyroTra.Frmmain

    <SetUp>
    Public Sub Open()
        ' Removing the ini makes Start begin from its defaults rather than from settings another
        ' test saved.
        IO.File.Delete(Side("CyroTra.ini"))
        form = Start()
    End Sub

    <TearDown>
    Public Sub Close()
        form.Dispose()
    End Sub

    <Test>
    Public Sub Prompt_counts_only_a_prompt_at_the_end()
        For Each kind As String In {"HDBOX>", "STi710x>", "STB7100-REF>"}
            ' A prompt counts only after a line break, as the last thing in the text, followed by
            ' its space. A prompt alone is refused, and so is a prompt with a command typed after
            ' it.
            form.TxtSerial.Text = "saveenv" & vbLf & kind & " "
            Assert.IsTrue(form.Prompt(), kind)
            form.TxtSerial.Text = kind & " "
            Assert.IsFalse(form.Prompt(), kind & " alone")
            form.TxtSerial.Text = "saveenv" & vbLf & kind & " printenv" & vbLf
            Assert.IsFalse(form.Prompt(), kind & " earlier")
        Next
        form.TxtSerial.Text = ""
        Assert.IsFalse(form.Prompt())
    End Sub

    Private Sub Receive(ByVal flag As String, ByVal text As String)
        ' Receive sets the connected flag and the flag of the awaited reply. It then feeds the
        ' text to setText as if it came from the serial port, starting from an empty console.
        GetType(CyroTra.Frmmain).GetField("B_Connect", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, True)
        GetType(CyroTra.Frmmain).GetField(flag, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, True)
        form.TxtSerial.Text = ""
        Run(form, "setText", text)
    End Sub

    <Test>
    Public Sub Printenv_replies_fill_the_current_settings()
        Receive("B_readIp", "printenv ipaddr" & vbLf & "ipaddr=10.1.2.3" & vbLf & "HDBOX> ")
        Receive("B_readGateway", "printenv gatewayip" & vbLf & "gatewayip=10.1.2.1" & vbLf & "HDBOX> ")
        Receive("B_readServer", "printenv serverip" & vbLf & "serverip=10.1.2.4" & vbLf & "HDBOX> ")
        Receive("B_readSubm", "printenv netmask" & vbLf & "netmask=255.0.0.0" & vbLf & "HDBOX> ")
        ' Each printenv reply fills its own box: ipaddr fills TextBox5, gatewayip TextBox4,
        ' serverip TextBox3 and netmask TextBox2.
        Assert.AreEqual({"10.1.2.3", "10.1.2.1", "10.1.2.4", "255.0.0.0"}, {form.TextBox5.Text, form.TextBox4.Text, form.TextBox3.Text, form.TextBox2.Text})
        ' A reply still waiting for its prompt is left for later.
        Receive("B_readIp", "printenv ipaddr" & vbLf & "ipaddr=10.9.9.9" & vbLf)
        Assert.AreEqual("10.1.2.3", form.TextBox5.Text)
        ' The awaited flag stays set, so the reply is still handled once its prompt arrives.
        Assert.IsTrue(CBool(Field(form, "B_readIp")))
    End Sub

    <Test>
    Public Sub MAC_replies_are_read_from_readenv_or_from_ethaddr()
        form.CmdRead.Enabled = True
        Receive("B_readMac", "readenv" & vbLf & "001A2B3C 4D5E" & vbLf & "HDBOX> ")
        ' The readenv line gives twelve hex digits over two words, paired with colons: 001A2B3C
        ' 4D5E becomes 00:1A:2B:3C:4D:5E.
        Assert.AreEqual("00:1A:2B:3C:4D:5E", form.TxtMac.Text)
        ' While the settings are read, the group is locked and the printenv reply goes to TextBox1.
        form.GroupBox8.Enabled = False
        Receive("B_readMac", "printenv ethaddr" & vbLf & "ethaddr=00:11:22:33:44:55" & vbLf & "HDBOX> ")
        Assert.AreEqual("00:11:22:33:44:55", form.TextBox1.Text)
        Assert.AreEqual("00:1A:2B:3C:4D:5E", form.TxtMac.Text)
    End Sub

End Class
