' Installs a firmware image on the device by typing U-Boot commands over the serial console and
' reading the replies back from TxtSerial. Three installers (E2, original and recovery) share one
' pattern: a Stap flag array marks the next step, and each block runs only when its flag is set,
' Prompt() is True and b_Connected holds. Each block clears TxtSerial, sends a command, busy-waits
' for the prompt, then hands its flag to the next index. The flags, CRC32, crc, SrcP and the b_
' state fields are shared across the class, so every exit path clears Stap(0) through Stap(20) and
' rearms only Stap(0). The three CheckedChanged handlers show USB-stick instructions, and the
' KeyPress handler keeps TxtMenuTimeout numeric.
Imports System.Threading

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole E2 install as one blocking sequence. Each block runs only when its Stap flag
    ''' is set and the console shows a prompt, then hands over to the next flag. Any GoTo to
    ''' Flash_E2_exit, or a block that does not advance, skips everything after it, the success
    ''' message included.
    ''' </summary>
    Private Sub Flash_E2()

        ' Every control that could start another serial command is disabled for the whole run. The
        ' Flash_E2_exit block re-enables the same list, so a control added here must also be added
        ' there.
        CmdFullO.Enabled = False
        CmdBoot.Enabled = False
        CmdReboot.Enabled = False
        ChkUSBflashE2.Enabled = False
        ' b_E2flash and b_start_transfer stay set until Flash_E2_exit clears them. b_wait_ping
        ' starts False so a fresh ping runs, unless the b_AT700_org line below sets it first.
        b_E2flash = True
        b_start_transfer = True
        b_wait_ping = False
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox11.Enabled = False
        GroupBox3.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox14.Enabled = False
        GroupBox17.Enabled = False
        TxtStatus11.Text = ""
        TxtSerial.Text = ""
        TxtStatus11.AppendText("Install E2 flash image" & vbCrLf)
        ' Only the network path measures the PC-side file named in TxtFullO. With the USB option
        ' that file is never opened.
        If Not ChkUSBflashE2.Checked Then
            ' Check_E2_file returns True for a bad size, so True here means abort.
            If Check_E2_file(TxtFullO.Text) Then
                TxtStatus11.AppendText(vbCrLf & "Wrong filesize !  Install aborted" & vbCrLf)
                MsgBox("E2 flash file wrong filesize !!!" & vbCrLf & vbCrLf & "Please check your E2 flash file", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_E2_exit
            End If
        End If


        ' With b_AT700_org set, the ping block is skipped and the next block uses its shorter
        ' branch that only sets serverip and ipaddr.
        If b_AT700_org Then b_wait_ping = True

        'AT_700 boot from HDD of back USB ?
        If Not b_wait_ping And Stap(0) And b_Connected Then
            TxtStatus11.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
            TxtSerial.Refresh()
            ' One console line sets serverip and ipaddr and then pings. The result is judged only
            ' afterwards, by searching the accumulated TxtSerial text for "is alive".
            Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & ";ping " + TxtServerip.Text & vbLf)
            ' This is the wait pattern used throughout: poll Prompt() and pump Windows messages
            ' with DoEvents so the form keeps painting and events keep running while the console
            ' works.
            While Not Prompt()
                Application.DoEvents()
            End While
            TxtStatus11.AppendText(vbTab & "Done" & vbCrLf)
            ' TxtSerial was cleared at the start and nothing else has been sent since, so this
            ' match only sees the ping's own output.
            If Not TxtSerial.Text.Contains("is alive") Then
                TxtStatus11.AppendText("Ping to serverIP (PC) Failed !!!" & vbCrLf)
                MsgBox("Ping to serverIP (PC) Failed !!!" & vbCrLf & vbCrLf & "Please check your network", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_E2_exit
            Else
                ' Setting b_wait_ping here lets the next block run in the same pass.
                b_wait_ping = True
                TxtStatus11.AppendText("Host is alive" & vbCrLf)

            End If
        End If

        'AT_700 boot from ethernet ?
        If b_wait_ping And Stap(0) And b_Connected Then
            ' TxtSerial is cleared so the prompt waits and later text searches see only the output
            ' of commands sent from here on.
            TxtSerial.Text = ""
            TxtStatus11.AppendText("Set IP-adress and serverIP...")

            If Not b_AT700_org Then
                Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
                Thread.Sleep(200)
                While Not Prompt()
                    Application.DoEvents()
                End While
                TxtSerial.Text = ""
                Serial_Write("saveenv" & vbLf)
                Thread.Sleep(100)
            Else
                Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & vbLf)
                Thread.Sleep(100)

            End If

            TxtStatus11.AppendText(vbTab & "Done" & vbCrLf)
            ' This wait covers whichever command was sent last: saveenv or the single set line.
            While Not Prompt()
                Application.DoEvents()
            End While

            ' Handing Stap(0) over to Stap(1) lets the upload block run. The network setup is not
            ' repeated when the upload restarts through the Flash_E2_step1 label.
            Stap(0) = False
            Stap(1) = True
        End If


        'step1: Download Flash image
