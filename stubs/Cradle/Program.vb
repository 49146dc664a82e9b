' Stand-in for an SDM-E2 cradle (USB VID_23B1&PID_0002) with an EAGLE2 detector docked in it: the
' device DockingE2 talks to over the cradle's USB serial port. Run with mono on Linux, where the
' program finds its cradles through the stand-in for WMI (stubs/Management), which lists the USB
' device keys of the registry.
'
'   mono Cradle.exe [--serial SIM0001] [--dir FOLDER] [--cradle-serial TEXT] [--detector-serial TEXT]
'                   [--undocked] [--flash FILE] [--set KEY=DATA]... [--parent PID] [--verbose]
'
' Plugging in: socat makes a pty pair in FOLDER (FOLDER/ttySERIAL for the program, FOLDER/
' ttySERIAL.cradle for this stand-in); the stand-in opens its end and writes the name of the
' program's end, ttySERIAL, without folders as a COM port's name is, as PortName under
' HKLM\SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0002\SERIAL\Device Parameters of Mono's
' file-backed registry (MONO_REGISTRY_PATH, the same as the program's), then prints
' "PLUGGED SERIAL PORT". The program opens the port by that name, so it runs in FOLDER.
' Unplugging (SIGTERM, SIGINT, SIGHUP, the pty pair going away, or the --parent process ending):
' the key is deleted, socat stopped, "UNPLUGGED SERIAL" printed.
' SIGUSR1 docks the detector (and switches it on after a power-off), SIGUSR2 takes it out.
' Several stand-ins may run at once, each with its own --serial.
'
' Options: --dir defaults to MONO_REGISTRY_PATH, else the current folder. --cradle-serial is the
' cradle's IN (11 characters), --detector-serial the detector's IN (20 characters); both default
' to texts made from --serial, so stand-ins with different serials never clash. --flash loads the
' detector's 4 MiB flash image (default all 0xFF, no logs). --set KEY=DATA replaces a stored
' detector setting, e.g. --set XT=3C or --set "LB,00=00,...": KEY is the command (and index) as in
' the detector's table (Eagle2Detector.vb). --parent PID unplugs when process PID is gone (the
' start script and the tests pass their own, so no stand-in outlives them). --verbose prints every
' frame.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32
Imports Mono.Unix
Imports Mono.Unix.Native

''' <summary>
''' Start, plug/unplug and the frame loop of the stand-in cradle.
''' </summary>
Public Module Program

    Friend Const STX As Char = ChrW(&H2)
    Friend Const ETX As Char = ChrW(&H3)
    Friend Const EOT As Char = ChrW(&H4)
    Friend Const ACK As Char = ChrW(&H6)
    Friend Const NAK As Char = ChrW(&H15)
    Friend Const SUBS As Char = ChrW(&H1A)

    Private Const USB_KEY As String = "SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0002\"

    Friend ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Private ReadOnly m_Lock As New Object
    Private m_Serial As String = "SIM0001"
    Private m_Folder As String
    Private m_PortName As String
    Private m_StandInEnd As String
    Private m_Socat As Process
    Private m_Stream As FileStream
    Private m_Verbose As Boolean
    Private m_Unplugged As Boolean
    Private m_LastReply As Byte()
    Private m_Cradle As SdmE2Cradle
    Private m_Detector As Eagle2Detector

    Public Function Main(ByVal args() As String) As Integer
        Dim cradleSerial As String = Nothing
        Dim detectorSerial As String = Nothing
        Dim docked As Boolean = True
        Dim flashFile As String = Nothing
        Dim settings As New List(Of String)
        Dim parent As Integer = 0
        m_Folder = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
        If String.IsNullOrEmpty(m_Folder) Then m_Folder = Environment.CurrentDirectory

        Dim i As Integer = 0
        While i < args.Length
            Dim name As String = args(i)
            Dim value As String = If(i + 1 < args.Length, args(i + 1), Nothing)
            Select Case name
                Case "--serial" : m_Serial = value : i += 1
                Case "--dir" : m_Folder = value : i += 1
                Case "--cradle-serial" : cradleSerial = value : i += 1
                Case "--detector-serial" : detectorSerial = value : i += 1
                Case "--flash" : flashFile = value : i += 1
                Case "--set" : settings.Add(value) : i += 1
                Case "--parent"
                    If value Is Nothing OrElse Not Integer.TryParse(value, parent) Then
                        Console.Error.WriteLine("option --parent needs a process id")
                        Return 2
                    End If
                    i += 1
                Case "--undocked" : docked = False
                Case "--verbose" : m_Verbose = True
                Case Else
                    Console.Error.WriteLine("unknown option " & name)
                    Return 2
            End Select
            If value Is Nothing AndAlso name <> "--undocked" AndAlso name <> "--verbose" Then
                Console.Error.WriteLine("option " & name & " needs a value")
                Return 2
            End If
            i += 1
        End While
        If cradleSerial Is Nothing Then cradleSerial = m_Serial
        If detectorSerial Is Nothing Then detectorSerial = "EG2-" & m_Serial

        m_Cradle = New SdmE2Cradle(cradleSerial)
        m_Detector = New Eagle2Detector(detectorSerial, m_Cradle)
        m_Cradle.Docked = docked
        If flashFile IsNot Nothing Then m_Detector.LoadFlash(flashFile)
        For Each s As String In settings
            Dim eq As Integer = s.IndexOf("="c)
            If eq <= 0 OrElse Not m_Detector.SetStored(s.Substring(0, eq), s.Substring(eq + 1)) Then
                Console.Error.WriteLine("--set " & s & ": no such setting")
                Return 2
            End If
        Next

        Try
            Plug()
        Catch ex As Exception
            Console.Error.WriteLine("plug failed: " & ex.Message)
            Unplug()
            Return 1
        End Try

        Dim server As New Thread(AddressOf Serve)
        server.IsBackground = True
        server.Start()

        Dim signals() As UnixSignal = {New UnixSignal(Signum.SIGTERM), New UnixSignal(Signum.SIGINT),
                                       New UnixSignal(Signum.SIGHUP), New UnixSignal(Signum.SIGUSR1),
                                       New UnixSignal(Signum.SIGUSR2)}
        Do
            Dim n As Integer = UnixSignal.WaitAny(signals, 500)
            If n >= 0 AndAlso n < signals.Length Then
                Select Case signals(n).Signum
                    Case Signum.SIGUSR1
                        SyncLock m_Lock
                            m_Cradle.Docked = True
                            m_Detector.Powered = True
                        End SyncLock
                        Console.WriteLine("DOCKED " & m_Serial)
                    Case Signum.SIGUSR2
                        SyncLock m_Lock
                            m_Cradle.Docked = False
                        End SyncLock
                        Console.WriteLine("UNDOCKED " & m_Serial)
                    Case Else
                        Exit Do
                End Select
            End If
            If Not server.IsAlive Then Exit Do
            If parent > 0 AndAlso Syscall.kill(parent, 0) <> 0 Then Exit Do
        Loop
        Unplug()
        Return 0
    End Function

    ''' <summary>
    ''' Makes the pty pair, opens this end and records the other end as the USB device's port.
    ''' </summary>
    Private Sub Plug()
        Directory.CreateDirectory(m_Folder)
        m_PortName = Path.Combine(Path.GetFullPath(m_Folder), "tty" & m_Serial)
        m_StandInEnd = m_PortName & ".cradle"
        Dim info As New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & m_StandInEnd & " pty,raw,echo=0,link=" & m_PortName)
        info.UseShellExecute = False
        m_Socat = Process.Start(info)
        Dim deadline As Date = Now.AddSeconds(10)
        While Not (File.Exists(m_StandInEnd) AndAlso File.Exists(m_PortName))
            If m_Socat.HasExited OrElse Now > deadline Then
                Throw New IOException("socat made no pty pair in " & m_Folder)
            End If
            Thread.Sleep(20)
        End While
        m_Stream = New FileStream(m_StandInEnd, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)

        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(USB_KEY & m_Serial & "\Device Parameters")
        key.SetValue("PortName", Path.GetFileName(m_PortName))
        key.Close()
        Console.WriteLine("PLUGGED " & m_Serial & " " & Path.GetFileName(m_PortName))
    End Sub

    ''' <summary>
    ''' Deletes the USB device's key and stops socat, which removes the pty pair.
    ''' </summary>
    Private Sub Unplug()
        SyncLock m_Lock
            If m_Unplugged Then Exit Sub
            m_Unplugged = True
        End SyncLock
        Try
            Registry.LocalMachine.DeleteSubKeyTree(USB_KEY & m_Serial, False)
        Catch ex As Exception
            Console.Error.WriteLine("unplug: " & ex.Message)
        End Try
        Try
            If m_Socat IsNot Nothing AndAlso Not m_Socat.HasExited Then
                Syscall.kill(m_Socat.Id, Signum.SIGTERM)
                m_Socat.WaitForExit(3000)
            End If
        Catch ex As Exception
        End Try
        Console.WriteLine("UNPLUGGED " & m_Serial)
    End Sub

    ''' <summary>
    ''' Reads frames from the pty and answers each in one write, until the pty closes.
    ''' </summary>
    Private Sub Serve()
        Dim buffer(4095) As Byte
        Dim pending As String = ""
        Try
            Do
                Dim n As Integer = m_Stream.Read(buffer, 0, buffer.Length)
                If n <= 0 Then Exit Do
                pending &= Latin1.GetString(buffer, 0, n)
                Do
                    Dim start As Integer = pending.IndexOf(STX)
                    If start < 0 Then
                        pending = ""
                        Exit Do
                    End If
                    pending = pending.Substring(start)
                    Dim etxPos As Integer = pending.IndexOf(ETX)
                    ' A frame is STX..ETX, two sum characters and the terminator.
                    If etxPos < 0 OrElse pending.Length < etxPos + 4 Then Exit Do
                    Dim frame As String = pending.Substring(0, etxPos + 4)
                    pending = pending.Substring(etxPos + 4)
                    Answer(frame)
                Loop
            Loop
        Catch ex As Exception
            ' Unplugging closes the pty under the reader.
            If Not m_Unplugged Then Console.Error.WriteLine("pty: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one request frame, lets the cradle (address 01) or the detector (02) answer it, and
    ''' writes the reply.
    ''' </summary>
    Private Sub Answer(ByVal frame As String)
        Dim etxPos As Integer = frame.IndexOf(ETX)
        Dim body As String = frame.Substring(0, etxPos + 1)
        If m_Verbose Then Console.WriteLine("> " & Visible(frame))
        If body.Length < 11 OrElse body.Substring(1, 2) <> "00" OrElse body(7) <> ","c OrElse body(9) <> ","c Then
            Exit Sub
        End If
        Dim address As String = body.Substring(3, 2)
        Dim command As String = body.Substring(5, 2)
        Dim subCommand As String = body.Substring(8, 1)
        Dim data As String = body.Substring(10, body.Length - 11)
        Dim reply As Reply

        If Sum(body) <> frame.Substring(etxPos + 1, 2) Then
            reply = Reply.Nak()
        ElseIf data = NAK AndAlso m_LastReply IsNot Nothing Then
            ' The program asks for the last reply again after a reply it could not read.
            Send(m_LastReply)
            Exit Sub
        Else
            SyncLock m_Lock
                Select Case address
                    Case "01"
                        reply = m_Cradle.Answer(command, subCommand, data)
                    Case "02"
                        If m_Cradle.Docked AndAlso m_Detector.Powered Then
                            reply = m_Detector.Answer(command, subCommand, data)
                        Else
                            reply = Reply.Nak()
                        End If
                    Case Else
                        reply = Reply.Nak()
                End Select
            End SyncLock
        End If

        Dim bytes() As Byte
        If reply.Binary IsNot Nothing Then
            bytes = reply.Binary
        Else
            bytes = Latin1.GetBytes(MakeFrame(address, command, If(reply.Status, subCommand), reply.Data))
        End If
        m_LastReply = bytes
        Send(bytes)
    End Sub

    Private Sub Send(ByVal bytes() As Byte)
        If m_Verbose Then
            If bytes.Length > 200 Then
                Console.WriteLine("< (" & bytes.Length & " bytes)")
            Else
                Console.WriteLine("< " & Visible(Latin1.GetString(bytes)))
            End If
        End If
        m_Stream.Write(bytes, 0, bytes.Length)
        m_Stream.Flush()
    End Sub

    ''' <summary>
    ''' A reply frame: STX "00" address command "," status "," data ETX sum EOT.
    ''' </summary>
    Friend Function MakeFrame(ByVal address As String, ByVal command As String, ByVal status As String, ByVal data As String) As String
        Dim body As String = STX & "00" & address & command & "," & status & "," & data & ETX
        Return body & Sum(body) & EOT
    End Function

    ''' <summary>
    ''' The frame check: the two's complement of the sum of the character codes, low byte, as two
    ''' upper-case hex digits.
    ''' </summary>
    Friend Function Sum(ByVal text As String) As String
        Dim total As Integer = 0
        For Each c As Char In text
            total += AscW(c)
        Next
        Return ((-total) And &HFF).ToString("X2")
    End Function

    Private Function Visible(ByVal text As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In text
            If AscW(c) < 32 Then
                sb.Append("[" & AscW(c).ToString("X2") & "]")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

End Module

''' <summary>
''' An answer: text data in a frame (Status replaces the echoed subcommand when set), or raw bytes.
''' </summary>
Public Class Reply
    Public Data As String = ""
    Public Status As String
    Public Binary As Byte()

    Public Shared Function Text(ByVal data As String) As Reply
        Return New Reply With {.Data = data}
    End Function

    Public Shared Function Nak() As Reply
        Return New Reply With {.Data = Program.NAK}
    End Function

    Public Shared Function Ack() As Reply
        Return New Reply With {.Data = Program.ACK}
    End Function

    Public Shared Function Busy() As Reply
        Return New Reply With {.Data = Program.SUBS}
    End Function
End Class
