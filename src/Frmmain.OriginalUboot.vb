' Drives a boot-loader recovery on the box through its serial console, and also handles tab-page
' visibility, the boot-stop timers and the image-file pickers. The recovery handler walks a shared
' Stap flag array through network setup, ping, upload, CRC check and install. It writes text
' commands with Serial_Write and reads the console replies from TxtSerial, waiting for Prompt()
' between steps. Each step runs only if the one before it set its flag, so any failure falls
' through to Error_end, which clears the flags and re-arms step 0 while still connected. Timer4
' sends early line feeds and Timer3 keeps sending them until a console prompt appears or its
' counter passes 20, then runs the box checks.
Imports System.IO.Ports
Imports System.Net.NetworkInformation
Imports System.Text.Encoding

Partial Public Class Frmmain
  Inherits System.Windows.Forms.Form

  Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
  Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents CmdUrecover As System.Windows.Forms.Button
  Friend WithEvents TxtStatus4 As System.Windows.Forms.RichTextBox
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents Timer4 As System.Windows.Forms.Timer

#Region "TAB - Recovery"

  ''' <summary>
  ''' True only while CmdUrecover_Click runs; both the success and failure paths reach Error_end,
  ''' which clears it.
  ''' </summary>
  Dim b_ubootRecover As Boolean
  ''' <summary>
  ''' When this and B_Connect are both set, Timer3_Tick warns that the box hardware does not match.
  ''' </summary>
  Dim b_WHbox As Boolean

  Private Sub CmdUrecover_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdUrecover.Click
    b_ubootRecover = True
    b_wait_ping = False
    Screen_data_disable(False)
    b_start_transfer = True
    TxtStatus4.Text = ""
    ' Loading from a USB stick needs no network, so the USB path skips IP setup and ping and
    ' starts at the upload step.
    If ChkUSBorg.Checked Then
      Stap(0) = False
      Stap(1) = True
    End If
    ' b_wait_ping was just cleared above, so this block runs whenever step 0 is armed and the box
    ' is connected.
    If Not b_wait_ping And Stap(0) = True And b_Connected Then
      TxtSerial.Text = ""
      TxtStatus4.AppendText("Set IP-adress and serverIP...")
      ' The full variant also sets gateway and netmask and keeps them with saveenv; the AT700
      ' variant sets only server and box IP and saves nothing.
      If Not b_AT700_org Then
        Serial_Write("set serverip " & TxtServerip.Text & ";set gatewayip " & TxtGateway.Text & ";set ipaddr " & TxtIp.Text & ";set netmask 255.255.255.0" & vbLf)
        Threading.Thread.Sleep(200)
        Do Until Prompt()
          Application.DoEvents()
        Loop
        TxtSerial.Text = ""
        Serial_Write("saveenv" & vbLf)
        Threading.Thread.Sleep(100)
      Else
        Serial_Write("set serverip " & TxtServerip.Text & ";set ipaddr " & TxtIp.Text & vbLf)
        Threading.Thread.Sleep(100)
      End If

      TxtStatus4.AppendText(vbTab & "Done" & vbNewLine)
      Do Until Prompt()
        Application.DoEvents()
      Loop
      b_wait_ping = True
    End If

    ' The AT700 variant skips the ping and goes straight to the upload step.
    If b_AT700_org Then
      Stap(0) = False
      Stap(1) = True
    End If
    If b_wait_ping And Stap(0) = True And b_Connected Then
      TxtSerial.Text = ""
      TxtStatus4.AppendText("Ping ServerIP ( " & TxtServerip.Text & " )...")
      Serial_Write("ping " & TxtServerip.Text & vbLf)
      Do Until Prompt()
        Application.DoEvents()
      Loop
      TxtStatus4.AppendText(vbTab & "Done" & vbNewLine)
      ' Success is recognised only by the text "is alive" in the console output; anything else
      ' counts as a failed ping.
      If Not TxtSerial.Text.Contains("is alive") Then
        TxtStatus4.AppendText("Ping to serverIP (PC) Failed !!!" & vbNewLine)
        MsgBox("Ping to serverIP (PC) Failed !!!" & vbNewLine & vbNewLine & "Please check your network", MsgBoxStyle.Exclamation, Text)
        GoTo Error_end
      Else
        Stap(0) = False
        Stap(1) = True
        TxtStatus4.AppendText("Host is alive" & vbNewLine)
      End If

    End If

' Re-entered after a low source port aborts an upload; Stap(1) is set again there, so the upload
' command is sent anew.
wait_for_prompt:
    If Stap(1) And Prompt() And b_Connected Then
      TxtStatus4.AppendText("Uploading image...")
      TxtSerial.Text = ""
      b_installing = True
      If Not ChkUSBorg.Checked Then
        Serial_Write("tftp a4000000 ubootflasher" & vbLf)
      Else
        ' The USB path computes the expected checksum from the local file here, for the comparison
        ' at step 3.
        CRC32 = GetCRC32(fileUrecover)
        Serial_Write("usb reset" & vbLf)
        Do Until Prompt()
          Application.DoEvents()
        Loop
        ' Fixed five-second pause after the USB reset before reading from the stick.
        Threading.Thread.Sleep(5000)
        TxtSerial.Text = ""
        Serial_Write("fatload usb 0:1 a4000000 ubootflasherOrg.app" & vbLf)
      End If

      ' Ends on the TFTP summary or the fatload byte count. 589824 is 0x90000, the same length the
      ' crc command checks, so a USB file of any other size, like a failed load, ends it on the
      ' prompt and fails the checks below.
      Do Until TxtSerial.Text.Contains("Bytes transferred") Or TxtSerial.Text.Contains("589824 bytes read") Or Prompt()
        Application.DoEvents()
        ' A source port between 1 and 1023 that differs from the last one seen triggers one
        ' restart per distinct value; old_SrcP stops the same port from restarting the upload over
        ' and over.
        If SrcP < 1024 And SrcP > 0 And SrcP <> old_SrcP Then
          old_SrcP = SrcP
          Debug.Print("Restart upload, port number to low: " & Str(SrcP))
          Debug_log("Restart upload, port number to low: " & Str(SrcP))
          TxtStatus.AppendText(vbTab & vbTab & "Aborted !!!" & vbNewLine)
          TxtStatus.AppendText("Restart upload, port number to low: " & Str(SrcP) & n)
          Stap(3) = False
          Stap(4) = False
          Stap(1) = True
          ' Chr(3) is Ctrl-C, which interrupts the running transfer so the console returns to its
          ' prompt.
          If Serial.IsOpen Then Serial_Write(Chr(3) & vbLf)
          Do Until Prompt()
            Application.DoEvents()
          Loop
          GoTo wait_for_prompt
        End If
      Loop

      ' Whichever marker ended the loop, wait for the prompt so the full output is in TxtSerial
      ' for the error check below.
      Do Until Prompt()
        Application.DoEvents()
      Loop

      Stap(1) = False
      Stap(2) = True
      TxtStatus4.AppendText(vbTab & vbTab & "Done" & vbNewLine)

      If TxtSerial.Text.Contains("Unable to read") Then
        MsgBox("Upload Failed !!!" & vbNewLine & vbNewLine & TxtSerial.Text, MsgBoxStyle.Exclamation, Text)
        GoTo Error_end
      End If
    End If

    If Stap(2) And Prompt() And b_Connected Then
      TxtStatus4.AppendText("Check CRC...")
      TxtSerial.Text = ""
      crc = ""
      ' Checksums 0x90000 (589824) bytes from the load address, the same length the USB load waits
      ' for.
      Serial_Write("crc a4000000 90000" & vbLf)
      Do Until Prompt()
        Application.DoEvents()
      Loop
      Stap(2) = False
      Stap(3) = True
      TxtStatus4.AppendText(vbTab & vbTab & "Done" & vbNewLine)
    End If

    ' Runs only if the crc output line arrived; otherwise Stap(5) is never set and the install is
    ' reported as aborted below.
    If Stap(3) And TxtSerial.Text.Contains("CRC32 for a4000000 ...") And b_Connected Then
      ' Mid is 1-based. InStr finds the first "=" of "==>", so adding 4 skips "==> " and takes the
      ' 8 hex digits after it, upper-cased to match CRC32.
      crc = Mid(TxtSerial.Text, InStr(TxtSerial.Text, "==>") + 4, 8).ToUpper()
      Debug.Print("CRC: " & crc)
      If crc = CRC32 Then
        Debug.Print("CRC check OK")
        TxtStatus4.AppendText("CRC check OK  ==> " & crc & n)
      Else
        Debug.Print("CRC check Failed !!!")
        TxtStatus4.AppendText("CRC check Failed !!!" & vbTab & crc & " - " & CRC32 & n)
        MsgBox("CRC check Failed !!!", MsgBoxStyle.Exclamation, Text)
        GoTo Error_end
      End If
      Do Until Prompt()
        Application.DoEvents()
      Loop
      Stap(3) = False
      Stap(4) = True
    End If

    If Stap(4) And Prompt() And b_Connected Then
      Dim Tijd As DateTime = Now
      TxtStatus4.AppendText("Start installing Ubootflasher..." & vbNewLine)
      TxtSerial.Text = ""
      Serial_Write("bootm a4000000" & vbLf)
      Dim b As Integer = 0
      ' Ends on the prompt or on either flasher completion message. Each pass sleeps 200 ms and
      ' prints a dot, so the 15-second limit allows about 75 passes.
      Do Until Prompt() Or (TxtSerial.Text.Contains("ready with flashing uboot") Or TxtSerial.Text.Contains("Copy to Flash... ..done"))
        b += 1
        Application.DoEvents()
        TxtStatus4.AppendText(".")
        ' b reaches 121 after 121 dots, so a line break starts a new row of dots.
        If b > 120 Then
          b = 0
          TxtStatus4.AppendText(n)
        End If
        Threading.Thread.Sleep(200)
        Dim nieuwe As DateTime = Now
        Dim verschil As System.TimeSpan = nieuwe.Subtract(Tijd)
        Dim verschilinseconden As Double = verschil.TotalSeconds
        If verschilinseconden > 15 Then
          TxtStatus4.AppendText(vbTab & vbTab & "Installing U-boot failed" & vbNewLine)
          MsgBox("Original U-boot installed failed !!!" & vbNewLine & TxtSerial.Text, MsgBoxStyle.Exclamation, Text)
          TxtStatus4.AppendText(vbNewLine & "End installing Original U-boot" & vbNewLine)
          GoTo Error_end
        End If
      Loop

      TxtStatus4.AppendText(vbTab & vbTab & "Done" & vbNewLine)
      Stap(4) = False
      Stap(5) = True
    End If

    ' Reaching here without Stap(5) means a step's guard failed, such as no connection, no prompt
    ' or no CRC line.
    If Not Stap(5) Then
      TxtStatus4.AppendText(vbNewLine & "Install aborted" & vbNewLine)
      MsgBox("Original U-boot 1.1.2 not installed !!!", MsgBoxStyle.Exclamation, Text)
      GoTo Error_end
    End If
    Threading.Thread.Sleep(4000)

    b_start_transfer = False

    MsgBox("Original U-boot 1.1.2 installed." & vbNewLine & "Your AT700 is now booting with Original U-boot 1.1.2", MsgBoxStyle.Information, Text)
    TxtStatus4.AppendText(vbNewLine & "End installing Original U-boot 1.1.2" & vbNewLine)
' Both the success and error paths end here, so the screen controls are re-enabled and the
' transfer flags cleared either way.
Error_end:
    Screen_data_disable(True)
    b_ubootRecover = False
    b_start_transfer = False
    ' Clears Stap(0) through Stap(10), eleven entries.
    For i As Integer = 0 To 10
      Stap(i) = False
    Next
    ' While still connected, step 0 is re-armed so the next click starts again from network setup.
    If B_Connect Then
      b_wait_ping = False
      Stap(0) = True
    End If
  End Sub

  ''' <summary>
  ''' One-shot: the timer disables itself and repaints the form once.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
    Timer1.Enabled = False
    Me.Refresh()
  End Sub

  Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.Click
    'Opens my forum in your default browser
    Process.Start("http://www.recoveryforum.example/wbb2/index.php")
  End Sub

  Private Sub PictureBox1_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.MouseHover
    'When you hover your mouse over my logo, the cursor changes
    Cursor = Cursors.Hand
  End Sub

  Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.MouseLeave
    'Changes cursor back to default when leaving logo
    Cursor = Cursors.Default
  End Sub

#Region "TAB - Ubuntu recover"

#End Region
#End Region

#Region "TAB - Fab/full Original"

#End Region

  ''' <summary>
  ''' Hides a tab by removing it from the collection; the caller keeps the TabPage and can re-add it
  ''' with ShowTabPage.
  ''' </summary>
  Private Sub HideTabPage(ByVal tp As TabPage)
    If TabControl1.TabPages.Contains(tp) Then
      TabControl1.TabPages.Remove(tp)
    End If
  End Sub

  ''' <summary>
  ''' Defaults the position to the current count, which appends the page without any swaps.
  ''' </summary>
  Private Sub ShowTabPage(ByVal tp As TabPage)
    ShowTabPage(tp, TabControl1.TabPages.Count)
  End Sub

  ''' <summary>
  ''' Does nothing if the page is already shown, so a visible tab is neither moved nor selected.
  ''' </summary>
  Private Sub ShowTabPage(ByVal tp As TabPage, ByVal index As Integer)
    If TabControl1.TabPages.Contains(tp) Then
      Return
    Else
      InsertTabPage(tp, index)
    End If
  End Sub

  ''' <summary>
  ''' Adds the page at the end, then swaps it one place left until it reaches index. For example,
  ''' with 4 pages and index 1, it lands at 4 and swaps to 3, 2, then 1. An index equal to TabCount
  ''' before the add simply appends.
  ''' </summary>
  Private Sub InsertTabPage(ByVal tabpage As TabPage, ByVal index As Integer)
    If index < 0 Or index > TabControl1.TabCount Then Throw New ArgumentException("Index out of Range.")
    TabControl1.TabPages.Add(tabpage)
    If index < (TabControl1.TabCount - 1) Then
      Do Until TabControl1.TabPages.IndexOf(tabpage) = index
        SwapTabPages(tabpage, TabControl1.TabPages(TabControl1.TabPages.IndexOf(tabpage) - 1))
      Loop
    End If
    TabControl1.SelectedTab = tabpage
  End Sub

  ''' <summary>
  ''' Exchanges two pages by writing each into the other's slot through the collection indexer.
  ''' </summary>
  Private Sub SwapTabPages(ByVal tp1 As TabPage, ByVal tp2 As TabPage)

    If Not TabControl1.TabPages.Contains(tp1) Or Not TabControl1.TabPages.Contains(tp2) Then Throw New ArgumentException("TabPages must be in the TabCotrols TabPageCollection.")

    Dim Index1 As Integer = TabControl1.TabPages.IndexOf(tp1)

    Dim Index2 As Integer = TabControl1.TabPages.IndexOf(tp2)

    TabControl1.TabPages(Index1) = tp2

    TabControl1.TabPages(Index2) = tp1

  End Sub

  Private Sub CmdRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdRead.Click
    Read_BoxSettings()
  End Sub

  ''' <summary>
  ''' One-shot: reads the box settings once after the timer's delay.
  ''' </summary>
  Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
    Timer2.Enabled = False
    Read_BoxSettings()
  End Sub

