Imports System.IO

''' <summary>Jobs 14 to 18 (Mini/Maxi Defaults tab), 24 (tab switch) and 26 (logo link).</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class DefaultsTests

    ''' <summary>
    ''' Created fresh for each test in Open and released in Close.
    ''' </summary>
    Private box As Box
    Private form As CyroTra.Frmmain

    <SetUp>
    Public Sub Open()
        ' Deleted so that every test starts without a custom file; Edit custom then has to create
        ' it.
        File.Delete(Side("custom_bootargs.txt"))
        box = New Box()
        form = box.Connect()
        ' The Defaults tab, TabPage2, is brought to the front for every test.
        ShowTab(form, form.TabPage2)
    End Sub

    <TearDown>
    Public Sub Close()
        Run(form, "Disconnect")
        form.Dispose()
        box.Dispose()
    End Sub

    ''' <summary>Clicks at a point of a control with the X server's pointer, as a user does.</summary>
    Private Sub ClickAt(ByVal c As Control, ByVal p As Drawing.Point, Optional ByVal click As Boolean = True)
        ' PointToScreen turns the control-relative point into the screen coordinates xdotool uses;
        ' with click False the pointer only moves, which tests hover.
        Dim s As Drawing.Point = c.PointToScreen(p)
        Process.Start("xdotool", "mousemove " & s.X & " " & s.Y & If(click, " click 1", "")).WaitForExit()
    End Sub

    <Test>
    Public Sub Set_defaults_writes_the_boot_menu_with_USB_slots()
        ' RadioButton4 selects entry 2, as the default=2 check below shows.
        form.RadioButton4.Checked = True
        form.TxtMenuTimeout.Text = "3000"
        form.CmdBootdesc.PerformClick()
        ' Counts the set lines and the saveenv line that the job lists in the status box.
        Assert.AreEqual(41, form.TxtStatus1.Lines.Count(Function(l) l.StartsWith("set") Or l = "saveenv"))
        StringAssert.Contains("Done setting default bootdesc_x", Messages.Last())
        StringAssert.Contains("bootdesc_2=USB II", Ask(form, "printenv bootdesc_2"))
        StringAssert.Contains("default=2", Ask(form, "printenv default"))
        StringAssert.Contains("menutimeout=3000", Ask(form, "printenv menutimeout"))
        ' Slot 5 is left undefined by the default menu, and the Custom test writes to it.
        StringAssert.Contains("not defined", Ask(form, "printenv bootdesc_5"))
    End Sub

    <Test>
    Public Sub Custom_sends_the_lines_of_the_custom_file_that_hold_a_value()
        ' The file has a value line with spaces around "=", a line with no "=", and a second value
        ' line. Only the two lines with "=" are sent, with names and values trimmed and the values
        ' wrapped in single quotes.
        File.WriteAllText(Side("custom_bootargs.txt"), "bootdesc_5 = Mine" & vbCrLf & "a note without a value" & vbCrLf & "bootcmd_5=bootm a0040000" & vbCrLf)
        form.ChkCustom.Checked = True
        form.CmdBootdesc.PerformClick()
        Assert.AreEqual({"set bootdesc_5 'Mine'", "set bootcmd_5 'bootm a0040000'"}, form.TxtStatus1.Lines.Where(Function(l) l.StartsWith("set")).ToArray())
        StringAssert.Contains("bootdesc_5=Mine", Ask(form, "printenv bootdesc_5"))
        ' With an empty file the job shows a message and leaves the button enabled again.
        File.WriteAllText(Side("custom_bootargs.txt"), "")
        form.CmdBootdesc.PerformClick()
        StringAssert.Contains("Custom bootargs file is empty", Messages.Last())
        Assert.IsTrue(form.CmdBootdesc.Enabled)
    End Sub

    <Test>
    Public Sub Edit_custom_makes_and_opens_the_custom_file_while_Custom_is_checked()
        ' CmdCustom is only enabled while ChkCustom is checked.
        Assert.IsFalse(form.CmdCustom.Enabled)
        form.ChkCustom.Checked = True
        ' Mono here has no desktop opener, so the open itself fails with its own error.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() form.CmdCustom.PerformClick())
        Assert.AreEqual("", File.ReadAllText(Side("custom_bootargs.txt")))
        form.ChkCustom.Checked = False
        Assert.IsFalse(form.CmdCustom.Enabled)
    End Sub

    <Test>
    Public Sub Save_bootargs_writes_the_box_environment_for_Custom()
        ' The old content is replaced, and every saved line is name=value, the form Custom sends.
        File.WriteAllText(Side("custom_bootargs.txt"), "old")
        form.CmdSaveBootargs.PerformClick()
        Dim saved() As String = File.ReadAllLines(Side("custom_bootargs.txt"))
        CollectionAssert.Contains(saved, "bootcmd=bootm a0040000")
        CollectionAssert.Contains(saved, "ethaddr=00:1A:2B:3C:4D:5E")
        Assert.IsTrue(saved.All(Function(l) l.Contains("=")))
    End Sub

    <Test>
    Public Sub Set_boot_default_saves_the_chosen_entry()
        form.RadioButton3.Checked = True
        ' The click returns only after the job has finished.
        form.CmdDefault.PerformClick()
        ' The job ends once saveenv has answered, not on the prompt before it.
        StringAssert.Contains("Saving Environment", form.TxtSerial.Text)
        StringAssert.Contains("default=1", Ask(form, "printenv default"))
        ' The three groups are enabled again once the job ends.
        Assert.IsTrue(form.GroupBox8.Enabled And form.GroupBox10.Enabled And form.GroupBox14.Enabled)
        form.RadioButton2.Checked = True
        form.CmdDefault.PerformClick()
        ' RadioButton3 saves default=1 and RadioButton2 saves default=9, which the status names E2
        ' Flash boot.
        StringAssert.Contains("default=9", Ask(form, "printenv default"))
        StringAssert.Contains("Set boot default to E2 Flash boot", form.TxtStatus1.Text)
    End Sub

    <Test>
    Public Sub Menu_timeout_is_set_and_saved()
        form.TxtMenuTimeout.Text = "1500"
        form.CmdSetBoottimeout.PerformClick()
        StringAssert.Contains("Saving Environment", form.TxtSerial.Text)
        StringAssert.Contains("menutimeout=1500", Ask(form, "printenv menutimeout"))
    End Sub

    <Test>
    Public Sub Menu_timeout_takes_digits_only()
        ' Digits and backspace (character 8) pass; a letter, minus and space are marked Handled,
        ' which rejects them. The key's code labels a failing assertion.
        For Each key As Char In {"7"c, "0"c, ChrW(8), "a"c, "-"c, " "c}
            Dim press As New KeyPressEventArgs(key)
            Run(form, "TxtMenuTimeout_KeyPress", form.TxtMenuTimeout, press)
            Assert.AreEqual(Not (Char.IsDigit(key) Or key = ChrW(8)), press.Handled, AscW(key).ToString())
        Next
    End Sub

    <Test>
    Public Sub IP_adres_drops_leading_zeros_and_leaves_a_MAC()
        ' Leading zeros are dropped from each octet, with "000" becoming "0"; a colon-separated
        ' MAC comes back unchanged.
        Assert.AreEqual("192.168.1.10", Run(form, "IP_adres", "192.168.001.010"))
        Assert.AreEqual("10.0.0.1", Run(form, "IP_adres", "010.000.000.001"))
        Assert.AreEqual("00:1A:2B:3C:4D:5E", Run(form, "IP_adres", "00:1A:2B:3C:4D:5E"))
    End Sub

    <Test>
    Public Sub Tab_clicks_choose_the_flash_button_and_group()
        ' Tab 7 should make the flash button read "Flash Orig." and tab 6 "Flash E2"; each tab is
        ' clicked at the middle of its header rectangle.
        For Each t As KeyValuePair(Of Integer, String) In {New KeyValuePair(Of Integer, String)(7, "Flash Orig."), New KeyValuePair(Of Integer, String)(6, "Flash E2")}
            Dim tab As Drawing.Rectangle = form.TabControl1.GetTabRect(t.Key)
            ClickAt(form.TabControl1, New Drawing.Point(tab.X + tab.Width \ 2, tab.Y + tab.Height \ 2))
            Pump(Function() form.CmdFullO.Text = t.Value)
        Next
        ' A click near the left end of the tab strip picks a tab that disables both groups, and
        ' the button keeps the text the previous tab gave it.
        ClickAt(form.TabControl1, New Drawing.Point(10, 10))
        Pump(Function() Not form.GroupBox10.Enabled And Not form.GroupBox14.Enabled)
        Assert.AreEqual("Flash E2", form.CmdFullO.Text)
    End Sub

    <Test>
    Public Sub Logo_shows_a_hand_on_hover_and_opens_the_forum_on_a_click()
        ' Hovering over the logo sets the form's cursor to Hand, and moving over the tab control
        ' sets it back to Default.
        ClickAt(form.PictureBox1, New Drawing.Point(100, 40), click:=False)
        Pump(Function() form.Cursor Is Cursors.Hand)
        ClickAt(form.TabControl1, New Drawing.Point(300, 200), click:=False)
        Pump(Function() form.Cursor Is Cursors.Default)
        ' Run invokes the handler by reflection, so the failed open comes back wrapped in
        ' TargetInvocationException, and the inner Win32Exception is the failure itself.
        Dim opening As Exception = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Run(form, "PictureBox1_Click", form.PictureBox1, EventArgs.Empty)).InnerException
        Assert.IsInstanceOf(Of ComponentModel.Win32Exception)(opening)
    End Sub

End Class
