' Watches captured traffic for a TFTP read request, verifies local firmware images by size and
' CRC-32, and reads slices of those files for sending. The receive loop pulls the UDP ports and
' opcode out of each captured packet and records any blksize option. On the first read request to
' port 69 it sets b_send, starts one or more upload threads chosen by the mode flags and
' checkboxes, and starts receive1. From then on receive1 reads ACK block numbers into Oacknr.
' DstP, SrcP, b_send and L_Blksize are shared between these threads.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Polled by receive; its packets are parsed at fixed offsets that put the UDP header at byte
    ''' 20, after a 20-byte IPv4 header.
    ''' </summary>
    Private listenerTrace As Socket

    Private ThreadTrace1 As Thread
    ''' <summary>
    ''' Each of these holds the last upload thread started by receive. They run as background
    ''' threads and are never joined here.
    ''' </summary>
    Private ThreadReceive_AT700 As Thread
    Private ThreadReceive_Mini As Thread
    Private ThreadReceive_Maxi As Thread
    Private ThreadReceive_Urecover As Thread
    Private ThreadReceive_e2flash As Thread
    Private ThreadReceive_Origflash As Thread
    Private lengte As Int32
    ''' <summary>
    ''' When set, a read request starts either the E2 flash thread or the original flash thread,
    ''' depending on CmdFullO's caption.
    ''' </summary>
    Private b_E2flash As Boolean
    ''' <summary>
    ''' Makes the Maxi CRC warning appear only once per run, even if Check_Maxi_file is called
    ''' again.
    ''' </summary>
    Private b_maxichange As Boolean
    ''' <summary>
    ''' Written by receive from each captured packet and read by receive1, which only handles
    ''' replies while it equals 69.
    ''' </summary>
    Private DstP As Int32
    ''' <summary>
    ''' Together with an unchecked ChkUSBrecovery, this makes a read request start the AT700 thread.
    ''' </summary>
    Private b_recovery As Boolean

    ''' <summary>
    ''' Read on the receive thread when a read request arrives, to skip the network E2 upload.
    ''' </summary>
    Friend WithEvents ChkUSBflashE2 As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Computes the standard CRC-32 of a file in 4096-byte reads and returns eight uppercase hex
    ''' digits. Any exception, such as a missing file, returns an empty string, which never equals
    ''' the constants that the Check_ functions compare against.
    ''' </summary>
    Public Function GetCRC32(ByVal sFileName As String) As String
        Try
            Dim fs As FileStream = New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)

            Dim CRC32Result As Int32 = &HFFFFFFFF
            ' VB arrays are declared by upper bound, so this holds 4097 bytes, but only 4096 are
            ' read per call.
            Dim buffer(4096) As Byte
            Dim ReadSize As Int32 = 4096
            Dim count As Int32 = fs.Read(buffer, 0, ReadSize)
            Dim i As Int32
            Dim tableAsUInt32(256) As Int32
            ' This is the reflected CRC-32 polynomial, so the table is the usual byte-wise lookup
            ' table, rebuilt on every call.
            Dim dwPolynomial As Int32 = &HEDB88320
            Dim j As Int32
            For i = 0 To 255
                Dim dwCrc As Int32 = i
                For j = 8 To 1 Step -1
                    If (dwCrc And 1) <> 0 Then
                        ' Masking and dividing emulates an unsigned right shift on a signed Int32.
                        ' For example, &HFFFFFFFE is -2, -2 \ 2 is -1, and masking with &H7FFFFFFF
                        ' gives &H7FFFFFFF.
                        dwCrc = CInt(((dwCrc And &HFFFFFFFE) \ 2L) And &H7FFFFFFFL)
                        dwCrc = dwCrc Xor dwPolynomial
                    Else
                        dwCrc = CInt(((dwCrc And &HFFFFFFFE) \ 2L) And &H7FFFFFFFL)
                    End If
                Next
                tableAsUInt32(i) = dwCrc
            Next
            ' Reading stops when Read returns 0, so an empty file leaves the register at
            ' &HFFFFFFFF.
            While count > 0
                For i = 0 To count - 1
                    Dim index As Integer = (CRC32Result And &HFF) Xor buffer(i)
                    ' This is an unsigned shift right by 8 bits. &HFFFFFFFF masks to -256, -256 \
                    ' &H100 is -1, and masking leaves &HFFFFFF.
                    CRC32Result = ((CRC32Result And &HFFFFFF00) \ &H100) And &HFFFFFF
                    CRC32Result = CRC32Result Xor tableAsUInt32(index)

                Next
                count = fs.Read(buffer, 0, ReadSize)
            End While
            fs.Close()

            ' The final inversion is followed by Hex, which prints the two's-complement bits. An
            ' empty file gives Not -1 = 0, which Hex shows as "0" and padding turns into
            ' "00000000".
            Dim strCRC32 As String = Hex(Not CRC32Result)

            Return strCRC32.PadLeft(8, "0")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Computes the same CRC-32 as GetCRC32 over an in-memory array, with the same formatting.
    ''' There is no Try here, so a Nothing array throws when its Length is read.
    ''' </summary>
    Public Function GetCRC32_bootarg(ByVal b As Byte()) As String
        Dim tableAsUInt32(256) As Int32
        Dim dwPolynomial As Int32 = &HEDB88320
        Dim j As Int32
        Dim i, dwCrc As Int32
        For i = 0 To 255
            dwCrc = i
            For j = 8 To 1 Step -1
                If (dwCrc And 1) <> 0 Then
                    dwCrc = CInt(((dwCrc And &HFFFFFFFE) \ 2L) And &H7FFFFFFFL)
                    dwCrc = dwCrc Xor dwPolynomial
                Else
                    dwCrc = CInt(((dwCrc And &HFFFFFFFE) \ 2L) And &H7FFFFFFFL)
                End If
            Next
            tableAsUInt32(i) = dwCrc
        Next
        Dim CRC32Result As Int32 = &HFFFFFFFF
        Dim B_length = b.Length
        For j = 0 To B_length - 1
            Dim index As Integer = (CRC32Result And &HFF) Xor b(j)
            CRC32Result = ((CRC32Result And &HFFFFFF00) \ &H100) And &HFFFFFF
            CRC32Result = CRC32Result Xor tableAsUInt32(index)
        Next
        Dim strCRC32 As String = Hex(Not CRC32Result)
        Return strCRC32.PadLeft(8, "0")
    End Function
    ''' <summary>
    ''' Returns True on failure: the file is missing, its length is not the exact expected size, or
    ''' its CRC differs from the expected string. The other Check_ functions follow the same
    ''' inverted convention.
    ''' </summary>
    Public Function Check_Recovery_file(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 16515072 Then fouttekst = True
            ' A CRC mismatch fails on its own even if the size matched, and an unreadable file
            ' fails because GetCRC32 returns "".
            If GetCRC32(filenaam) <> "BBD5314D" Then fouttekst = True
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    ''' <summary>
    ''' Same rule as Check_Recovery_file, but with the AT file's own length and CRC.
    ''' </summary>
    Public Function Check_Recovery_fileAT(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 30408704 Then fouttekst = True
            If GetCRC32(filenaam) <> "DE11254D" Then fouttekst = True
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    Public Function Check_Mini_file(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 65313 Then fouttekst = True
            If GetCRC32(filenaam) <> "6F546101" Then fouttekst = True
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    ''' <summary>
    ''' Only a missing file or a wrong length fails this check. A CRC mismatch just shows a one-time
    ''' information box and still returns False.
    ''' </summary>
    Public Function Check_Maxi_file(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 327680 Then fouttekst = True
            If GetCRC32(filenaam) <> "6210C440" Then
                If b_maxichange = False Then
                    MsgBox("Maxi U-boot rev1.1 file change detected !" & vbNewLine & vbNewLine & "You get this warning if the file 'uflasherHDbox.app' is changed (other version)", vbInformation, Me.Text)
                    b_maxichange = True
                End If

            End If
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    Public Function Check_Original_file(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 589824 Then fouttekst = True
            If GetCRC32(filenaam) <> "5CBC69F4" Then fouttekst = True
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    ''' <summary>
    ''' Checks only existence and exact length. No CRC is computed, so any file of that size passes.
    ''' </summary>
    Public Function Check_E2_file(ByVal filenaam As String) As Boolean
        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 33292288 Then fouttekst = True
        End If
        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function
    ''' <summary>
    ''' Checks only existence and exact length, with the same length that Check_Recovery_fileAT
    ''' requires.
    ''' </summary>
    Public Function Check_Org_file(ByVal filenaam As String) As Boolean

        Dim fouttekst As Boolean = False
        Dim bestaat = New System.IO.FileInfo(filenaam).Exists
        Dim K As Long
        If bestaat = False Then fouttekst = True
        If New System.IO.FileInfo(filenaam).Exists Then
            K = New System.IO.FileInfo(filenaam).Length
            If K <> 30408704 Then fouttekst = True
        End If

        If fouttekst = True Then Debug.Print("Filesize or CRC-check failed")
        Return fouttekst
    End Function

    ''' <summary>
    ''' Busy-polls the capture socket while b_Connected is set, sleeping 1 ms when nothing is
    ''' waiting. Only the first qualifying read request triggers uploads, because b_send then stays
    ''' True.
    ''' </summary>
    Public Sub receive()
        While b_Connected
            If listenerTrace.Available Then
                If listenerTrace.Available Then
                    Dim length As Integer = listenerTrace.Available
                    ' The array gets Available + 1 elements, so the last one stays 0. That zero
                    ' adds a trailing space to matches, and the length tests count it.
                    Dim mes(length) As Byte
                    listenerTrace.Receive(mes, length, 0)
                    ' Ports are updated only before sending starts. Bytes 20–21 are the source
                    ' port and bytes 22–23 the destination port, in big-endian order.
                    If Not b_send AndAlso mes.Length > 23 Then
                        Dim po1 As String = Trim(Str(mes(20)))
                        Dim po2 As String = Trim(Str(mes(21)))
                        ' Each byte is padded to two hex digits, e.g. bytes 8D 0B give "8D0B", port 36107.
                        Dim po3 As String = Hex(po1).PadLeft(2, "0") & Hex(po2).PadLeft(2, "0")
                        SrcP = CInt("&h" & po3)
                        po1 = Trim(Str(mes(22)))
                        po2 = Trim(Str(mes(23)))
                        po3 = Hex(po1).PadLeft(2, "0") & Hex(po2).PadLeft(2, "0")
                        DstP = CInt("&h" & po3)
                    End If
                    Dim matches As String = ""
                    ' Builds readable text from byte 30 onward, where the TFTP filename and
                    ' options begin. Zero separators become spaces, and bytes 1 to 33, including
                    ' space and '!', are dropped.
                    For i As Integer = 30 To mes.Length - 1
                        If mes(i) > 33 Then
                            matches = matches & ChrW(mes(i))
                        ElseIf mes(i) = 0 Then
                            matches = matches & " "
                        End If
                    Next i
                    ' Requires a request to port 69 from a port above 1024, before any upload has
                    ' started.
                    If ((DstP = 69) And (Not b_send)) And (SrcP > 1024) AndAlso mes.Length > 29 Then
                        ' VB compares Nothing to a string as an empty string, so L_Blksize is
                        ' updated only when some text was captured.
                        If matches <> Nothing Then
                            Dim pos As Integer = InStr(matches, "blksize ")
                            Dim blksize As Double = If(pos > 0, Val(Mid(matches, pos + 8)), 0)
                            ' For example, "…octet blksize 1468 " yields Val("1468 ") = 1468. A
                            ' missing option or a value outside 8 to 65464 stores 0.
                            If blksize < 8 OrElse blksize > 65464 Then blksize = 0
                            L_Blksize = CLng(blksize)
                        End If
                        Dim po1 As String = Trim(Str(mes(28)))
                        Dim po2 As String = Trim(Str(mes(29)))
                        ' Bytes 28–29 are the TFTP opcode. Without padding, bytes 00 01 give "0" &
                        ' "1" = "01", which is a read request.
                        Dim po3 As String = Hex(po1) & Hex(po2)
                        Debug.Print("Source port: " & Str(SrcP) & " - Destination port: " & Str(DstP))
                        Debug.Print(matches)
                        If (po3 = "01") And (Not b_send) Then
                            b_send = True

                            ' These tests are independent, so several upload threads can start
                            ' together if more than one flag is set.
                            If (b_recovery And Not ChkUSBrecovery.Checked) Then
                                Debug.Print("Recovery Thread started AT700")
                                ThreadReceive_AT700 = New Thread(AddressOf Bevestig_AT700)
                                ThreadReceive_AT700.IsBackground = True
                                ThreadReceive_AT700.Start()
                            End If
                            If b_miniInstall Then
                                Debug.Print("Mini Install Thread started")
                                ThreadReceive_Mini = New Thread(AddressOf Bevestig_mini)
                                ThreadReceive_Mini.IsBackground = True
                                ThreadReceive_Mini.Start()
                            End If
                            If b_maxiInstall And Not ChkUSBmaxi.Checked Then
                                Debug.Print("Maxi Install Thread started")
                                ThreadReceive_Maxi = New Thread(AddressOf Bevestig_maxi)
                                ThreadReceive_Maxi.IsBackground = True
                                ThreadReceive_Maxi.Start()
                            End If

                            If b_ubootRecover And Not ChkUSBorg.Checked Then
                                Debug.Print("Original Install Thread started")
                                ThreadReceive_Urecover = New Thread(AddressOf Bevestig_original)
                                ThreadReceive_Urecover.IsBackground = True
                                ThreadReceive_Urecover.Start()
                            End If
                            ' Any caption other than "Flash E2" starts the original flash thread,
                            ' regardless of ChkUSBflashE2.
                            If b_E2flash Then
                                If CmdFullO.Text = "Flash E2" Then
                                    If Not ChkUSBflashE2.Checked Then
                                        Debug.Print("E2 Flash Install Thread started")
                                        ThreadReceive_e2flash = New Thread(AddressOf Bevestig_E2flash)
                                        ThreadReceive_e2flash.IsBackground = True
                                        ThreadReceive_e2flash.Start()
                                    End If
                                Else
                                    Debug.Print("Original Flash Install Thread started")
                                    ThreadReceive_Origflash = New Thread(AddressOf Bevestig_Orgflash)
                                    ThreadReceive_Origflash.IsBackground = True
                                    ThreadReceive_Origflash.Start()

                                End If


                            End If

                            ' A new UDP socket and ACK reader are created on each triggering
                            ' request; receive1 exits once b_send is cleared.
                            listenerTrace1 = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                            ThreadTrace1 = New Thread(AddressOf receive1)
                            ThreadTrace1.IsBackground = True
                            ThreadTrace1.Start()
                        End If
                    End If
                End If

            Else
                Thread.Sleep(1)
            End If
        End While
        Debug.Print("End Thread listentrace")

    End Sub
    ''' <summary>
    ''' Reads replies while both b_Connected and b_send are set, but only decodes them when the last
    ''' captured destination port was 69. It has no sleep, so it spins while no data is waiting.
    ''' </summary>
    Public Sub receive1()

        While b_Connected And b_send
            If listenerTrace1.Available Then
                If listenerTrace1.Available Then
                    Try
                        Dim length As Integer = listenerTrace1.Available
                        Dim mes(length) As Byte
                        listenerTrace1.Receive(mes, length, 0)
                        ' The check counts the extra zero element, so a 3-byte datagram passes and
                        ' bytes 0 to 3 are still in range.
                        If mes.Length > 3 Then
                            If DstP = 69 Then
                                Dim po1 As String = Trim(Str(mes(0)))
                                Dim po2 As String = Trim(Str(mes(1)))
                                Dim po3 As String = Hex(po1) & Hex(po2)
                                ' Opcode 4 is an ACK. Bytes 2–3 hold the acknowledged block
                                ' number; for example, 00 1F sets Oacknr to 31.
                                If po3 = "04" Then
                                    po1 = Trim(Str(mes(2)))
                                    po2 = Trim(Str(mes(3)))
                                    po3 = Hex(po1).PadLeft(2, "0") & Hex(po2).PadLeft(2, "0")
                                    Oacknr = CInt("&h" & po3)

                                End If

                                ' Opcode 5 is an error; bytes 2–3 hold its code, which is only
                                ' printed.
                                If po3 = "05" Then
                                    po1 = Trim(Str(mes(2)))
                                    po2 = Trim(Str(mes(3)))
                                    po3 = Hex(po1).PadLeft(2, "0") & Hex(po2).PadLeft(2, "0")
                                    Debug.Print("ERROR: " & Str((Int("&h" & po3))))


                                End If
                            End If
                        End If

                    Catch ex As SocketException
                        ' Only socket errors end the loop; the message is printed and the thread
                        ' finishes.
                        Debug.Print(ex.Message)
                        Exit While
                    End Try
                End If

            End If
        End While
        Debug.Print("end ack thread")

    End Sub

    ''' <summary>
    ''' Returns up to lengte bytes starting at byte offset start of the file. The parameter hides
    ''' the field of the same name.
    ''' </summary>
    Public Function Read_part(ByVal file As String, ByVal start As Integer, ByVal lengte As Integer) As System.Array
        Dim stream As FileStream = New FileStream(file, FileMode.Open, FileAccess.Read)
        Dim reader As BinaryReader = New BinaryReader(stream)
        stream.Position = start
        ' ReadBytes returns a shorter array when the end of the file comes first, and an empty one
        ' when start is past the end.
        Dim achtergrond As System.Array = reader.ReadBytes(lengte)
        ' Closing the reader also closes the underlying FileStream.
        reader.Close()
        Return achtergrond
    End Function

End Class