Flash_E2_step1:
        ' A jump back to Flash_E2_step1 finds Stap(1) still True, so the load command is sent
        ' again. The block is also skipped if the console is not at a prompt at this moment.
        If Stap(1) And Prompt() And b_Connected Then
            If ChkUSBflashE2.Checked Then
                TxtStatus11.AppendText("Reading image from USB device" & vbCrLf)
            Else
                TxtStatus11.AppendText("Uploading image...")
            End If
            TxtSerial.Text = ""
            b_installing = True
            B_Pauze_log = True
            ' The load base is a5000000 normally and a4000000 with b_AT700_org. Every later crc
            ' and cp.b in this method reads from the same base, so the branches must stay paired.
            If Not b_AT700_org Then
                If Not ChkUSBflashE2.Checked Then
                    Serial_Write("tftp a5000000 urecoverAT_700.app" + vbLf)
                Else
                    ' The USB path resets the USB bus and waits for its prompt. It then pauses 5
                    ' s, clears TxtSerial and loads e2flash_700.img from device 0, partition 1.
                    Serial_Write("usb reset" + vbLf)
                    While Not Prompt()
                        Application.DoEvents()
                    End While
                    Thread.Sleep(5000)
                    TxtSerial.Text = ""
                    Serial_Write("fatload usb 0:1 a5000000 e2flash_700.img" + vbLf)

                End If
            Else 'AT700 original (or Maxi)
                If Not ChkUSBflashE2.Checked Then
                    Serial_Write("tftp a4000000 urecoverAT_700.app" + vbLf)
                Else
                    Serial_Write("usb reset" + vbLf)
                    While Not Prompt()
                        Application.DoEvents()
                    End While
                    Thread.Sleep(5000)
                    TxtSerial.Text = ""
                    Serial_Write("fatload usb 0:1 a4000000 e2flash_700.img" + vbLf)
                End If
            End If
            Thread.Sleep(500)

            ' E2temp counts 200 ms polls only to wrap the progress dots. After 121 dots (about 24
            ' s) a line break is appended and the count restarts.
            Dim E2temp As Integer = 0
            While Not Prompt()
                Application.DoEvents()
                ' SrcP and old_SrcP are shared fields assigned elsewhere. A new SrcP value from 1
                ' to 1023 restarts the TFTP load, and old_SrcP remembers it so one value triggers
                ' one restart. Example: SrcP becomes 512 while old_SrcP is 0, so the load restarts
                ' and old_SrcP becomes 512; later polls still seeing 512 pass on. USB loads skip
                ' this check.
                If SrcP < 1024 And SrcP > 0 And Not SrcP = old_SrcP And Not ChkUSBflashE2.Checked Then
                    old_SrcP = SrcP
                    Debug.Print("Restart upload, port number to low: " & Str(SrcP))
                    Debug_log("Restart upload, port number to low: " & Str(SrcP))
                    TxtStatus11.AppendText(vbTab & vbTab & "Aborted !!!" & vbCrLf)
                    TxtStatus11.AppendText("Restart upload, port number to low: " & Str(SrcP) & n)
                    ' Clearing Stap(3) and Stap(4) and rearming Stap(1) puts the sequence back at
                    ' the upload step before the jump.
                    Stap(3) = False
                    Stap(4) = False
                    Stap(1) = True
                    If Serial.IsOpen Then
                        ' Chr(3) is Ctrl-C, written only while the port is open, to interrupt the
                        ' running tftp. The console prompt is awaited before jumping back so the
                        ' resent command starts clean.
                        Serial_Write(Chr(3) & vbLf)
                    End If
                    While Not Prompt()
                        Application.DoEvents()
                    End While
                    GoTo Flash_E2_step1
                End If
                E2temp = E2temp + 1
                TxtStatus11.AppendText(".")
                If (E2temp > 120) Then
                    E2temp = 0
                    TxtStatus11.AppendText(n)
                End If
                Thread.Sleep(200)
                ' For a USB load, the "Unable to read" reply is checked on every poll, so a failed
                ' fatload leaves the loop and the whole sequence at once.
                If ChkUSBflashE2.Checked And TxtSerial.Text.Contains("Unable to read") Then
                    Debug.Print("USB Upload Failed !!!")
                    TxtStatus11.AppendText("USB Upload Failed !!!" & crc & n)
                    MsgBox("USB Upload Failed !!!" & vbCrLf & vbCrLf & "Unable to read from USB 0:1" & vbCrLf & "Please Check Filename ""e2flash_700.img""", MsgBoxStyle.Exclamation, Me.Text)
                    GoTo Flash_E2_exit
                End If
            End While

            ' Getting here only means Prompt() returned True. Whether the data arrived intact is
            ' decided by the CRC step that follows.
            B_Pauze_log = False
            Stap(1) = False
            Stap(2) = True
            TxtStatus11.AppendText(vbTab & vbTab & "Done" & vbCrLf)
        End If


        'Step 2: check crc32
        If Stap(2) And Prompt() And b_Connected Then
            TxtStatus11.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            If Not b_AT700_org Then
                ' This checksums 0x1FC0000 bytes from the load base. The output covers a5000000
                ' ... a6fbffff (a5000000 + 1FC0000 − 1), or a4000000 ... a5fbffff from a4000000,
                ' and those are the two range texts the next block looks for.
                Serial_Write("crc a5000000 1FC0000" + vbLf)
            Else 'AT700 original (or Maxi)
                Serial_Write("crc a4000000 1FC0000" + vbLf)
            End If

            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(2) = False
            Stap(3) = True
            TxtStatus11.AppendText(vbTab & vbTab & "Done" & vbCrLf)

        End If

        ' This block runs only if one of the two crc range lines is in TxtSerial. If neither is,
        ' Stap(3) stays set, every later block is skipped, and the method ends with "Install
        ' aborted".
        If Stap(3) And (TxtSerial.Text.Contains("CRC32 for a5000000 ... a6fbffff") Or TxtSerial.Text.Contains("CRC32 for a4000000 ... a5fbffff")) And b_Connected Then
            ' Takes 8 characters starting 4 places after the first character of "==>", which skips
            ' "==> ". For example, "... ==> 1a2b3c4d" gives "1A2B3C4D" after uppercasing for the
            ' comparison.
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            ' A USB load has no reference checksum, so the loaded data's own CRC becomes CRC32.
            ' This first check then always matches, and the check after writing compares the flash
            ' against what was loaded.
            If ChkUSBflashE2.Checked Then
                CRC32 = crc
            End If
            Debug.Print("CRC: " + crc)
            ' For TFTP, CRC32 is a shared field set elsewhere. A mismatch leaves before anything
            ' is erased.
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus11.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus11.AppendText("CRC check Failed !!! " & crc & n)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_E2_exit
            End If
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(3) = False
            Stap(4) = True
        End If


        'Step 3: Erase data
        If Stap(4) And Prompt() And b_Connected Then
            TxtStatus11.AppendText("Erase data" + vbCrLf)
            TxtSerial.Text = ""
            ' Erases A0040000 through A1FFFFFF, exactly the range the copy fills: A0040000 +
            ' 1FC0000 − 1 = A1FFFFFF.
            Serial_Write("erase A0040000 A1FFFFFF" + vbLf)
            ' One dot is printed per 200 ms poll, and a line break follows every 201 dots (about
            ' 40 s).
            Dim temp As Integer = 0
            While Not Prompt()
                temp = temp + 1
                Application.DoEvents()
                TxtStatus11.AppendText(".")
                If (temp > 200) Then
                    temp = 0
                    TxtStatus11.AppendText(n)
                End If
                Thread.Sleep(200)
            End While
            Stap(4) = False
            Stap(5) = True
            TxtStatus11.AppendText("Done" + vbCrLf)
        End If

        'Step 4: copy flash
        If Stap(5) And Prompt() And b_Connected Then
            TxtStatus11.AppendText("Write data" + vbCrLf)
            TxtSerial.Text = ""
            If Not b_AT700_org Then
                ' Copies 0x1FC0000 bytes from the load base to A0040000. The source must still
                ' hold the image that was verified at Stap(3).
                Serial_Write("cp.b a5000000 A0040000 1FC0000" + vbLf)
            Else 'AT700 original (or Maxi)
                Serial_Write("cp.b a4000000 A0040000 1FC0000" + vbLf)
            End If

            Dim temp As Integer = 0
            While Not Prompt()
                temp = temp + 1
                Application.DoEvents()
                TxtStatus11.AppendText(".")
                If (temp > 200) Then
                    temp = 0
                    TxtStatus11.AppendText(n)
                End If
                Thread.Sleep(200)
                TxtStatus11.Focus()
            End While
            Stap(5) = False
            Stap(6) = True
            TxtStatus11.AppendText("Done" + vbCrLf)
        End If

        'Step 5 :check crc32
        If Stap(6) And Prompt() And b_Connected Then
            TxtStatus11.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            ' This rechecks the flash itself rather than the RAM copy. The next block matches the
            ' lowercase range text "a0040000 ... a1ffffff".
            Serial_Write("crc A0040000 1FC0000" + vbLf)
            TxtStatus11.Focus()
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(6) = False
            Stap(7) = True
            TxtStatus11.AppendText(vbTab & vbTab & "Done" & vbCrLf)
        End If

        ' Uses the same extraction as after the load. If the range line is missing, the block is
        ' skipped, no boot settings are written, and the method ends as aborted.
        If Stap(7) And TxtSerial.Text.Contains("CRC32 for a0040000 ... a1ffffff") And b_Connected Then
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " + crc)
            ' As before erasing, a mismatch leaves the sequence, so no boot settings point at the
            ' image.
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus11.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus11.AppendText("CRC check Failed !!!" & vbCrLf)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_E2_exit
            End If
            TxtStatus11.Focus()
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(7) = False
            Stap(8) = True
        End If

        'step 7: set bootargs
        If Stap(8) And Prompt() And b_Connected Then

            ' Indices 0 to 5 define entry 9, which boots the image copied to a0040000, make it the
            ' default and set the menu timeout. saveenv is sent last so all earlier settings are
            ' stored.
            Dim bootargs_700(6) As String
            bootargs_700(0) = "set bootdesc_9 '---e2-flash---'"
            bootargs_700(1) = "set bootcmd_9 'run bootargs_9;bootm a0040000'"
            ' The single quotes store the ${...} references unexpanded. ipaddr, serverip,
            ' gatewayip, netmask and ethaddr are therefore read from the environment when
            ' bootcmd_9 runs bootargs_9, not when this line is sent.
            bootargs_700(2) = "set bootargs_9 'set bootargs console=ttyAS1,115200 root=/dev/mtdblock2 rw mem=128m " & _
                                "ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 " & _
                                "rootdelay=0 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
            bootargs_700(3) = "set default 9"
            bootargs_700(4) = "set menutimeout 2000"
            bootargs_700(5) = "saveenv"

            TxtStatus11.AppendText("Set bootargs for E2..." & vbCrLf & vbCrLf)
            TxtSerial.Text = ""
            TxtStatus11.Focus()

            ' Each command gets a cleared TxtSerial, a full prompt wait and a 200 ms pause. This
            ' way saveenv is sent only after the five set commands have returned.
            For i As Integer = 0 To 5
                TxtSerial.Text = ""
                TxtStatus11.AppendText(bootargs_700(i) & n)
                TxtStatus11.SelectionStart = TxtStatus11.TextLength
                TxtStatus11.Focus()
                Serial_Write(bootargs_700(i) + vbLf)
                While Not Prompt()
                    Application.DoEvents()
                End While
                Thread.Sleep(200)
            Next
            TxtStatus11.AppendText(vbCrLf & "Done" & vbCrLf)
            TxtStatus11.Focus()
            Stap(8) = False
            Stap(9) = True
        End If

        ' Stap(9) is set only by the bootargs block. Any block skipped for a missing flag, prompt,
        ' connection or expected output text ends the run here.
        If Not Stap(9) Then
            TxtStatus11.AppendText(vbCrLf & "Install aborted" & vbCrLf)
            MsgBox("Enigma2 Image not installed !!!", MsgBoxStyle.Exclamation, Me.Text)
            GoTo Flash_E2_exit
        End If
        b_start_transfer = False
        MsgBox("Enigma2 Image installed." & vbCrLf & "Press the 'boot' button or power off - power on your AT700", MsgBoxStyle.Information, Me.Text)

