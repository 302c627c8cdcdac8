Imports System.Net.Sockets
Imports System.Net
Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents Chk512 As System.Windows.Forms.CheckBox

    Dim listenerTrace1 As Socket
    Dim filesize As Long
    Dim file As String
    Dim fileUrecAT700 As String
    Dim SrcP As Integer
    Dim L_Blksize As Long
    Dim Oacknr As Long
    Dim b_send As Boolean
    Dim percent As Integer
    Dim percent4 As Integer
    Dim B_Timeout As Boolean
    Dim bootargs_Chk(), image() As Byte
    Dim CRC32 As String

    '--------------------------------------------------------------------'
    'Procedure hier under word uitgevoerd na de ontvangst van een OACK'
    Private Sub Bevestig()
        ' Must run before the upload branch, which copies bootargs_Chk into the start of the send
        ' buffer.
        Create_bootarg_sector() 'create bootargs chksum-sector



        ' Called off the UI thread, this only runs itself again on the UI thread through Invoke and
        ' uploads nothing here. The upload itself runs on the UI thread.
        If Label6.InvokeRequired Then '--- If-opdracht om cross-thread-voorval te omzeilen'
            Dim del As New DelegateTrace(AddressOf Bevestig)
            Label6.Invoke(del, percent)
        Else
            '--- Variable deklaraties ---'
            Dim strhex, strip As String
            Dim I, Blksize As Integer
            Dim end_block(3), DATA(), ACK1(), lbytes() As Byte
            Dim remote As IPEndPoint
            Dim strhex1 As String
            Dim retries As Integer
            Dim fR3 As System.IO.BinaryReader
            Dim fS3 As System.IO.FileStream
            Dim Start_block As DateTime
            Dim no_upload_sectors As Long
            Dim x As Integer
            Dim ff3 As System.IO.FileStream
            Dim block_before As Long
            Dim bool_acknr() As Boolean
            Dim TimeDifference As TimeSpan
            Dim Totaal As Double
            Const image_size As Integer = 131072 '128K
            Const filepart As Integer = 65536 '64K
            '--- Variable definitie ---'
            Blksize = 512
            retries = 0
            '--- indexing variables / variabelen toewijzen ---'
            I = 1 'loop variable
            '--- ipadress omzetten naar endpoint-format'
            strip = Trim(TxtIp.Text)
            remote = New IPEndPoint(IPAddress.Parse(strip), SrcP)
            Debug.Print("Sourceport: " & Str(SrcP))
            '--- Detecteer juiste blksize en redefineer variabelen ---'
            If L_Blksize <> Blksize And L_Blksize <> 0 Then
                Blksize = L_Blksize
            End If
            ReDim DATA(Blksize - 1 + 4) 'ZIJNDE DE HEADER 4 BYTES+BLKSIZE'
            ReDim lbytes(3)
            System.Threading.Thread.Sleep(200)

            '--- Blocksize verzenden naar de aparaat ---'
            If Chk512.Checked = False Then
                If L_Blksize <> 0 Then
                    strhex1 = Trim(Str(L_Blksize))
                    ReDim ACK1(1) 'blksize moet verzonden worden in 2 bytes, 1024 = 0x0400'
                    If Len(strhex1) = 4 Then
                        ' Opcode 6 followed by "blksize", a zero byte, the size as decimal ASCII
                        ' digits and a closing zero. For example, 1024 is sent as "1","0","2","4".
                        ' Only 3- to 5-digit sizes get this packet.
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), Asc(Mid(strhex1, 4, 1)), 0}
                    ElseIf Len(strhex1) = 3 Then
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), 0}
                    ElseIf Len(strhex1) = 5 Then
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), Asc(Mid(strhex1, 4, 1)), Asc(Mid(strhex1, 5, 1)), 0}
                    End If
                    listenerTrace1.SendTo(ACK1, 0, ACK1.Length, SocketFlags.None, remote)
                End If
            Else
                Blksize = 512
            End If


            '--- Einde verzenden blocksize-aanvraag


            filesize = (New System.IO.FileInfo(file).Length) + image_size '128K voorprogrammeerdata & bootargs
            Debug.Print("Filesize: " & Str(filesize))

            ' Here filesize is at least 131072, so this single-packet branch needs a block size of
            ' at least that.
            If filesize < (Blksize + 1) Then
                fS3 = New System.IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
                fR3 = New System.IO.BinaryReader(fS3)
                DATA = fR3.ReadBytes(fS3.Length) ' Dump de volledige file uit in DATA'
                fR3.Close()
                fS3.Dispose()
                ReDim lbytes(DATA.Length + 3)
                lbytes(0) = 0 '
                lbytes(1) = 3 '
                lbytes(2) = 0 '
                lbytes(3) = I '

                For x = 0 To DATA.Length - 1 '
                    lbytes(x + 4) = DATA(x) '
                Next
                listenerTrace1.SendTo(lbytes, 0, lbytes.Length, SocketFlags.None, remote)
            Else
                ' Assigning the Double quotient to a Long rounds to the nearest whole number, and
                ' the next line rounds a rounded-down result up. For example, 199900/512 = 390.43
                ' becomes 390 and then 391.
                no_upload_sectors = filesize / Blksize
                If no_upload_sectors < (filesize / Blksize) Then no_upload_sectors = no_upload_sectors + 1 'bij decimaal altijd eentje bij ronden'


                percent = 0
                ff3 = New System.IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
                fR3 = New System.IO.BinaryReader(ff3)
                image = fR3.ReadBytes(ff3.Length) ' Dump de volledige file uit in DATA'
                fR3.Close()
                ff3.Dispose()
                ' Layout: boot-argument bytes start at 0 and image bytes start at 131072.
                Dim chksum_array(filesize - 1) As Byte 'puls grootte van aangemaakte leeg sector'
                ReDim Preserve image(filesize - image_size - 1)
                Buffer.BlockCopy(bootargs_Chk, 0, chksum_array, 0, bootargs_Chk.Length)
                Buffer.BlockCopy(image, 0, chksum_array, image_size, image.Length) 'Kopieer alle opgemaakte sectors in de array'
                ' Bytes 65536 to 131071 are always 0xFF, so only the first 64K of bootargs_Chk
                ' reach the device.
                For x = filepart To 131071 'vul de lege sectors op met 0xFF'
                    chksum_array(x) = 255
                Next
                ReDim bool_acknr(no_upload_sectors)
                ' No block comes before the first, so no acknowledgement counts as a repeat yet.
                block_before = -1
                ' The checksum covers the whole buffer as sent, including the boot-argument area
                ' and the padding.
                CRC32 = GetCRC32_bootarg(chksum_array)
                Debug.Print("Memory CRC32: " & CRC32)
                TxtStatus.AppendText("CRC check " & CRC32 & n)
                TxtStatus.AppendText("Uploading image...")
                For I = 1 To no_upload_sectors
                    percent = I / no_upload_sectors * 100 '
                    Label6.Text = Str(percent) & " % - " & Str(I) & "/" & Str(no_upload_sectors) & " - Sourceport: " & Str(SrcP) '

                    If I = no_upload_sectors Then '
                        ' The last block carries only the remainder. For example, a length of
                        ' 200000 with 512-byte blocks gives 391 blocks, and the last one is 200000
                        ' - 390*512 = 320 bytes.
                        Dim re = chksum_array.Length - ((I - 1) * Blksize)
                        ReDim DATA(re - 1 + 4)
                        Buffer.BlockCopy(chksum_array, (I - 1) * Blksize, DATA, 4, re)
                        Debug.Print("Lastbytes: " & Str(re))
                    Else
                        Buffer.BlockCopy(chksum_array, (I - 1) * Blksize, DATA, 4, Blksize)
                    End If

                    ' The block number is split into a high and a low byte. For example, 300 gives
                    ' "012C", which becomes 0x01, 0x2C.
                    strhex = Hex$(I).PadLeft(4, "0")
                    ' Opcode 3 marks a data packet.
                    DATA(0) = 0
                    DATA(1) = 3
                    DATA(2) = Int("&h" & Mid(strhex, 1, 2))
                    DATA(3) = Int("&h" & Mid(strhex, 3, 2))
