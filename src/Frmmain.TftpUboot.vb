' Sends a file to the address in TxtIp at port SrcP through the listenerTrace1 socket as
' TFTP-style DATA packets, one block at a time, and shows progress in a label. Bevestig_mini sends
' fileMini and reports on Label15. Bevestig_maxi sends fileMaxi, reports on Label17 and also
' writes its log lines through Debug_log. Each reads the whole file into memory, may first send a
' blksize options packet, then sends each block and runs DoEvents until the shared Oacknr equals
' the block number, b_send turns False or ten seconds pass. Both share SrcP, L_Blksize, Oacknr,
' b_send, B_Timeout, filesize and CRC32 with the rest of the form, and each leaves b_send False
' when it ends.
Imports System.Net
Imports System.Net.Sockets

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Progress text for Bevestig_mini: percent, block i of nr and the port.
    ''' </summary>
    Friend WithEvents Label15 As System.Windows.Forms.Label
    ''' <summary>
    ''' Progress text for Bevestig_maxi, in the same format as Label15.
    ''' </summary>
    Friend WithEvents Label17 As System.Windows.Forms.Label

    ''' <summary>
    ''' Path read by Bevestig_mini. It must name a readable file before that method runs, or opening
    ''' the stream throws before anything is sent.
    ''' </summary>
    Dim fileMini As String
    Dim fileMaxi As String
    ''' <summary>
    ''' Whole-percent progress, set from block i of nr. For example, block 1 of 3 gives 33.33,
    ''' stored as 33.
    ''' </summary>
    Dim percent1 As Int32
    Dim percent2 As Int32

