Imports System.Diagnostics
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2.General

''' <summary>
''' Tests of the program's own cradle and detector classes (CradleEAGLE2, EAGLE2, clsSerial)
''' against the stand-in SDM-E2 cradle (stubs/Cradle), found as the program finds a cradle: the
''' WMI stand-in lists the USB device the stand-in records in the registry, and frmMain's
''' GetCommPort makes the cradle from its PortName. Each test starts its own stand-ins (socat and
''' the stand-in exe, built if missing) and stops them.
''' The test process needs the modem-line shim: LD_PRELOAD=$(stubs/start --shim). MONO_REGISTRY_PATH
''' names the registry folder the stand-ins write (a temporary one is set when it is unset).
''' </summary>
<Collection("DockingE2 globals")>
Public Class CradleTests
    Implements IDisposable

    Private Const WAIT_CONNECT_SECONDS As Integer = 180

    Private ReadOnly m_OldCradles As Cradles
    Private ReadOnly m_OldMaxRetry As Short
    Private ReadOnly m_OldTimeOutA As Single
    Private ReadOnly m_OldInquiryInterval As Short
    Private ReadOnly m_StandIns As New List(Of StandInCradle)

    Public Sub New()
        Assert.True(IO.File.ReadAllText("/proc/self/maps").Contains("modemlines"),
                    "the test process needs LD_PRELOAD=<repo>/stubs/Cradle/bin/modemlines.so (printed by stubs/start --shim)")
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")) Then
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.CradleTests." & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", folder)
        End If
        LogTestEnv.NewLogDb()
        m_OldCradles = g_Cradles
        g_Cradles = New Cradles()
        m_OldMaxRetry = g_Setting.MaxRetry
        m_OldTimeOutA = g_Setting.TimeOutA
        m_OldInquiryInterval = g_Setting.InquiryInterval
        ' An unanswered command costs TimeOutA x MaxRetry; the stand-in answers at once.
        g_Setting.MaxRetry = 2
        g_Setting.TimeOutA = 2
        g_Setting.InquiryInterval = 1
        If g_deviceID < 1000 Then g_deviceID = 1000
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = g_Cradles.Count - 1 To 0 Step -1
            Dim c As BaseCradle = g_Cradles(i)
            c.EnablePolling = False
            c.AbortPolling()
            c.Dispose(True)
        Next
        For Each s As StandInCradle In m_StandIns
            s.Stop()
        Next
        g_Cradles = m_OldCradles
        g_Setting.MaxRetry = m_OldMaxRetry
        g_Setting.TimeOutA = m_OldTimeOutA
        g_Setting.InquiryInterval = m_OldInquiryInterval
    End Sub

    <Fact>
    Public Sub PluggedCradle_IsFoundByGetCommPort_AndItsDetectorParametersAreStored()
        Dim standIn As StandInCradle = Plug("--set", "SC=005A")

        Assert.True(GetCommPort(), "GetCommPort removed a cradle" & vbNewLine & LogTestEnv.AppLogText())
        Dim cradle As BaseCradle = g_Cradles.CradleByPort(standIn.Port)
        Assert.NotNull(cradle)
        Assert.IsType(Of CradleEAGLE2)(cradle)
        Assert.Equal(standIn.Serial.ToUpper(), cradle.DeviceID)
        Assert.Equal("SDM-E2", cradle.Model)
        ' Read by the constructor: the cradle's own serial number (IN, 11 characters) and ROM.
        Assert.Equal(standIn.Serial.PadRight(11), cradle.SerialNumber.Read)
        Assert.Equal("E2C01", cradle.RomNumber.Read)

        ' The polling thread docks the detector (Prepare_read), reads all its parameters on the next
        ' check (getAllParameter) and sets it back to Standby.
        Dim dev As BaseDevice = Nothing
        WaitFor(Function()
                    dev = cradle.Device
                    Return dev IsNot Nothing AndAlso dev.Status = BaseDevice.EnumStatus.Standby AndAlso dev.LCDBacklightTime.Read = 30
                End Function, WAIT_CONNECT_SECONDS, "the detector's parameters were not read")
        Assert.IsType(Of EAGLE2)(dev)
        Assert.Equal(("EG2-" & standIn.Serial).PadRight(20), dev.SerialNo)
        Assert.NotEqual(BaseCradle.EnumStatus.STS_FAILURE, cradle.CradleStatus)
        Assert.Equal(90, dev.CalibrationInterval.Read)

        ' Stored in the log database under the detector's ID.
        Assert.Equal("EAGLE2", Scalar("SELECT MODEL FROM IDS WHERE ID = ?", dev.ID))
        Assert.Equal(dev.SerialNo.Trim(), CStr(Scalar("SELECT SERIALNO FROM IDS WHERE ID = ?", dev.ID)).Trim())
        Assert.Equal(30, CInt(Scalar("SELECT BACKLIGHT_TIME FROM SETUP WHERE ID = ?", dev.ID)))
        Assert.Equal(90, CInt(Scalar("SELECT CAL_LIMIT FROM SETUP WHERE ID = ?", dev.ID)))
        Assert.Equal(("MFG-EG2-" & standIn.Serial).PadRight(20), CStr(Scalar("SELECT FACTORY_SERIAL FROM OTHER WHERE ID = ?", dev.ID)))
    End Sub

    <Fact>
    Public Sub WrittenSettings_ReadBackFromTheDetector()
        Dim standIn As StandInCradle = Plug()
        Assert.True(GetCommPort())
        Dim cradle As BaseCradle = g_Cradles.CradleByPort(standIn.Port)
        Assert.NotNull(cradle)
        ' The test talks to the detector itself, as the device window does with polling stopped.
        ' The polling thread waits 3 s before its first check.
        cradle.EnablePolling = False

        Dim dev As New EAGLE2
        dev.Cradle = cradle
        Assert.Equal(0, dev.SerialNumberRead())
        Assert.Equal(("EG2-" & standIn.Serial).PadRight(20), dev.SerialNumber.Read)
        Assert.Equal(0, dev.LCDBacklightTimeRead())
        Assert.Equal(30, dev.LCDBacklightTime.Read)
        Assert.Equal(0, dev.LCDBacklightTimeWrite(60))
        Assert.Equal(0, dev.GasPointRead())
        Dim alarms() As Single = {0, 0, 18.5F, 7.5F, 40, 0, 0}
        Assert.Equal(0, dev.FirstAlarmWrite(alarms))

        ' A new object reads what the detector now holds.
        Dim again As New EAGLE2
        again.Cradle = cradle
        Assert.Equal(0, again.LCDBacklightTimeRead())
        Assert.Equal(60, again.LCDBacklightTime.Read)
        Assert.Equal(0, again.GasPointRead())
        Assert.Equal(0, again.FirstAlarmRead())
        Assert.Equal(alarms, again.FirstAlarm.Read.SensorValue)
    End Sub

    <Fact>
    Public Sub ReadingsFollowTheValves_AndZeroAndSpanCalibrationsComplete()
        Dim standIn As StandInCradle = Plug()
        Assert.True(GetCommPort())
        Dim cradle As BaseCradle = g_Cradles.CradleByPort(standIn.Port)
        Assert.NotNull(cradle)
        cradle.EnablePolling = False
        Dim dev As New EAGLE2
        dev.Cradle = cradle
        Assert.Equal(0, dev.GasSensorTypeRead())
        Assert.Equal(0, dev.GasPointRead())
        Assert.Equal(0, dev.GasFullScaleRead())
        Assert.Equal(0, dev.GasRatioRead())

        ' Fresh air with the gas valves shut. Calibrations answer "busy" (-5) until they are done,
        ' then each slot's result (1 done, -1 not asked for).
        Assert.Equal(0, cradle.ElectromagneticValveControlWrite("0"))
        Assert.Equal(0, dev.NowDensityValueRead())
        Assert.Equal({20.9F, 0.0F, 0.0F}, dev.NowDensityValue.Read.SensorValue.Skip(2).Take(3).ToArray())
        Assert.Equal(0, dev.ZeroCalibrationWrite())
        Assert.Equal(0, Completed(AddressOf dev.ZeroCalibrationCheck))
        Assert.Equal({-1, -1, 1, 1, 1, -1, -1}, dev.ZeroCalibration.Write.SensorIsOK)

        ' The gas of inlet 1 with valve 1 open, then a span calibration in it.
        Assert.Equal(0, cradle.ElectromagneticValveControlWrite("1"))
        Assert.Equal(0, dev.NowDensityValueRead())
        Assert.Equal({12.0F, 25.0F, 50.0F}, dev.NowDensityValue.Read.SensorValue.Skip(2).Take(3).ToArray())
        Assert.Equal(0, dev.GasCalibrationWrite2({-1, -1, 12.5F, 24.0F, 50, -1, -1}))
        Assert.Equal(0, Completed(AddressOf dev.GasCalibrationCheck2))
        Assert.Equal({-1, -1, 1, 1, 1, -1, -1}, dev.GasCalibration.Write.SensorIsOK)

        ' The detector now reads the calibrated values in that gas, and keeps the calibration.
        Assert.Equal(0, dev.NowDensityValueRead())
        Assert.Equal({12.5F, 24.0F, 50.0F}, dev.NowDensityValue.Read.SensorValue.Skip(2).Take(3).ToArray())
        Assert.Equal(0, dev.LastCalibrationRead())
        Assert.Equal(12.0F, dev.LastCalibration.Read.Before(2))
        Assert.Equal(12.5F, dev.LastCalibration.Read.After(2))
        Assert.Equal(Today, dev.LastCalibration.Read.CalDate(2).Date)
        Assert.Equal(0, cradle.ElectromagneticValveControlWrite("0"))
    End Sub

    <Fact>
    Public Sub UnpluggedCradle_IsRemoved_AndTheOtherStays()
        Dim first As StandInCradle = Plug("--undocked")
        Dim second As StandInCradle = Plug("--undocked")
        Assert.True(GetCommPort())
        Assert.Equal(2, g_Cradles.Count)
        Dim gone As BaseCradle = g_Cradles.CradleByPort(first.Port)
        Assert.NotNull(gone)
        Assert.NotNull(g_Cradles.CradleByPort(second.Port))

        first.Stop()
        ' A scan that removes a cradle returns False; the next one removes nothing.
        Assert.False(GetCommPort())
        Assert.True(GetCommPort())
        Assert.Null(g_Cradles.CradleByPort(first.Port))
        Assert.NotNull(g_Cradles.CradleByPort(second.Port))
        Assert.Equal(1, g_Cradles.Count)
        ' The removed cradle's own check (its polling thread's) no longer finds its port either.
        Assert.False(DirectCast(gone, CradleEAGLE2).ConfirmCommPort())
    End Sub

#Region " Helpers "

    ''' <summary>
    ''' Starts a stand-in cradle with a serial of its own and waits until it is plugged in.
    ''' </summary>
    Private Function Plug(ByVal ParamArray options() As String) As StandInCradle
        Dim s As New StandInCradle("T" & Guid.NewGuid().ToString("N").Substring(0, 7).ToUpper(), options)
        m_StandIns.Add(s)
        s.Start()
        ' The program must see the registry the stand-in wrote: Mono takes MONO_REGISTRY_PATH when the
        ' process first uses the registry.
        Assert.True(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0002\" & s.Serial) IsNot Nothing,
                    "the stand-in's USB key is not in this process's registry: set MONO_REGISTRY_PATH for the test run")
        Return s
    End Function

    ''' <summary>
    ''' frmMain's cradle scan (the ComCheck thread's), on the test thread.
    ''' </summary>
    Private Shared Function GetCommPort() As Boolean
        Dim m As MethodInfo = GetType(frmMain).GetMethod("GetCommPort", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return CBool(m.Invoke(g_MainForm, Nothing))
    End Function

    ''' <summary>
    ''' Polls a calibration's completion once a second, as the calibration job does, while it
    ''' answers -5 (busy); at most 30 polls.
    ''' </summary>
    Private Shared Function Completed(ByVal check As Func(Of Integer)) As Integer
        Dim ret As Integer
        For i As Integer = 1 To 30
            ret = check()
            If ret <> -5 Then Exit For
            Thread.Sleep(1000)
        Next
        Return ret
    End Function

    Private Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Return con.SelectSqlScalar(sql, values)
        Finally
            con.Disconnect()
        End Try
    End Function

    ''' <summary>
    ''' Waits until done is true. A window that opens meanwhile (an error message box on the
    ''' polling thread) is closed and fails the test with its text.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean), ByVal seconds As Integer, ByVal what As String)
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            If done() Then Exit Sub
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If f IsNot g_MainForm Then
                    Dim text As String = f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                    f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                    Assert.True(False, "unexpected window " & text & vbNewLine & LogTestEnv.AppLogText())
                End If
            Next
            Assert.True(Now < deadline, what & " within " & seconds & " s" & vbNewLine & LogTestEnv.AppLogText())
            Thread.Sleep(200)
        Loop
    End Sub

