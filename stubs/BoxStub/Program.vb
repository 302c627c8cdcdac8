' BoxStub: a stand-in for the receiver's U-Boot console (AV700 box), NOT a real device.
' It listens on TCP 127.0.0.1:PORT the way an ATC-1000 serial server would, and acts
' like the box's U-Boot: environment, 64 MiB RAM, 32 MiB NOR flash, CRC-32, a TFTP
' client and a USB stick (a folder). Used to test CyroTra without hardware.
' Usage: BoxStub.exe PORT USBFOLDER [maxi|orig]
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Const RamBase As Long = &HA4000000L
    Const RamSize As Integer = &H4000000
    Const FlashBase As Long = &HA0000000L
    Const FlashSize As Integer = &H2000000
    Const SectorSize As Integer = &H10000

    Enum BoxState
        Off
        Countdown
        Idle
        Running
        Kernel
    End Enum

    Dim Ram(RamSize - 1) As Byte
    Dim Flash(FlashSize - 1) As Byte
    Dim Prot(FlashSize \ SectorSize - 1) As Boolean
    Dim Env As New Dictionary(Of String, String)
    Dim Saved As New Dictionary(Of String, String)
    Dim UsbDir As String
    Dim PromptText As String = "HDBOX> "
    Dim LastAddr As Long = -1
    Dim LastLen As Integer
    Dim CrcTable(255) As UInteger

    Dim State As BoxState = BoxState.Off
    Dim StateLock As New Object
    Dim Input As New BlockingCollection(Of Byte)
    Dim LastCR As Boolean
    Dim AbortReq, ResetReq, KernelUp As Boolean
    Dim Client As NetworkStream
    Dim OutLock As New Object
    Dim FirstClient As New ManualResetEvent(False)
    Dim Latin1 As Encoding = Encoding.GetEncoding(28591)

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: BoxStub.exe PORT USBFOLDER [maxi|orig]")
            Return
        End If
        UsbDir = args(1)
        If args.Length > 2 AndAlso args(2).ToLower() = "orig" Then PromptText = "STi710x> "
        For i = 0 To FlashSize - 1
            Flash(i) = &HFF
        Next
        For i = 0 To 255
            Dim c As UInteger = CUInt(i)
            For k = 1 To 8
                If (c And 1UI) <> 0 Then c = &HEDB88320UI Xor (c >> 1) Else c = c >> 1
            Next
            CrcTable(i) = c
        Next
        For Each d In {"ethaddr=00:1A:2B:3C:4D:5E", "ipaddr=127.0.0.1", "serverip=127.0.0.1", "gatewayip=127.0.0.1",
                       "netmask=255.255.255.0", "bootcmd=bootm a0040000", "bootdelay=3"}
            Dim p = d.IndexOf("="c)
            Saved(d.Substring(0, p)) = d.Substring(p + 1)
        Next

        Dim t As New Thread(AddressOf BoxMain)
        t.IsBackground = True
        t.Start()
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("BoxStub (stand-in box) listening on 127.0.0.1:" & args(0))
        Do
            Dim c = listener.AcceptTcpClient()
            c.NoDelay = True
            SyncLock OutLock
                Client = c.GetStream()
            End SyncLock
            FirstClient.Set()
            ReadClient(c.GetStream())
            SyncLock OutLock
                Client = Nothing
            End SyncLock
            c.Close()
        Loop
    End Sub

    ' ---- console: output, echo, line input, Ctrl-C ----

    Sub Out(s As String)
        SyncLock OutLock
            If Client Is Nothing Then Return
            Try
                Dim b = Latin1.GetBytes(s)
                Client.Write(b, 0, b.Length)
            Catch
            End Try
        End SyncLock
    End Sub

    Sub SetState(s As BoxState)
        SyncLock StateLock
            State = s
        End SyncLock
    End Sub

    Function GetState() As BoxState
        SyncLock StateLock
            Return State
        End SyncLock
    End Function

    ' Network side: bytes go to the box's input queue. Ctrl-C during a command aborts it
    ' at once; a key during the countdown stops autoboot and is consumed.
    Sub ReadClient(s As NetworkStream)
        Dim buf(4095) As Byte
        Do
            Dim n As Integer
            Try
                n = s.Read(buf, 0, buf.Length)
            Catch
                n = 0
            End Try
            If n <= 0 Then Exit Do
            For i = 0 To n - 1
                SyncLock StateLock
                    If State = BoxState.Countdown Then
                        State = BoxState.Idle
                    ElseIf buf(i) = 3 AndAlso State = BoxState.Running Then
                        AbortReq = True
                    Else
                        Input.Add(buf(i))
                    End If
                End SyncLock
            Next
        Loop
    End Sub

    ' Box side: reads one line from the console, echoing as it goes. Ctrl-C gives Chr(3).
    Function ReadLine() As String
        Dim line As New StringBuilder
        Do
            Dim b = Input.Take()
            If b = 10 AndAlso LastCR Then LastCR = False : Continue Do ' CR LF counts as one line end
            LastCR = (b = 13)
            If b = 3 Then
                Return Chr(3)
            ElseIf b = 13 OrElse b = 10 Then
                Out(vbLf)
                Return line.ToString()
            ElseIf b = 8 OrElse b = 127 Then
                If line.Length > 0 Then
                    line.Length -= 1
                    Out(Chr(8) & " " & Chr(8))
                End If
            ElseIf b >= 32 AndAlso b < 127 Then
                line.Append(Chr(b))
                Out(Chr(b))
            End If
        Loop
    End Function

    ' ---- the box: power-on, prompt loop, kernel ----

    Sub BoxMain()
        FirstClient.WaitOne()
        Do
            If Not PowerOn() Then RunLine(GetEnv("bootcmd"), True)
            Do Until ResetReq
                If KernelUp Then
                    SetState(BoxState.Kernel)
                    Do
                    Loop Until ReadLine().Trim() = "reset"
                    Exit Do
                End If
                SetState(BoxState.Idle)
                Out(PromptText)
                Dim cmd = ReadLine()
                If cmd = Chr(3) Then
                    Out(vbLf)
                    Continue Do
                End If
                AbortReq = False
                SetState(BoxState.Running)
                ' Typed lines are run with expand False, so $name or ${name} stays literal at the
                ' prompt. U-Boot expands variables in typed commands as well as in bootcmd and
                ' run.
                RunLine(cmd, False)
                If AbortReq Then Out(vbLf)
            Loop
        Loop
    End Sub

    ' Banner and autoboot countdown. True if a key stopped it.
    Function PowerOn() As Boolean
        SetState(BoxState.Countdown)
        Dim junk As Byte
        While Input.TryTake(junk)
        End While
        ResetReq = False : KernelUp = False : AbortReq = False
        Env = New Dictionary(Of String, String)(Saved)
        Array.Clear(Prot, 0, Prot.Length)
        Out(vbLf & vbLf & "U-Boot 1.1.2 (BoxStub: a stand-in box, not a real device)" & vbLf & vbLf &
            "AV700" & vbLf & "DRAM:  64 MB" & vbLf & "Flash: 32 MB" & vbLf &
            "In:    serial" & vbLf & "Out:   serial" & vbLf & "Err:   serial" & vbLf)
        Dim secs As Integer
        If Not Integer.TryParse(GetEnv("bootdelay"), secs) OrElse secs < 0 Then secs = 3
        Out("Hit any key to stop autoboot: " & secs.ToString().PadLeft(2) & " ")
        Do
            For k = 1 To 20
                If GetState() <> BoxState.Countdown Then
                    Out(vbLf)
                    Return True
                End If
                If secs = 0 Then Exit For
                Thread.Sleep(50)
            Next
            If secs = 0 Then Exit Do
            secs -= 1
            Out(Chr(8) & Chr(8) & Chr(8) & secs.ToString().PadLeft(2) & " ")
        Loop
        SyncLock StateLock
            If State = BoxState.Countdown Then
                State = BoxState.Running
                Out(vbLf)
                Return False
            End If
        End SyncLock
        Out(vbLf)
        Return True
    End Function

    ' ---- command line parsing ----

    Function SplitCmds(line As String) As List(Of String)
        Dim r As New List(Of String)
        Dim cur As New StringBuilder
        Dim inQ = False
        For Each ch In line
            If ch = "'"c Then inQ = Not inQ
            If ch = ";"c AndAlso Not inQ Then
                r.Add(cur.ToString())
                cur.Clear()
            Else
                cur.Append(ch)
            End If
        Next
        r.Add(cur.ToString())
        Return r
    End Function

    Function Tokens(cmd As String) As List(Of String)
        Dim r As New List(Of String)
        Dim cur As New StringBuilder
        Dim inQ = False, have = False
        For Each ch In cmd
            If ch = "'"c Then
                inQ = Not inQ
                have = True
            ElseIf (ch = " "c OrElse ch = vbTab) AndAlso Not inQ Then
                If have Then r.Add(cur.ToString())
                cur.Clear()
                have = False
            Else
                cur.Append(ch)
                have = True
            End If
        Next
        If have Then r.Add(cur.ToString())
        Return r
    End Function

    ' $name and ${name} outside single quotes get the variable's value.
    Function ExpandVars(s As String) As String
        Dim r As New StringBuilder
        Dim inQ = False
        Dim i = 0
        While i < s.Length
            Dim ch = s(i)
            If ch = "'"c Then inQ = Not inQ
            If ch = "$"c AndAlso Not inQ AndAlso i + 1 < s.Length Then
                Dim name As String = Nothing
                If s(i + 1) = "{"c AndAlso s.IndexOf("}"c, i) > 0 Then
                    Dim e = s.IndexOf("}"c, i)
                    name = s.Substring(i + 2, e - i - 2)
                    i = e + 1
                Else
                    Dim j = i + 1
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    If j > i + 1 Then
                        name = s.Substring(i + 1, j - i - 1)
                        i = j
                    End If
                End If
                If name IsNot Nothing Then
                    r.Append(GetEnv(name))
                    Continue While
                End If
            End If
            r.Append(ch)
            i += 1
        End While
        Return r.ToString()
    End Function

    Sub RunLine(line As String, expand As Boolean)
        If line Is Nothing Then Return
        For Each part In SplitCmds(line)
            If ResetReq OrElse KernelUp OrElse AbortReq Then Exit For
            Dim a = Tokens(If(expand, ExpandVars(part), part))
            If a.Count > 0 Then RunCmd(a)
        Next
    End Sub

    ' ---- helpers ----

    Function GetEnv(name As String) As String
        Dim v As String = Nothing
        If Env.TryGetValue(name, v) Then Return v
        Return Nothing
    End Function

    Function H8(v As Long) As String
        Return (v And &HFFFFFFFFL).ToString("x8")
    End Function

    Function ArgHex(a As List(Of String), i As Integer, ByRef v As Long) As Boolean
        If a.Count <= i Then Return False
        Dim s = a(i)
        If s.StartsWith("0x") OrElse s.StartsWith("0X") Then s = s.Substring(2)
        If s.Length = 0 OrElse s.Length > 8 Then Return False
        Return Long.TryParse(s, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, v)
    End Function

    ' Maps [addr, addr+len) to RAM or flash; prints an error if it is in neither.
    Function Mem(addr As Long, len As Long, ByRef arr As Byte(), ByRef off As Integer) As Boolean
        If addr >= RamBase AndAlso addr + len <= RamBase + RamSize Then
            arr = Ram : off = CInt(addr - RamBase) : Return True
        End If
        If addr >= FlashBase AndAlso addr + len <= FlashBase + FlashSize Then
            arr = Flash : off = CInt(addr - FlashBase) : Return True
        End If
        Out("## Error: " & H8(addr) & If(len > 1, " ... " & H8(addr + len - 1), "") & " is not in RAM (a4000000 ... a7ffffff) or flash (a0000000 ... a1ffffff)" & vbLf)
        Return False
    End Function

    ' Flash sectors of [s, e]; prints an error if the range is not in flash.
    Function Sectors(s As Long, e As Long, ByRef first As Integer, ByRef last As Integer) As Boolean
        If s < FlashBase OrElse e >= FlashBase + FlashSize OrElse e < s Then
            Out("## Error: " & H8(s) & " ... " & H8(e) & " is not a flash range (a0000000 ... a1ffffff)" & vbLf)
            Return False
        End If
        first = CInt((s - FlashBase) \ SectorSize)
        last = CInt((e - FlashBase) \ SectorSize)
        Return True
    End Function

    Function AnyProtected(first As Integer, last As Integer) As Boolean
        For k = first To last
            If Prot(k) Then
                Out("Error: protected sectors in range" & vbLf)
                Return True
            End If
        Next
        Return False
    End Function

    Sub Usage(s As String)
        Out("Usage: " & s & vbLf)
    End Sub

    ' ---- commands ----

    Sub RunCmd(a As List(Of String))
        Dim addr, len, v As Long
        Dim arr As Byte() = Nothing
        Dim off As Integer
        ' Commands are matched only by their full name. U-Boot also accepts any unambiguous
        ' abbreviation, such as pri for printenv, so a shortened command falls through to Case
        ' Else in this stub.
        Select Case a(0)
            Case "printenv"
                If a.Count = 1 Then
                    Dim size = 0
                    For Each kv In Env
                        Out(kv.Key & "=" & kv.Value & vbLf)
                        size += kv.Key.Length + kv.Value.Length + 2
                    Next
                    Out(vbLf & "Environment size: " & size & "/65532 bytes" & vbLf)
                Else
                    For i = 1 To a.Count - 1
                        If Env.ContainsKey(a(i)) Then
                            Out(a(i) & "=" & Env(a(i)) & vbLf)
                        Else
                            Out("## Error: """ & a(i) & """ not defined" & vbLf)
                        End If
                    Next
                End If

            Case "setenv", "set"
                If a.Count < 2 Then Usage("setenv name value ...") : Return
                If a.Count = 2 Then
                    Env.Remove(a(1))
                Else
                    Env(a(1)) = String.Join(" ", a.GetRange(2, a.Count - 2))
                End If

            Case "saveenv"
                ' Saved is kept apart from the Flash array. Erasing or overwriting flash here
                ' never touches the saved environment, and saveenv changes no flash bytes.
                ' U-Boot's saveenv writes the environment into a flash sector.
                Saved = New Dictionary(Of String, String)(Env)
                Out("Saving Environment to Flash..." & vbLf & "Erasing Flash...done" & vbLf & "Writing to Flash... done" & vbLf)

            Case "ipaddr", "serverip", "ethaddr"
                If a.Count < 2 Then
                    Out(a(0) & "=" & GetEnv(a(0)) & vbLf)
                Else
                    Env(a(0)) = a(1)
                    Saved(a(0)) = a(1)
                End If

            Case "readenv"
                Dim mac = GetEnv("ethaddr")
                If mac Is Nothing Then Out("## Error: ""ethaddr"" not defined" & vbLf) : Return
                mac = mac.Replace(":", "").ToUpper()
                If mac.Length <> 12 Then Out("## Error: bad ethaddr" & vbLf) : Return
                Out(mac.Substring(0, 8) & " " & mac.Substring(8, 4) & vbLf)

            Case "ping"
                If a.Count < 2 Then Usage("ping host") : Return
                If GetEnv("ipaddr") Is Nothing Then Out("*** ERROR: `ipaddr' not set" & vbLf) : Return
                Dim alive = False
                Try
                    Using p As New Ping()
                        alive = p.Send(a(1), 1000).Status = IPStatus.Success
                    End Using
                Catch
                End Try
                Out(If(alive, "host " & a(1) & " is alive", "ping failed; host " & a(1) & " is not alive") & vbLf)

            Case "tftp"
                If a.Count < 3 OrElse Not ArgHex(a, 1, addr) Then Usage("tftp loadaddress filename") : Return
                Tftp(addr, a(2))

            Case "crc", "crc32"
                If Not ArgHex(a, 1, addr) OrElse Not ArgHex(a, 2, len) Then Usage("crc address count") : Return
                If Not Mem(addr, len, arr, off) Then Return
                Dim c As UInteger = &HFFFFFFFFUI
                For i = off To off + CInt(len) - 1
                    c = CrcTable(CInt((c Xor arr(i)) And &HFFUI)) Xor (c >> 8)
                Next
                c = c Xor &HFFFFFFFFUI
                Out("CRC32 for " & H8(addr) & " ... " & H8(addr + len - 1) & " ==> " & c.ToString("x8") & vbLf)

            Case "protect"
                Dim s, e As Long, first, last As Integer
                If a.Count < 4 OrElse (a(1) <> "on" AndAlso a(1) <> "off") OrElse Not ArgHex(a, 2, s) OrElse Not ArgHex(a, 3, e) Then
                    Usage("protect on|off start end") : Return
                End If
                If Not Sectors(s, e, first, last) Then Return
                ' As with erase, an unaligned range is widened to whole sectors rather than
                ' refused as U-Boot does. For example, protect on a0010000 a0010001 marks all of
                ' sector 1.
                For k = first To last
                    Prot(k) = (a(1) = "on")
                Next
                Out(If(a(1) = "on", "Protected ", "Un-Protected ") & (last - first + 1) & " sectors" & vbLf)

            Case "erase"
                Dim s, e As Long, first, last As Integer
                If Not ArgHex(a, 1, s) OrElse Not ArgHex(a, 2, e) Then Usage("erase start end") : Return
                If Not Sectors(s, e, first, last) OrElse AnyProtected(first, last) Then Return
                ' The range is widened to whole sectors. For example, erase a0000100 a0000200
                ' clears all of sector 0, a0000000 to a000ffff. U-Boot's erase instead stops with
                ' an error when the start or end is not on a sector boundary.
                For i = first * SectorSize To (last + 1) * SectorSize - 1
                    Flash(i) = &HFF
                Next
                Out("Erased " & (last - first + 1) & " sectors" & vbLf)

            Case "cp.b"
                Dim dst As Long, darr As Byte() = Nothing, doff, first, last As Integer
                If Not ArgHex(a, 1, addr) OrElse Not ArgHex(a, 2, dst) OrElse Not ArgHex(a, 3, len) Then Usage("cp.b source target count") : Return
                If len = 0 OrElse Not Mem(addr, len, arr, off) OrElse Not Mem(dst, len, darr, doff) Then Return
                If darr Is Flash Then
                    Sectors(dst, dst + len - 1, first, last)
                    If AnyProtected(first, last) Then Return
                    Dim tmp(CInt(len) - 1) As Byte
                    Array.Copy(arr, off, tmp, 0, len)
                    For i = 0 To CInt(len) - 1
                        ' A byte that was not erased is ANDed silently, with no error, and the
                        ' command still reports done. U-Boot's flash write stops with a "Flash not
                        ' Erased" error when a bit would have to go from 0 to 1.
                        Flash(doff + i) = Flash(doff + i) And tmp(i)  ' NOR flash: bits only go from 1 to 0
                    Next
                    Out("Copy to Flash... done" & vbLf)
                Else
                    Array.Copy(arr, off, darr, doff, len)
                End If

            Case "md.l"
                Dim n As Long = &H40
                If Not ArgHex(a, 1, addr) Then Usage("md.l address [count]") : Return
                If a.Count > 2 AndAlso Not ArgHex(a, 2, n) Then Usage("md.l address [count]") : Return
                If Not Mem(addr, n * 4, arr, off) Then Return
                For w = 0 To CInt(n) - 1 Step 4
                    Dim sb As New StringBuilder(H8(addr + w * 4) & ":")
                    Dim asc As New StringBuilder
                    For j = w To Math.Min(w + 3, CInt(n) - 1)
                        Dim o = off + j * 4
                        sb.Append(" " & (CLng(arr(o)) * &H1000000L + CLng(arr(o + 1)) * &H10000L + CLng(arr(o + 2)) * &H100L + arr(o + 3)).ToString("x8"))
                        For q = o To o + 3
                            asc.Append(If(arr(q) >= 32 AndAlso arr(q) < 127, Chr(arr(q)), "."c))
                        Next
                    Next
                    Out(sb.ToString() & "    " & asc.ToString() & vbLf)
                Next

            Case "mw.l"
                If Not ArgHex(a, 1, addr) OrElse Not ArgHex(a, 2, v) Then Usage("mw.l address value") : Return
                If Not Mem(addr, 4, arr, off) Then Return
                If arr Is Flash Then Out("## Error: mw.l can't write to flash (use erase and cp.b)" & vbLf) : Return
                arr(off) = CByte((v >> 24) And &HFF)
                arr(off + 1) = CByte((v >> 16) And &HFF)
                arr(off + 2) = CByte((v >> 8) And &HFF)
                arr(off + 3) = CByte(v And &HFF)

            Case "usb"
                If a.Count < 2 OrElse a(1) <> "reset" Then Usage("usb reset") : Return
                Out("(Re)start USB..." & vbLf & "USB:   scanning bus for devices... " & If(Directory.Exists(UsbDir), 1, 0) & " Storage Device(s) found" & vbLf)

            Case "fatload"
                If a.Count < 5 OrElse a(1) <> "usb" OrElse Not ArgHex(a, 3, addr) Then Usage("fatload usb 0:1 address filename") : Return
                Dim path = System.IO.Path.Combine(UsbDir, a(4).TrimStart("/"c))
                If a(2) <> "0:1" OrElse Not File.Exists(path) Then
                    Out("** Unable to read """ & a(4) & """ from usb " & a(2) & " **" & vbLf) : Return
                End If
                Dim data = File.ReadAllBytes(path)
                If Not Mem(addr, data.Length, arr, off) Then Return
                If arr Is Flash Then Out("## Error: load address must be in RAM" & vbLf) : Return
                Array.Copy(data, 0, arr, off, data.Length)
                LastAddr = addr : LastLen = data.Length
                Out(data.Length & " bytes read" & vbLf)

            Case "bootm"
                If Not ArgHex(a, 1, addr) Then Usage("bootm address") : Return
                If Not Mem(addr, 0, arr, off) Then Return
                Out("## Booting image at " & H8(addr) & " ..." & vbLf)
                ' Any address in flash counts as a kernel here, and no image header is read.
                ' U-Boot's bootm first checks the image's magic number and checksums, and it
                ' prints "Bad Magic Number" when they do not match.
                If arr Is Flash Then
                    Out("Starting kernel ..." & vbLf)
                    KernelUp = True
                    Return
                End If
                ' An image in RAM is taken to be the flasher: it writes the last loaded file to the start of flash.
                If LastAddr < 0 Then Out("Bad Magic Number" & vbLf) : Return
                Dim src As Byte() = Nothing, soff As Integer
                Mem(LastAddr, LastLen, src, soff)
                Array.Copy(src, soff, Flash, 0, Math.Min(LastLen, FlashSize))
                Out("Copy to Flash... ..done" & vbLf & "ready with flashing uboot" & vbLf)
                ResetReq = True

            Case "boot"
                RunLine(GetEnv("bootcmd"), True)

            Case "bootmenu"
                Dim def = 0
                If a.Count > 2 Then Integer.TryParse(a(2), def)
                For n = 0 To 9
                    If Env.ContainsKey("bootdesc_" & n) Then Out(n & ": " & Env("bootdesc_" & n) & vbLf)
                Next
                Out("default: " & def & vbLf)
                Dim bc = GetEnv("bootcmd_" & def)
                If bc Is Nothing Then Out("## Error: ""bootcmd_" & def & """ not defined" & vbLf) : Return
                RunLine(bc, True)

            Case "run"
                If a.Count < 2 Then Usage("run var [...]") : Return
                For i = 1 To a.Count - 1
                    Dim val = GetEnv(a(i))
                    If val Is Nothing Then Out("## Error: """ & a(i) & """ not defined" & vbLf) : Return
                    RunLine(val, True)
                    If ResetReq OrElse KernelUp OrElse AbortReq Then Return
                Next

            Case "reset"
                ResetReq = True

            Case Else
                Out("Unknown command '" & a(0) & "' - try 'help'" & vbLf)
        End Select
    End Sub

    ' A real TFTP client (RFC 1350 with the blksize option): data goes into memory at addr.
    Sub Tftp(addr As Long, file As String)
        Dim arr As Byte() = Nothing, off As Integer
        If Not Mem(addr, 0, arr, off) Then Return
        If arr Is Flash Then Out("## Error: load address must be in RAM" & vbLf) : Return
        Dim server As IPAddress = Nothing
        If Not IPAddress.TryParse(GetEnv("serverip"), server) Then Out("*** ERROR: `serverip' not set" & vbLf) : Return
        Out("TFTP from server " & GetEnv("serverip") & "; our IP address is " & GetEnv("ipaddr") & vbLf &
            "Filename '" & file & "'." & vbLf & "Load address: 0x" & H8(addr) & vbLf & "Loading: ")
        Using sock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            sock.Bind(New IPEndPoint(IPAddress.Any, 0))
            Dim rrq As New List(Of Byte)(New Byte() {0, 1})
            For Each s In {file, "octet", "blksize", "1468"}
                rrq.AddRange(Latin1.GetBytes(s))
                rrq.Add(0)
            Next
            sock.SendTo(rrq.ToArray(), New IPEndPoint(server, 69))
            Dim peer As EndPoint = Nothing
            Dim blk = 512, last = 0, count As Long = 0, total As Long = 0
            Dim lastRx = DateTime.Now
            Dim buf(65535) As Byte
            ' The stub never resends the request or an ack on its own. It depends on the server to
            ' repeat a lost block, and after 5 seconds of silence it gives up. U-Boot's TFTP
            ' client retransmits on each timeout, printing T, and aborts only after a number of
            ' retries.
            Do
                If AbortReq Then Return
                If (DateTime.Now - lastRx).TotalSeconds > 5 Then Out(vbLf & "Timeout" & vbLf) : Return
                If Not sock.Poll(100000, SelectMode.SelectRead) Then Continue Do
                Dim from As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                Dim n As Integer
                Try
                    n = sock.ReceiveFrom(buf, from)
                Catch
                    Continue Do
                End Try
                If n < 4 Then Continue Do
                If peer Is Nothing Then peer = from
                If Not peer.Equals(from) Then Continue Do
                lastRx = DateTime.Now
                Dim op = buf(0) * 256 + buf(1)
                Dim wire = buf(2) * 256 + buf(3)
                If op = 6 AndAlso count = 0 Then
                    Dim opts = Latin1.GetString(buf, 2, n - 2).Split(Chr(0))
                    For i = 0 To opts.Length - 2
                        If opts(i).ToLower() = "blksize" Then Integer.TryParse(opts(i + 1), blk)
                    Next
                    sock.SendTo(New Byte() {0, 4, 0, 0}, peer)
                ElseIf op = 3 Then
                    Dim dlen = n - 4
                    If wire = ((last + 1) And &HFFFF) Then
                        Dim dest = addr + count * blk
                        If Not Mem(dest, dlen, arr, off) OrElse arr Is Flash Then Return
                        Array.Copy(buf, 4, arr, off, dlen)
                        count += 1
                        total += dlen
                        last = wire
                        sock.SendTo(New Byte() {0, 4, buf(2), buf(3)}, peer)
                        ' A mark every 10 blocks, 65 marks a line, as U-Boot prints them.
                        If count Mod 10 = 0 Then Out(If(count Mod 650 = 0, "#" & vbLf & vbTab & " ", "#"))
                        If dlen < blk Then
                            LastAddr = addr : LastLen = CInt(total)
                            Out(vbLf & "done" & vbLf & "Bytes transferred = " & total & " (" & total.ToString("x") & " hex)" & vbLf)
                            Return
                        End If
                    ElseIf wire = last Then
                        sock.SendTo(New Byte() {0, 4, buf(2), buf(3)}, peer) ' repeated block: ack again, don't rewrite
                    End If
                ElseIf op = 5 Then
                    Dim msg = Latin1.GetString(buf, 4, n - 4).TrimEnd(Chr(0))
                    Out(vbLf & "TFTP error: '" & msg & "' (" & wire & ")" & vbLf)
                    Return
                End If
            Loop
        End Using
    End Sub
End Module