LabelWaiting1:      ' send data
                    listenerTrace1.SendTo(DATA, 0, DATA.Length, SocketFlags.None, remote)
                    ' The timeout counts from the latest send, so each resend restarts it.
                    Start_block = Now
                    B_Timeout = 0
                    ' Oacknr is not advanced inside this loop. DoEvents lets pending messages run
                    ' while the loop polls until it equals I.
                    Do While Oacknr <> I
                        My.Application.DoEvents()
                        Dim ti1 As DateTime = Now
                        TimeDifference = ti1.Subtract(Start_block)
                        Totaal = TimeDifference.TotalSeconds
                        If Totaal > 10 Then B_Timeout = 1
                        ' Clearing b_send elsewhere stops the upload at the next poll.
                        If Not b_send Or B_Timeout Then GoTo LabelExit

                        ' The acknowledgement of the previous block came back instead of the
                        ' current one, so the current block is resent and Oacknr cleared, so that
                        ' the wait goes on for this block's acknowledgement. The first such repeat
                        ' per block number is recorded in bool_acknr. A later repeat of the same
                        ' number moves on to the next block without waiting.
                        If Oacknr = block_before Then
                            If Oacknr < no_upload_sectors Then
                                If bool_acknr(Oacknr) = 0 Then
                                    bool_acknr(Oacknr) = 1
                                Else
                                    Debug.Print("Don't Send Block " & Str(I) & " again because was already sent")
                                    GoTo LabelEndHere
                                End If
                            End If
                            retries = retries + 1
                            ' More than five resends of one block end the transfer.
                            If retries > 5 Then GoTo LabelExit
                            Debug.Print("Send Block Again " & Str(I) & " size: " & Str(I * Blksize) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))
                            Oacknr = 0
                            GoTo LabelWaiting1
                        End If
                    Loop
