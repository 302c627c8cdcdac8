' Sends a local image to the device at the address in TxtIp, port SrcP, as TFTP DATA packets over
' listenerTrace1. Three near-identical methods do this and differ only in file path, progress
' label and field, and ACK timeout. Each one moves itself onto its label's UI thread, reads the
' whole file into memory and, unless Chk512 is set, first sends a blksize option acknowledgment
' built from L_Blksize. A file shorter than one block goes out as a single packet; a larger one is
' sent block by block, each block waiting in a DoEvents loop until the shared Oacknr equals its
' number. These methods only read and clear Oacknr, and they clear b_send on leaving the block
' loop, so b_send must be True on entry for the wait to run at all.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Progress line for Bevestig_original; its InvokeRequired check decides whether that method
    ''' re-runs itself on the UI thread.
    ''' </summary>
    Friend WithEvents Label19 As System.Windows.Forms.Label

    ''' <summary>
    ''' Full path of the image Bevestig_original sends; it is opened with FileMode.Open, so it must
    ''' name an existing, readable file before that method runs.
    ''' </summary>
    Dim fileUrecover As String
    ''' <summary>
    ''' Progress of Bevestig_original's block loop, 0 to 100; also passed as the argument when the
    ''' method re-invokes itself through Label19.
    ''' </summary>
    Dim percent3 As Integer
    ''' <summary>
    ''' Progress of Bevestig_E2flash's block loop, 0 to 100; also passed when that method re-invokes
    ''' itself through Label21.
    ''' </summary>
    Dim percent5 As Integer

    ''' <summary>
    ''' Sends the file named by fileUrecover: it reads the file into data_tosend, optionally
    ''' announces the block size, then sends either one short DATA packet or every block with ACK
    ''' waits and resends. Each block's ACK wait here allows 10 seconds, where the two other senders
    ''' allow 65.
    ''' </summary>
    Private Sub Bevestig_original()
        'Bootfile
        If Label19.InvokeRequired Then
            ' Called off the UI thread, the method hands itself to Label19's thread with percent3
            ' as argument; Control.Invoke blocks the caller until that run finishes, and DoEvents
            ' in the ACK wait keeps the form responsive meanwhile.
            Dim DBD As New DelegateTrace(AddressOf Bevestig_original)
            Label19.Invoke(DBD, percent3)
        Else

            ' Four-byte empty DATA packet, used only to close a transfer whose last block is full.
            Dim blockarray(3) As Byte
            ' Block counter; it is still 1 on the single-packet path, which uses it as that
            ' packet's block number.
            Dim testblock As Integer = 1
            Dim blocknr As Long = 1
            Dim L_Transfer As Integer = 512 '1 - 65464
            Dim retries As Integer = 0
            Dim hexb As String
            Dim remotetInp As String = Trim(TxtIp.Text)
            ' IPAddress.Parse throws on text that is not an address, before any file is read or
            ' packet sent.
            Dim ipeTinput As New IPEndPoint(IPAddress.Parse(remotetInp), SrcP)
            Debug.Print("Sourceport: " & Str(SrcP))

            ' A nonzero L_Blksize replaces the 512-byte default; zero keeps 512. Example:
            ' L_Blksize 1024 makes block_packet below 1028 bytes.
            If (L_Blksize <> L_Transfer) And (L_Blksize <> 0) Then
                L_Transfer = L_Blksize
            End If


            ' One full block plus the 4-byte header (opcode, block number); only the last block
            ' gets its own smaller array later. data_tosend's initial size does not matter,
            ' because the file read replaces the array.
            Dim block_packet(L_Transfer - 1 + 4) As Byte
            Dim data_tosend(L_Transfer - 1) As Byte
            Dim single_packet(3) As Byte

            ' The whole image is held in memory; every block is cut from this buffer, not read
            ' from disk again.
            Dim fsQ As New FileStream(fileUrecover, FileMode.Open, FileAccess.Read)
            Dim filereader As New BinaryReader(fsQ)
            data_tosend = filereader.ReadBytes(fsQ.Length)
            filereader.Close()
            fsQ.Dispose()

            '***** Communicatie met Target
            System.Threading.Thread.Sleep(200)
            ' Chk512 forces plain 512-byte blocks and sends no option packet; otherwise an option
            ' packet goes out only when L_Blksize is nonzero.
            If Chk512.Checked = False Then

                If L_Blksize <> 0 Then
                    Dim blksize As String
                    Dim TFTP_Option(1) As Byte

                    ' The option goes out as a TFTP option acknowledgment (opcode 6): "blksize", a
                    ' zero byte, the size as decimal ASCII digits, then a zero byte. Only 3- to
                    ' 5-digit sizes build a packet; 1024 gives 15 bytes.
                    blksize = Trim(Str(L_Blksize))
                    If Len(blksize) = 4 Then
                        Dim tbytes1(14) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))
                        tbytes1(13) = Asc(Mid(blksize, 4, 1))

                        tbytes1(14) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 3 Then
                        Dim tbytes1(13) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))

                        tbytes1(13) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 5 Then
                        TFTP_Option = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(blksize, 1, 1)), Asc(Mid(blksize, 2, 1)), Asc(Mid(blksize, 3, 1)), Asc(Mid(blksize, 4, 1)), Asc(Mid(blksize, 5, 1)), 0}
                    End If

                    ' Sent before any DATA packet and without waiting for a reply, so the size
                    ' announcement always precedes block 1.
                    listenerTrace1.SendTo(TFTP_Option, 0, TFTP_Option.Length, SocketFlags.None, ipeTinput)

                End If

            Else
                L_Transfer = 512
            End If

            ' filesize is a field, not a local; it is measured from the file system and chooses
            ' between the one-packet path and the block loop.
            filesize = New FileInfo(fileUrecover).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(fileUrecover))
            ' A file smaller than L_Transfer goes as one DATA packet numbered 1, with no wait for
            ' its ACK. A file of exactly L_Transfer bytes is a full block and needs an empty one
            ' after it, as below.
            If (filesize) < (L_Transfer) Then

                ' The file is opened again rather than reusing data_tosend; block_packet is
                ' replaced by the bare file bytes, without header room.
                Dim fsO As New FileStream(fileUrecover, FileMode.Open, FileAccess.Read)

                Dim filereaderG As New BinaryReader(fsO)
                block_packet = filereaderG.ReadBytes(fsO.Length)
                filereaderG.Close()
                fsO.Dispose()

                ' single_packet holds that DATA packet: opcode 3, block 1, then the whole file.
                single_packet = New Byte(block_packet.Length + 3) {}
                single_packet(0) = 0
                single_packet(1) = 3
                single_packet(2) = 0
                ' Byte 2 stays zero, which fits because only block 1 is ever sent on this path.
                single_packet(3) = testblock

                For i As Integer = 0 To block_packet.Length - 1
                    single_packet(i + 4) = block_packet(i)
                Next

                ' Sent once, with no ACK wait and no retry; this path also leaves b_send and
                ' B_Timeout as they were.
                listenerTrace1.SendTo(single_packet, 0, single_packet.Length, SocketFlags.None, ipeTinput)
            Else

                ' Rounds up to whole blocks. Assigning the Double quotient to a Long rounds to
                ' nearest, so the check adds one when rounding went down: 1100/512 = 2.15 becomes
                ' 2, then 3; 1300/512 = 2.54 becomes 3 and stays; 1024/512 stays 2.
                blocknr = filesize / L_Transfer
                If blocknr < filesize / L_Transfer Then
                    blocknr += 1
                End If
                percent3 = 0
                ' Indexed by ACK number 0 to blocknr; marks which previous-block ACK has already
                ' caused a resend.
                Dim bl_block_list(blocknr) As Boolean
                ' No block comes before the first, so no ACK counts as a repeat yet.
                Dim block_before As Long = -1

                ' Checksum of the in-memory copy, only logged, beside the file checksum printed
                ' above.
                CRC32 = GetCRC32_bootarg(data_tosend)
                Debug.Print("Memory CRC32: " & CRC32)

                ' One pass per block: cut the block, stamp the header, send, then wait for the
                ' matching ACK before starting the next.
                For testblock = 1 To blocknr
                    ' Example: block 3 of 4 gives 75; the last block always shows 100.
                    percent3 = CInt(testblock / blocknr * 100)
                    Label19.Text = Str(percent3) & " % - " & Str(testblock) & "/" & Str(blocknr) & " - Sourceport: " & Str(SrcP)
                    ' Only the last block may be short. It gets a fresh array of lastbytes + 4, so
                    ' after the loop its length tells whether the file ended on a block boundary.
                    If testblock = (blocknr) Then
                        Dim lastbytes As Integer
                        ' Example: 1100 bytes at 512 leaves 1100 - 2*512 = 76 bytes for block 3; a
                        ' 1024-byte file leaves 512 for block 2, a full block.
                        lastbytes = data_tosend.Length - ((testblock - 1) * L_Transfer)
                        block_packet = New Byte(lastbytes + 3) {}
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, lastbytes)
                        Debug.Print("Lastbytes: " & Str(lastbytes))
                    Else
                        ' Middle blocks reuse block_packet: bytes 4 onward are overwritten each
                        ' time, and the header is rewritten just below.
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, L_Transfer)
                    End If

                    '*********** Number to Byte ************
                    'https://www.codeproject.com/Tips/304039/Convert-Integer-to-Byte

                    hexb = Hex(testblock).PadLeft(4, "0")
                    ' The header is opcode 3, then the block number big-endian, taken from four
                    ' hex digits: block 300 is 012C, giving bytes 01 and 2C.
                    block_packet(0) = &H0
                    block_packet(1) = &H3
                    block_packet(2) = Int("&h" & Mid(hexb, 1, 2))
                    block_packet(3) = Int("&h" & Mid(hexb, 3, 2))

                    '*********** einde Number to Byte *******************