#Region " Label15 update "

    ''' <summary>
    ''' Sends fileMini and waits for each block's ack before sending the next. It returns after the
    ''' last block, a timeout, b_send going False, or more than five resends of one block.
    ''' </summary>
    Private Sub Bevestig_mini()

        ' Off the UI thread this only runs itself again through Invoke. The transfer itself runs
        ' only on the UI thread, since it reads and writes controls.
        If Me.Label15.InvokeRequired Then
            Dim d As New DelegateTrace(AddressOf Bevestig_mini)
            Me.Label15.Invoke(d, New Object() {percent1})

        Else
            Dim bytesToSend3(3) As Byte
            Dim i As Integer
            Dim nr As Long
            Dim blksize As Int32
            Dim retries As Integer
            Dim strIp As String
            Dim strhex As String
            i = 1
            nr = 1
            blksize = 512
            retries = 0

            strIp = Trim(Me.TxtIp.Text)
            ' IPAddress.Parse throws on text that isn't an IP address, so a bad TxtIp stops the
            ' method before any packet goes out.
            Dim dstPoint1 As New IPEndPoint(IPAddress.Parse(strIp), SrcP)
            Debug.Print("Sourceport: " & Str(SrcP))

            ' A non-zero L_Blksize replaces the default 512. Zero keeps 512.
            If (L_Blksize <> blksize) And (L_Blksize <> 0) Then blksize = L_Blksize
            Dim bytesToSend(blksize - 1 + 4) As Byte
            Dim memory(blksize - 1) As Byte
            Dim bytesToSend2(3) As Byte

            Dim F_In_memory As New IO.FileStream(fileMini, IO.FileMode.Open, IO.FileAccess.Read)
            Dim Dbyr As New IO.BinaryReader(F_In_memory)
            ' memory holds the whole file. The array created just above is replaced, and every
            ' block below is cut from this copy.
            memory = Dbyr.ReadBytes(F_In_memory.Length)
            Dbyr.Close()
            F_In_memory.Dispose()

            Threading.Thread.Sleep(200)

            Dim BlkStr1 As String
            ' When unchecked and a size is set, an options packet is sent: opcode 0,6, "blksize",
            ' 0, the size as ASCII digits, then 0. Only 3- to 5-digit sizes get digits, for
            ' example 1024 as "1","0","2","4".
            If Chk512.Checked = False Then
                If L_Blksize <> 0 Then
                    BlkStr1 = Trim(Str(L_Blksize))
                    ReDim bytesToSend3(1)
                    If Len(BlkStr1) = 4 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), Asc(Mid(BlkStr1, 4, 1)), 0}
                    ElseIf Len(BlkStr1) = 3 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), 0}
                    ElseIf Len(BlkStr1) = 5 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), Asc(Mid(BlkStr1, 4, 1)), Asc(Mid(BlkStr1, 5, 1)), 0}
                    End If
                    listenerTrace1.SendTo(bytesToSend3, 0, bytesToSend3.Length, SocketFlags.None, dstPoint1)
                End If
            Else
                blksize = 512
            End If

            ' filesize is a shared field. It chooses between the one-packet path and the block
            ' loop, and after that it only feeds log lines.
            filesize = New IO.FileInfo(fileMini).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(fileMini))

            ' A file smaller than blksize goes as one DATA packet numbered 1, with no wait for an
            ' ack. A 500-byte file gives a 504-byte packet; a full block needs an empty one after it.
            If filesize < blksize Then
                Dim F_In As New IO.FileStream(fileMini, IO.FileMode.Open, IO.FileAccess.Read)
                Dim Dbr As New IO.BinaryReader(F_In)
                bytesToSend = Dbr.ReadBytes(F_In.Length)
                Dbr.Close()
                F_In.Dispose()
                ReDim bytesToSend2(bytesToSend.Length + 3)
                bytesToSend2(0) = 0
                bytesToSend2(1) = 3
                bytesToSend2(2) = 0
                bytesToSend2(3) = CByte(i)
                For jj As Integer = 0 To bytesToSend.Length - 1
                    bytesToSend2(jj + 4) = bytesToSend(jj)
                Next
                listenerTrace1.SendTo(bytesToSend2, 0, bytesToSend2.Length, SocketFlags.None, dstPoint1)
            Else

                ' CLng rounds, so the next line rounds up instead. 1100 / 512 = 2.15 rounds to 2
                ' and is raised to 3; 1300 / 512 = 2.54 already rounds to 3.
                nr = CLng(filesize / blksize)
                If nr < filesize / blksize Then nr = nr + 1

                percent1 = 0

                Dim send_check(nr) As Boolean
                Dim prevOACK As Long
                ' No block comes before the first, so no ack counts as a repeat yet.
                prevOACK = -1

                ' The checksum of the in-memory copy goes into the shared CRC32 and is printed.
                ' Nothing in this method compares it with anything.
                CRC32 = GetCRC32_bootarg(memory)
                Debug.Print("Memory CRC32: " & CRC32)
                For i = 1 To nr
                    percent1 = (i / nr) * 100
                    ' The label is written directly because this branch runs on the UI thread. The
                    ' DoEvents calls in the wait loop let it repaint.
                    Label15.Text = Str(percent1) & " % - " & Str(i) & "/" & Str(nr) & " - Sourceport: " & Str(SrcP)
                    Dim l_size As Int32
                    If i = nr Then  ' laatste datablock
                        ' The last block takes whatever remains. For 1100 bytes with blksize 512,
                        ' block 3 gets 1100 - 1024 = 76 bytes, so the packet is 80 bytes.
                        l_size = memory.Length - ((i - 1) * blksize)
                        ReDim bytesToSend(l_size - 1 + 4)
                        Buffer.BlockCopy(memory, (i - 1) * blksize, bytesToSend, 4, l_size)
                        Debug.Print("Lastbytes: " & Str(l_size))

                    Else
                        ' Every block except the last reuses the same buffer. Its data and header
                        ' are overwritten each pass.
                        Buffer.BlockCopy(memory, (i - 1) * blksize, bytesToSend, 4, blksize)
                    End If

                    ' The block number goes into bytes 2 and 3, high byte first. For example, 300
                    ' becomes "012C", giving 0x01 and 0x2C.
                    strhex = Hex(i).PadLeft(4, "0")
                    bytesToSend(0) = 0
                    bytesToSend(1) = 3
                    bytesToSend(2) = CByte(Int(("&h" & Mid(strhex, 1, 2))))
                    bytesToSend(3) = CByte(Int(("&h" & Mid(strhex, 3, 2))))