LabelEndHere:
                    ' block_before holds the last block that finished, for the repeat check above.
                    block_before = I
                    retries = 0
                    ' Oacknr is reset so an old acknowledgement cannot end the next block's wait.
                    Oacknr = 0
                Next
                If DATA.Length = Blksize + 4 Then
                    strhex = Hex$(I).PadLeft(4, "0")
                    end_block(0) = 0
                    end_block(1) = 3
                    end_block(2) = Int("&h" & Mid(strhex, 1, 2))
                    end_block(3) = Int("&h" & Mid(strhex, 3, 2))
                    listenerTrace1.SendTo(end_block, 0, end_block.Length, SocketFlags.None, remote)
                    Debug.Print("Send ACK " & Str(I) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                Else

                    strhex = Hex$(I - 1).PadLeft(4, "0")
                    end_block(0) = 0
                    end_block(1) = 3
                    end_block(2) = Int("&h" & Mid(strhex, 1, 2))
                    end_block(3) = Int("&h" & Mid(strhex, 3, 2))
                    Debug.Print("Send ACK " & Str(I - 1) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If
LabelExit:
                If B_Timeout = True Then Debug.Print("Time-out !!!")
                ' b_send is cleared on every exit path, including a timeout or too many resends.
                b_send = 0
                System.Threading.Thread.Sleep(200)

            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub
    Private Sub Bevestig_AT700()


        If Label20.InvokeRequired Then '--- If-opdracht om cross-thread-voorval te omzeilen'
            Dim del As New DelegateTrace(AddressOf Bevestig_AT700)
            Label20.Invoke(del, percent4)
        Else
            '--- Variable deklaraties ---'
            Dim strhex, strip As String
            Dim I, Blksize As Integer
            Dim end_block(3), DATA(), DATA1(), ACK1(), lbytes() As Byte
            Dim remote As IPEndPoint
            Dim strhex1 As String
            Dim retries As Integer
            Dim fR3 As System.IO.BinaryReader
            Dim fS3 As System.IO.FileStream
            Dim Start_block As DateTime
            Dim no_upload_sectors As Long
            Dim x As Integer
            Dim block_before As Long
            Dim bool_acknr() As Boolean
            Dim TimeDifference As TimeSpan
            Dim Totaal As Double
            '--- Variable definitie ---'
            Blksize = 512
            retries = 0
            '--- indexing variables / variabelen toewijzen ---'
            I = 1 'loop variable
            '--- ipadress omzetten naar endpoint-format'
            strip = Trim(TxtIp.Text)
            remote = New IPEndPoint(IPAddress.Parse(strip), SrcP)
            Debug.Print("Sourceport: " & Str(SrcP))
            '--- Detecteer juiste blksize en redefineer variabelen ---'
            If L_Blksize <> Blksize And L_Blksize <> 0 Then
                Blksize = L_Blksize
            End If
            ReDim DATA(Blksize - 1 + 4) 'ZIJNDE DE HEADER 4 BYTES+BLKSIZE'
            ReDim DATA1(Blksize - 1) 'EMPTY DATA-ARRAY
            ReDim lbytes(3)
            Dim fr3bis As System.IO.BinaryReader
            ' This upload sends the file exactly as read, with no boot-argument area in front.
            Dim ff3bis As System.IO.FileStream = New System.IO.FileStream(fileUrecAT700, IO.FileMode.Open, IO.FileAccess.Read)
            fr3bis = New System.IO.BinaryReader(ff3bis)
            DATA1 = fr3bis.ReadBytes(ff3bis.Length)
            fr3bis.Close()
            ff3bis.Dispose()
            System.Threading.Thread.Sleep(200)

            '--- Blocksize verzenden naar de aparaat ---'
            If Chk512.Checked = False Then
                If L_Blksize <> 0 Then
                    strhex1 = Trim(Str(L_Blksize))
                    ReDim ACK1(1) 'blksize moet verzonden worden in 2 bytes, 1024 = 0x0400'
                    If Len(strhex1) = 4 Then
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), Asc(Mid(strhex1, 4, 1)), 0}
                    ElseIf Len(strhex1) = 3 Then
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), 0}
                    ElseIf Len(strhex1) = 5 Then
                        ACK1 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(strhex1, 1, 1)), Asc(Mid(strhex1, 2, 1)), Asc(Mid(strhex1, 3, 1)), Asc(Mid(strhex1, 4, 1)), Asc(Mid(strhex1, 5, 1)), 0}
                    End If
                    listenerTrace1.SendTo(ACK1, 0, ACK1.Length, SocketFlags.None, remote)
                End If
            Else
                Blksize = 512
            End If


            '--- Einde verzenden blocksize-aanvraag


            filesize = New System.IO.FileInfo(fileUrecAT700).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(fileUrecAT700))

            ' Files smaller than one block go out as block 1 in a single packet, without waiting
            ' for an acknowledgement; a full block needs the empty one after it.
            If filesize < Blksize Then
                fS3 = New System.IO.FileStream(fileUrecAT700, IO.FileMode.Open, IO.FileAccess.Read)
                fR3 = New System.IO.BinaryReader(fS3)
                DATA = fR3.ReadBytes(fS3.Length) ' Dump de volledige file uit in DATA'
                fR3.Close()
                fS3.Dispose()
                ReDim lbytes(DATA.Length + 3)
                lbytes(0) = 0 '
                lbytes(1) = 3 '
                lbytes(2) = 0 '
                lbytes(3) = I '

                For x = 0 To DATA.Length - 1 '
                    lbytes(x + 4) = DATA(x) '
                Next
                listenerTrace1.SendTo(lbytes, 0, lbytes.Length, SocketFlags.None, remote)
            Else
                no_upload_sectors = filesize / Blksize
                If no_upload_sectors < (filesize / Blksize) Then no_upload_sectors = no_upload_sectors + 1 'bij decimaal altijd eentje bij ronden'


                percent4 = 0
                ReDim bool_acknr(no_upload_sectors)
                ' No block comes before the first, so no acknowledgement counts as a repeat yet.
                block_before = -1
                ' Here the checksum covers only the file bytes.
                CRC32 = GetCRC32_bootarg(DATA1)
                Debug.Print("Memory CRC32: " & CRC32)
                For I = 1 To no_upload_sectors
                    percent4 = I / no_upload_sectors * 100 '
                    Label20.Text = Str(percent4) & " % - " & Str(I) & "/" & Str(no_upload_sectors) & " - Sourceport: " & Str(SrcP) '

                    If I = no_upload_sectors Then '
                        Dim re = DATA1.Length - ((I - 1) * Blksize)
                        ReDim DATA(re - 1 + 4)
                        Buffer.BlockCopy(DATA1, (I - 1) * Blksize, DATA, 4, re)
                        Debug.Print("Lastbytes: " & Str(re))
                    Else
                        Buffer.BlockCopy(DATA1, (I - 1) * Blksize, DATA, 4, Blksize)
                    End If

                    strhex = Hex$(I).PadLeft(4, "0")
                    DATA(0) = 0
                    DATA(1) = 3
                    DATA(2) = Int("&h" & Mid(strhex, 1, 2))
                    DATA(3) = Int("&h" & Mid(strhex, 3, 2))
