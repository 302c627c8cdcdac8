' Drives a bootloader's environment over a serial link from the main form. Most buttons write text
' commands with Serial_Write and, after each one, wait in a DoEvents loop until Prompt() returns
' True before sending the next. Set Defaults sends one of two things. It sends either a fixed
' table of network settings and boot-menu entries shaped by the SATA box and the default-entry
' radio buttons, or, with Custom checked, one set command per name=value line of the custom file;
' both end with saveenv. Other buttons change only the default entry or the menu timeout, start
' booting, reset and reconnect, or save printenv output to a file.
Imports System.IO
Imports System.IO.Ports
Imports System.ComponentModel.PropertyDescriptor
Imports System.Threading

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    Dim bootargs() As Byte
    ''' <summary>
    ''' Set to True when a multi-command sequence starts in Set Defaults, the default-entry button
    ''' or the timeout button, and back to False when that sequence restores its controls.
    ''' </summary>
    Dim b_start_transfer As Boolean

    ''' <summary>
    ''' Filled by Load_Custom_bootargs and read right after that call; Set Defaults splits it on CR,
    ''' and a length under 1 aborts the run.
    ''' </summary>
    Public CustomBootargs As String

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtSerial As System.Windows.Forms.RichTextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtStatus1 As System.Windows.Forms.RichTextBox
    Friend WithEvents CmdBootdesc As System.Windows.Forms.Button
    Friend WithEvents CmdBoot As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkSata As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMac As System.Windows.Forms.TextBox
    Friend WithEvents TxtSubmask As System.Windows.Forms.TextBox
    Friend WithEvents TxtServerip As System.Windows.Forms.TextBox
    Friend WithEvents TxtGateway As System.Windows.Forms.TextBox

    Private Sub CmdBootdesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBootdesc.Click
        Dim bootdefault As String

        ' The controls are disabled because DoEvents below keeps the form live, and a second click
        ' could otherwise start a sequence in the middle of this one; the exit label re-enables
        ' the same set.
        CmdBootdesc.Enabled = False
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        b_start_transfer = True

        ' Holds 51 slots: the default path fills indexes 1 to 41 and leaves 0 unused, while the
        ' custom path resizes the array to the file's line count.
        Dim utemp(50) As String
        Dim max_bootdesc As Integer
        Dim lin As Integer
        Dim bootip, bootgatw, bootsvrip, bootmac, bootsub As String

        ' Every field, the MAC and netmask included, goes through IP_adres after trimming; these
        ' results are used only by the default path.
        bootip = IP_adres(Trim(TxtIp.Text))
        bootsvrip = IP_adres(Trim(TxtServerip.Text))
        bootgatw = IP_adres(Trim(TxtGateway.Text))
        bootmac = IP_adres(Trim(TxtMac.Text))
        bootsub = IP_adres(Trim(TxtSubmask.Text))

        ' Maps the selected radio button to a menu entry number. RadioButton2 gives 9,
        ' RadioButton3 to RadioButton10 give 1 to 8, and with none of them checked the value stays
        ' 0. For example, RadioButton7 yields "5", later sent as "set default 5".
        bootdefault = "0"
        If (RadioButton2.Checked = True) Then
            bootdefault = "9"
        ElseIf (RadioButton3.Checked = True) Then
            bootdefault = "1"
        ElseIf (RadioButton4.Checked = True) Then
            bootdefault = "2"
        ElseIf (RadioButton5.Checked = True) Then
            bootdefault = "3"
        ElseIf (RadioButton6.Checked = True) Then
            bootdefault = "4"
        ElseIf (RadioButton7.Checked = True) Then
            bootdefault = "5"
        ElseIf (RadioButton8.Checked = True) Then
            bootdefault = "6"
        ElseIf (RadioButton9.Checked = True) Then
            bootdefault = "7"
        ElseIf (RadioButton10.Checked = True) Then
            bootdefault = "8"
        End If

        If (ChkCustom.Checked = True) Then
            Load_Custom_bootargs()
            ' An empty file jumps to the exit label, which restores the controls and clears
            ' b_start_transfer without anything being sent.
            If (CustomBootargs.Length < 1) Then
                MsgBox("Custom bootargs file is empty !!!" & n & "Set Bootargs aborted", vbCritical, Me.Text)
                GoTo CmdBootdesc_Click_exit
            End If
            Dim strAr() As String
            Dim one As Integer
            Dim tempstr As String

            ' Splitting on CR alone leaves the LF of a CRLF line ending at the start of the next
            ' piece; the name cleanup below removes it.
            strAr = CustomBootargs.Split(CChar(vbCr))
            max_bootdesc = strAr.Count - 1
            ReDim utemp(max_bootdesc)

            For lin = 0 To max_bootdesc
                ' Worked example: in "bootdelay=3" the "=" is at position 10, so the name is
                ' characters 1 to 9, "bootdelay", and the command becomes "set bootdelay '3'". A
                ' line with no "=" becomes an empty slot.
                one = InStr(strAr(lin), "=")
                If (one > 0) Then
                    tempstr = Trim(Mid(strAr(lin), 1, one - 1))
                    tempstr = tempstr.Replace(Chr(10), "")
                    utemp(lin) = "set " & tempstr & " '" + Trim(Mid(strAr(lin), one + 1)) + "'"
                Else
                    utemp(lin) = ""
                End If
            Next lin

            For lin = 0 To max_bootdesc
                Cursor.Current = Cursors.WaitCursor
                TxtSerial.Text = ""
                ' VB compares Nothing as an empty string, so this passes only for non-empty slots;
                ' blank lines and lines without "=" send nothing.
                If (utemp(lin) <> "" Or utemp(lin) <> Nothing) Then
                    TxtStatus1.AppendText(utemp(lin) & n)
                    ' Moving the caret to the end and focusing the box keeps the newest command in
                    ' view, and Refresh repaints it before the write.
                    TxtStatus1.SelectionStart = TxtStatus1.TextLength
                    TxtStatus1.Focus()
                    TxtStatus1.Refresh()
                    Call Serial_Write(utemp(lin) & Chr(10))
                    ' Waits, with no time limit, until Prompt() returns True; DoEvents keeps the
                    ' form processing messages during the wait.
                    While Prompt() = False
                        Application.DoEvents()
                    End While
                    ' This 200 ms sleep runs on the UI thread after each prompt, so the next
                    ' command is held back that long.
                    Thread.Sleep(200)
                End If
            Next lin
            TxtSerial.Text = ""
            ' Every file line becomes a set command, so saveenv is sent once on its own after them
            ' to store the values.
            Call Serial_Write("saveenv" & Chr(10))
            While Prompt() = False
                Application.DoEvents()
            End While
        Else
            ' The network values come first because later entries refer to them by name ($ipaddr,
            ' ${ethaddr} and so on). hwnfconf and ipconf assemble them into nwhwnet and netcfg,
            ' which entry 0's arguments use.
            utemp(1) = "set ipaddr " & bootip
            utemp(2) = "set serverip " & bootsvrip
            utemp(3) = "set gatewayip " & bootgatw
            utemp(4) = "set ethaddr " & bootmac
            utemp(5) = "set netmask " & bootsub
            utemp(6) = "set hwnfconf 'set nwhwnet device:eth0,hwaddr:$ethaddr'"
            utemp(7) = "set ipconf 'set netcfg $ipaddr:$serverip:$gatewayip:$netmask'"
            ' bootcmd opens the boot menu with the stored menutimeout and default, so the entry
            ' numbers defined here must match the numbers the radio buttons produce.
            utemp(8) = "set bootcmd 'bootmenu $menutimeout $default'"
            utemp(9) = "set bootdesc_0 'FLASH'"
            utemp(10) = "set bootcmd_0 'run hwnfconf;run ipconf; run bootargs_0;bootm a0300000'"
            utemp(11) = "set bootargs_0 'setenv bootargs console=ttyAS1,115200 root=/dev/mtdblock3 rootfstype=squashfs ip=$netcfg nwhwconf=$nwhwnet bigphysarea=4060 stmmaceth=msglvl:0,watchdog:4000,rxsize:16 loglevel=0'"

            ' Unchecked, entries 1 to 4 load from USB partitions 1 to 4 with /dev/sda roots and
            ' entries 5 to 8 are cleared. Checked, 1 to 4 are cleared and 5 to 8 load the same
            ' partitions with /dev/sdb roots. Entry 9 appears in both, so slots 12 to 41 line up
            ' either way.
            If (ChkSata.Checked = False) Then
                utemp(12) = "set bootdesc_1 'USB I'"
                utemp(13) = "set bootcmd_1 'usb reset; sleep 3; ext2load usb 0:1 a5000000 /boot/uImage; run bootargs_1; bootm a5000000'"
                utemp(14) = "set bootargs_1 'set bootargs console=ttyAS1,115200 root=/dev/sda1 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(15) = "set bootdesc_2 'USB II'"
                utemp(16) = "set bootcmd_2 'usb reset; sleep 3; ext2load usb 0:2 a5000000 /boot/uImage; run bootargs_2; bootm a5000000'"
                utemp(17) = "set bootargs_2 'set bootargs console=ttyAS1,115200 root=/dev/sda2 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(18) = "set bootdesc_3 'USB III'"
                utemp(19) = "set bootcmd_3 'usb reset; sleep 3; ext2load usb 0:3 a5000000 /boot/uImage; run bootargs_3; bootm a5000000'"
                utemp(20) = "set bootargs_3 'set bootargs console=ttyAS1,115200 root=/dev/sda3 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(21) = "set bootdesc_4 'USB IV'"
                utemp(22) = "set bootcmd_4 'usb reset; sleep 3; ext2load usb 0:4 a5000000 /boot/uImage; run bootargs_4; bootm a5000000'"
                utemp(23) = "set bootargs_4 'set bootargs console=ttyAS1,115200 root=/dev/sda4 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(24) = "set bootdesc_9 'E FLASH'"
                utemp(25) = "set bootcmd_9 'run bootargs_9;bootm a0040000'"
                utemp(26) = "set bootargs_9 'set bootargs console=ttyAS1,115200 root=/dev/mtdblock2 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=0 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"

                ' A set with a name and no value leaves that variable without a value on the
                ' device, clearing any menu entry stored there before.
                utemp(27) = "set bootdesc_5"
                utemp(28) = "set bootcmd_5"
                utemp(29) = "set bootargs_5"
                utemp(30) = "set bootdesc_6"
                utemp(31) = "set bootcmd_6"
                utemp(32) = "set bootargs_6"
                utemp(33) = "set bootdesc_7"
                utemp(34) = "set bootcmd_7"
                utemp(35) = "set bootargs_7"
                utemp(36) = "set bootdesc_8"
                utemp(37) = "set bootcmd_8"
                utemp(38) = "set bootargs_8"

                ' Slots 39 to 41 are identical in both branches: the default entry, the timeout
                ' exactly as typed, then saveenv.
                utemp(39) = "set default " & bootdefault
                utemp(40) = "set menutimeout " & TxtMenuTimeout.Text
                utemp(41) = "saveenv"
            Else
                utemp(12) = "set bootdesc_1"
                utemp(13) = "set bootcmd_1"
                utemp(14) = "set bootargs_1"
                utemp(15) = "set bootdesc_2"
                utemp(16) = "set bootcmd_2"
                utemp(17) = "set bootargs_2"
                utemp(18) = "set bootdesc_3"
                utemp(19) = "set bootcmd_3"
                utemp(20) = "set bootargs_3"
                utemp(21) = "set bootdesc_4"
                utemp(22) = "set bootcmd_4"
                utemp(23) = "set bootargs_4"
                utemp(24) = "set bootdesc_5 'SUSB I'"
                utemp(25) = "set bootcmd_5 'usb reset; sleep 3; ext2load usb 0:1 a5000000 /boot/uImage; run bootargs_5; bootm a5000000'"
                utemp(26) = "set bootargs_5 'set bootargs console=ttyAS1,115200 root=/dev/sdb1 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(27) = "set bootdesc_6 'SUSB II'"
                utemp(28) = "set bootcmd_6 'usb reset; sleep 3; ext2load usb 0:2 a5000000 /boot/uImage; run bootargs_6; bootm a5000000'"
                utemp(29) = "set bootargs_6 'set bootargs console=ttyAS1,115200 root=/dev/sdb2 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(30) = "set bootdesc_7 'SUSB III'"
                utemp(31) = "set bootcmd_7 'usb reset; sleep 3; ext2load usb 0:3 a5000000 /boot/uImage; run bootargs_7; bootm a5000000'"
                utemp(32) = "set bootargs_7 'set bootargs console=ttyAS1,115200 root=/dev/sdb3 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(33) = "set bootdesc_8 'SUSB IV'"
                utemp(34) = "set bootcmd_8 'usb reset; sleep 3; ext2load usb 0:4 a5000000 /boot/uImage; run bootargs_8; bootm a5000000'"
                utemp(35) = "set bootargs_8 'set bootargs console=ttyAS1,115200 root=/dev/sdb4 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=5 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"
                utemp(36) = "set bootdesc_9 'E FLASH'"
                utemp(37) = "set bootcmd_9 'run bootargs_9;bootm a0040000'"
                utemp(38) = "set bootargs_9 'set bootargs console=ttyAS1,115200 root=/dev/mtdblock2 rw mem=128m ip=${ipaddr}:${serverip}:${gatewayip}:${netmask}:AT700:eth0:off coprocessor_mem=4m@0x10000000,4m@0x10400000 rootdelay=0 nwhwconf=device:eth0,hwaddr:${ethaddr} init=/bin/devinit'"

                utemp(39) = "set default " & bootdefault
                utemp(40) = "set menutimeout " & TxtMenuTimeout.Text
                utemp(41) = "saveenv"
            End If

            Dim l As Boolean
            ' Both branches fill slots 1 through 41, so the count is 41 whatever the box state.
            If (ChkSata.Checked = True) Then
                max_bootdesc = 41
            Else
                max_bootdesc = 41
            End If

            For lin = 1 To max_bootdesc
                Cursor.Current = Cursors.WaitCursor
                l = False
                TxtSerial.Text = ""
                ' Slot 4 always holds the ethaddr command, so this test passes for every slot and
                ' all 41 commands are sent in order.
                If (lin <> 4 Or utemp(lin) <> "" Or utemp(lin) <> Nothing) Then
                    If l = False Then
                        TxtStatus1.AppendText(utemp(lin) & n)
                        TxtStatus1.SelectionStart = TxtStatus1.TextLength
                        TxtStatus1.Focus()
                        TxtStatus1.Refresh()
                        Call Serial_Write(utemp(lin) & Chr(10))
                        While Prompt() = False
                            Application.DoEvents()
                        End While
                        Thread.Sleep(200)
                    End If
                End If
            Next lin
        End If

        TxtStatus1.AppendText(n & "Done setting default bootdesc_x")
        TxtStatus1.SelectionStart = TxtStatus1.TextLength
        TxtStatus1.Focus()
        MsgBox("Done setting default bootdesc_x for Maxi U-boot" & n & "Press the 'boot' button or power off - power on your AT700", vbInformation, Me.Text)

