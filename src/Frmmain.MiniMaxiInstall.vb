' Drives a U-Boot console over the serial link to install one of two boot images, each as a chain
' of steps gated by the shared Stap flags. Each step clears TxtSerial, sends a command with
' Serial_Write, pumps messages with Application.DoEvents until Prompt() returns True, then looks
' for an expected reply in TxtSerial.Text. The mini path checks the network, loads an image by
' TFTP, verifies its CRC, rewrites a protected flash range, verifies it again and sets bootcmd.
' The maxi path loads its image by TFTP or from USB, verifies its CRC and runs it with bootm. Both
' handlers leave through a label that restores the controls and re-arms Stap(0).
Imports System.IO.Ports
Imports System.Threading

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdMiniInstall As System.Windows.Forms.Button
    Friend WithEvents TxtStatus2 As System.Windows.Forms.RichTextBox
    Friend WithEvents CmdMaxiInstall As System.Windows.Forms.Button
    Friend WithEvents TxtStatus3 As System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Only IsOpen is read in this file; it guards the Ctrl-C (Chr(3)) sent when an upload is
    ''' restarted.
    ''' </summary>
    Private WithEvents Serial As New SerialPort
    ''' <summary>
    ''' Read at both exit labels: only when set are b_wait_ping cleared and Stap(0) re-armed.
    ''' Without it a later mini click skips every step and reports the install aborted, while a maxi
    ''' click goes ahead only if the USB box or b_AT700_org moves it to Stap(1).
    ''' </summary>
    Private B_Connect As Boolean
    ''' <summary>
    ''' Part of every step's condition in both handlers, so a False value before the last step leads
    ''' to the aborted message rather than a partial success.
    ''' </summary>
    Private b_Connected As Boolean
    Private b_installing As Boolean
    ''' <summary>
    ''' Holds the 8 hex digits parsed from the latest crc reply, upper-cased before being compared
    ''' with CRC32.
    ''' </summary>
    Private crc As String
    ''' <summary>
    ''' In the mini path it marks a passed ping; in the maxi path it marks that the addresses are
    ''' set, which lets the ping block run next in the same click.
    ''' </summary>
    Private b_wait_ping As Boolean
    ''' <summary>
    ''' These are the step flags. Each block below runs only while its own flag is set, then clears
    ''' it and sets the next one. The exit paths clear indexes 0 to 20, so the array has 21 entries.
    ''' If a block's condition fails, every later step is skipped too.
    ''' </summary>
    Private Stap(20) As Boolean
    ''' <summary>
    ''' Short alias for the platform newline, used when appending status text.
    ''' </summary>
    Private Const n As String = vbNewLine
    ''' <summary>
    ''' True only while the matching install handler runs; each handler clears its own flag at its
    ''' exit label.
    ''' </summary>
    Private b_miniInstall As Boolean
    Private b_maxiInstall As Boolean
    ''' <summary>
    ''' When set, the maxi install writes only serverip and ipaddr, skips saveenv and skips the
    ''' ping.
    ''' </summary>
    Private b_AT700_org As Boolean
    ''' <summary>
    ''' Last SrcP value that caused an upload restart. A restart needs SrcP between 1 and 1023 and
    ''' different from this, so SrcP = 512 restarts once, sets this to 512, and later passes with
    ''' the same value do not restart again.
    ''' </summary>
    Private old_SrcP As Integer

    ''' <summary>
    ''' Runs the whole mini install inside one click; every GoTo EndMiniInstall is an early exit,
    ''' and all paths, success included, pass through the cleanup at that label.
    ''' </summary>
    Private Sub CmdMiniInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdMiniInstall.Click
        Dim x, i, y As Integer
        Dim output As MsgBoxResult

        b_miniInstall = True

        ' The controls stay disabled for the whole run because Application.DoEvents in the wait
        ' loops would otherwise let a second click start another install on the same console.
        CmdMiniInstall.Enabled = False
        GroupBox2.Enabled = False
        GroupBox3.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        GroupBox17.Enabled = False

        b_start_transfer = True
        TxtStatus2.Text = ""
        ' Clearing the console text means the Contains checks below see only replies to commands
        ' sent in this run.
        TxtSerial.Text = ""

        ' The ping runs first, once the box has its own and the server's address. b_wait_ping
        ' records success, so the address setup below runs in the same click.
        If b_wait_ping = False And Stap(0) And b_Connected = True Then
            TxtStatus2.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
            ' The addresses are set on the same line as the ping so it uses the current text box
            ' values; they are set again and saved with saveenv only after the ping succeeds.
            Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & ";ping " & TxtServerip.Text & vbLf)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            TxtStatus2.AppendText(vbTab & "Done" & vbNewLine)

            ' A failed ping leaves b_wait_ping False, so the next click pings again before
            ' touching the settings.
            If TxtSerial.Text.Contains("is alive") = False Then
                TxtStatus2.AppendText("Ping to serverIP (PC) Failed !!!" & vbNewLine)
                MsgBox("Ping to serverIP (PC) Failed !!!" + vbNewLine + vbNewLine + "Please check your network", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMiniInstall
            End If
            b_wait_ping = True
            TxtStatus2.AppendText("Host is alive" & vbNewLine)
        End If

        If b_wait_ping = True And Stap(0) And b_Connected = True Then
            TxtSerial.Text = ""

            TxtStatus2.AppendText("Set IP-adress and serverIP...")
            Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
            ' The pause lets the console start replying before Prompt() is first polled.
            Thread.Sleep(200)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop

            TxtSerial.Text = ""
            ' saveenv stores the network settings in the board environment; Stap moves on to 1
            ' only after its prompt returns.
            Serial_Write("saveenv" & vbLf)
            Thread.Sleep(100)

            TxtStatus2.AppendText(vbTab & "Done" & vbNewLine)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(0) = False
            Stap(1) = True
        End If

        ' The Do loop normally runs once and ends at Exit Do. The GoTo B_G1 inside jumps to its
        ' Loop statement instead, which repeats the pass with Stap(1) set again and so resends the
        ' tftp command.
        Do
            If Stap(1) And Prompt() And b_Connected = True Then
                TxtStatus2.AppendText("Uploading image...")
                TxtSerial.Text = ""
                b_installing = True

                Serial_Write("tftp a4000000 ubootflasher" & vbLf)

                Do Until Prompt()

                    Application.DoEvents()

                    If SrcP < 1024 And SrcP > 0 And SrcP <> old_SrcP Then
                        old_SrcP = SrcP
                        Debug.Print("Restart upload, port number to low: " & Str(SrcP))
                        Debug_log("Restart upload, port number to low: " & Str(SrcP))
                        ' On restart the running transfer is interrupted with Ctrl-C and the
                        ' prompt awaited, so the console is idle when the tftp command is sent
                        ' again.
                        TxtStatus.AppendText(vbTab & vbTab & "Aborted !!!" & vbNewLine)
                        TxtStatus.AppendText("Restart upload, port number to low: " & Str(SrcP) & n)
                        Stap(3) = False
                        Stap(4) = False
                        Stap(1) = True
                        If Serial.IsOpen Then Serial_Write(Chr(3) & vbLf)
                        Do Until Prompt() = True
                            Application.DoEvents()
                        Loop
                        GoTo B_G1
                    End If

                Loop
                Stap(1) = False
                Stap(2) = True
                TxtStatus2.AppendText(vbTab & vbTab & "Done" & vbNewLine)
            End If
            Exit Do
B_G1:
        Loop

        ' Checks the RAM copy with length ff21 before any flash is touched; the same length is
        ' copied at step 6 and read back at step 7, so both sums are compared with the same CRC32.
        If Stap(2) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""

            Serial_Write("crc a4000000 ff21" & vbLf)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop

            Stap(2) = False
            Stap(3) = True
            TxtStatus2.AppendText(vbTab & vbTab & "Done" & vbNewLine)
        End If

        ' If the reply lacks this header, Stap(3) stays set, every later step is skipped and the
        ' install is reported aborted.
        If Stap(3) And TxtSerial.Text.Contains("CRC32 for a4000000 ...") And b_Connected = True Then
            ' InStr gives the 1-based position of '==>', and adding 4 skips the arrow and the
            ' space after it; a reply ending '==> 1a2b3c4d' yields '1A2B3C4D'.
            crc = Mid(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " & crc)
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus2.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus2.AppendText("CRC check Failed !!!" & vbNewLine)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMiniInstall
            End If
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(3) = False
            Stap(4) = True
        End If

        If Stap(4) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("protect off...")
            TxtSerial.Text = ""

            ' The range must be unprotected before erase and cp.b can change it; unless the reply
            ' reports exactly one sector, the install stops before erasing.
            Serial_Write("protect off a0030000 A003FFFF" & vbLf)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            TxtStatus2.AppendText(vbTab & vbTab & "Done" & vbNewLine)

            If TxtSerial.Text.Contains("Un-Protected 1 sectors") = False Then
                TxtStatus2.AppendText("Un-Protected 1 sectors Failed !!!" & vbNewLine)
                MsgBox("Un-Protected 1 sectors Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMiniInstall
            Else
                TxtStatus2.AppendText("Un-Protected 1 sectors" & vbNewLine)
            End If
            Stap(4) = False
            Stap(5) = True
        End If

        If Stap(5) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("Erase data")
            TxtSerial.Text = ""

            Serial_Write("erase a0030000 A003FFFF" & vbLf)
            ' Each pass prints a dot and sleeps 200 ms; the counter resets after passing 120, so a
            ' new line starts every 121 dots.
            y = 0
            Do Until Prompt()
                y += 1
                Application.DoEvents()
                TxtStatus2.AppendText(".")
                If y > 120 Then
                    y = 0
                    TxtStatus2.AppendText(n)
                End If
                Thread.Sleep(200)
            Loop

            Stap(5) = False
            Stap(6) = True

            TxtStatus2.AppendText("Done" & vbNewLine)
        End If

        If Stap(6) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("Write data")
            TxtSerial.Text = ""

            ' Copies ff21 bytes from the RAM load address into the range just erased.
            Serial_Write("cp.b a4000000 a0030000 FF21" & vbLf)
            x = 0
            Do Until Prompt()
                x += 1
                Application.DoEvents()
                TxtStatus2.AppendText(".")
                If x > 120 Then
                    x = 0
                    TxtStatus2.AppendText(n)
                End If
                Thread.Sleep(200)
            Loop
            Stap(6) = False
            Stap(7) = True

            TxtStatus2.AppendText("Done" & vbNewLine)
        End If

        If Stap(7) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""

            ' Reads back the flash copy over the same length, so a match shows the written bytes
            ' equal the RAM copy that passed the first check.
            Serial_Write("crc a0030000 FF21" & vbLf)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(7) = False
            Stap(8) = True
            TxtStatus2.AppendText(vbTab & vbTab & "Done" & vbNewLine)
        End If

        ' A mismatch here ends the install before protect on and the bootcmd choice.
        If Stap(8) And TxtSerial.Text.Contains("CRC32 for a0030000 ...") And b_Connected = True Then
            crc = Mid(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " & crc)
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus2.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus2.AppendText("CRC check Failed !!!" & vbNewLine)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMiniInstall
            End If
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(8) = False
            Stap(9) = True
        End If

        ' Stap(10), set only after this re-protect finishes, is the flag the success branch below
        ' needs.
        If Stap(9) And Prompt() And b_Connected = True Then
            TxtStatus2.AppendText("protect on...")
            TxtSerial.Text = ""

            Serial_Write("protect on a0030000 A003FFFF" & vbLf)
            Do Until Prompt()
                Application.DoEvents()
            Loop
            TxtStatus2.AppendText(vbTab & vbTab & "Done" & vbNewLine)
            Stap(9) = False
            Stap(10) = True
        End If

        ' Any skipped step lands here; the explicit failures above have already jumped past this
        ' check.
        If Not Stap(10) Then
            TxtStatus2.AppendText(vbNewLine & "Install aborted" & vbNewLine)
            MsgBox("Mini U-boot not installed !!!", MsgBoxStyle.Exclamation, Me.Text)
            GoTo EndMiniInstall
        End If
        b_start_transfer = False

        ' Both answers write bootcmd and then saveenv: Yes boots from a0030000, where the image
        ' was just written, while No boots from a0040000 and leaves the new image in flash without
        ' booting it.
        output = MsgBox("Mini U-boot installed." + vbNewLine + "Do you want to set it active?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Me.Text)

        Select Case output
            Case MsgBoxResult.Yes
                b_start_transfer = True
                TxtStatus2.AppendText("Enable Mini U-boot")
                Serial_Write("set bootcmd 'bootm a0030000'" + vbLf)
            Case MsgBoxResult.No
                b_start_transfer = True
                TxtStatus2.AppendText("Disable Mini U-boot")
                Serial_Write("set bootcmd 'bootm a0040000'" + vbLf)
        End Select
        Thread.Sleep(200)
        Serial_Write("saveenv" & vbLf)

        TxtStatus2.AppendText(vbTab & "Done" & vbNewLine)
        ' No Prompt() wait follows this saveenv, so this fixed pause is the only delay before
        ' b_start_transfer is cleared and the final message appears.
        Thread.Sleep(2000)
        b_start_transfer = False

        MsgBox("Mini U-boot installed." + vbNewLine + "Press the 'boot' button or power off - power on your UFS910", MsgBoxStyle.Information, Me.Text)
        TxtStatus2.AppendText(vbNewLine & "End installing Mini U-boot" & vbNewLine)

' Clears Stap(0) to Stap(10) whatever the outcome, then re-arms the ping step only when B_Connect
' is set.
EndMiniInstall:
        CmdMiniInstall.Enabled = True
        GroupBox2.Enabled = True
        GroupBox3.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True
        GroupBox17.Enabled = True

        b_miniInstall = False
        b_start_transfer = False
        For i = 0 To 10
            Stap(i) = False
        Next

        If B_Connect = True Then
            b_wait_ping = False
            Stap(0) = True
        End If

    End Sub

    Private Sub CmdMaxiInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdMaxiInstall.Click
        Dim x, i As Integer
        Dim startinstall As Date
        Dim adres As String = "a4000000"

        b_maxiInstall = True
        ' Cleared on entry, unlike the mini path, so a networked run always sets the addresses
        ' before pinging.
        b_wait_ping = False

        CmdMaxiInstall.Enabled = False
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox3.Enabled = False
        GroupBox5.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        GroupBox17.Enabled = False

        b_start_transfer = True
        TxtStatus3.Text = ""

        ' With ChkUSBmaxi checked, the image comes from USB, so the network setup and ping are
        ' skipped by moving straight to Stap(1).
        If ChkUSBmaxi.Checked Then
            Stap(0) = False
            Stap(1) = True
        End If

        If b_wait_ping = False And Stap(0) And b_Connected = True Then

            TxtSerial.Text = ""
            TxtStatus3.AppendText("Set IP-adress and serverIP...")

            'AT700_org
            If Not b_AT700_org Then
                ' Without b_AT700_org the gateway and fixed netmask are set too and saved with
                ' saveenv; with it only serverip and ipaddr are set, and not saved.
                Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
                Thread.Sleep(200)
                Do Until Prompt() = True
                    Application.DoEvents()
                Loop
                TxtSerial.Text = ""
                Serial_Write("saveenv" & vbLf)
                Thread.Sleep(100)
            Else
                Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & vbLf)
                Thread.Sleep(100)
            End If
            TxtStatus3.AppendText(vbTab & "Done" & vbNewLine)

            Do Until Prompt() = True
                Application.DoEvents()
            Loop

            b_wait_ping = True
        End If

        'AT700_org
        If b_AT700_org Then
            ' For b_AT700_org the ping is skipped by moving to Stap(1) right after the addresses
            ' are set.
            Stap(0) = False
            Stap(1) = True
        End If

        If b_wait_ping And Stap(0) And b_Connected = True Then

            TxtSerial.Text = ""
            TxtStatus3.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
            Serial_Write("ping " & TxtServerip.Text & vbLf)

            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            TxtStatus3.AppendText(vbTab & "Done" & vbNewLine)

            ' A failed ping keeps Stap(1) unset, so no upload is attempted before the exit label
            ' runs.
            If TxtSerial.Text.Contains("is alive") = False Then
                TxtStatus3.AppendText("Ping to serverIP (PC) Failed !!!" + vbNewLine)
                MsgBox("Ping to serverIP (PC) Failed !!!" + vbNewLine + vbNewLine + "Please check your network", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMaxiInstall
            End If

            Stap(0) = False
            Stap(1) = True
            TxtStatus3.AppendText("Host is alive" & vbNewLine)
        End If

        Do
            If Stap(1) And Prompt() And b_Connected = True Then
                TxtStatus3.AppendText("Uploading image...")
                TxtSerial.Text = ""
                b_installing = True

                If Not ChkUSBmaxi.Checked Then
                    Serial_Write("tftp a4000000 ubootflasher" & vbLf)
                Else
                    ' For USB the expected CRC32 is computed here from fileMaxi, replacing the
                    ' value held before; the TFTP branch keeps the existing CRC32.
                    CRC32 = GetCRC32(fileMaxi)
                    Serial_Write("usb reset" & vbLf)
                    Do Until Prompt()
                        Application.DoEvents()
                    Loop
                    ' The 5 second pause after usb reset returns to the prompt gives the device
                    ' time before fatload reads the file from partition 0:1.
                    Thread.Sleep(5000)
                    TxtSerial.Text = ""
                    Serial_Write("fatload usb 0:1 a4000000 uflasherHDbox.app" & vbLf)
                End If

                ' A USB load is only recognised when U-Boot reports exactly 327680 bytes
                ' (0x50000). That is also the length checked by the CRC at a4000000, so a file of
                ' another size, like a failed load, ends the wait on the prompt and fails the checks
                ' below.
                Do Until TxtSerial.Text.Contains("Bytes transferred") Or
                    TxtSerial.Text.Contains("327680 bytes read") Or Prompt()

                    Application.DoEvents()

                    If SrcP < 1024 And SrcP > 0 And SrcP <> old_SrcP Then
                        old_SrcP = SrcP
                        Debug.Print("Restart upload, port number to low: " & Str(SrcP))
                        Debug_log("Restart upload, port number to low: " & Str(SrcP))
                        TxtStatus.AppendText(vbTab & vbTab & "Aborted !!!" & vbNewLine)
                        TxtStatus.AppendText("Restart upload, port number to low: " & Str(SrcP) & n)
                        Stap(3) = False
                        Stap(4) = False
                        Stap(1) = True
                        If Serial.IsOpen Then Serial_Write(Chr(3) & vbLf)
                        Do Until Prompt() = True
                            Application.DoEvents()
                        Loop
                        GoTo B_G1
                    End If

                Loop

                ' The loop above can end on a transfer message before the prompt appears, so this
                ' wait makes sure the console is idle before the CRC command.
                Do Until Prompt() = True
                    Application.DoEvents()
                Loop

                Stap(1) = False
                Stap(2) = True

                TxtStatus3.AppendText(vbTab & vbTab & "Done" & vbNewLine)
                ' 'Unable to read' marks a failed fatload; Stap(2) is already set at this point,
                ' but the exit label clears it.
                If TxtSerial.Text.Contains("Unable to read") Then
                    MsgBox("Upload Failed !!!" & vbNewLine & vbNewLine & TxtSerial.Text, MsgBoxStyle.Exclamation, Me.Text)
                    GoTo EndMaxiInstall
                End If
            End If
            Exit Do
B_G1:
        Loop

        If Stap(2) And Prompt() And b_Connected = True Then
            TxtStatus3.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""

            Serial_Write("crc a4000000 50000" & vbLf)
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(2) = False
            Stap(3) = True
            TxtStatus3.AppendText(vbTab & vbTab & "Done" & vbNewLine)
        End If

        ' adres keeps this header, the bootm address and the load address the same.
        If Stap(3) And TxtSerial.Text.Contains("CRC32 for " & adres & " ...") And b_Connected = True Then
            crc = Mid(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " & crc)
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus3.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                ' The failure line shows the console value and the expected CRC32 side by side.
                TxtStatus3.AppendText("CRC check Failed !!!" & vbTab & crc & " - " & CRC32 & n)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo EndMaxiInstall
            End If
            Do Until Prompt() = True
                Application.DoEvents()
            Loop
            Stap(3) = False
            Stap(4) = True
        End If

        ' bootm starts the loaded program; the wait ends on the prompt or on either completion
        ' message in its output.
        If Stap(4) And Prompt() And b_Connected = True Then
            startinstall = Now
            TxtStatus3.AppendText("Start installing Ubootflasher..." & vbNewLine)
            TxtSerial.Text = ""

            Serial_Write("bootm " & adres & vbLf)
            x = 0
            Do Until Prompt() Or _
                     TxtSerial.Text.Contains("ready with flashing uboot") Or _
                     TxtSerial.Text.Contains("Copy to Flash... .done")

                x += 1
                Application.DoEvents()
                TxtStatus3.AppendText(".")
                If x > 120 Then
                    x = 0
                    TxtStatus3.AppendText(n)
                End If
                Thread.Sleep(200)
                ' The timeout is measured from startinstall, taken before bootm was sent; 15
                ' seconds without a prompt or completion message count as a failed install.
                If Now.Subtract(startinstall).TotalSeconds > 15 Then
                    TxtStatus3.AppendText(vbTab & vbTab & "Installing U-boot failed" & vbNewLine)
                    MsgBox("Maxi U-boot installed failed !!!" & vbNewLine & TxtSerial.Text, MsgBoxStyle.Exclamation, Me.Text)
                    TxtStatus3.AppendText(vbNewLine & "End installing Maxi U-boot" & vbNewLine)
                    GoTo EndMaxiInstall
                End If
            Loop

            TxtStatus3.AppendText(vbTab & vbTab & "Done" & vbNewLine)
            Stap(4) = False
            Stap(5) = True
        End If

        If Not Stap(5) Then
            TxtStatus3.AppendText(vbNewLine & "Install aborted" & vbNewLine)
            MsgBox("Maxi U-boot not installed !!!", MsgBoxStyle.Exclamation, Me.Text)
            GoTo EndMaxiInstall
        End If
        ' No prompt is awaited after success, so this fixed 4 second pause comes before the final
        ' message.
        Thread.Sleep(4000)
        b_start_transfer = False
        MsgBox("Maxi U-boot installed." + vbNewLine + _
               "Your AT700 is now booting with Maxi U-boot", MsgBoxStyle.Information, Me.Text)
        TxtStatus3.AppendText(vbNewLine & "End installing Maxi U-boot" & vbNewLine)

' Same cleanup as the mini exit, applied to the controls this handler disabled.
EndMaxiInstall:
        CmdMaxiInstall.Enabled = True
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox3.Enabled = True
        GroupBox5.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True
        GroupBox17.Enabled = True

        b_maxiInstall = False
        b_start_transfer = False
        For i = 0 To 10
            Stap(i) = False
        Next
        If B_Connect Then
            b_wait_ping = False
            Stap(0) = True
        End If

    End Sub

End Class