Sendagain:

                    ' A resend jumps back here and sends the same buffer again.
                    listenerTrace1.SendTo(bytesToSend, 0, bytesToSend.Length, SocketFlags.None, dstPoint1)

                    Dim ts As DateTime, tn As DateTime
                    ' The timer restarts on every send, including resends, so each attempt gets
                    ' its own ten seconds.
                    ts = Now

                    B_Timeout = False
                    Do While Oacknr <> i
                        My.Application.DoEvents()
                        tn = Now
                        Dim etp As System.TimeSpan
                        etp = tn.Subtract(ts)
                        Dim te As Double
                        te = etp.TotalSeconds
                        If te > 10 Then B_Timeout = True


                        ' Either condition abandons the whole transfer. The remaining blocks and
                        ' the closing empty packet are skipped.
                        If b_send = False Or B_Timeout = True Then GoTo refreshnr
                        ' A repeated ack for the previous block triggers one resend per ack
                        ' number, which then waits for a new ack. send_check remembers it, and a
                        ' second repeat of that same ack moves on to the next block.
                        If Oacknr = prevOACK Then
                            If Oacknr < nr Then
                                If send_check(Oacknr) = False Then
                                    send_check(Oacknr) = True

                                Else
                                    Debug.Print("Don't Send Block " & Str(i) & " again because was already sent")
                                    GoTo nextnr
                                End If
                            End If
                            ' retries counts resends of the current block only. It is reset at
                            ' nextnr, and a sixth resend request abandons the transfer.
                            retries = retries + 1
                            If retries > 5 Then
                                GoTo refreshnr
                            End If

                            Debug.Print("Send Block Again " & Str(i) & " size: " & Str(i * blksize) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))
                            ' Clearing Oacknr stops the same repeated ack from being seen again at
                            ' once. Otherwise it would count as a second repeat and skip ahead.
                            Oacknr = 0
                            GoTo Sendagain
                        End If
                    Loop