resend_block:
                    ' resend_block returns here, so every resend also restarts the timer and
                    ' clears B_Timeout.
                    listenerTrace1.SendTo(block_packet, 0, block_packet.Length, SocketFlags.None, ipeTinput)
                    Dim start_time = Now

                    B_Timeout = False
                    ' Busy-waits until Oacknr equals this block's number. These methods only read
                    ' and clear Oacknr, so the wait ends when it changes between DoEvents calls,
                    ' on timeout, or when b_send goes False.
                    While Oacknr <> testblock
                        My.Application.DoEvents()
                        Dim ET As TimeSpan = Now.Subtract(start_time)
                        ' Ten seconds counted from the latest send of this block, not from the
                        ' start of the transfer.
                        If ET.TotalSeconds > 10 Then
                            B_Timeout = True
                        End If
                        ' Either exit jumps to transfer_end, which skips the closing empty packet.
                        If (b_send = False) Or (B_Timeout = True) Then
                            GoTo transfer_end
                        End If
                        ' An ACK for the previous block, seen while waiting for this one, is taken
                        ' as a request to send this block again.
                        If Oacknr = block_before Then

                            ' From block 2 on, block_before is testblock - 1, which is below
                            ' blocknr, so this test holds whenever the branch is reached there.
                            If Oacknr < blocknr Then
                                ' Each previous-block number causes at most one resend. Oacknr is
                                ' cleared before resending, so the wait goes on for this block's
                                ' ACK; only a further repeat of the same ACK moves on to the next
                                ' block.
                                If bl_block_list(Oacknr) = False Then
                                    bl_block_list(Oacknr) = True
                                Else
                                    Debug.Print("Don't Send Block " & Str(testblock) & " again because was already sent")
                                    ' Leaving through continue_loop still resets retries and
                                    ' Oacknr before the next block.
                                    GoTo continue_loop
                                End If

                            End If

                            retries += 1

                            If retries > 5 Then
                                GoTo transfer_end
                            End If

                            Debug.Print("Send Block Again " & Str(testblock) & " size: " & Str(testblock * L_Transfer) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))

                            ' Cleared first; otherwise the same stale ACK would still match
                            ' block_before and trigger another resend on the next pass.
                            Oacknr = 0
                            GoTo resend_block

                        End If
                    End While