' Reached on success, from every failure jump and by fall-through. It restores the controls
' disabled at the start and resets the shared flags.
Flash_E2_exit:
        CmdFullO.Enabled = True
        CmdBoot.Enabled = True
        CmdReboot.Enabled = True
        ChkUSBflashE2.Enabled = True
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        ' GroupBox11 is re-enabled only for the network path, so after a USB run it stays
        ' disabled.
        If Not ChkUSBflashE2.Checked Then
            GroupBox11.Enabled = True
        End If
        GroupBox3.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox14.Enabled = True
        GroupBox17.Enabled = True

        b_start_transfer = False
        b_E2flash = False
        ' Clears Stap(0) through Stap(20), then rearms only Stap(0) when B_Connect is set, so the
        ' next run starts again at the network block.
        For i As Integer = 0 To 20
            Stap(i) = False
        Next

        If B_Connect Then
            b_wait_ping = False
            Stap(0) = True
        End If

    End Sub
    ''' <summary>
    ''' Installs the original image over TFTP only, with the same flag sequence as Flash_E2. It
    ''' loads 0x1D00000 bytes, writes them to A0300000, compares against the shared CRC32 field and
    ''' makes boot entry 0 the default. Progress goes to TxtStatus12, and it disables a partly
    ''' different set of group boxes.
    ''' </summary>
    Private Sub Flash_Org()


        CmdFullO.Enabled = False
        CmdBoot.Enabled = False
        CmdReboot.Enabled = False
        b_E2flash = True
        b_wait_ping = False
        b_start_transfer = True

        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox15.Enabled = False
        GroupBox3.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox17.Enabled = False
        TxtStatus12.Text = ""
        TxtSerial.Text = ""
        TxtStatus12.AppendText("Install Original flash image" & vbCrLf)

        ' Check_Org_file returning True means a bad size. This method has no USB alternative, so
        ' the check always runs.
        If Check_Org_file(TxtFullO1.Text) Then
            TxtStatus12.AppendText(vbCrLf & "Wrong filesize !  Install aborted" & vbCrLf)
            MsgBox("Original flash file wrong filesize !!!" & vbCrLf & vbCrLf & "Please check your Original flash file", MsgBoxStyle.Exclamation, Me.Text)
            GoTo Flash_Org_exit
        End If

        ' As in Flash_E2, b_AT700_org skips the ping and takes the short IP branch that does not
        ' save.
        If b_AT700_org Then b_wait_ping = True

        'AT_700 boot from HDD of back USB ?
        If Not b_wait_ping And Stap(0) And b_Connected Then
            TxtStatus12.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
            TxtSerial.Refresh()
            Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & ";ping " + TxtServerip.Text & vbLf)
            While Not Prompt()
                Application.DoEvents()
            End While
            TxtStatus12.AppendText(vbTab & "Done" & vbCrLf)
            If Not TxtSerial.Text.Contains("is alive") Then
                TxtStatus12.AppendText("Ping to serverIP (PC) Failed !!!" & vbCrLf)
                MsgBox("Ping to serverIP (PC) Failed !!!" & vbCrLf & vbCrLf & "Please check your network", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_Org_exit
            Else
                b_wait_ping = True
                TxtStatus12.AppendText("Host is alive" & vbCrLf)

            End If
        End If

        'AT_700 boot from ethernet ?
        If b_wait_ping And Stap(0) And b_Connected Then
            TxtSerial.Text = ""
            TxtStatus12.AppendText("Set IP-adress and serverIP...")

            If Not b_AT700_org Then
                Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
                Thread.Sleep(200)
                While Not Prompt()
                    Application.DoEvents()
                End While
                TxtSerial.Text = ""
                Serial_Write("saveenv" & vbLf)
                Thread.Sleep(100)
            Else
                Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & vbLf)
                Thread.Sleep(100)
            End If

            TxtStatus12.AppendText(vbTab & "Done" & vbCrLf)
            While Not Prompt()
                Application.DoEvents()
            End While

            Stap(0) = False
            Stap(1) = True
        End If


        'step1: Download rootfs image
        If Stap(1) And Prompt() And b_Connected Then
            TxtStatus12.AppendText("Uploading image...")
            TxtSerial.Text = ""
            b_installing = True
            B_Pauze_log = True
            If Not b_AT700_org Then
                Serial_Write("tftp a5000000 urecoverAT_700.app" + vbLf)
            Else 'AT700 original (or Maxi)
                Serial_Write("tftp a4000000 urecoverAT_700.app" + vbLf)
            End If

            ' Unlike Flash_E2, there is no port-number restart and no progress dots. The wait ends
            ' on the prompt whatever TFTP reported, leaving verification to the CRC step.
            While Not Prompt()
                Application.DoEvents()
            End While

            B_Pauze_log = False
            Stap(1) = False
            Stap(2) = True
            TxtStatus12.AppendText(vbTab & vbTab & "Done" & vbCrLf)
        End If


        'Step 2: check crc32
        If Stap(2) And Prompt() And b_Connected Then
            TxtStatus12.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            If Not b_AT700_org Then
                ' Checksums 0x1D00000 bytes: a5000000 + 1D00000 − 1 = a6cfffff and a4000000 +
                ' 1D00000 − 1 = a5cfffff, the two range lines matched below.
                Serial_Write("crc a5000000 1D00000" + vbLf)
            Else 'AT700 original (or Maxi)
                Serial_Write("crc a4000000 1D00000" + vbLf)
            End If

            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(2) = False
            Stap(3) = True
            TxtStatus12.AppendText(vbTab & vbTab & "Done" & vbCrLf)

        End If

        If Stap(3) And (TxtSerial.Text.Contains("CRC32 for a5000000 ... a6cfffff") Or TxtSerial.Text.Contains("CRC32 for a4000000 ... a5cfffff")) And b_Connected Then
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " + crc)
            ' CRC32 is not assigned anywhere in this method, so it must already hold the expected
            ' checksum of the file being sent.
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus12.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus12.AppendText("CRC check Failed !!! " & crc & n)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_Org_exit
            End If
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(3) = False
            Stap(4) = True
        End If


        'Step 3: Erase data
        If Stap(4) And Prompt() And b_Connected Then
            TxtStatus12.AppendText("Erase data" + vbCrLf)
            TxtSerial.Text = ""
            ' A0300000 + 1D00000 − 1 = A1FFFFFF, so the erase covers exactly the bytes the copy
            ' will write and leaves everything below A0300000 untouched.
            Serial_Write("erase A0300000 A1FFFFFF" + vbLf)
            Dim temp As Integer = 0
            While Not Prompt()
                temp = temp + 1
                Application.DoEvents()
                TxtStatus12.AppendText(".")
                If (temp > 200) Then
                    temp = 0
                    TxtStatus12.AppendText(n)
                End If
                Thread.Sleep(200)
            End While
            Stap(4) = False
            Stap(5) = True
            TxtStatus12.AppendText("Done" + vbCrLf)
        End If

        'Step 4: copy flash
        If Stap(5) And Prompt() And b_Connected Then
            TxtStatus12.AppendText("Write data" + vbCrLf)
            TxtSerial.Text = ""
            If Not b_AT700_org Then
                ' Copies from the same base the load and first crc used to A0300000, the start of
                ' the erased range.
                Serial_Write("cp.b a5000000 A0300000 1d00000" + vbLf)
            Else 'AT700 original (or Maxi)
                Serial_Write("cp.b a4000000 A0300000 1d00000" + vbLf)
            End If

            Dim temp As Integer = 0
            While Not Prompt()
                temp = temp + 1
                Application.DoEvents()
                TxtStatus12.AppendText(".")
                If (temp > 200) Then
                    temp = 0
                    TxtStatus12.AppendText(n)
                End If
                Thread.Sleep(200)
                TxtStatus12.Focus()
            End While
            Stap(5) = False
            Stap(6) = True
            TxtStatus12.AppendText("Done" + vbCrLf)
        End If

        'Step 5 :check crc32
        If Stap(6) And Prompt() And b_Connected Then
            TxtStatus12.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            ' The next block matches "a0300000 ... a1ffffff", the range this check reports for
            ' 0x1D00000 bytes.
            Serial_Write("crc A0300000 1D00000" + vbLf)
            TxtStatus12.Focus()
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(6) = False
            Stap(7) = True
            TxtStatus12.AppendText(vbTab & vbTab & "Done" & vbCrLf)

        End If

        If Stap(7) And TxtSerial.Text.Contains("CRC32 for a0300000 ... a1ffffff") And b_Connected Then
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " + crc)
            ' As in the E2 install, a mismatch after writing leaves the sequence before the boot
            ' settings.
            If crc = CRC32 Then
                Debug.Print("CRC check OK")
                TxtStatus12.AppendText("CRC check OK  ==> " & crc & n)
            Else
                Debug.Print("CRC check Failed !!!")
                TxtStatus12.AppendText("CRC check Failed !!!" & vbCrLf)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Flash_Org_exit
            End If
            TxtStatus12.Focus()
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(7) = False
            Stap(8) = True
        End If

        'step 7: set bootargs
        If Stap(8) And Prompt() And b_Connected Then

            ' Indices 0 to 5 define entry 0, booting from a0300000 where the copy wrote the image,
            ' make it the default and set the timeout. saveenv is sent last.
            Dim bootargs_0(6) As String
            bootargs_0(0) = "set bootdesc_0 '---flash---'"
            ' bootcmd_0 runs the stored hwnfconf and ipconf scripts before bootargs_0. Inside the
            ' quoted bootargs_0, $netcfg and $nwhwnet are resolved at boot time.
            bootargs_0(1) = "set bootcmd_0 'run hwnfconf;run ipconf; run bootargs_0;bootm a0300000'"
            bootargs_0(2) = "set bootargs_0 'setenv bootargs console=ttyAS1,115200 root=/dev/mtdblock3 rootfstype=squashfs ip=$netcfg nwhwconf=$nwhwnet bigphysarea=4060 stmmaceth=msglvl:0,watchdog:4000,rxsize:16 loglevel=0'"
            bootargs_0(3) = "set default 0"
            bootargs_0(4) = "set menutimeout 2000"
            bootargs_0(5) = "saveenv"

            TxtStatus12.AppendText("Set bootargs for Original..." & vbCrLf & vbCrLf)
            TxtSerial.Text = ""
            TxtStatus12.Focus()

            ' As in Flash_E2, each command waits for its prompt plus 200 ms, so saveenv follows
            ' only completed set commands.
            For i As Integer = 0 To 5
                TxtSerial.Text = ""
                TxtStatus12.AppendText(bootargs_0(i) & n)
                TxtStatus12.SelectionStart = TxtStatus12.TextLength
                TxtStatus12.Focus()
                Serial_Write(bootargs_0(i) + vbLf)
                While Not Prompt()
                    Application.DoEvents()
                End While
                Thread.Sleep(200)
            Next
            TxtStatus12.AppendText(vbCrLf & "Done" & vbCrLf)
            TxtStatus12.Focus()
            Stap(8) = False
            Stap(9) = True
        End If

        ' Only the bootargs block sets Stap(9), so any skipped step ends here as aborted.
        If Not Stap(9) Then
            TxtStatus12.AppendText(vbCrLf & "Install aborted" & vbCrLf)
            MsgBox("Original Image not installed !!!", MsgBoxStyle.Exclamation, Me.Text)
            GoTo Flash_Org_exit
        End If
        b_start_transfer = False
        MsgBox("Original Image installed." & vbCrLf & "Press the 'boot' button or power off - power on your AT700", MsgBoxStyle.Information, Me.Text)