' Reached both after a normal run and from the empty-file jump, so restoring the controls here
' covers both paths.
CmdBootdesc_Click_exit:
        CmdBootdesc.Enabled = True
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True

        b_start_transfer = False
    End Sub

    ''' <summary>
    ''' Sends only the default entry and then saveenv, using the same radio-button mapping as Set
    ''' Defaults, and logs a readable label for the choice.
    ''' </summary>
    Private Sub CmdDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdDefault.Click
        Dim temp1, bootdefault As String

        CmdDefault.Enabled = False
        CmdBootdesc.Enabled = False
        CmdSetBoottimeout.Enabled = False
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        b_start_transfer = True

        bootdefault = "0"
        temp1 = "Original Flash boot"
        If (RadioButton2.Checked = True) Then
            bootdefault = "9"
        ElseIf (RadioButton3.Checked = True) Then
            bootdefault = "1"
        ElseIf (RadioButton4.Checked = True) Then
            bootdefault = "2"
        ElseIf (RadioButton5.Checked = True) Then
            bootdefault = "3"
        ElseIf (RadioButton6.Checked = True) Then
            bootdefault = "4"
        ElseIf (RadioButton7.Checked = True) Then
            bootdefault = "5"
        ElseIf (RadioButton8.Checked = True) Then
            bootdefault = "6"
        ElseIf (RadioButton9.Checked = True) Then
            bootdefault = "7"
        ElseIf (RadioButton10.Checked = True) Then
            bootdefault = "8"
        End If

        ' Example: RadioButton8 gives "6", logged as "S-USB2 boot". With no radio checked the
        ' value stays "0" and the label keeps its initial text.
        Select Case bootdefault
            Case "9"
                temp1 = "E2 Flash boot"
            Case "1"
                temp1 = "USB1 boot"
            Case "2"
                temp1 = "USB2 boot"
            Case "3"
                temp1 = "USB3 boot"
            Case "4"
                temp1 = "USB4 boot"
            Case "5"
                temp1 = "S-USB1 boot"
            Case "6"
                temp1 = "S-USB2 boot"
            Case "7"
                temp1 = "S-USB3 boot"
            Case "8"
                temp1 = "S-USB4 boot"
        End Select

        TxtSerial.Text = ""
        TxtStatus1.AppendText("Set boot default to " & temp1)
        TxtStatus1.SelectionStart = TxtStatus1.TextLength
        TxtStatus1.Focus()

        ' Each command ends with LF, and saveenv goes out only after Prompt() returns True for the
        ' set, so the new default is what gets stored.
        Call Serial_Write("set default " & bootdefault & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While

        TxtSerial.Text = ""
        Call Serial_Write("saveenv" & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While

        TxtStatus1.AppendText(vbTab & "Done" & vbNewLine)

        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True
        b_start_transfer = False

        CmdDefault.Enabled = True
        CmdBootdesc.Enabled = True
        CmdSetBoottimeout.Enabled = True
    End Sub

    ''' <summary>
    ''' Sends the timeout box's text exactly as typed as the menutimeout value, then saveenv, with
    ''' the same disable and restore steps as the default button.
    ''' </summary>
    Private Sub CmdSetBoottimeout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSetBoottimeout.Click
        CmdDefault.Enabled = False
        CmdBootdesc.Enabled = False
        CmdSetBoottimeout.Enabled = False
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        GroupBox5.Enabled = False
        GroupBox6.Enabled = False
        GroupBox7.Enabled = False
        GroupBox8.Enabled = False
        GroupBox10.Enabled = False
        GroupBox14.Enabled = False
        b_start_transfer = True

        TxtSerial.Text = ""
        TxtStatus1.AppendText("Set boot menu timeout to " & TxtMenuTimeout.Text)
        TxtStatus1.SelectionStart = TxtStatus1.TextLength
        TxtStatus1.Focus()

        Call Serial_Write("set menutimeout " & TxtMenuTimeout.Text & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While

        TxtSerial.Text = ""
        Call Serial_Write("saveenv" & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While

        TxtStatus1.AppendText(vbTab & "Done" & vbNewLine)

        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox5.Enabled = True
        GroupBox6.Enabled = True
        GroupBox7.Enabled = True
        GroupBox8.Enabled = True
        GroupBox10.Enabled = True
        GroupBox14.Enabled = True
        b_start_transfer = False

        CmdDefault.Enabled = True
        CmdBootdesc.Enabled = True
        CmdSetBoottimeout.Enabled = True
    End Sub

    ''' <summary>
    ''' Only this button is disabled while waiting; the group boxes and b_start_transfer are left as
    ''' they are.
    ''' </summary>
    Private Sub CmdBoot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdBoot.Click
        CmdBoot.Enabled = False
        Debug_log("Boot button pressed")
        TxtSerial.Text = ""
        Call Serial_Write("boot" & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While
        CmdBoot.Enabled = True
    End Sub

    Private Sub CmdReboot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReboot.Click
        CmdReboot.Enabled = False
        Debug_log("Reboot button pressed")
        TxtSerial.Text = ""
        Call Serial_Write("reset" & Chr(10))
        ' Instead of waiting for a prompt, this waits until the text "reset" appears in TxtSerial,
        ' which was emptied just before. Then Disconnect runs, and CmdStart_Click is called
        ' directly to connect again.
        While TxtSerial.Text.Contains("reset") = False
            Application.DoEvents()
        End While
        Call Disconnect()
        Debug_log("Connect again")
        Call CmdStart_Click(sender, e)
        CmdReboot.Enabled = True
    End Sub

    ''' <summary>
    ''' Custom makes "Set Defaults" send the custom bootargs file, which "Edit Custom" opens.
    ''' </summary>
    Private Sub ChkCustom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkCustom.CheckedChanged
        CmdCustom.Enabled = ChkCustom.Checked
    End Sub

    ''' <summary>
    ''' Opens the custom bootargs file, made empty when there is none, in the desktop's editor.
    ''' </summary>
    Private Sub CmdCustom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCustom.Click
        If Not IO.File.Exists(Application.StartupPath & Custom_file) Then IO.File.WriteAllText(Application.StartupPath & Custom_file, "")
        Process.Start(Application.StartupPath & Custom_file)
    End Sub

    ''' <summary>
    ''' Saves the box's environment as name=value lines, the form in which Custom sends it back.
    ''' </summary>
    Private Sub CmdSaveBootargs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSaveBootargs.Click
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        ' The dialog starts in the application folder and suggests Custom_file minus its first
        ' character, whereas the other handlers append the whole of Custom_file to StartupPath.
        SaveFileDialog1.FileName = Custom_file.Substring(1)
        ' Cancelling the dialog returns before any command is sent or any control is disabled.
        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        CmdSaveBootargs.Enabled = False
        TxtSerial.Text = ""
        Call Serial_Write("printenv" & Chr(10))
        While Prompt() = False
            Application.DoEvents()
        End While
        Dim lines As New List(Of String)
        ' printenv output is split on LF and only lines containing "=" are kept, which drops the
        ' echoed command. Joining them with CRLF lets the custom path's CR split separate them
        ' again.
        For Each line As String In TxtSerial.Text.Split(Chr(10))
            If line.Contains("=") Then lines.Add(line)
        Next
        ' FileName holds the full path chosen in the dialog, which need not be the file that Edit
        ' Custom opens.
        IO.File.WriteAllText(SaveFileDialog1.FileName, String.Join(vbCrLf, lines) & vbCrLf)
        CmdSaveBootargs.Enabled = True
    End Sub

End Class
