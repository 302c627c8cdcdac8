Imports System.IO
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ' Relays from the receive and TFTP threads to the UI thread.
    Delegate Sub DelegateTrace(ByVal value As Integer)
    Delegate Sub DelegateTrace1(ByVal text As String)

    Dim B_Pauze_log As Boolean
    Dim B_Serial_open As Boolean
    Dim B_atc1000 As Boolean
    Dim B_readGateway As Boolean
    Dim B_readIp As Boolean
    Dim B_readMac As Boolean
    Dim B_readServer As Boolean
    Dim B_readSubm As Boolean
    Dim B_readReseller As Boolean
    Dim B_settings_NOK As Boolean
    Dim b_AT700 As Boolean
    Dim b_start_Icon As Boolean
    Dim b_start_com As Boolean
    Dim b_stoponce As Boolean
    Dim b_stoponce1 As Boolean
    Dim S_logpart As String
    Dim S_comport As String = ""
    Dim tt As String
    Dim findLF As Integer
    Dim TotalBytes As Integer
    Dim percent6 As Integer
    Dim readBuffer(255) As Byte
    Dim client As TcpClient
    Dim ThreadSerialReceive As Thread
    Dim ThreadTrace As Thread
    Dim logLock As New Object

    ''' <summary>
    ''' The box keeps its reseller-id as two 32-bit words at this flash address.
    ''' </summary>
    Const Reseller_adres As String = "a0020000"
    Const Settings_file As String = "\CyroTra.ini"
    Const Log_file As String = "\CyroTra.log"
    Const Custom_file As String = "\custom_bootargs.txt"
    Const Reseller_file As String = "\resellers.txt"

    Private Sub Frmmain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If IO.File.Exists(Application.StartupPath & Settings_file) Then
            For Each line As String In IO.File.ReadAllLines(Application.StartupPath & Settings_file)
                Dim p As Integer = InStr(line, "=")
                If p > 0 Then
                    Dim value As String = Mid(line, p + 1)
                    Select Case Mid(line, 1, p - 1)
                        Case "ip" : TxtIp.Text = value
                        Case "gateway" : TxtGateway.Text = value
                        Case "serverip" : TxtServerip.Text = value
                        Case "submask" : TxtSubmask.Text = value
                        Case "mac" : TxtMac.Text = value
                        Case "port" : S_comport = value
                        Case "tftp512" : Chk512.Checked = (value = "True")
                        Case "atc1000" : B_atc1000 = (value = "True")
                        Case "atcip" : TxtATCip.Text = value
                        Case "atcport" : TxtATCport.Text = value
                    End Select
                End If
            Next
        End If
        Label34.Visible = B_atc1000
        Label35.Visible = B_atc1000
        TxtATCip.Visible = B_atc1000
        TxtATCport.Visible = B_atc1000
        If IO.File.Exists(Application.StartupPath & Reseller_file) Then
            For Each line As String In IO.File.ReadAllLines(Application.StartupPath & Reseller_file)
                If line.Trim() <> "" Then CmbReseller.Items.Add(line.Trim())
            Next
        End If
        comports()
        Check_settings()
    End Sub

    Private Sub Save_settings()
        IO.File.WriteAllText(Application.StartupPath & Settings_file, _
            "ip=" & TxtIp.Text & vbCrLf & _
            "gateway=" & TxtGateway.Text & vbCrLf & _
            "serverip=" & TxtServerip.Text & vbCrLf & _
            "submask=" & TxtSubmask.Text & vbCrLf & _
            "mac=" & TxtMac.Text & vbCrLf & _
            "port=" & CmbPort.Text & vbCrLf & _
            "tftp512=" & Chk512.Checked & vbCrLf & _
            "atc1000=" & B_atc1000 & vbCrLf & _
            "atcip=" & TxtATCip.Text & vbCrLf & _
            "atcport=" & TxtATCport.Text & vbCrLf)
    End Sub

    Private Sub Check_settings()
        Const ip As String = "^((25[0-5]|2[0-4]\d|[01]?\d?\d)\.){3}(25[0-5]|2[0-4]\d|[01]?\d?\d)$"
        B_settings_NOK = Not (Regex.IsMatch(TxtIp.Text, ip) And Regex.IsMatch(TxtGateway.Text, ip) And _
            Regex.IsMatch(TxtServerip.Text, ip) And Regex.IsMatch(TxtSubmask.Text, ip) And _
            Regex.IsMatch(TxtMac.Text, "^([0-9A-Fa-f]{2}:){5}[0-9A-Fa-f]{2}$"))
    End Sub

    Private Sub comports()
        CmbPort.Items.Clear()
        For Each port As String In System.IO.Ports.SerialPort.GetPortNames()
            CmbPort.Items.Add(port)
        Next
        If CmbPort.Items.Contains(S_comport) Then CmbPort.SelectedItem = S_comport
    End Sub

    ''' <summary>
    ''' Writes one line to the log file beside the program, unless logging is paused.
    ''' </summary>
    Private Sub Debug_log(ByVal text As String)
        If B_Pauze_log Then Exit Sub
        SyncLock logLock
            IO.File.AppendAllText(Application.StartupPath & Log_file, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & _
                text.Replace(vbCr, "").Replace(vbLf, " ") & vbCrLf)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Leading zeros dropped from each part, as U-Boot takes an address: "192.168.001.010" gives
    ''' "192.168.1.10". Text without dots, such as a MAC, is returned unchanged.
    ''' </summary>
    Private Function IP_adres(ByVal adres As String) As String
        If Not adres.Contains(".") Then Return adres
        Dim parts() As String = adres.Split("."c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = CStr(Val(parts(i)))
        Next
        Return String.Join(".", parts)
    End Function

    Private Sub Screen_data_disable(ByVal enable As Boolean)
        CmdUrecover.Enabled = enable
        GroupBox1.Enabled = enable
        GroupBox2.Enabled = enable
        GroupBox3.Enabled = enable
        GroupBox5.Enabled = enable
        GroupBox6.Enabled = enable
        GroupBox8.Enabled = enable
        GroupBox10.Enabled = enable
        GroupBox14.Enabled = enable
        GroupBox17.Enabled = enable
    End Sub

    ''' <summary>
    ''' Closes the connection so that CmdStart_Click can open it again. The receive thread closes the
    ''' port or socket itself once B_Serial_open is cleared. Its read blocks until data comes: a
    ''' shut-down socket ends it, and on the serial port a line feed makes the box answer.
    ''' </summary>
    Private Sub Disconnect()
        B_Serial_open = False
        ' The box settings read and the boot stop write to the box; after the shut-down below the
        ' socket is no longer connected, so neither may tick in the waits that follow.
        Timer2.Enabled = False
        Timer3.Enabled = False
        If Not B_atc1000 Then
            Serial_Write(vbLf)
        ElseIf client IsNot Nothing Then
            client.Client.Shutdown(SocketShutdown.Receive)
        End If
        ' The receive thread may be waiting in Invoke for this thread, so messages are pumped.
        Do While ThreadSerialReceive IsNot Nothing AndAlso ThreadSerialReceive.IsAlive
            Application.DoEvents()
        Loop
        ' After the shut-down the socket may no longer count as connected, so the thread leaves it open.
        If client IsNot Nothing Then client.Close()
        b_Connected = False
        Do While ThreadTrace IsNot Nothing AndAlso ThreadTrace.IsAlive
            Application.DoEvents()
        Loop
        If listenerTrace IsNot Nothing Then listenerTrace.Close()
        B_Connect = False
        B_bootstop = False
        I_bootstop = 0
        b_stoponce = False
        b_stoponce1 = False
        CmdStart.Enabled = True
        CmbPort.Enabled = True
        CmdSearchCom.Enabled = True
    End Sub

    Private Sub Check_MaxiUboot()
        If TxtSerial.Text.Contains("STi710x>") Then
            b_AT700_org = True
            Debug_log("Original U-boot detected")
        ElseIf TxtSerial.Text.Contains("HDBOX>") Then
            b_AT700_org = False
            Debug_log("Maxi U-boot detected")
        End If
    End Sub

    ''' <summary>
    ''' Asks the box for its reseller-id; Read_Reseller takes the reply from setText when it arrives.
    ''' </summary>
    Private Sub Check_Reseller()
        B_readReseller = True
        Serial_Write("md.l " & Reseller_adres & " 2" & vbLf)
        GroupBox17.Enabled = True
    End Sub

    Private Sub Read_Reseller()
        Dim f1 As Integer = InStr(TxtSerial.Text, Reseller_adres & ": ")
        If f1 > 0 And Prompt() Then
            TxtCReseller.Text = Mid(TxtSerial.Text, f1 + 10, 8).ToUpper
            TxtCLoader.Text = Mid(TxtSerial.Text, f1 + 19, 8).ToUpper
            B_readReseller = False
        End If
    End Sub

    Private Sub Load_Custom_bootargs()
        If IO.File.Exists(Application.StartupPath & Custom_file) Then
            CustomBootargs = IO.File.ReadAllText(Application.StartupPath & Custom_file)
        Else
            CustomBootargs = ""
        End If
    End Sub

    ''' <summary>
    ''' A 64K U-Boot environment sector: the CRC-32 of the data area as 4 little-endian bytes, then
    ''' the data area, the bootargs bytes padded with zeros.
    ''' </summary>
    Private Sub Create_bootarg_sector()
        Dim data(65536 - 4 - 1) As Byte
        If bootargs IsNot Nothing Then Buffer.BlockCopy(bootargs, 0, data, 0, bootargs.Length)
        ReDim bootargs_Chk(65535)
        BitConverter.GetBytes(Convert.ToUInt32(GetCRC32_bootarg(data), 16)).CopyTo(bootargs_Chk, 0)
        data.CopyTo(bootargs_Chk, 4)
    End Sub

    ''' <summary>
    ''' A line of the resellers file is a name followed by the two words of its reseller-id.
    ''' </summary>
    Private Sub CmbReseller_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CmbReseller.SelectedIndexChanged
        Dim words() As String = CmbReseller.SelectedItem.ToString().Split(New Char() {" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length >= 2 Then
            TxtReseller.Text = words(words.Length - 2)
            TxtLoader.Text = words(words.Length - 1)
        End If
    End Sub

    Private Sub ChkManual_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkManual.CheckedChanged
        TxtReseller.ReadOnly = Not ChkManual.Checked
        TxtLoader.ReadOnly = Not ChkManual.Checked
    End Sub

    ''' <summary>
    ''' Writes the reseller-id into its flash sector: the sector is copied to RAM, the two words put in,
    ''' and the sector erased and written back.
    ''' </summary>
    Private Sub CmdSetreseller_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdSetreseller.Click
        If Not (Regex.IsMatch(TxtReseller.Text, "^[0-9A-Fa-f]{8}$") And Regex.IsMatch(TxtLoader.Text, "^[0-9A-Fa-f]{8}$")) Then
            Debug_log("Reseller-id NOK !!!")
            MsgBox("Please check the reseller-id !!!" & n & "Two times 8 hex digits", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        Dim sector_end As String = Hex(CLng("&H" & Reseller_adres) + &HFFFFL)
        Dim commands() As String = {"cp.b " & Reseller_adres & " a4000000 10000", _
            "mw.l a4000000 " & TxtReseller.Text, "mw.l a4000004 " & TxtLoader.Text, _
            "protect off " & Reseller_adres & " " & sector_end, "erase " & Reseller_adres & " " & sector_end, _
            "cp.b a4000000 " & Reseller_adres & " 10000", "protect on " & Reseller_adres & " " & sector_end}

        ' The other tabs and the connection stay locked while the flash is written.
        Dim locked() As Control = {CmdSetreseller, GroupBox1, GroupBox2, GroupBox3, GroupBox5, GroupBox6, GroupBox7, GroupBox8, GroupBox10, GroupBox14}
        For Each c As Control In locked
            c.Enabled = False
        Next
        TxtStatus13.Text = ""
        TxtStatus13.AppendText("Set reseller-id " & TxtReseller.Text & " " & TxtLoader.Text & n & n)
        For Each command As String In commands
            TxtSerial.Text = ""
            TxtStatus13.AppendText(command & n)
            Serial_Write(command & vbLf)
            While Prompt() = False
                Application.DoEvents()
            End While
        Next
        TxtStatus13.AppendText(n & "Done" & n)
        For Each c As Control In locked
            c.Enabled = True
        Next
        Check_Reseller()
    End Sub

End Class