' Reached on every path. It re-enables the same controls disabled at the start and clears the
' shared flags.
Flash_Org_exit:
        CmdFullO.Enabled = True
        CmdBoot.Enabled = True
        CmdReboot.Enabled = True
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox15.Enabled = True
        GroupBox3.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox17.Enabled = True
        b_start_transfer = False
        b_E2flash = False
        For i As Integer = 0 To 20
            Stap(i) = False
        Next

        ' Rearms Stap(0) only when B_Connect is set, so a later install begins with the network
        ' block.
        If B_Connect Then
            b_wait_ping = False
            Stap(0) = True
        End If

    End Sub

    ''' <summary>
    ''' Recovery: the same step sequence as Flash_Org for the built-in recovery image fileUrecAT700,
    ''' uploaded by TFTP (Bevestig_AT700 while b_recovery is set) or read from the USB stick.
    ''' </summary>
    Private Sub CmdInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdInstall.Click
        ' The original U-boot loads at a4000000, Maxi U-boot at a5000000.
        Dim adres As String = If(b_AT700_org, "a4000000", "a5000000")

        ' Recovery_exit re-enables exactly these controls, so the two lists must stay in step.
        CmdInstall.Enabled = False
        ChkUSBrecovery.Enabled = False
        CmdBoot.Enabled = False
        CmdReboot.Enabled = False
        b_recovery = True
        b_wait_ping = False
        b_start_transfer = True

        GroupBox1.Enabled = False
        GroupBox3.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        GroupBox17.Enabled = False
        TxtStatus.Text = ""
        TxtStatus.AppendText("Install Recovery image" & vbCrLf)

        ' The USB stick needs no network, so the upload step is armed at once.
        If ChkUSBrecovery.Checked Then
            Stap(0) = False
            Stap(1) = True
        End If
        ' With b_AT700_org the ping is skipped, but the IP block still needs Stap(0), which the
        ' USB option has already cleared.
        If b_AT700_org Then b_wait_ping = True

        ' Unlike the two flash methods, TxtSerial is cleared right before the ping, so "is alive"
        ' is searched only in this reply.
        If Not b_wait_ping And Stap(0) And b_Connected Then
            TxtStatus.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
            TxtSerial.Text = ""
            Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & ";ping " + TxtServerip.Text & vbLf)
            While Not Prompt()
                Application.DoEvents()
            End While
            TxtStatus.AppendText(vbTab & "Done" & vbCrLf)
            If Not TxtSerial.Text.Contains("is alive") Then
                TxtStatus.AppendText("Ping to serverIP (PC) Failed !!!" & vbCrLf)
                MsgBox("Ping to serverIP (PC) Failed !!!" & vbCrLf & vbCrLf & "Please check your network", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Recovery_exit
            Else
                b_wait_ping = True
                TxtStatus.AppendText("Host is alive" & vbCrLf)
            End If
        End If

        If b_wait_ping And Stap(0) And b_Connected Then
            TxtSerial.Text = ""
            TxtStatus.AppendText("Set IP-adress and serverIP...")
            ' The normal branch adds the gateway and netmask and saves them. The b_AT700_org
            ' branch sets two values without saveenv.
            If Not b_AT700_org Then
                Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
                Thread.Sleep(200)
                While Not Prompt()
                    Application.DoEvents()
                End While
                TxtSerial.Text = ""
                Serial_Write("saveenv" & vbLf)
                Thread.Sleep(100)
            Else
                Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & vbLf)
                Thread.Sleep(100)
            End If
            TxtStatus.AppendText(vbTab & "Done" & vbCrLf)
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(0) = False
            Stap(1) = True
        End If

        'step1: Download recovery image
        If Stap(1) And Prompt() And b_Connected Then
            TxtStatus.AppendText("Uploading image...")
            TxtSerial.Text = ""
            b_installing = True
            B_Pauze_log = True
            If Not ChkUSBrecovery.Checked Then
                ' Loads into adres, the same base the crc and cp.b below use.
                Serial_Write("tftp " & adres & " urecoverAT_700.app" + vbLf)
            Else
                ' From the stick, the expected CRC is the local file's.
                CRC32 = GetCRC32(fileUrecAT700)
                ' Resets the USB bus and waits for its prompt, then pauses 5 s and clears
                ' TxtSerial before fatload reads urecoverAT_700.app from device 0, partition 1.
                Serial_Write("usb reset" + vbLf)
                While Not Prompt()
                    Application.DoEvents()
                End While
                Thread.Sleep(5000)
                TxtSerial.Text = ""
                Serial_Write("fatload usb 0:1 " & adres & " urecoverAT_700.app" + vbLf)
            End If
            ' One wait serves both tftp and fatload. It ends on the prompt whatever the outcome,
            ' and the check below reads the reply.
            While Not Prompt()
                Application.DoEvents()
            End While
            B_Pauze_log = False
            Stap(1) = False
            Stap(2) = True
            TxtStatus.AppendText(vbTab & vbTab & "Done" & vbCrLf)
            ' This check runs after the flags have already moved to Stap(2); the jump to
            ' Recovery_exit clears them anyway. The message shows the whole console reply so the
            ' user can see the loader's error text.
            If TxtSerial.Text.Contains("Unable to read") Then
                MsgBox("Upload Failed !!!" & vbCrLf & vbCrLf & TxtSerial.Text, MsgBoxStyle.Exclamation, Me.Text)
                GoTo Recovery_exit
            End If
        End If

        'Step 2: check crc32
        If Stap(2) And Prompt() And b_Connected Then
            TxtStatus.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            ' Because the base comes from adres, the output is one of the two range lines matched
            ' next: a5000000 ... a6cfffff or a4000000 ... a5cfffff.
            Serial_Write("crc " & adres & " 1D00000" + vbLf)
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(2) = False
            Stap(3) = True
            TxtStatus.AppendText(vbTab & vbTab & "Done" & vbCrLf)
        End If

        If Stap(3) And (TxtSerial.Text.Contains("CRC32 for a5000000 ... a6cfffff") Or TxtSerial.Text.Contains("CRC32 for a4000000 ... a5cfffff")) And b_Connected Then
            ' Same extraction as the flash methods: 8 characters after "==> ", uppercased,
            ' compared with CRC32, which came from GetCRC32 for USB or from elsewhere for TFTP.
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            Debug.Print("CRC: " + crc)
            If crc = CRC32 Then
                TxtStatus.AppendText("CRC check OK  ==> " & crc & n)
            Else
                TxtStatus.AppendText("CRC check Failed !!! " & crc & n)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Recovery_exit
            End If
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(3) = False
            Stap(4) = True
        End If

        'Step 3: Erase data
        If Stap(4) And Prompt() And b_Connected Then
            TxtStatus.AppendText("Erase data" + vbCrLf)
            TxtSerial.Text = ""
            ' A0300000 + 1D00000 − 1 = A1FFFFFF, so the erase matches the write range. Here the
            ' dots are printed without line breaks.
            Serial_Write("erase A0300000 A1FFFFFF" + vbLf)
            While Not Prompt()
                Application.DoEvents()
                TxtStatus.AppendText(".")
                Thread.Sleep(200)
            End While
            Stap(4) = False
            Stap(5) = True
            TxtStatus.AppendText("Done" + vbCrLf)
        End If

        'Step 4: copy flash
        If Stap(5) And Prompt() And b_Connected Then
            TxtStatus.AppendText("Write data" + vbCrLf)
            TxtSerial.Text = ""
            ' Copies from adres, the load base checked at Stap(3), into the freshly erased range.
            Serial_Write("cp.b " & adres & " A0300000 1d00000" + vbLf)
            While Not Prompt()
                Application.DoEvents()
                TxtStatus.AppendText(".")
                Thread.Sleep(200)
            End While
            Stap(5) = False
            Stap(6) = True
            TxtStatus.AppendText("Done" + vbCrLf)
        End If

        'Step 5 :check crc32
        If Stap(6) And Prompt() And b_Connected Then
            TxtStatus.AppendText("Check CRC...")
            TxtSerial.Text = ""
            crc = ""
            Serial_Write("crc A0300000 1D00000" + vbLf)
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(6) = False
            Stap(7) = True
            TxtStatus.AppendText(vbTab & vbTab & "Done" & vbCrLf)
        End If

        ' If this line is missing, Stap(7) stays set, the boot settings are skipped and the method
        ' ends as aborted.
        If Stap(7) And TxtSerial.Text.Contains("CRC32 for a0300000 ... a1ffffff") And b_Connected Then
            crc = Mid$(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper
            If crc = CRC32 Then
                TxtStatus.AppendText("CRC check OK  ==> " & crc & n)
            Else
                TxtStatus.AppendText("CRC check Failed !!!" & vbCrLf)
                MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Me.Text)
                GoTo Recovery_exit
            End If
            While Not Prompt()
                Application.DoEvents()
            End While
            Stap(7) = False
            Stap(8) = True
        End If

        'step 7: set bootargs
        If Stap(8) And Prompt() And b_Connected Then
            ' The same six commands as Flash_Org's entry 0, pointing the default boot at a0300000.
            ' saveenv comes last so the settings persist.
            Dim bootargs_0() As String = {"set bootdesc_0 '---flash---'", _
                "set bootcmd_0 'run hwnfconf;run ipconf; run bootargs_0;bootm a0300000'", _
                "set bootargs_0 'setenv bootargs console=ttyAS1,115200 root=/dev/mtdblock3 rootfstype=squashfs ip=$netcfg nwhwconf=$nwhwnet bigphysarea=4060 stmmaceth=msglvl:0,watchdog:4000,rxsize:16 loglevel=0'", _
                "set default 0", "set menutimeout 2000", "saveenv"}
            TxtStatus.AppendText("Set bootargs for Recovery..." & vbCrLf & vbCrLf)
            For i As Integer = 0 To 5
                TxtSerial.Text = ""
                TxtStatus.AppendText(bootargs_0(i) & n)
                Serial_Write(bootargs_0(i) + vbLf)
                While Not Prompt()
                    Application.DoEvents()
                End While
                Thread.Sleep(200)
            Next
            ' This success text is written before the Stap(9) check; the aborted path never
            ' reaches this block.
            TxtStatus.AppendText(vbCrLf & "Recovery image installed" & vbCrLf)
            Stap(8) = False
            Stap(9) = True
        End If

        If Not Stap(9) Then
            TxtStatus.AppendText(vbCrLf & "Install aborted" & vbCrLf)
            MsgBox("Recovery image not installed !!!", MsgBoxStyle.Exclamation, Me.Text)
            GoTo Recovery_exit
        End If
        b_start_transfer = False
        MsgBox("Recovery image installed." & vbCrLf & "Press the 'boot' button or power off - power on your AT700", MsgBoxStyle.Information, Me.Text)