' Reached when block i is acked, or when a repeat ack was already used. Setting prevOACK to i
' makes a later ack of this block count as a repeat.
nextnr:
                    prevOACK = i
                    retries = 0
                    Oacknr = 0

                Next i
                ' After the loop i is nr + 1. A full last block needs a closing DATA packet with
                ' no data: for 1024 bytes at 512, blocks 1 and 2 are full, so an empty block 3 is
                ' sent using the 4-byte bytesToSend2.
                If (bytesToSend.Length) = blksize + 4 Then
                    strhex = Hex(i).PadLeft(4, "0")

                    bytesToSend2(0) = 0
                    bytesToSend2(1) = 3

                    bytesToSend2(2) = CByte(Int(("&h" & Mid(strhex, 1, 2))))
                    bytesToSend2(3) = CByte(Int(("&h" & Mid(strhex, 3, 2))))
                    listenerTrace1.SendTo(bytesToSend2, 0, bytesToSend2.Length, SocketFlags.None, dstPoint1)

                    Debug.Print("Send ACK " & Str(i) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))

                Else
                    ' A short last block already ends the transfer. Only the log runs here, naming
                    ' block nr.
                    strhex = Hex(i - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(i - 1) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If

' Every path out of the block loop arrives here: normal end, timeout, b_send False or too many
' retries.
refreshnr:

                If B_Timeout = True Then Debug.Print("Time-out !!!")
                ' b_send stays False, so a later run's wait loop stops at once unless b_send is
                ' set True again first.
                b_send = False
                System.Threading.Thread.Sleep(200)
            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub

#End Region

#Region " Label17 update "

    ''' <summary>
    ''' Follows the same steps as Bevestig_mini, for fileMaxi, with progress in percent2 and
    ''' Label17. Each log line is also passed to Debug_log.
    ''' </summary>
    Private Sub Bevestig_maxi()

        If Me.Label17.InvokeRequired Then
            Dim d As New DelegateTrace(AddressOf Bevestig_maxi)
            Me.Label17.Invoke(d, New Object() {percent2})

        Else
            Dim bytesToSend3(3) As Byte
            Dim i As Integer
            Dim nr As Long
            Dim blksize As Int32
            Dim retries As Integer
            Dim strIp As String
            Dim strhex As String

            i = 1
            nr = 1
            blksize = 512
            retries = 0


            strIp = Trim(Me.TxtIp.Text)
            Dim dstPoint1 As New IPEndPoint(IPAddress.Parse(strIp), SrcP)
            Debug.Print("Sourceport: " & Str(SrcP))
            Me.Debug_log("Sourceport: " & Str(SrcP))

            ' As in Bevestig_mini, zero or 512 in L_Blksize leaves 512.
            If (L_Blksize <> blksize) And (L_Blksize <> 0) Then blksize = L_Blksize
            Dim bytesToSend(blksize - 1 + 4) As Byte
            Dim memory(blksize - 1) As Byte
            Dim bytesToSend2(3) As Byte

            Dim F_In_memory As New IO.FileStream(fileMaxi, IO.FileMode.Open, IO.FileAccess.Read)
            Dim Dbyr As New IO.BinaryReader(F_In_memory)
            ' The full file is loaded before any packet goes out, so the blocks come from this
            ' copy even if the file changes during the send.
            memory = Dbyr.ReadBytes(F_In_memory.Length)
            Dbyr.Close()
            F_In_memory.Dispose()


            Threading.Thread.Sleep(200)

            Dim BlkStr1 As String

            ' The options packet goes out before any data. With Chk512 checked, none is sent and
            ' blksize is forced back to 512.
            If Chk512.Checked = False Then
                If L_Blksize <> 0 Then
                    BlkStr1 = Trim(Str(L_Blksize))
                    ReDim bytesToSend3(1)
                    If Len(BlkStr1) = 4 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), Asc(Mid(BlkStr1, 4, 1)), 0}
                    ElseIf Len(BlkStr1) = 3 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), 0}
                    ElseIf Len(BlkStr1) = 5 Then
                        bytesToSend3 = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(BlkStr1, 1, 1)), Asc(Mid(BlkStr1, 2, 1)), Asc(Mid(BlkStr1, 3, 1)), Asc(Mid(BlkStr1, 4, 1)), Asc(Mid(BlkStr1, 5, 1)), 0}
                    End If
                    listenerTrace1.SendTo(bytesToSend3, 0, bytesToSend3.Length, SocketFlags.None, dstPoint1)
                End If
            Else
                blksize = 512
            End If

            filesize = New IO.FileInfo(fileMaxi).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(fileMaxi))
            Me.Debug_log("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(fileMaxi))

            ' i is still 1 here, so the lone packet's number bytes are 0 and 1. An empty file
            ' gives a 4-byte packet with no data.
            If filesize < blksize Then
                Dim F_In As New IO.FileStream(fileMaxi, IO.FileMode.Open, IO.FileAccess.Read)
                Dim Dbr As New IO.BinaryReader(F_In)
                bytesToSend = Dbr.ReadBytes(F_In.Length)
                Dbr.Close()
                F_In.Dispose()
                ReDim bytesToSend2(bytesToSend.Length + 3)
                bytesToSend2(0) = 0
                bytesToSend2(1) = 3
                bytesToSend2(2) = 0
                bytesToSend2(3) = CByte(i)
                For jj As Integer = 0 To bytesToSend.Length - 1
                    bytesToSend2(jj + 4) = bytesToSend(jj)
                Next
                listenerTrace1.SendTo(bytesToSend2, 0, bytesToSend2.Length, SocketFlags.None, dstPoint1)
            Else

                ' When the size divides evenly the bump is skipped. For example, 2048 / 512 gives
                ' exactly 4 blocks.
                nr = CLng(filesize / blksize)
                If nr < filesize / blksize Then nr = nr + 1

                percent2 = 0

                Dim send_check(nr) As Boolean
                Dim prevOACK As Long
                ' No block comes before the first, so no ack counts as a repeat yet.
                prevOACK = -1

                CRC32 = GetCRC32_bootarg(memory)
                Debug.Print("Memory CRC32: " & CRC32)
                Me.Debug_log("Memory CRC32: " & CRC32)
                ' Blocks are numbered from 1, matching the ack numbers that Oacknr must reach.
                For i = 1 To nr
                    percent2 = (i / nr) * 100
                    Label17.Text = Str(percent2) & " % - " & Str(i) & "/" & Str(nr) & " - Sourceport: " & Str(SrcP)
                    Dim l_size As Int32
                    If i = nr Then  ' laatste datablock
                        ' The resize makes the final packet exactly header plus remaining bytes,
                        ' so no stale data from the earlier blocks is sent.
                        l_size = memory.Length - ((i - 1) * blksize)
                        ReDim bytesToSend(l_size - 1 + 4)
                        Buffer.BlockCopy(memory, (i - 1) * blksize, bytesToSend, 4, l_size)
                        Debug.Print("Lastbytes: " & Str(l_size))

                    Else
                        Buffer.BlockCopy(memory, (i - 1) * blksize, bytesToSend, 4, blksize)
                    End If

                    ' Block 5 becomes "0005", giving number bytes 0 and 5.
                    strhex = Hex(i).PadLeft(4, "0")
                    bytesToSend(0) = 0
                    bytesToSend(1) = 3
                    bytesToSend(2) = CByte(Int(("&h" & Mid(strhex, 1, 2))))
                    bytesToSend(3) = CByte(Int(("&h" & Mid(strhex, 3, 2))))

Sendagain:

                    listenerTrace1.SendTo(bytesToSend, 0, bytesToSend.Length, SocketFlags.None, dstPoint1)

                    Dim ts As DateTime, tn As DateTime
                    ts = Now

                    B_Timeout = False
                    ' The wait ends only when Oacknr reaches i, or through one of the jumps below.
                    Do While Oacknr <> i
                        My.Application.DoEvents()
                        tn = Now
                        Dim etp As System.TimeSpan
                        etp = tn.Subtract(ts)
                        Dim te As Double
                        te = etp.TotalSeconds
                        If te > 10 Then B_Timeout = True


                        ' A timeout or b_send going False ends the whole transfer, not just this
                        ' block.
                        If b_send = False Or B_Timeout = True Then GoTo refreshnr
                        ' An ack equal to the previous block number means the last block was not
                        ' taken. The block is resent once per such ack number.
                        If Oacknr = prevOACK Then
                            If Oacknr < nr Then
                                If send_check(Oacknr) = False Then
                                    send_check(Oacknr) = True

                                Else
                                    Debug.Print("Don't Send Block " & Str(i) & " again because was already sent")
                                    Me.Debug_log("Don't Send Block " & Str(i) & " again because was already sent")
                                    GoTo nextnr
                                End If
                            End If
                            ' Resends are limited to five per block before the transfer is
                            ' dropped.
                            retries = retries + 1
                            If retries > 5 Then
                                GoTo refreshnr
                            End If

                            Debug.Print("Send Block Again " & Str(i) & " size: " & Str(i * blksize) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))
                            Me.Debug_log("Send Block Again " & Str(i) & " size: " & Str(i * blksize) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))
                            ' Clearing Oacknr before resending makes the loop wait for a fresh
                            ' ack.
                            Oacknr = 0
                            GoTo Sendagain
                        End If
                    Loop