continue_loop:
                    ' block_before becomes the ACK number that the next block's wait treats as a
                    ' repeat.
                    block_before = testblock
                    retries = 0
                    ' Oacknr now equals block_before. Left as it is, the wait for the next block
                    ' would take it for a repeat and resend at once: after ACK 5, block 6 would go
                    ' out twice.
                    Oacknr = 0


                Next

                ' After the loop, testblock is blocknr + 1, because For leaves its counter one
                ' past the end. A full-size last packet means the file ended on a block boundary,
                ' so an empty DATA packet with that next number ends the transfer: 1024 bytes at
                ' 512 send blocks 1 and 2, then a 4-byte block 3.
                If block_packet.Length = L_Transfer + 4 Then
                    hexb = Hex(testblock).PadLeft(4, "0")
                    blockarray(0) = &H0
                    blockarray(1) = &H3
                    blockarray(2) = Int("&h" & Mid(hexb, 1, 2))
                    blockarray(3) = Int("&h" & Mid(hexb, 3, 2))

                    ' No ACK is awaited for this closing packet.
                    listenerTrace1.SendTo(blockarray, 0, blockarray.Length, SocketFlags.None, ipeTinput)
                    Debug.Print("Send ACK " & Str(testblock) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                Else
                    ' A short last block already marks the end, so nothing more is sent; only the
                    ' last block number is logged.
                    hexb = Hex(testblock - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(testblock - 1) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If

' Reached after the last block, or early from the wait on timeout, when b_send is cleared, or when
' retries exceed 5.
transfer_end:
                If B_Timeout = True Then
                    Debug.Print("Time-out !!!")
                End If
                ' Cleared on every exit from the block loop, so the next transfer needs b_send set
                ' again; otherwise its first wait aborts at once.
                b_send = False
                System.Threading.Thread.Sleep(200)
            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub
    ''' <summary>
    ''' Sends the file named in TxtFullO the same way as Bevestig_original, reporting through
    ''' Label21 and percent5; its ACK wait allows 65 seconds instead of 10.
    ''' </summary>
    Private Sub Bevestig_E2flash()

        If Label21.InvokeRequired Then
            ' Re-runs on Label21's thread, passing percent5, when called from another thread.
            Dim DBE As New DelegateTrace(AddressOf Bevestig_E2flash)
            Label21.Invoke(DBE, percent5)
        Else

            Dim blockarray(3) As Byte
            Dim testblock As Integer = 1
            Dim blocknr As Long = 1
            Dim L_Transfer As Integer = 512 '1 - 65464
            Dim retries As Integer = 0
            Dim hexb As String
            Dim remotetInp As String = Trim(TxtIp.Text)
            Dim ipeTinput As New IPEndPoint(IPAddress.Parse(remotetInp), SrcP)

            Debug.Print("Sourceport: " & Str(SrcP))

            If (L_Blksize <> L_Transfer) And (L_Blksize <> 0) Then
                L_Transfer = L_Blksize
            End If

            Dim block_packet(L_Transfer - 1 + 4) As Byte
            Dim data_tosend(L_Transfer - 1) As Byte
            Dim single_packet(3) As Byte

            ' The path comes straight from TxtFullO each time the file is opened or measured; no
            ' field holds it.
            Dim fsQ As New FileStream(TxtFullO.Text, FileMode.Open, FileAccess.Read)
            Dim filereader As New BinaryReader(fsQ)
            data_tosend = filereader.ReadBytes(fsQ.Length)
            filereader.Close()
            fsQ.Dispose()

            '***** Communicatie met Target
            System.Threading.Thread.Sleep(200)
            ' Chk512 and L_Blksize choose the block size and the option packet exactly as in
            ' Bevestig_original.
            If Chk512.Checked = False Then

                If L_Blksize <> 0 Then
                    Dim blksize As String
                    Dim TFTP_Option(1) As Byte

                    ' Str puts a leading space before a positive number, which Trim removes, so
                    ' Len counts digits only: 1468 gives 4.
                    blksize = Trim(Str(L_Blksize))
                    If Len(blksize) = 4 Then
                        Dim tbytes1(14) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))
                        tbytes1(13) = Asc(Mid(blksize, 4, 1))

                        tbytes1(14) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 3 Then
                        Dim tbytes1(13) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))

                        tbytes1(13) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 5 Then
                        TFTP_Option = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(blksize, 1, 1)), Asc(Mid(blksize, 2, 1)), Asc(Mid(blksize, 3, 1)), Asc(Mid(blksize, 4, 1)), Asc(Mid(blksize, 5, 1)), 0}
                    End If

                    listenerTrace1.SendTo(TFTP_Option, 0, TFTP_Option.Length, SocketFlags.None, ipeTinput)

                End If

            Else
                L_Transfer = 512
            End If

            filesize = New FileInfo(TxtFullO.Text).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(TxtFullO.Text))
            ' A zero-length file also goes this way: ReadBytes returns nothing, and a bare 4-byte
            ' DATA packet for block 1 is sent.
            If (filesize) < (L_Transfer) Then

                Dim fsO As New FileStream(TxtFullO.Text, FileMode.Open, FileAccess.Read)
                Dim filereaderG As New BinaryReader(fsO)
                block_packet = filereaderG.ReadBytes(fsO.Length)
                filereaderG.Close()
                fsO.Dispose()

                single_packet = New Byte(block_packet.Length + 3) {}
                single_packet(0) = 0
                single_packet(1) = 3
                single_packet(2) = 0
                single_packet(3) = testblock

                For i As Integer = 0 To block_packet.Length - 1
                    single_packet(i + 4) = block_packet(i)
                Next

                listenerTrace1.SendTo(single_packet, 0, single_packet.Length, SocketFlags.None, ipeTinput)
            Else

                ' Example: a 3000-byte file at 1468 gives 2.04, rounded to 2, then raised to 3.
                blocknr = filesize / L_Transfer
                If blocknr < filesize / L_Transfer Then
                    blocknr += 1
                End If
                percent5 = 0
                Dim bl_block_list(blocknr) As Boolean
                ' No block comes before the first, so no ACK counts as a repeat yet.
                Dim block_before As Long = -1

                CRC32 = GetCRC32_bootarg(data_tosend)
                Debug.Print("Memory CRC32: " & CRC32)

                For testblock = 1 To blocknr
                    ' Example: block 1 of 3 gives CInt(33.3) = 33.
                    percent5 = CInt(testblock / blocknr * 100)
                    Label21.Text = Str(percent5) & " % - " & Str(testblock) & "/" & Str(blocknr) & " - Sourceport: " & Str(SrcP)
                    If testblock = (blocknr) Then
                        Dim lastbytes As Integer
                        ' For a 3000-byte file at 1468, block 3 holds 3000 - 2936 = 64 bytes.
                        lastbytes = data_tosend.Length - ((testblock - 1) * L_Transfer)
                        block_packet = New Byte(lastbytes + 3) {}
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, lastbytes)
                        Debug.Print("Lastbytes: " & Str(lastbytes))
                    Else
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, L_Transfer)
                    End If

                    '*********** Number to Byte ************
                    'https://www.codeproject.com/Tips/304039/Convert-Integer-to-Byte

                    hexb = Hex(testblock).PadLeft(4, "0")
                    block_packet(0) = &H0
                    block_packet(1) = &H3
                    ' Example: block 17 is hex 11, padded to 0011, giving bytes 00 and 11.
                    block_packet(2) = Int("&h" & Mid(hexb, 1, 2))
                    block_packet(3) = Int("&h" & Mid(hexb, 3, 2))

                    '*********** einde Number to Byte *******************