Recovery_exit:
        CmdInstall.Enabled = True
        ChkUSBrecovery.Enabled = True
        CmdBoot.Enabled = True
        CmdReboot.Enabled = True
        GroupBox1.Enabled = True
        GroupBox3.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True
        GroupBox17.Enabled = True
        ' Besides the shared flags, this exit also clears B_Pauze_log and b_recovery, which the
        ' two flash methods' exits leave alone.
        B_Pauze_log = False
        b_start_transfer = False
        b_recovery = False
        ' Clears Stap(0) through Stap(20), then rearms Stap(0) only when B_Connect is set.
        For i As Integer = 0 To 20
            Stap(i) = False
        Next
        If B_Connect Then
            b_wait_ping = False
            Stap(0) = True
        End If
    End Sub

    ''' <summary>
    ''' Lets only the digits 0 to 9 (codes 48 to 57) and backspace (8) through. Setting Handled to
    ''' True drops any other typed key before it reaches the text box.
    ''' </summary>
    Private Sub TxtMenuTimeout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMenuTimeout.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        If Not ((KeyAscii >= 48 AndAlso KeyAscii <= 57) OrElse KeyAscii = 8) Then e.Handled = True
    End Sub

    Private Sub ChkUSBmaxi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkUSBmaxi.CheckedChanged
        ' While checked, Label27 lists the stick preparation for uflasherHDbox.app. Unchecking
        ' empties the label again.
        If ChkUSBmaxi.Checked Then
            Label27.Text = "- format USB-stick as fat32" & vbCrLf & _
                            "- copy uflasherHDbox.app to USB" & vbCrLf & _
                            "- remove all other USB-devices" & vbCrLf & _
                            "- put the USB-stick in the front USB-port"
        Else
            Label27.Text = ""
        End If
    End Sub

    Private Sub ChkUSBorg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkUSBorg.CheckedChanged
        ' While checked, Label28 shows the same preparation steps for ubootflasherOrg.app.
        ' Unchecking clears it.
        If ChkUSBorg.Checked Then
            Label28.Text = "- format USB-stick as fat32" & vbCrLf & _
                            "- copy ubootflasherOrg.app to USB" & vbCrLf & _
                            "- remove all other USB-devices" & vbCrLf & _
                            "- put the USB-stick in the front USB-port"
        Else
            Label28.Text = ""
        End If
    End Sub

    Private Sub ChkUSBrecovery_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkUSBrecovery.CheckedChanged
        ' While checked, Label29 shows the steps for urecoverAT_700.app, the file CmdInstall loads
        ' with fatload. Unchecking clears it.
        If ChkUSBrecovery.Checked Then
            Label29.Text = "- format USB-stick as fat32" & vbCrLf & _
                            "- copy urecoverAT_700.app to USB" & vbCrLf & _
                            "- remove all other USB-devices" & vbCrLf & _
                            "- put the USB-stick in the front USB-port"
        Else
            Label29.Text = ""
        End If
    End Sub

End Class