' prevOACK moves to i, so an ack of this block arriving during the next block counts as a repeat.
nextnr:
                    prevOACK = i
                    retries = 0
                    Oacknr = 0

                Next i
                ' When the last packet is full size, the receiver needs an empty DATA packet to
                ' see the end. Here it is numbered nr + 1.
                If (bytesToSend.Length) = blksize + 4 Then
                    strhex = Hex(i).PadLeft(4, "0")

                    bytesToSend2(0) = 0
                    bytesToSend2(1) = 3

                    bytesToSend2(2) = CByte(Int(("&h" & Mid(strhex, 1, 2))))
                    bytesToSend2(3) = CByte(Int(("&h" & Mid(strhex, 3, 2))))
                    listenerTrace1.SendTo(bytesToSend2, 0, bytesToSend2.Length, SocketFlags.None, dstPoint1)


                    Debug.Print("Send ACK " & Str(i) & " - " & strhex)
                    Me.Debug_log("Send ACK " & Str(i) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                    Me.Debug_log("Using Port: " & Str(SrcP))

                Else
                    ' A shorter last packet already signals the end, so nothing more is sent and
                    ' only the log runs.
                    strhex = Hex(i - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(i - 1) & " - " & strhex)
                    Me.Debug_log("Send ACK " & Str(i - 1) & " - " & strhex)
                    Debug.Print("Using Port: " & Str(SrcP))
                    Me.Debug_log("Using Port: " & Str(SrcP))
                End If

' Shared exit for completion, timeout, b_send False and retry exhaustion.
refreshnr:

                If B_Timeout = True Then Debug.Print("Time-out !!!")
                If B_Timeout = True Then Me.Debug_log("Time-out !!!")
                ' b_send is reset here on every path, so the next transfer needs it set True again
                ' before its wait loop can run.
                b_send = False
                System.Threading.Thread.Sleep(200)
            End If
            Debug.Print("Close listenTrace1")
            Me.Debug_log("Close listenTrace1")
        End If
    End Sub

#End Region


End Class