resend_block:
                    listenerTrace1.SendTo(block_packet, 0, block_packet.Length, SocketFlags.None, ipeTinput)
                    Dim start_time = Now

                    B_Timeout = False
                    ' Same ACK wait as in Bevestig_original, ended by the matching Oacknr, a
                    ' timeout or a cleared b_send.
                    While Oacknr <> testblock
                        My.Application.DoEvents()
                        Dim ET As TimeSpan = Now.Subtract(start_time)
                        ' 65 seconds from each send of this block before B_Timeout is set.
                        If ET.TotalSeconds > 65 Then
                            B_Timeout = True
                        End If
                        If (b_send = False) Or (B_Timeout = True) Then
                            GoTo transfer_end
                        End If
                        If Oacknr = block_before Then

                            If Oacknr < blocknr Then
                                If bl_block_list(Oacknr) = False Then
                                    bl_block_list(Oacknr) = True
                                Else
                                    Debug.Print("Don't Send Block " & Str(testblock) & " again because was already sent")
                                    GoTo continue_loop
                                End If

                            End If

                            retries += 1

                            If retries > 5 Then
                                GoTo transfer_end
                            End If

                            Debug.Print("Send Block Again " & Str(testblock) & " size: " & Str(testblock * L_Transfer) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))

                            ' Without this reset, the wait would see the same repeat on its next
                            ' pass and resend again.
                            Oacknr = 0
                            GoTo resend_block

                        End If
                    End While