LabelWaiting1:      ' send data
                    listenerTrace1.SendTo(DATA, 0, DATA.Length, SocketFlags.None, remote)
                    Start_block = Now
                    B_Timeout = 0
                    Do While Oacknr <> I 'deze loop zorgt ervoor dat hier wacht totdat oacknr gelijk is aan huidige te uploaden sector'
                        My.Application.DoEvents() 'loop zal iedere keer uitgevoerd worden tot acknr verandert word'
                        Dim ti1 As DateTime = Now
                        TimeDifference = ti1.Subtract(Start_block)
                        Totaal = TimeDifference.TotalSeconds
                        ' This upload allows 65 seconds per block instead of 10.
                        If Totaal > 65 Then B_Timeout = 1
                        If Not b_send Or B_Timeout Then GoTo LabelExit

                        If Oacknr = block_before Then

                            If Oacknr < no_upload_sectors Then
                                If bool_acknr(Oacknr) = 0 Then
                                    bool_acknr(Oacknr) = 1
                                Else
                                    Debug.Print("Don't Send Block " & Str(I) & " again because was already sent")
                                    GoTo LabelEndHere
                                End If
                            End If
                            retries = retries + 1
                            If retries > 5 Then GoTo LabelExit
                            Debug.Print("Send Block Again " & Str(I) & " size: " & Str(I * Blksize) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))
                            Oacknr = 0
                            GoTo LabelWaiting1
                        End If
                    Loop
LabelEndHere:
                    block_before = I
                    retries = 0
                    Oacknr = 0
                Next

                If DATA.Length = Blksize + 4 Then
                    strhex = Hex$(I).PadLeft(4, "0")
                    end_block(0) = 0
                    end_block(1) = 3
                    end_block(2) = Int("&h" & Mid(strhex, 1, 2))
                    end_block(3) = Int("&h" & Mid(strhex, 3, 2))
                    listenerTrace1.SendTo(end_block, 0, end_block.Length, SocketFlags.None, remote)
                    Debug.Print("Send ACK " & Str(I) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                Else
                    ' This branch only prepares the debug text. No packet is sent.
                    strhex = Hex$(I - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(I - 1) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If
LabelExit:
                If B_Timeout = True Then Debug.Print("Time-out !!!")
                b_send = 0
                System.Threading.Thread.Sleep(200)

            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub

End Class
