Imports System.IO

''' <summary>Job 25: the Reseller-id tab.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ResellerTests

    Private box As Box
    Private form As CyroTra.Frmmain

    <SetUp>
    Public Sub Open()
        ' Each line is a name followed by two eight-digit hex ids, and the name may hold spaces.
        ' The blank line is skipped, which leaves the two entries counted below.
        File.WriteAllLines(Side("resellers.txt"), {"First reseller 12345678 9ABCDEF0", "", "Other  0A0B0C0D 01020304"})
        box = New Box()
        form = box.Connect()
        ShowTab(form, form.TabPage8)
    End Sub

    <TearDown>
    Public Sub Close()
        Run(form, "Disconnect")
        form.Dispose()
        box.Dispose()
        ' The file is removed so no other fixture finds it beside the program.
        File.Delete(Side("resellers.txt"))
    End Sub

    <Test>
    Public Sub A_reseller_id_is_chosen_or_typed_and_written_to_flash()
        Assert.AreEqual(2, form.CmbReseller.Items.Count)
        form.CmbReseller.SelectedIndex = 0
        Assert.AreEqual({"12345678", "9ABCDEF0"}, {form.TxtReseller.Text, form.TxtLoader.Text})
        form.CmdSetreseller.PerformClick()
        ' The written ids are read back from the box into the current-value boxes, so the wait
        ' ends when the read-back shows the new reseller id.
        Pump(Function() form.TxtCReseller.Text = "12345678")
        Assert.AreEqual("9ABCDEF0", form.TxtCLoader.Text)
        StringAssert.Contains("Done", form.TxtStatus13.Text)

        ' The loader id can be typed only in manual mode.
        Assert.IsTrue(form.TxtLoader.ReadOnly)
        form.ChkManual.Checked = True
        Assert.IsFalse(form.TxtLoader.ReadOnly)
        form.TxtReseller.Text = "deadbeef"
        form.TxtLoader.Text = "00000001"
        form.CmdSetreseller.PerformClick()
        ' The id typed in lower case is read back in upper case.
        Pump(Function() form.TxtCReseller.Text = "DEADBEEF")
        Assert.AreEqual("00000001", form.TxtCLoader.Text)
        ' The rest of the sector is kept.
        StringAssert.Contains("a0020008: ffffffff", Ask(form, "md.l a0020008 1"))
    End Sub

    <Test>
    Public Sub A_malformed_reseller_id_is_refused()
        form.ChkManual.Checked = True
        ' This id has seven digits, one short of the eight an id needs.
        form.TxtReseller.Text = "1234567"
        form.TxtLoader.Text = "9ABCDEF0"
        form.TxtSerial.Text = ""
        form.CmdSetreseller.PerformClick()
        StringAssert.Contains("Please check the reseller-id", Messages.Last())
        ' Nothing reaches the console, and the current id stays FFFFFFFF.
        Assert.AreEqual("", form.TxtSerial.Text)
        Assert.AreEqual("FFFFFFFF", form.TxtCReseller.Text)
    End Sub

End Class
