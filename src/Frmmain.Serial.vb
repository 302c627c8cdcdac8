' Connects to a device console over either a serial port (115200, 8N1) or a TCP socket, chosen by
' B_atc1000, and runs the dialogue with the device's boot environment. CmdStart_Click opens the
' link and starts Serial_Receive on a background thread. That thread hands each chunk to setText,
' which runs on the UI thread and appends it to TxtSerial. setText also spots the first prompt to
' unlock the controls and start the TFTP listener, and parses values whenever a B_read* flag is
' set. Button handlers clear TxtSerial, send a command through Serial_Write, and pump messages
' until Prompt sees a prompt at the end of that text. Einde clears B_Serial_open, saves settings
' and ends the program.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets every status box, then opens the link only if it is not already open and the settings
    ''' pass; the link is either the serial port or the TCP client.
    ''' </summary>
    Private Sub CmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStart.Click
        TxtStatus.Text = ""
        TxtStatus1.Text = ""
        TxtStatus2.Text = ""
        TxtStatus3.Text = ""
        TxtStatus4.Text = ""
        TxtStatus11.Text = ""
        TxtStatus12.Text = ""
        TxtStatus13.Text = ""
        TxtStatus.AppendText("Wait for Serial connection....")
        TxtStatus1.AppendText("Wait for Serial connection....")
        TxtStatus2.AppendText("Wait for Serial connection....")
        TxtStatus3.AppendText("Wait for Serial connection....")
        TxtStatus4.AppendText("Wait for Serial connection....")
        TxtStatus11.AppendText("Wait for Serial connection....")
        TxtStatus12.AppendText("Wait for Serial connection....")
        TxtStatus13.AppendText("Wait for Serial connection....")
        Debug_log("Started " + Me.Text)
        If B_atc1000 = True Then
            TxtATCip.Enabled = False
            TxtATCport.Enabled = False
        End If
        ' Four file paths are built in the program's startup folder; three of them are checked
        ' below.
        fileUrecAT700 = Application.StartupPath & "\urecoverAT_700.app"
        fileMaxi = Application.StartupPath & "\uflasherHDbox.app"
        fileUrecover = Application.StartupPath & "\ubootflasherOrg.app"
        fileMini = Application.StartupPath & "\ubootflasherMini.app"
        ' Clears all 11 step flags, indexes 0 to 10.
        For I As Integer = 0 To 10 Step 1
            Stap(I) = False
        Next
        ' When the serial port is already open this handler does nothing more. With B_atc1000 set,
        ' this branch is never taken, so each click makes a new TCP connection.
        If Serial.IsOpen = True And B_atc1000 = False Then
        ElseIf B_settings_NOK = True Then
            Debug_log("Settings NOK !!!")
            MsgBox("Please check your settings !!!", MsgBoxStyle.Exclamation, Me.Text)
        Else
            ' Each check returns True on failure. A failed check only logs, or logs and shows a
            ' message; none of them stops the connection.
            If Check_Maxi_file(fileMaxi) = True Then
                Debug_log("Maxi U-boot file missing or wrong filesize or CRC-check failed")
            End If
            If Check_Original_file(fileUrecover) = True Then
                Debug_log("Original U-boot file missing or wrong filesize or CRC-check failed")
                MsgBox("Please check your install files !!!" & vbCrLf & vbCrLf & "Original U-boot file missing or wrong filesize or CRC-check failed", MsgBoxStyle.Exclamation, Me.Text)
            End If
            If Check_Recovery_fileAT(fileUrecAT700) = True Then
                Debug_log("Original Recovery Images AT700 file missing or wrong filesize or CRC-check failed")
                MsgBox("Please check your install files !!!" & vbCrLf & vbCrLf & "Original Recovery Images AT700 file missing or wrong filesize or CRC-check failed", MsgBoxStyle.Exclamation, Me.Text)
            End If


            TxtSerial.Clear()
            Try

                If B_atc1000 = False Then
                    Serial.PortName = CmbPort.Text
                    Serial.BaudRate = 115200
                    Serial.DataBits = 8
                    Serial.Parity = System.IO.Ports.Parity.None
                    Serial.StopBits = System.IO.Ports.StopBits.One
                    Debug_log("Opening port " & CmbPort.Text & " settings: 115200,8,N,1")
                    Serial.Open()
                Else
                    Debug_log("Connecting with ATC-1000 " & TxtATCip.Text & " " & TxtATCport.Text)
                    ' The TcpClient constructor connects at once; a bad host, a port text Int
                    ' cannot convert, or a refused connection throws into the Catch below.
                    client = New System.Net.Sockets.TcpClient(TxtATCip.Text, Int(TxtATCport.Text))
                    Thread.Sleep(500)
                End If

                ' These lines run only after the open or connect succeeded, because any exception
                ' above jumps straight to Catch and leaves the controls enabled.
                CmdStart.Enabled = False
                CmbPort.Enabled = False
                CmdSearchCom.Enabled = False
                ' Timer4 is switched off again by setText as soon as the first data arrives.
                Timer4.Enabled = True
                ' Character 3 is Ctrl-C, followed by a line feed. The device's reply is buffered
                ' and picked up by the receive thread started just below.
                Serial_Write(Chr(3) + Chr(10))
                TxtSerial.Focus()
                ' The flag must be True before the thread starts, since Serial_Receive loops only
                ' while it is set and would return at once otherwise.
                B_Serial_open = True
                ThreadSerialReceive = New Thread(AddressOf Serial_Receive)
                ThreadSerialReceive.IsBackground = True
                ThreadSerialReceive.Start()
                b_start_com = True
                b_start_Icon = True
            Catch ex As Exception
                Debug_log(ex.Message)
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
        End If

    End Sub

    Private Sub CmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdExit.Click
        Debug_log("Exit button pressed")
        Einde()
    End Sub
    ''' <summary>
    ''' The button stays disabled during the scan; the half-second Sleep blocks the UI thread.
    ''' </summary>
    Private Sub CmdSearchCom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSearchCom.Click
        CmdSearchCom.Enabled = False
        Debug_log("Search Comports button pressed")
        System.Threading.Thread.Sleep(500)
        comports()
        CmdSearchCom.Enabled = True
    End Sub
    Private Sub Einde()
        b_start_Icon = False
        ' Clearing this flag makes the Serial_Receive loop stop after its current read.
        B_Serial_open = False
        ' End waits for the receive thread while it blocks in ReadExisting; a line feed makes the
        ' box answer, as in Disconnect.
        If Not B_atc1000 Then Serial_Write(vbLf)
        ' Saves the same way CmdSave_Click does before the program ends.
        Check_settings()
        Save_settings()
        End
    End Sub

    ''' <summary>
    ''' Runs on the background thread. It reads a chunk, passes it to setText for display and
    ''' parsing, and writes completed lines to the debug log. When the loop ends, it closes
    ''' whichever link is in use.
    ''' </summary>
    Private Sub Serial_Receive()

        tt = Nothing
        Do While B_Serial_open = True
            ' A lost port or connection makes the read throw; that ends this thread, not the program.
            Try
                If B_atc1000 = True Then
                    If client.Connected Then
                        ' Blocks until bytes arrive, reads at most 255 into readBuffer, and
                        ' decodes only the TotalBytes actually read as ASCII.
                        TotalBytes = client.GetStream.Read(readBuffer, 0, 255)
                        tt = System.Text.Encoding.ASCII.GetString(readBuffer, 0, TotalBytes)
                    End If
                Else
                    ' ReadExisting returns whatever is buffered, which may be an empty string.
                    tt = Serial.ReadExisting()
                End If
            Catch ex As Exception
                Debug_log(ex.Message)
                Exit Do
            End Try

            ' Called for every chunk; setText returns at once on empty text.
            Me.setText(tt)

            ' An empty chunk or a lone line feed is only followed by a 1 ms sleep, so the loop
            ' does not spin at full CPU.
            If tt = Nothing Or tt = "" Or tt = Chr(10) Then
                System.Threading.Thread.Sleep(1)
            Else
                ' Only the first line feed in a chunk splits it. Example: with S_logpart empty and
                ' tt = "ab" & LF & "cd", findLF is 3. The log gets "ab" & LF, and S_logpart
                ' becomes Mid(tt, 3), which is LF & "cd", carried into the next log entry.
                If tt.Contains(Chr(10)) Then
                    findLF = InStr(tt, Chr(10))
                    Debug_log(S_logpart & Mid(tt, 1, findLF))
                    S_logpart = Nothing
                    If findLF < Len(tt) Then
                        S_logpart = Mid(tt, findLF)
                    End If
                Else
                    ' A chunk with no line feed is logged at once, together with any carried part.
                    Debug_log(S_logpart & tt)
                    S_logpart = Nothing
                End If
            End If

        Loop
        If B_atc1000 = True Then
            If client.Connected Then
                client.Close()
            End If
        Else
            If Serial.IsOpen Then
                Serial.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends text over whichever link is active; the caller supplies any line feed.
    ''' </summary>
    Private Sub Serial_Write(ByVal cmd As String)
        'Send a command
        If B_atc1000 = True Then
            ' A new StreamWriter wraps the network stream on each call, using StreamWriter's
            ' default UTF-8 encoding. Flush is needed so the text leaves the writer's buffer now.
            Dim writer = New System.IO.StreamWriter(client.GetStream())
            writer.Write(cmd)
            writer.Flush()
        Else
            ' A closed serial port drops the text without an error.
            If Serial.IsOpen = True Then Serial.Write(cmd)
        End If

    End Sub
    ''' <summary>
    ''' Called from the receive thread and re-entered on the UI thread. It appends the chunk, then
    ''' runs the state checks against the whole of TxtSerial, so a match may span several chunks.
    ''' </summary>
    Private Sub setText(ByVal strData1 As String)
        'Writes the input string to the Receive textbox on the main form
        If strData1 = Nothing Or strData1 = "" Then Exit Sub
        If TxtSerial.InvokeRequired Then
            ' Invoke blocks the receive thread until the UI thread has run this method, so the
            ' checks below never run on two threads at once.
            Dim d As New DelegateTrace1(AddressOf setText)
            TxtSerial.Invoke(d, New Object() {strData1})
        Else
            If strData1 <> Nothing Or strData1 <> "" Then
                TxtSerial.AppendText(strData1)
                TxtSerial.SelectionStart = TxtSerial.TextLength
                TxtSerial.Focus()
            End If
            b_AT700 = True
            ' Any incoming data stops Timer4, which CmdStart_Click enabled.
            If Timer4.Enabled Then Timer4.Enabled = False
            ' b_stoponce makes the double line feed go out only on the first data received in this
            ' run.
            If b_stoponce = False Then
                b_stoponce = True
                Serial_Write(Chr(10))
                Debug.Print("send stop first")
                Debug_log("Send first stop")
                Serial_Write(Chr(10))
                Debug.Print("send stop 0")
                Debug_log("Send stop 0")
            End If
            If B_bootstop = False Then
                Timer3.Enabled = True
            End If

            ' Until the first prompt appears, every chunk is checked here. On the first match, all
            ' status boxes report the connection, the read and write controls and group boxes are
            ' enabled, and Start_TFTP runs. B_Connect then prevents a second pass.
            If B_Connect = False Then

                If TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>") Then
                    Debug_log("Connected")
                    ' When both strings are present nothing happens; b_WHbox is set only when that
                    ' pair is missing and the "Frontpanel" text is present.
                    If TxtSerial.Text.Contains("HDBOX>") And TxtSerial.Text.Contains("AV700" & Chr(10)) Then
                    ElseIf TxtSerial.Text.Contains("Frontpanel") Then
                        Debug_log("Wrong Box Hardware detection !!! This ART is for the AV700")
                        b_WHbox = True
                    End If
                    TxtStatus.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus.AppendText("Click on the 'Start' button to start recovery" & vbCrLf)

                    TxtStatus1.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus1.AppendText("Click on the 'Set Default' button to start set bootdesc" & vbCrLf)

                    TxtStatus3.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus3.AppendText("Click on the 'Install Maxi U-boot' button to install Maxi U-boot" & vbCrLf)

                    TxtStatus4.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus4.AppendText("Click on the 'Install Original  U-boot 1.1.2' button to install Original U-boot 1.1.2" & vbCrLf)

                    TxtStatus11.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus11.AppendText("Select a image to flash a E2 Image" & vbCrLf)

                    TxtStatus12.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus12.AppendText("Select a image to flash a Original Image" & vbCrLf)

                    TxtStatus13.AppendText(vbTab & "Connected" & vbCrLf & vbCrLf)
                    TxtStatus13.AppendText("Click on the 'Set reseller-id' button to start changing the reseller-id" & vbCrLf)

                    CmdMac.Enabled = True
                    CmdBoot.Enabled = True
                    CmdReboot.Enabled = True
                    B_Connect = True
                    b_start_com = False
                    CmdRead.Enabled = True
                    CmdAll.Enabled = True
                    CmdReadip.Enabled = True
                    CmdReadGate.Enabled = True
                    CmdReadServer.Enabled = True
                    CmdReadSubm.Enabled = True
                    CmdReadMac.Enabled = True
                    ' Marks step 0 as done before the TFTP listener is started.
                    Stap(0) = True
                    Start_TFTP()
                    GroupBox2.Enabled = True
                    GroupBox3.Enabled = True
                    GroupBox6.Enabled = True
                    GroupBox7.Enabled = True
                    GroupBox10.Enabled = True
                    GroupBox14.Enabled = True

                End If

                ' b_AT700 was set at the top of this method, so Timer2 is enabled on the first
                ' call before connection, and b_stoponce1 keeps it from being enabled again.
                If Not (b_stoponce1) And b_AT700 = True Then
                    Timer2.Enabled = True
                    b_stoponce1 = True
                End If
            End If

            ' Parses the MAC only after a prompt has also appeared, so the whole reply line is in
            ' TxtSerial. CmdMac_Click and Read_BoxSettings set B_readMac after clearing the text.
            If B_Connect = True And B_readMac = True Then
                If (TxtSerial.Text.Contains("ethaddr=") Or TxtSerial.Text.Contains("readenv")) And (TxtSerial.Text.Contains("STB7100-REF>") Or TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>")) Then
                    Dim f1, f2 As Integer
                    f1 = 0
                    f2 = 0

                    If b_AT700_org = True Then
                        ' The 17 characters after the key are taken as the address. Example: for
                        ' "ethaddr=00:11:22:33:44:55", InStr gives 1, f1 is 9, and Mid returns the
                        ' full 17-character string.
                        f1 = InStr(TxtSerial.Text, "ethaddr=") + 8
                        If CmdRead.Enabled = True Then TxtMac.Text = Mid(TxtSerial.Text, f1, 17)
                        TextBox1.Text = Mid(TxtSerial.Text, f1, 17)
                    Else
                        Debug.Print(TxtSerial.Text)
                        If TxtSerial.Text.Length > 22 Then
                            If CmdRead.Enabled = True Then
                                ' Takes two-character pieces at positions 9, 11, 13, 15, 18 and 20
                                ' of TxtSerial and joins them with colons; position 17 is skipped.
                                ' The length check of more than 22 keeps every piece inside the
                                ' text.
                                TxtMac.Text = Mid(TxtSerial.Text, 9, 2) & ":" & Mid(TxtSerial.Text, 11, 2) & ":" & Mid(TxtSerial.Text, 13, 2) & ":" & Mid(TxtSerial.Text, 15, 2) & ":" & Mid(TxtSerial.Text, 18, 2) & ":" & Mid(TxtSerial.Text, 20, 2)
                            Else
                                f1 = InStr(TxtSerial.Text, "ethaddr=") + 8
                                TextBox1.Text = Mid(TxtSerial.Text, f1, 17)
                            End If
                        End If
                    End If
                    ' Clearing the flag stops later output from overwriting the parsed value.
                    B_readMac = False
                End If
            End If

            If B_Connect = True And B_readIp = True Then
                If TxtSerial.Text.Contains("ipaddr=") And (TxtSerial.Text.Contains("STB7100-REF>") Or TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>")) Then
                    Dim f1, f2 As Integer
                    f1 = 0
                    f2 = 0

                    f1 = InStr(TxtSerial.Text, "ipaddr=") + 7
                    f2 = InStr(f1, TxtSerial.Text, Chr(10))
                    If f2 > f1 Then TextBox5.Text = Mid(TxtSerial.Text, f1, f2 - f1)
                    B_readIp = False
                End If
            End If

            If B_Connect = True And B_readGateway = True Then
                If TxtSerial.Text.Contains("gatewayip=") And (TxtSerial.Text.Contains("STB7100-REF>") Or TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>")) Then
                    Dim f3, f4 As Integer
                    f3 = 0
                    f4 = 0
                    ' Same extraction as the IP address, with a 10-character key.
                    f3 = InStr(TxtSerial.Text, "gatewayip=") + 10
                    f4 = InStr(f3, TxtSerial.Text, Chr(10))
                    If f4 > f3 Then TextBox4.Text = Mid(TxtSerial.Text, f3, f4 - f3)
                    B_readGateway = False
                End If
            End If

            If B_Connect = True And B_readServer = True Then
                If TxtSerial.Text.Contains("serverip=") And (TxtSerial.Text.Contains("STB7100-REF>") Or TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>")) Then
                    Dim f6, f7 As Integer
                    f6 = 0
                    f7 = 0
                    ' Same extraction, with a 9-character key.
                    f6 = InStr(TxtSerial.Text, "serverip=") + 9
                    f7 = InStr(f6, TxtSerial.Text, Chr(10))
                    If f7 > f6 Then TextBox3.Text = Mid(TxtSerial.Text, f6, f7 - f6)
                    B_readServer = False
                End If
            End If

            If B_Connect = True And B_readSubm = True Then
                If TxtSerial.Text.Contains("netmask=") And (TxtSerial.Text.Contains("STB7100-REF>") Or TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>")) Then
                    Dim f8, f9 As Integer
                    f8 = 0
                    f9 = 0
                    ' Same extraction, with an 8-character key.
                    f8 = InStr(TxtSerial.Text, "netmask=") + 8
                    f9 = InStr(f8, TxtSerial.Text, Chr(10))
                    If f9 > f8 Then TextBox2.Text = Mid(TxtSerial.Text, f8, f9 - f8)
                    B_readSubm = False
                End If
            End If

            ' Unlike the checks above, this one has no prompt condition here; it calls
            ' Read_Reseller on every chunk while the flag is set.
            If B_Connect = True And B_readReseller = True Then Read_Reseller()
        End If
    End Sub
    Private Sub Send_settings()
        TxtStatus.AppendText("Set IP-adress and serverIP...")
        ' Three set commands are joined with semicolons into one line. The netmask is fixed rather
        ' than read from TxtSubmask.
        Serial_Write("set serverip " + TxtServerip.Text + ";set ipaddr " + TxtIp.Text + ";set netmask 255.255.255.0" + Chr(10))
        ' "Done" is written as soon as the line is sent; no reply is awaited.
        TxtStatus.AppendText(vbTab & "Done" & vbCrLf)
    End Sub

    Function Prompt() As Boolean
        Prompt = False
        ' Empty text, or a prompt with too little after it, is no prompt yet.
        If TxtSerial.Text = "" Then
        ElseIf Len(TxtSerial.Text) < 14 And TxtSerial.Text.Contains("STB7100-REF>") Then
        ElseIf Len(TxtSerial.Text) < 8 And TxtSerial.Text.Contains("HDBOX>") Then
        ElseIf Len(TxtSerial.Text) < 10 And TxtSerial.Text.Contains("STi710x>") Then
        Else
            ' The window is the 13 characters that end one before the last character. Example: for
            ' a 20-character text, Mid(text, 7, 13) covers characters 7 to 19. A prompt followed
            ' by exactly one character therefore matches, while text ending in the prompt itself
            ' does not. The other two checks use 7- and 9-character windows in the same way.
            If Len(TxtSerial.Text) > 13 Then
                If Mid(TxtSerial.Text, Len(TxtSerial.Text) - 13, 13).Contains("STB7100-REF>") Then
                    Prompt = True
                End If
            End If

            If Len(TxtSerial.Text) > 7 Then
                If Mid(TxtSerial.Text, Len(TxtSerial.Text) - 7, 7).Contains("HDBOX>") Then
                    Prompt = True
                End If
            End If

            If Len(TxtSerial.Text) > 9 Then
                If Mid(TxtSerial.Text, Len(TxtSerial.Text) - 9, 9).Contains("STi710x>") Then
                    Prompt = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the network settings one command at a time. Each step clears TxtSerial, sets a B_read*
    ''' flag that setText uses to fill a text box, sends printenv, and waits for a prompt.
    ''' </summary>
    Sub Read_BoxSettings()
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        Dim P_count = 0
        ' A box that does not answer ends the waits 10 seconds after the read began.
        Dim Wait_end As Date = Now.AddSeconds(10)
read_ip:
        B_readIp = True
        ' P_count limits the IP request to 5 sends in all. Each retry shares the same Wait_end, so
        ' once the 10 seconds are used up, the remaining sends return without waiting.
        P_count += 1
        ' Clearing first means both Prompt and the parser in setText see only this command's
        ' reply.
        TxtSerial.Text = ""
        Serial_Write("printenv ipaddr" + Chr(10))
        ' DoEvents keeps the UI thread pumping messages. Without it, the receive thread's Invoke
        ' in setText could never run, the text box would stay empty, and this loop would never
        ' end. The loop returns once a prompt shows at the end of TxtSerial, or at Wait_end.
        While Prompt() = False And Now < Wait_end
            Application.DoEvents()
        End While
        If TextBox5.Text = "" And P_count < 5 Then GoTo read_ip
        TxtSerial.Text = ""
        B_readMac = True
        Serial_Write("printenv ethaddr" & Chr(10))
        While Prompt() = False And Now < Wait_end
            Application.DoEvents()
        End While

        ' Gateway and netmask are read only when b_AT700_org is False.
        If b_AT700_org = False Then
            TxtSerial.Text = ""
            B_readGateway = True
            Serial_Write("printenv gatewayip" + Chr(10))
            While Prompt() = False And Now < Wait_end
                Application.DoEvents()
            End While
        End If
        TxtSerial.Text = ""
        B_readServer = True
        Serial_Write("printenv serverip" + Chr(10))
        While Prompt() = False And Now < Wait_end
            Application.DoEvents()
        End While
        If b_AT700_org = False Then
            TxtSerial.Text = ""
            B_readSubm = True
            Serial_Write("printenv netmask" + Chr(10))
            While Prompt() = False And Now < Wait_end
                Application.DoEvents()
            End While

        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub


    Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        ' Tab 6 is E2 flashing and tab 7 original flashing. Leaving either disables both group
        ' boxes and resets the caption.
        If TabControl1.SelectedIndex = 6 Then
            CmdFullO.Text = "Flash E2"
            ' The group box is enabled only once a prompt has been seen.
            If B_Connect = True Then
                GroupBox10.Enabled = True
            End If
        End If

        If TabControl1.SelectedIndex = 7 Then
            CmdFullO.Text = "Flash Orig."
            If B_Connect = True Then
                GroupBox14.Enabled = True
            End If
        End If

        If TabControl1.SelectedIndex <> 6 And TabControl1.SelectedIndex <> 7 Then
            GroupBox10.Enabled = False
            GroupBox14.Enabled = False
            CmdFullO.Text = "Flash E2"
        End If

    End Sub
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        Debug_log("Save button pressed")
        Check_settings()
        Save_settings()
    End Sub

    ''' <summary>
    ''' Despite the log text, this handler only asks for the MAC; setText parses the reply into
    ''' TxtMac or TextBox1.
    ''' </summary>
    Private Sub CmdMac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdMac.Click
        Debug_log("Write MAC button pressed")
        TxtSerial.Text = ""
        B_readMac = True
        ' The command differs by b_AT700_org; setText's MAC parser has a matching branch for each
        ' reply format.
        If b_AT700_org = True Then
            Serial_Write("printenv ethaddr" + Chr(10))
        Else
            Serial_Write("readenv" + Chr(10))
        End If
    End Sub
    ''' <summary>
    ''' Writes the IP address from TxtIp to the device. Check_settings runs first, and
    ''' B_settings_NOK is read right after it.
    ''' </summary>
    Private Sub CmdReadip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReadip.Click
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Check_settings()
        If B_settings_NOK = False Then
            If b_AT700_org = False Then
                Serial_Write("setenv ipaddr " + TxtIp.Text + Chr(10))
                ' After a 100 ms pause, TxtSerial is cleared so that Prompt waits for the reply to
                ' the next command rather than the prompt already received.
                System.Threading.Thread.Sleep(100)
                TxtSerial.Text = ""
                Serial_Write("saveenv" + Chr(10))
            Else
                ' With b_AT700_org the command has a different form and no saveenv is sent.
                Serial_Write("ipaddr " + TxtIp.Text + Chr(10))
                System.Threading.Thread.Sleep(100)
                TxtSerial.Text = ""
            End If
            ' This wait has no time limit; it ends only when a prompt arrives.
            While Prompt() = False
                Application.DoEvents()
            End While
        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes TxtGateway's value and saves it, with the same clear-and-wait pattern as
    ''' CmdReadip_Click.
    ''' </summary>
    Private Sub CmdReadGate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReadGate.Click
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Check_settings()
        If B_settings_NOK = False Then
            Serial_Write("setenv gatewayip " + TxtGateway.Text + Chr(10))
            System.Threading.Thread.Sleep(100)
            TxtSerial.Text = ""
            Serial_Write("saveenv" + Chr(10))
            While Prompt() = False
                Application.DoEvents()
            End While
        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes TxtServerip's value; the command form and saving depend on b_AT700_org, as in
    ''' CmdReadip_Click.
    ''' </summary>
    Private Sub CmdReadServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReadServer.Click
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Check_settings()
        If B_settings_NOK = False Then
            If b_AT700_org = False Then
                Serial_Write("setenv serverip " + TxtServerip.Text + Chr(10))
                System.Threading.Thread.Sleep(100)
                TxtSerial.Text = ""
                Serial_Write("saveenv" + Chr(10))
            Else
                Serial_Write("serverip " + TxtServerip.Text + Chr(10))
                System.Threading.Thread.Sleep(100)
                TxtSerial.Text = ""
            End If
            While Prompt() = False
                Application.DoEvents()
            End While
        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub
    ''' <summary>
    ''' Writes TxtSubmask's value and saves it.
    ''' </summary>
    Private Sub CmdReadSubm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReadSubm.Click
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Check_settings()
        If B_settings_NOK = False Then
            Serial_Write("setenv netmask " + TxtSubmask.Text + Chr(10))
            System.Threading.Thread.Sleep(100)
            TxtSerial.Text = ""
            Serial_Write("saveenv" + Chr(10))
            While Prompt() = False
                Application.DoEvents()
            End While
        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes TxtMac's value; the command form depends on b_AT700_org.
    ''' </summary>
    Private Sub CmdReadMac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReadMac.Click
        GroupBox8.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Check_settings()
        If B_settings_NOK = False Then
            If b_AT700_org = False Then
                Serial_Write("setenv ethaddr " + TxtMac.Text + Chr(10))
                System.Threading.Thread.Sleep(100)
                TxtSerial.Text = ""
                Serial_Write("saveenv" + Chr(10))
            Else
                Serial_Write("ethaddr " + TxtMac.Text + Chr(10))
                System.Threading.Thread.Sleep(100)
            End If
            While Prompt() = False
                Application.DoEvents()
            End While
        End If
        Me.Cursor = Cursors.Default
        GroupBox8.Enabled = True
    End Sub
    ''' <summary>
    ''' Sends all settings as a sequence of commands, echoing each one in TxtStatus14, which
    ''' temporarily replaces the help text and picture.
    ''' </summary>
    Private Sub CmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAll.Click
        Check_settings()
        If B_settings_NOK = True Then
            Debug_log("Settings NOK !!!")
            MsgBox("Please check your settings !!!", MsgBoxStyle.Exclamation, Me.Text)
        Else

            GroupBox8.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            TxtStatus14.Text = ""
            TxtHelp.Visible = False
            PictureBox2.Visible = False
            TxtStatus14.Visible = True
            ' The array has 11 slots; Fstap is the last index used, giving six commands (0 to 5)
            ' or three (0 to 2).
            Dim Setstring(10) As String
            Dim Fstap As Integer
            If b_AT700_org = False Then
                Fstap = 5
                Setstring(0) = "setenv ipaddr " + TxtIp.Text
                Setstring(1) = "setenv gatewayip " + TxtGateway.Text
                Setstring(2) = "setenv serverip " + TxtServerip.Text
                Setstring(3) = "setenv netmask " + TxtSubmask.Text
                Setstring(4) = "setenv ethaddr " + TxtMac.Text
                Setstring(5) = "saveenv"
            Else
                Fstap = 2
                Setstring(0) = "ipaddr " + TxtIp.Text
                Setstring(1) = "serverip " + TxtServerip.Text
                Setstring(2) = "ethaddr " + TxtMac.Text
            End If

            ' Each command gets a cleared TxtSerial and its own prompt wait before the next is
            ' sent. Refresh repaints the status box at once, since the loop keeps the UI thread
            ' busy.
            For C As Integer = 0 To Fstap
                Cursor.Current = Cursors.WaitCursor
                TxtSerial.Text = ""
                TxtStatus14.AppendText(Setstring(C) & n)
                TxtStatus14.SelectionStart = TxtStatus14.TextLength
                TxtStatus14.Focus()
                TxtStatus14.Refresh()
                Serial_Write(Setstring(C) + Chr(10))
                While Prompt() = False
                    Application.DoEvents()
                End While
                ' A further 200 ms pause follows each prompt before the next command.
                System.Threading.Thread.Sleep(200)
            Next
            Me.Cursor = Cursors.Default
            GroupBox8.Enabled = True
            TxtHelp.Visible = True
            TxtStatus14.Visible = False
            PictureBox2.Visible = True
        End If
    End Sub

    Private Function checksum(ByVal chkbyte() As Byte) As Byte
        ' Only bytes 1 to 3 are used; byte 0 is ignored. The top two bits of the sum, which wraps
        ' at 256, are folded into the sum, then six bits are kept and 32 is added, so the result
        ' is always 32 to 95. Example: 16+32+48=96, top bits give 1, 97 And 63=33, result 65.
        Dim chk As Byte = (CInt(chkbyte(1)) + chkbyte(2) + chkbyte(3)) And 255
        ' chk2 can only be 0, 64, 128 or 192, so dividing by 64 gives 0 to 3 exactly.
        Dim chk2 As Byte = chk And 192
        chk2 = chk2 / 64
        chk2 = (CInt(chk) + chk2) And 255
        chk2 = chk2 And 63
        Return chk2 + 32
    End Function

    ''' <summary>
    ''' Called once, on connection in setText. It binds a raw UDP socket on all local addresses and
    ''' starts receive on a background thread reading from listenerTrace.
    ''' </summary>
    Private Sub Start_TFTP()
        Debug_log("Start Tftp listener thread")
        Dim localEndPointTrace As New IPEndPoint(IPAddress.Any, 69)
        ' A raw socket needs administrator rights on Windows; without them, creating or binding it
        ' throws, which is reported and leaves b_Connected unset. Port 69 is the standard TFTP port.
        Try
            listenerTrace = New Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Udp)
            listenerTrace.Bind(localEndPointTrace)
        Catch ex As Exception
            Debug_log(ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End Try
        ' Reached only if the bind succeeded; the listener thread is then started.
        b_Connected = True
        ThreadTrace = New System.Threading.Thread(AddressOf receive)
        ' As a background thread it does not keep the process alive when the program ends.
        ThreadTrace.IsBackground = True
        ThreadTrace.Start()
    End Sub

End Class
