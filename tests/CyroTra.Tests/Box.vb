Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the stand-in box (stubs/BoxStub) on a free port with a fresh USB folder, and writes the
''' program's settings file so that Connect reaches it: directly as an ATC-1000, or through a socat
''' pty linked as /dev/ttyUSB&lt;port&gt;.
''' </summary>
Public Class Box
    Implements IDisposable

    ''' <summary>
    ''' Free loopback TCP port chosen in New; the stub listens on it, and serial mode also uses it
    ''' in the pty link name /dev/ttyUSB&lt;Port&gt;, so each box gets its own device path.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' A random folder under the temp directory, created in New, given to the stub as its second
    ''' argument and deleted with its contents in Dispose.
    ''' </summary>
    Public ReadOnly Usb As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Holds every process started through Launch, so Dispose can kill and reap all of them.
    ''' </summary>
    Private ReadOnly processes As New List(Of Process)

    ''' <summary>
    ''' Walks up the parent directories from the test assembly's base directory until one of them
    ''' holds a "stubs" folder, and returns that directory for locating the stub's build output.
    ''' </summary>
    Public Shared Function Root() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "stubs"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    Public Sub New(Optional ByVal mode As String = "maxi", Optional ByVal serial As Boolean = False)
        ' Binding to port 0 lets the OS pick an unused port; the listener stops right away so the
        ' stub can bind the same number.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Directory.CreateDirectory(Usb)
        Dim stub As Process = Launch("mono", Path.Combine(Root(), "stubs/BoxStub/bin/Release/net48/BoxStub.exe") & " " & Port & " " & Usb & " " & mode)
        ' Blocks until the stub prints its first line, so the settings file is only written once
        ' the stub has produced output.
        stub.StandardOutput.ReadLine()
        ' Keys used by both connection modes; they become the key=value lines of CyroTra.ini.
        Dim settings As New List(Of String) From {"ip=127.0.0.1", "gateway=127.0.0.1", "serverip=127.0.0.1",
                                                  "submask=255.255.255.0", "mac=00:1A:2B:3C:4D:5E"}
        If serial Then
            ' socat creates a raw pty with echo off, links it at /dev/ttyUSB<Port> and forwards
            ' its bytes to the stub's TCP port; waitslave delays the TCP connection until
            ' something opens the pty.
            Launch("socat", "PTY,link=/dev/ttyUSB" & Port & ",raw,echo=0,waitslave TCP:127.0.0.1:" & Port)
            ' Polls every 50 ms for the link, for at most 10 seconds; the settings are written
            ' even if the link never appears.
            Dim stopAt As DateTime = Now.AddSeconds(10)
            Do Until File.Exists("/dev/ttyUSB" & Port) Or Now > stopAt
                Threading.Thread.Sleep(50)
            Loop
            settings.Add("port=/dev/ttyUSB" & Port)
        Else
            ' Without serial the program talks TCP directly, switched by atc1000=True to atcip and
            ' atcport.
            settings.AddRange({"atc1000=True", "atcip=127.0.0.1", "atcport=" & Port})
        End If
        ' Written last, so the file names the port only after the stub, and in serial mode the
        ' pty, have been set up.
        File.WriteAllLines(Side("CyroTra.ini"), settings)
    End Sub

    Private Function Launch(ByVal program As String, ByVal args As String) As Process
        ' UseShellExecute must be False for redirection, and the redirected output is what New
        ' reads the stub's first line from.
        Dim p As Process = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        processes.Add(p)
        Return p
    End Function

    ''' <summary>Shows the program's window and connects it to this box, as a click on Connect does.</summary>
    Public Function Connect() As CyroTra.Frmmain
        ' The returned form has connected, filled the settings fields and is idle at a console
        ' line ending in "> ", so a test can send commands at once.
        Dim form As CyroTra.Frmmain = Start()
        form.CmdStart.PerformClick()
        Pump(Function() CBool(Field(form, "B_Connect")) And form.TextBox2.Text <> "" And form.TxtCLoader.Text <> "" And form.TxtSerial.Text.EndsWith("> "))
        Return form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In processes
            ' Processes that have already exited are not killed; WaitForExit reaps each one before
            ' the USB folder is deleted.
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        Next
        Directory.Delete(Usb, True)
    End Sub

End Class