#End Region

End Class

''' <summary>
''' One stand-in cradle process (stubs/Cradle, run with mono): its USB serial, the port it records
''' for the program, and its output lines (PLUGGED, UNPLUGGED).
''' </summary>
Friend Class StandInCradle

    Private Shared s_Exe As String
    Private ReadOnly m_Options() As String
    Private ReadOnly m_Lines As New List(Of String)
    Private m_Process As Process

    Public ReadOnly Serial As String
    Public Port As String

    Public Sub New(ByVal serial As String, ByVal options() As String)
        Me.Serial = serial
        m_Options = options
    End Sub

    Public Sub Start()
        ' The port's name has no folders: the program opens it from its working folder.
        Dim folder As String = Environment.CurrentDirectory
        ' --parent: the stand-in unplugs itself should this process end without stopping it.
        Dim info As New ProcessStartInfo("mono", """" & Exe() & """ --serial " & Serial & " --dir """ & folder & """ --parent " &
                                         Process.GetCurrentProcess().Id & " " &
                                         String.Join(" ", m_Options.Select(Function(o) """" & o & """")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
        m_Process = New Process With {.StartInfo = info}
        AddHandler m_Process.OutputDataReceived, AddressOf OnLine
        AddHandler m_Process.ErrorDataReceived, AddressOf OnLine
        m_Process.Start()
        m_Process.BeginOutputReadLine()
        m_Process.BeginErrorReadLine()
        Dim plugged As String = WaitLine("PLUGGED ", 30)
        Port = plugged.Substring(("PLUGGED " & Serial & " ").Length)
    End Sub

    ''' <summary>
    ''' Unplugs: SIGTERM, on which the stand-in deletes its USB key and closes its pty.
    ''' </summary>
    Public Sub [Stop]()
        If m_Process Is Nothing OrElse m_Process.HasExited Then Exit Sub
        Process.Start("kill", "-TERM " & m_Process.Id).WaitForExit()
        If Not m_Process.WaitForExit(15000) Then
            m_Process.Kill()
        End If
        m_Process.WaitForExit()
    End Sub

    Private Sub OnLine(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        If e.Data Is Nothing Then Exit Sub
        SyncLock m_Lines
            m_Lines.Add(e.Data)
        End SyncLock
    End Sub

    Private Function WaitLine(ByVal start As String, ByVal seconds As Integer) As String
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            SyncLock m_Lines
                For Each l As String In m_Lines
                    If l.StartsWith(start) Then Return l
                Next
                Assert.True(Now < deadline AndAlso Not m_Process.HasExited,
                            "the stand-in cradle did not print " & start & vbNewLine & String.Join(vbNewLine, m_Lines))
            End SyncLock
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' stubs/Cradle/bin/Debug/net48/Cradle.exe of the repository the tests run from, built when
    ''' missing.
    ''' </summary>
    Private Shared Function Exe() As String
        If s_Exe IsNot Nothing Then Return s_Exe
        ' The test assembly may run from a shadow copy, so its original place is looked at too.
        Dim dir As IO.DirectoryInfo = Nothing
        For Each start As String In {IO.Path.GetDirectoryName(New Uri(GetType(StandInCradle).Assembly.CodeBase).LocalPath),
                                     AppDomain.CurrentDomain.BaseDirectory, Environment.CurrentDirectory}
            dir = New IO.DirectoryInfo(start)
            While dir IsNot Nothing AndAlso Not IO.File.Exists(IO.Path.Combine(dir.FullName, "stubs/Cradle/Cradle.vbproj"))
                dir = dir.Parent
            End While
            If dir IsNot Nothing Then Exit For
        Next
        Assert.True(dir IsNot Nothing, "stubs/Cradle not found above the test assembly")
        Dim project As String = IO.Path.Combine(dir.FullName, "stubs/Cradle/Cradle.vbproj")
        Dim path As String = IO.Path.Combine(dir.FullName, "stubs/Cradle/bin/Debug/net48/Cradle.exe")
        If Not IO.File.Exists(path) Then
            Dim build As Process = Process.Start(New ProcessStartInfo("dotnet", "build """ & project & """ -nologo -v:q") With {.UseShellExecute = False})
            build.WaitForExit()
        End If
        Assert.True(IO.File.Exists(path), "the stand-in cradle did not build: " & project)
        s_Exe = path
        Return s_Exe
    End Function

End Class