continue_loop:
                    block_before = testblock
                    retries = 0
                    ' Cleared so the next wait does not mistake this ACK, now equal to
                    ' block_before, for a repeat.
                    Oacknr = 0


                Next

                ' testblock is one past blocknr here; a full final packet is followed by an empty
                ' DATA packet with that number.
                If block_packet.Length = L_Transfer + 4 Then
                    hexb = Hex(testblock).PadLeft(4, "0")
                    blockarray(0) = &H0
                    blockarray(1) = &H3
                    blockarray(2) = Int("&h" & Mid(hexb, 1, 2))
                    blockarray(3) = Int("&h" & Mid(hexb, 3, 2))

                    listenerTrace1.SendTo(blockarray, 0, blockarray.Length, SocketFlags.None, ipeTinput)
                    Debug.Print("Send ACK " & Str(testblock) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                Else
                    hexb = Hex(testblock - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(testblock - 1) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If

' Also entered on timeout or when b_send is cleared, skipping the closing packet.
transfer_end:
                If B_Timeout = True Then
                    Debug.Print("Time-out !!!")
                End If
                ' Cleared on every exit, so the next transfer needs b_send set again first.
                b_send = False
                System.Threading.Thread.Sleep(200)
            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub
    ''' <summary>
    ''' The same transfer as Bevestig_E2flash, for the original image named in TxtFullO1, reporting
    ''' through Label25 and percent6.
    ''' </summary>
    Private Sub Bevestig_Orgflash()

        ' Re-runs on Label25's thread with percent6 when called from another thread.
        If Label25.InvokeRequired Then
            Dim DBO As New DelegateTrace(AddressOf Bevestig_Orgflash)
            Label25.Invoke(DBO, percent6)
        Else

            Dim blockarray(3) As Byte
            Dim testblock As Integer = 1
            Dim blocknr As Long = 1
            Dim L_Transfer As Integer = 512 '1 - 65464
            Dim retries As Integer = 0
            Dim hexb As String
            Dim remotetInp As String = Trim(TxtIp.Text)
            Dim ipeTinput As New IPEndPoint(IPAddress.Parse(remotetInp), SrcP)

            Debug.Print("Sourceport: " & Str(SrcP))

            If (L_Blksize <> L_Transfer) And (L_Blksize <> 0) Then
                L_Transfer = L_Blksize
            End If

            Dim block_packet(L_Transfer - 1 + 4) As Byte
            Dim data_tosend(L_Transfer - 1) As Byte
            Dim single_packet(3) As Byte

            ' Path from TxtFullO1; the file is opened here, measured with FileInfo and, for short
            ' files, opened once more.
            Dim fsQ As New FileStream(TxtFullO1.Text, FileMode.Open, FileAccess.Read)
            Dim filereader As New BinaryReader(fsQ)
            data_tosend = filereader.ReadBytes(fsQ.Length)
            filereader.Close()
            fsQ.Dispose()

            '***** Communicatie met Target
            System.Threading.Thread.Sleep(200)
            If Chk512.Checked = False Then

                If L_Blksize <> 0 Then
                    Dim blksize As String
                    Dim TFTP_Option(1) As Byte

                    blksize = Trim(Str(L_Blksize))
                    If Len(blksize) = 4 Then
                        Dim tbytes1(14) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))
                        tbytes1(13) = Asc(Mid(blksize, 4, 1))

                        tbytes1(14) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 3 Then
                        Dim tbytes1(13) As Byte
                        tbytes1(0) = &H0
                        tbytes1(1) = &H6
                        tbytes1(2) = Asc("b")
                        tbytes1(3) = Asc("l")
                        tbytes1(4) = Asc("k")
                        tbytes1(5) = Asc("s")
                        tbytes1(6) = Asc("i")
                        tbytes1(7) = Asc("z")
                        tbytes1(8) = Asc("e")
                        tbytes1(9) = &H0
                        tbytes1(10) = Asc(Mid(blksize, 1, 1))
                        tbytes1(11) = Asc(Mid(blksize, 2, 1))
                        tbytes1(12) = Asc(Mid(blksize, 3, 1))

                        tbytes1(13) = &H0
                        TFTP_Option = tbytes1

                    ElseIf Len(blksize) = 5 Then
                        ' A 5-digit size such as 65464 gives 2 + 7 + 1 + 5 + 1 = 16 bytes.
                        TFTP_Option = {0, 6, Asc("b"), Asc("l"), Asc("k"), Asc("s"), Asc("i"), Asc("z"), Asc("e"), 0, Asc(Mid(blksize, 1, 1)), Asc(Mid(blksize, 2, 1)), Asc(Mid(blksize, 3, 1)), Asc(Mid(blksize, 4, 1)), Asc(Mid(blksize, 5, 1)), 0}
                    End If

                    listenerTrace1.SendTo(TFTP_Option, 0, TFTP_Option.Length, SocketFlags.None, ipeTinput)

                End If

            Else
                L_Transfer = 512
            End If

            filesize = New FileInfo(TxtFullO1.Text).Length
            Debug.Print("Filesize: " & Str(filesize) & " - crc32: " & GetCRC32(TxtFullO1.Text))
            ' A file of exactly L_Transfer bytes fails this test and takes the block loop, so an
            ' empty packet can follow it.
            If (filesize) < (L_Transfer) Then

                Dim fsO As New FileStream(TxtFullO1.Text, FileMode.Open, FileAccess.Read)
                Dim filereaderG As New BinaryReader(fsO)
                block_packet = filereaderG.ReadBytes(fsO.Length)
                filereaderG.Close()
                fsO.Dispose()

                single_packet = New Byte(block_packet.Length + 3) {}
                single_packet(0) = 0
                single_packet(1) = 3
                single_packet(2) = 0
                single_packet(3) = testblock

                For i As Integer = 0 To block_packet.Length - 1
                    single_packet(i + 4) = block_packet(i)
                Next

                listenerTrace1.SendTo(single_packet, 0, single_packet.Length, SocketFlags.None, ipeTinput)
            Else

                ' Example: 5000 bytes at 512 gives 9.77, rounded to 10, with no increase.
                blocknr = filesize / L_Transfer
                If blocknr < filesize / L_Transfer Then
                    blocknr += 1
                End If
                percent6 = 0
                Dim bl_block_list(blocknr) As Boolean
                ' No block comes before the first, so no ACK counts as a repeat yet.
                Dim block_before As Long = -1

                ' Checksum of the buffer, logged only.
                CRC32 = GetCRC32_bootarg(data_tosend)
                Debug.Print("Memory CRC32: " & CRC32)

                For testblock = 1 To blocknr
                    ' Example with 10 blocks: block 1 shows 10.
                    percent6 = CInt(testblock / blocknr * 100)
                    Label25.Text = Str(percent6) & " % - " & Str(testblock) & "/" & Str(blocknr) & " - Sourceport: " & Str(SrcP)
                    If testblock = (blocknr) Then
                        Dim lastbytes As Integer
                        lastbytes = data_tosend.Length - ((testblock - 1) * L_Transfer)
                        block_packet = New Byte(lastbytes + 3) {}
                        ' 5000 bytes at 512: block 10 holds 5000 - 4608 = 392 bytes, in a 396-byte
                        ' packet.
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, lastbytes)
                        Debug.Print("Lastbytes: " & Str(lastbytes))
                    Else
                        Buffer.BlockCopy(data_tosend, (testblock - 1) * L_Transfer, block_packet, 4, L_Transfer)
                    End If

                    '*********** Number to Byte ************
                    'https://www.codeproject.com/Tips/304039/Convert-Integer-to-Byte

                    hexb = Hex(testblock).PadLeft(4, "0")
                    block_packet(0) = &H0
                    block_packet(1) = &H3
                    block_packet(2) = Int("&h" & Mid(hexb, 1, 2))
                    block_packet(3) = Int("&h" & Mid(hexb, 3, 2))

                    '*********** einde Number to Byte *******************
