Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>Jobs 13 and 19 to 23: the TFTP (or USB) installs against the stand-in box.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class InstallTests

    ''' <summary>
    ''' Both fields are set by Connect and cleared after each test; a test that only calls Start
    ''' leaves box as Nothing.
    ''' </summary>
    Private box As Box
    Private form As CyroTra.Frmmain
    ''' <summary>
    ''' Shared temp folder for the image files that are picked by path rather than found beside the
    ''' program; MakeFiles fills it once per fixture.
    ''' </summary>
    Private Shared ReadOnly Images As String = Path.Combine(Path.GetTempPath(), "cyrotra-images")

    ''' <summary>Random install files of the sizes the program checks, beside the program and in Images.</summary>
    <OneTimeSetUp>
    Public Sub MakeFiles()
        Directory.CreateDirectory(Images)
        ' A fixed seed gives the same bytes, and so the same CRCs, on every run. Each size is the
        ' flash length later given to the box's crc command: 65313 is 0xFF21, 327680 is 0x50000,
        ' 589824 is 0x90000, 30408704 is 0x1D00000 and 33292288 is 0x1FC0000.
        Dim random As New Random(7)
        For Each f As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {
                {Side("ubootflasherMini.app"), 65313}, {Side("uflasherHDbox.app"), 327680}, {Side("ubootflasherOrg.app"), 589824},
                {Side("urecoverAT_700.app"), 30408704}, {Path.Combine(Images, "e2.img"), 33292288}, {Path.Combine(Images, "orig.img"), 30408704}}
            ' VB arrays take the upper bound, so f.Value - 1 gives exactly f.Value bytes.
            Dim data(f.Value - 1) As Byte
            random.NextBytes(data)
            File.WriteAllBytes(f.Key, data)
        Next
    End Sub

    <TearDown>
    Public Sub Close()
        If form IsNot Nothing Then
            ' The form's own Disconnect runs before disposal, so its connection to the box is
            ' ended before the next test connects again.
            Run(form, "Disconnect")
            form.Dispose()
            form = Nothing
        End If
        ' The box is disposed even when no form was made. Both fields go back to Nothing so a
        ' later test cannot touch a disposed object.
        If box IsNot Nothing Then box.Dispose()
        box = Nothing
    End Sub

    ''' <summary>The box's own CRC of a flash range, once it is back at its prompt.</summary>
    Private Function FlashCrc(ByVal address As String, ByVal length As String) As String
        ' An install can leave the box running its image rather than sitting at the prompt. A
        ' reset, the autoboot notice and an empty line bring it back before the crc command is
        ' sent.
        If Not form.Prompt() Then
            form.TxtSerial.Text = ""
            Run(form, "Serial_Write", "reset" & vbLf)
            Pump(Function() form.TxtSerial.Text.Contains("autoboot"))
            Ask(form, "")
        End If
        Dim reply As String = Ask(form, "crc " & address & " " & length)
        ' Mid is 1-based and the value starts four characters after the arrow, past "==>" and a
        ' space. A reply ending "==> cbf43926" gives "CBF43926", upper-cased to match GetCRC32. If
        ' the arrow is absent, InStr gives 0 and the text from the fourth character comes back, so
        ' the comparison fails.
        Return Mid(reply, InStr(reply, "==>") + 4, 8).ToUpper
    End Function

    Private Sub Connect(Optional ByVal mode As String = "maxi", Optional ByVal serial As Boolean = False)
        ' Each test gets its own Box, and its Connect returns the form already attached to it.
        box = New Box(mode, serial)
        form = box.Connect()
    End Sub

    <Test>
    Public Sub Recovery_flashes_the_builtin_image_over_TFTP()
        Connect()
        ShowTab(form, form.CmdSelRecoveryImage)
        form.CmdInstall.PerformClick()
        ' Carriage returns are dropped so the ending matches whether the status box uses CRLF or
        ' LF.
        StringAssert.EndsWith("Recovery image installed" & vbLf, form.TxtStatus.Text.Replace(vbCr, ""))
        StringAssert.Contains("CRC check OK", form.TxtStatus.Text)
        ' 0x1D00000 is 30408704, the size of urecoverAT_700.app, so the box's CRC covers exactly
        ' the flashed file.
        Assert.AreEqual(form.GetCRC32(Side("urecoverAT_700.app")), FlashCrc("a0300000", "1d00000"))
        ' The boot command must end at the same address the image was written to.
        StringAssert.Contains("bootcmd_0=run hwnfconf;run ipconf; run bootargs_0;bootm a0300000", Ask(form, "printenv bootcmd_0"))
    End Sub

    <Test>
    Public Sub Recovery_from_USB_stops_before_erasing_when_the_CRC_differs()
        Connect()
        ' This zero-filled file has the recovery size, so only its content differs from the file
        ' beside the program.
        File.WriteAllBytes(Path.Combine(box.Usb, "urecoverAT_700.app"), New Byte(30408703) {})
        ' Four known bytes are put in RAM and copied into flash at a0300000. This gives the range
        ' a CRC of its own to compare after the refused install.
        Ask(form, "mw.l a4000000 12345678")
        Ask(form, "cp.b a4000000 a0300000 4")
        Dim before As String = FlashCrc("a0300000", "1d00000")
        form.ChkUSBrecovery.Checked = True
        StringAssert.Contains("urecoverAT_700.app", form.Label29.Text)
        ShowTab(form, form.CmdSelRecoveryImage)
        form.CmdInstall.PerformClick()
        StringAssert.Contains("CRC check Failed", form.TxtStatus.Text)
        StringAssert.DoesNotContain("Erase", form.TxtStatus.Text)
        ' An unchanged CRC shows the range was neither erased nor written.
        Assert.AreEqual(before, FlashCrc("a0300000", "1d00000"))
    End Sub

    <Test>
    Public Sub Mini_uboot_is_written_at_a0030000_and_set_active()
        Connect()
        ' The Mini tab opens once another job has run.
        ShowTab(form, form.TabPage2)
        form.CmdSetBoottimeout.PerformClick()
        ' A box without an address of its own yet gets one before the ping.
        Ask(form, "setenv ipaddr")
        ShowTab(form, form.TabPage3)
        form.CmdMiniInstall.PerformClick()
        StringAssert.EndsWith("End installing Mini U-boot" & vbLf, form.TxtStatus2.Text.Replace(vbCr, ""))
        StringAssert.Contains("CRC check OK", form.TxtStatus2.Text)
        ' 0xFF21 is 65313, the Mini flasher's size.
        Assert.AreEqual(form.GetCRC32(Side("ubootflasherMini.app")), FlashCrc("a0030000", "ff21"))
        StringAssert.Contains("bootcmd=bootm a0030000", Ask(form, "printenv bootcmd"))
        ' The range a0030000 to a003ffff is 0x10000 bytes, one sector, which is large enough for
        ' the 65313-byte file; protecting it reports that single sector.
        StringAssert.Contains("Protected 1 sectors", Ask(form, "protect on a0030000 a003ffff"))
    End Sub

    <Test>
    Public Sub An_upload_from_a_port_below_1024_is_restarted()
        Connect()
        ShowTab(form, form.TabPage2)
        form.CmdSetBoottimeout.PerformClick()
        ' TFTP requests from a privileged port, as some boxes send, keep coming while the upload runs.
        Dim sending As Boolean = True
        ' The sender runs on its own thread because the click below holds the test thread until
        ' the install has ended.
        Dim sender As New Threading.Thread(Sub()
                                               Using low As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1000))
                                                   Do While sending
                                                       ' Every 5 ms a request goes to port 69 from local
                                                       ' port 1000, so some requests arrive while the
                                                       ' upload is under way.
                                                       low.Send({0, 1, 120, 0, 111, 99, 116, 101, 116, 0}, 10, "127.0.0.1", 69)
                                                       Threading.Thread.Sleep(5)
                                                   Loop
                                               End Using
                                           End Sub)
        sender.Start()
        ShowTab(form, form.TabPage3)
        form.CmdMiniInstall.PerformClick()
        ' Clearing the flag ends the loop, and Join waits for the socket to be closed before the
        ' results are checked.
        sending = False
        sender.Join()
        ' The text is matched as the program writes it, spelling and double space included.
        StringAssert.Contains("Restart upload, port number to low:  1000", form.TxtStatus.Text)
        StringAssert.EndsWith("End installing Mini U-boot" & vbLf, form.TxtStatus2.Text.Replace(vbCr, ""))
        Assert.AreEqual(form.GetCRC32(Side("ubootflasherMini.app")), FlashCrc("a0030000", "ff21"))
    End Sub

    <Test>
    Public Sub TFTP_source_ports_are_read_whole()
        Connect()
        ' &H8D0B is 36107. A port read as one byte would come out as 11 (0x0B), and one read as a
        ' signed 16-bit value would be negative, so only the whole value passes.
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, &H8D0B))
            peer.Send({0, 4, 0, 0}, 4, "127.0.0.1", 69)
        End Using
        ' Pumping lets the form's listener see the packet; the wait ends once the listener has
        ' stored the source port.
        Pump(Function() CInt(Field(form, "SrcP")) = &H8D0B)
        Assert.AreEqual(69, CInt(Field(form, "DstP")))
    End Sub

    <Test>
    Public Sub Maxi_uboot_flasher_runs_from_RAM_in_512_byte_blocks()
        Connect()
        ' With 512-byte blocks the 327680-byte flasher takes 327680 / 512 = 640 blocks, the total
        ' the progress label shows.
        form.Chk512.Checked = True
        ShowTab(form, form.TabPage4)
        form.CmdMaxiInstall.PerformClick()
        StringAssert.EndsWith("End installing Maxi U-boot" & vbLf, form.TxtStatus3.Text.Replace(vbCr, ""))
        StringAssert.Contains("CRC check OK", form.TxtStatus3.Text)
        StringAssert.Contains("/ 640 ", form.Label17.Text)
        Assert.AreEqual(form.GetCRC32(Side("uflasherHDbox.app")), FlashCrc("a0000000", "50000"))
    End Sub

    <Test>
    Public Sub Maxi_uboot_flasher_loads_from_the_USB_stick()
        Connect()
        form.ChkUSBmaxi.Checked = True
        ShowTab(form, form.TabPage4)
        ' A stick without the file ends the load on the prompt, and the install with a message.
        form.CmdMaxiInstall.PerformClick()
        ' The last message box closed holds the failure text.
        StringAssert.Contains("Upload Failed", Messages.Last())
        ' The same form is used again once the file is on the stick.
        File.Copy(Side("uflasherHDbox.app"), Path.Combine(box.Usb, "uflasherHDbox.app"))
        form.CmdMaxiInstall.PerformClick()
        StringAssert.Contains("CRC check OK", form.TxtStatus3.Text)
        StringAssert.EndsWith("End installing Maxi U-boot" & vbLf, form.TxtStatus3.Text.Replace(vbCr, ""))
        Assert.AreEqual(form.GetCRC32(Side("uflasherHDbox.app")), FlashCrc("a0000000", "50000"))
    End Sub

    <Test>
    Public Sub Original_uboot_flasher_runs_on_the_original_uboot()
        ' This job needs the box started as "orig" with its serial link.
        Connect("orig", serial:=True)
        ShowTab(form, form.TabPage5)
        form.CmdUrecover.PerformClick()
        StringAssert.EndsWith("End installing Original U-boot 1.1.2" & vbLf, form.TxtStatus4.Text.Replace(vbCr, ""))
        StringAssert.Contains("CRC check OK", form.TxtStatus4.Text)
        Assert.AreEqual(form.GetCRC32(Side("ubootflasherOrg.app")), FlashCrc("a0000000", "90000"))
    End Sub

    Private Sub Flash(ByVal tab As Integer, ByVal image As String)
        ' Setting the tab does not raise Click, so the tab's Click handler is called through
        ' reflection before the file is given. Tab 6 takes the image in TxtFullO; any other tab
        ' takes it in TxtFullO1.
        ShowTab(form, form.TabControl1.TabPages(tab))
        Run(form, "TabControl1_Click", form.TabControl1, EventArgs.Empty)
        If tab = 6 Then form.TxtFullO.Text = image Else form.TxtFullO1.Text = image
        form.CmdFullO.PerformClick()
    End Sub

    <Test>
    Public Sub E2_image_is_flashed_at_a0040000()
        Connect()
        Flash(6, Path.Combine(Images, "e2.img"))
        StringAssert.Contains("CRC check OK", form.TxtStatus11.Text)
        StringAssert.EndsWith("Done" & vbLf, form.TxtStatus11.Text.Replace(vbCr, ""))
        StringAssert.Contains("Enigma2 Image installed.", Messages.Last())
        ' 0x1FC0000 is 33292288, the size of e2.img.
        Assert.AreEqual(form.GetCRC32(Path.Combine(Images, "e2.img")), FlashCrc("a0040000", "1fc0000"))
        ' Each image sets its own value of default: 9 after the Enigma2 image and 0 after the
        ' original image below.
        StringAssert.Contains("default=9", Ask(form, "printenv default"))
    End Sub

    <Test>
    Public Sub Original_image_is_flashed_at_a0300000()
        Connect()
        Flash(7, Path.Combine(Images, "orig.img"))
        StringAssert.Contains("CRC check OK", form.TxtStatus12.Text)
        StringAssert.Contains("Original Image installed.", Messages.Last())
        Assert.AreEqual(form.GetCRC32(Path.Combine(Images, "orig.img")), FlashCrc("a0300000", "1d00000"))
        StringAssert.Contains("default=0", Ask(form, "printenv default"))
    End Sub

    <Test>
    Public Sub An_install_cut_off_from_the_box_is_not_reported_as_installed()
        Connect()
        ' As when the TFTP server could not start.
        SetField(form, "b_Connected", False)
        Flash(6, Path.Combine(Images, "e2.img"))
        ' The run must end with the not-installed message and the abort line rather than a
        ' success.
        StringAssert.Contains("Enigma2 Image not installed", Messages.Last())
        StringAssert.EndsWith("Install aborted" & vbLf, form.TxtStatus11.Text.Replace(vbCr, ""))
    End Sub

    ''' <summary>
    ''' Fetches fileMini as the box's TFTP client does, but answers the first full block 2 with ack 1
    ''' again and holds back its ack of the block sent again for a second. Gives the blocks got as
    ''' "number:length", with "early" where a block came before that ack.
    ''' </summary>
    Private Shared Function Fetch() As List(Of String)
        Dim got As New List(Of String)
        ' Port 0 lets the system pick a free local port for this client.
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            ' A silent server raises a SocketException after three seconds, which ends the fetch
            ' with the blocks received so far.
            peer.Client.ReceiveTimeout = 3000
            ' The request goes to port 69. The data then comes from whatever port the server
            ' answers on; Receive stores that port in from, and the acks go back to it.
            peer.Send({0, 1, 102, 0, 111, 99, 116, 101, 116, 0}, 10, "127.0.0.1", 69)
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim length As Integer = 512
            Try
                ' A block shorter than 512 bytes is the last one, so the loop ends after it.
                Do While length = 512
                    Dim data() As Byte = peer.Receive(from)
                    ' The block number is the big-endian pair after the two-byte opcode, and the
                    ' payload follows the four-byte header.
                    Dim block As Integer = data(2) * 256 + data(3)
                    length = data.Length - 4
                    got.Add(block & ":" & length)
                    ' The count includes the entry just added, so it is 1 on the first block 2 and
                    ' 2 on its resend.
                    Dim copies As Integer = got.FindAll(Function(g) g = "2:512").Count
                    ' The first full block 2 is answered with ack 1, so a server that waits for
                    ' its own ack must send block 2 again.
                    If block = 2 And copies = 1 Then block = 1
                    ' For the resend, Poll waits up to one second (1000000 microseconds) before
                    ' the ack is sent; any datagram arriving in that time is recorded as early.
                    If block = 2 And copies = 2 AndAlso peer.Client.Poll(1000000, SelectMode.SelectRead) Then got.Add("early")
                    ' The block number fits in one byte here, since the test files have at most
                    ' three blocks.
                    peer.Send({0, 4, 0, CByte(block)}, 4, from)
                Loop
            Catch ex As SocketException
            End Try
        End Using
        Return got
    End Function

    <Test>
    Public Sub TFTP_blocks_wait_for_their_own_ack_and_a_full_last_block_is_followed_by_an_empty_one()
        Connect()
        Dim blocks As String = Path.Combine(Images, "blocks.bin")
        ' With b_miniInstall set, the form's TFTP server hands out fileMini, which is pointed here
        ' at a test file.
        SetField(form, "b_miniInstall", True)
        SetField(form, "fileMini", blocks)
        ' Both sizes are exact multiples of 512, so each transfer must end with an empty block.
        For Each size As Integer In {512, 1024}
            File.WriteAllBytes(blocks, New Byte(size - 1) {})
            Dim got As List(Of String) = Nothing
            ' Fetch blocks on socket receives, so it runs on its own thread while the test thread
            ' pumps the form's messages until it ends.
            Dim client As New Threading.Thread(Sub() got = Fetch())
            client.Start()
            Pump(Function() Not client.IsAlive)
            ' 512 bytes give one full block and then an empty block 2. 1024 bytes give blocks 1
            ' and 2, block 2 again after the repeated ack 1, then an empty block 3, with no
            ' "early" entry. The joined list serves as the failure text.
            Assert.AreEqual(If(size = 512, {"1:512", "2:0"}, {"1:512", "2:512", "2:512", "3:0"}), got.ToArray(), String.Join(" ", got))
        Next
    End Sub

    <Test>
    Public Sub Wrong_size_images_are_refused_before_anything_is_sent()
        Connect()
        Dim odd As String = Path.Combine(Images, "odd.img")
        ' 1024 bytes match neither image size.
        File.WriteAllBytes(odd, New Byte(1023) {})
        ' Messages from connecting are dropped so only the two refusals are counted.
        Messages.Clear()
        Flash(6, odd)
        StringAssert.Contains("Wrong filesize !  Install aborted", form.TxtStatus11.Text)
        Flash(7, odd)
        StringAssert.Contains("Wrong filesize !  Install aborted", form.TxtStatus12.Text)
        Assert.AreEqual("", form.TxtSerial.Text)
        ' Each refusal also opens one message box, worded in lower case.
        Assert.AreEqual(2, Messages.Where(Function(m) m.Contains("wrong filesize")).Count())
    End Sub

    <Test>
    Public Sub Maxi_file_with_another_CRC_only_warns_once()
        ' Start alone is enough here, with no box attached.
        form = Start()
        Assert.IsFalse(form.Check_Maxi_file(Side("uflasherHDbox.app")))
        ' The second call with the same file still returns False but adds no message, so the
        ' warning is shown once.
        Assert.IsFalse(form.Check_Maxi_file(Side("uflasherHDbox.app")))
        Assert.AreEqual(1, Messages.Count)
        StringAssert.Contains("file change detected", Messages(0))
        Assert.IsTrue(form.Check_Maxi_file(Side("ubootflasherOrg.app")))
    End Sub

End Class