#Region ": Seriele communicatie"

  ''' <summary>
  ''' Each tick sends one line feed to stop the boot until the console shows a prompt. It also turns
  ''' off Timer4 so the early sends stop.
  ''' </summary>
  Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer3.Tick
    If Timer4.Enabled Then Timer4.Enabled = False
    ' After more than 20 tries it gives up waiting but still stops the timer, sets B_bootstop and
    ' runs the box checks before reporting the failure.
    If TxtSerial.Text.Contains("HDBOX>") Or TxtSerial.Text.Contains("STi710x>") Or I_bootstop > 20 Then
      Timer3.Enabled = False
      B_bootstop = True
      Check_MaxiUboot()
      Check_Reseller()
      If B_Connect And b_WHbox Then MsgBox("Wrong Box Hardware detection !!! This ART is for the AV700" & vbNewLine & vbNewLine & "Please check if you have the correct box", MsgBoxStyle.Exclamation, Text)
      If I_bootstop > 20 Then
        Debug_log("Bootstop Failed !!!")
        MsgBox("Bootstop Failed !!!" & vbNewLine & vbNewLine & "Pleas close WELRERIO Recovery Tool and try again.", MsgBoxStyle.Exclamation, Text)
      End If
    Else
      I_bootstop += 1
      Debug.Print("BOOTSTOP" & Str(I_bootstop))
      Debug_log("Send stop" & Str(I_bootstop))
      Serial_Write(vbLf)
    End If
  End Sub

  ''' <summary>
  ''' Sends line feeds while the port is open, before Timer3 takes over and disables this timer.
  ''' </summary>
  Private Sub Timer4_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer4.Tick
    If Serial.IsOpen Then
      Debug.Print("PRE_BOOTSTOP")
      Debug_log("Send stop before serial received")
      Serial_Write(vbLf)
    End If
  End Sub

  ''' <summary>
  ''' Counts Timer3's boot-stop attempts; more than 20 counts as failure.
  ''' </summary>
  Dim I_bootstop As Integer
  Dim B_bootstop As Boolean