resend_block:
                    listenerTrace1.SendTo(block_packet, 0, block_packet.Length, SocketFlags.None, ipeTinput)
                    Dim start_time = Now

                    B_Timeout = False
                    While Oacknr <> testblock
                        My.Application.DoEvents()
                        Dim ET As TimeSpan = Now.Subtract(start_time)
                        ' 65 seconds from each send of this block before B_Timeout is set.
                        If ET.TotalSeconds > 65 Then
                            B_Timeout = True
                        End If
                        If (b_send = False) Or (B_Timeout = True) Then
                            GoTo transfer_end
                        End If
                        ' The first repeat of the previous block's ACK causes one resend; a second
                        ' repeat skips ahead through continue_loop.
                        If Oacknr = block_before Then

                            If Oacknr < blocknr Then
                                If bl_block_list(Oacknr) = False Then
                                    bl_block_list(Oacknr) = True
                                Else
                                    Debug.Print("Don't Send Block " & Str(testblock) & " again because was already sent")
                                    GoTo continue_loop
                                End If

                            End If

                            retries += 1

                            If retries > 5 Then
                                GoTo transfer_end
                            End If

                            Debug.Print("Send Block Again " & Str(testblock) & " size: " & Str(testblock * L_Transfer) & "/" & Str(filesize) & " - Sourceport: " & Str(SrcP))

                            Oacknr = 0
                            GoTo resend_block

                        End If
                    End While
continue_loop:
                    block_before = testblock
                    retries = 0
                    ' Cleared so the next block's wait starts without a value equal to
                    ' block_before.
                    Oacknr = 0


                Next

                ' In the 5000-byte example the last packet is 396 bytes, so no closing packet is
                ' sent and only block 10 is logged.
                If block_packet.Length = L_Transfer + 4 Then
                    hexb = Hex(testblock).PadLeft(4, "0")
                    blockarray(0) = &H0
                    blockarray(1) = &H3
                    blockarray(2) = Int("&h" & Mid(hexb, 1, 2))
                    blockarray(3) = Int("&h" & Mid(hexb, 3, 2))

                    listenerTrace1.SendTo(blockarray, 0, blockarray.Length, SocketFlags.None, ipeTinput)
                    Debug.Print("Send ACK " & Str(testblock) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                Else
                    hexb = Hex(testblock - 1).PadLeft(4, "0")
                    Debug.Print("Send ACK " & Str(testblock - 1) & " - " & hexb)
                    Debug.Print("Using Port: " & Str(SrcP))
                End If

transfer_end:
                If B_Timeout = True Then
                    Debug.Print("Time-out !!!")
                End If
                ' Cleared on every exit from the block loop, so the next transfer needs b_send set
                ' again.
                b_send = False
                System.Threading.Thread.Sleep(200)
            End If
            Debug.Print("Close listenTrace1")
        End If
    End Sub
End Class