#End Region

#Region "FULL ORIGINAL IMAGE"

  Private Sub CmdSelFullO_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdSelFullO.Click
    OpenFileDialog1.Filter = "E2-images (*.img)|*.img|All files (*.*)|*.*"
    OpenFileDialog1.FilterIndex = 1
    OpenFileDialog1.FileName = ""
    OpenFileDialog1.Title = "Select image"
    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TxtFullO.Text = OpenFileDialog1.FileName
  End Sub

  Private Sub Button7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button7.Click
    TxtFullO.Text = ""
  End Sub

  Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
    TxtFullO1.Text = ""
  End Sub

  ''' <summary>
  ''' This and TxtFullO1_TextChanged each set CmdFullO from their own box, so the button follows
  ''' whichever box changed last.
  ''' </summary>
  Private Sub TxtFullO_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtFullO.TextChanged
    If TxtFullO.Text <> "" And B_Connect Then
      CmdFullO.Enabled = True
    Else
      CmdFullO.Enabled = False
    End If
  End Sub

  Private Sub TxtFullO1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtFullO1.TextChanged
    If TxtFullO1.Text <> "" And B_Connect Then
      CmdFullO.Enabled = True
    Else
      CmdFullO.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' The button caption chooses the flash routine: "Flash E2" runs Flash_E2 and any other caption
  ''' runs Flash_Org.
  ''' </summary>
  Private Sub CmdFullO_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdFullO.Click
    If CmdFullO.Text = "Flash E2" Then
      Flash_E2()
    Else
      Flash_Org()
    End If
  End Sub

  Private Sub CmdSelFullO1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdSelFullO1.Click
    OpenFileDialog1.Filter = "Original-images (*.img)|*.img|All files (*.*)|*.*"
    OpenFileDialog1.FilterIndex = 1
    OpenFileDialog1.FileName = ""
    OpenFileDialog1.Title = "Select image"
    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TxtFullO1.Text = OpenFileDialog1.FileName
  End Sub

#End Region

#Region "Flash er1/er2 using the full originals"

#End Region


#Region "Flash using Original-images"

#End Region

End Class
