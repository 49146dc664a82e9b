Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2.General

''' <summary>
''' Tests of the device windows and of the members added to the detector classes: each family's
''' window opens read-only from a log database row written by that family's own insert code; the
''' EAGLE2 window refuses values the detector cannot take before it addresses the detector; the
''' CX2 list writes refuse a list longer than the detector holds; the timed notice closes itself.
''' Forms are made on an STA thread; any message box that appears is closed and fails the test.
''' Run under xvfb-run with MONO_IOMAP=all (the program's paths use backslashes).
''' </summary>
<Collection("DockingE2 globals")>
Public Class DeviceTests
    Implements IDisposable

    Private Shared m_ArtLinked As Boolean
    ''' <summary>
    ''' Under Mono the EAGLE2 window's initDetails (frmDevice.5.vb) fails on its last grid: it adds
    ''' a four-value row to the three-column zero/span grid, which .NET Framework truncates and
    ''' Mono refuses. Everything else has loaded by then; the rule tests accept this one error box.
    ''' </summary>
    Private Const EAGLE2_DETAIL_FAULT As String = "frmDevice.initDetails"
    ''' <summary>The date given to every date a detector read would have filled.</summary>
    Private Shared ReadOnly READ_DATE As Date = New Date(2024, 5, 1, 9, 0, 0)
    Private ReadOnly m_LogDb As String
    Private ReadOnly m_LogStart As Integer
    Private ReadOnly m_OldMaxRetry As Short
    Private ReadOnly m_OldTimeOutA As Single

    Public Sub New()
        ' The program's globals (messages, settings from the shipped SDMSys.mdb, the main window)
        ' and an empty log database made as the program makes one.
        MainTestEnv.Init()
        UseShippedArt()
        m_LogDb = g_Setting.DataLocation
        m_LogStart = LogTestEnv.AppLogText().Length
        If g_Cradles Is Nothing Then g_Cradles = New Cradles()
        m_OldMaxRetry = g_Setting.MaxRetry
        m_OldTimeOutA = g_Setting.TimeOutA
        g_Setting.MaxRetry = 1
        g_Setting.TimeOutA = 1
        g_deviceID = 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        g_Setting.MaxRetry = m_OldMaxRetry
        g_Setting.TimeOutA = m_OldTimeOutA
    End Sub

#Region " Windows opened read-only from the log database "

    <Fact>
    Public Sub Gx2012Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New GX2012
        Dim id As Integer = InsertLogRow(dev, "GX12TEST0000000001", "GX-2012")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice2012(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("model") = f.txtHeaderModel.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GX12TEST0000000001", Trim(shown("serial")))
        Assert.Equal("GX-2012", Trim(shown("model")))
        Assert.False(CBool(shown("editable")))
    End Sub

    <Fact>
    Public Sub Gx2009Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New GX2009
        Dim id As Integer = InsertLogRow(dev, "GX09TEST0000000001", "GX-2009")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice2009(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GX09TEST0000000001", Trim(shown("serial")))
        Assert.False(CBool(shown("editable")))
    End Sub

    <Fact>
    Public Sub Cx2Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New CX2
        dev.Station = "ST-CX2"
        dev.User = "US-CX2"
        Dim id As Integer = InsertLogRow(dev, "CX2TEST00001", "CX-2")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDeviceCX2(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("station") = f.txtHeaderStationID.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("CX2TEST00001", Trim(shown("serial")))
        Assert.Equal("ST-CX2", Trim(shown("station")))
        Assert.False(CBool(shown("editable")))
    End Sub

    <Fact>
    Public Sub Series03Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New sereis03
        dev.Station = "ST-03"
        dev.User = "US-03"
        ' The automatic wake-up time as the detector gives it: yyMMddHHmm.
        SetStructField(dev, "m_AutoWakeUpTime", "Read", "2405010900")
        ' The sensor start date as the detector gives it: yyMMdd.
        SetStructField(dev, "m_StartDate", "Read", "240401")
        Dim id As Integer = InsertLogRow(dev, "GP03TEST00000001", "GP-03")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice03(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GP03TEST00000001", Trim(shown("serial")))
        Assert.False(CBool(shown("editable")))
    End Sub

    <Fact>
    Public Sub Eagle2Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000001", "EAGLE2")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("stations") = f.dgvStation.Rows.Count
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("E2TEST00000000000001", Trim(shown("serial")))
        Assert.Equal(128, CInt(shown("stations")))
        Assert.False(CBool(shown("editable")))
    End Sub

#End Region

#Region " Rules the writes rest on "

    ''' <summary>
    ''' A warning above the sensor's full scale is refused before the detector is addressed:
    ''' SerialNumberRead, the first exchange, would have cleared SerialNumber.Read.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_RefusesAlarmOutsideFullScaleBeforeWriting()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000002", "EAGLE2")
        SetStructField(dev, "m_SerialNumber", "Read", "E2TEST00000000000002")

        Dim result As Integer = 0
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f, EAGLE2_DETAIL_FAULT)
                         Dim fullScale As Single = CSng(f.dgvSensor.Item("FULL_SCALE", 0).Value)
                         f.dgvSensor.Item("Warning", 0).Value = CStr(fullScale + 1)
                         result = CallPrivate(Of Integer)(f, "SettingDeviceAndInsertDeviceLog", dev)
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal(-1, result)
        Assert.Equal("E2TEST00000000000002", dev.SerialNumber.Read)
    End Sub

    ''' <summary>
    ''' The sensor grid's own edit check refuses a warning above full scale and accepts one below.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_SensorGridEditRefusesAlarmOutsideFullScale()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000003", "EAGLE2")

        Dim tooHigh, inRange As Boolean
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f, EAGLE2_DETAIL_FAULT)
                         Dim fullScale As Single = CSng(f.dgvSensor.Item("FULL_SCALE", 0).Value)
                         f.dgvSensor.CurrentCell = f.dgvSensor.Item("Warning", 0)
                         tooHigh = ValidateSensorEdit(f, CStr(fullScale + 1))
                         inRange = ValidateSensorEdit(f, CStr(fullScale / 2))
                         f.Close()
                     End Using
                 End Sub)

        Assert.True(tooHigh, "a warning above full scale must be cancelled")
        Assert.False(inRange, "a warning within full scale must be accepted")
    End Sub

    ''' <summary>
    ''' The EAGLE2 holds 128 station IDs; a 129th row in the station list is refused before the
    ''' detector is addressed.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_RefusesStationListLongerThanDetectorHolds()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000004", "EAGLE2")
        SetStructField(dev, "m_SerialNumber", "Read", "E2TEST00000000000004")

        Dim result As Integer = 0
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f, EAGLE2_DETAIL_FAULT)
                         f.dgvStation.Rows.Add(New String() {"129", "EXTRA"})
                         result = CallPrivate(Of Integer)(f, "SettingDeviceAndInsertDeviceLog", dev)
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal(-1, result)
        Assert.Equal("E2TEST00000000000004", dev.SerialNumber.Read)
    End Sub

    ''' <summary>
    ''' The CX2 list writes refuse more entries than the detector's 128 slots before the exchange
    ''' starts (the command timeout is set only once a frame is about to go out).
    ''' </summary>
    <Fact>
    Public Sub Cx2_StationAndUserListsLongerThanDetectorHoldsAreRefused()
        Dim dev As New CX2
        Dim tooLong(128) As String
        For i As Integer = 0 To tooLong.Length - 1
            tooLong(i) = "ID" & i
        Next
        SetField(dev, "m_CommTimeOut", -7)

        Assert.Equal(-9, dev.StationIDWrite(tooLong))
        Assert.Equal(-9, dev.UserIDWrite(tooLong))
        Assert.Equal(-7, CInt(GetField(dev, "m_CommTimeOut")))
        Assert.Equal(128, dev.StationID.Read.List.Length)
        Assert.Null(dev.StationID.Read.List(0))
    End Sub

    <Fact>
    Public Sub Cx2_WarmUpPropertiesExposeTheirFields()
        Dim dev As New CX2
        SetStructField(dev, "m_DispWarmUpTime", "Read", 1)
        SetStructField(dev, "m_WarmUpTime", "Read", 30)
        Assert.Equal(1, dev.DispWarmUpTime.Read)
        Assert.Equal(30, dev.WarmUpTime.Read)
    End Sub

#End Region

#Region " Timed notice "

    <Fact>
    Public Sub TimingDialog_ShowsBothMessagesAndClosesItself()
        Dim texts As New List(Of String)
        Dim elapsed As TimeSpan
        RunOnSta(Sub()
                     Using f As New frmTimingDialog
                         f.Message1 = "first line"
                         f.Message2 = "second line"
                         f.CloseSecond = 1
                         AddHandler f.Shown, Sub() texts.AddRange(New String() {f.lblMessage1.Text, f.lblMessage2.Text})
                         Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
                         f.ShowDialog()
                         elapsed = sw.Elapsed
                     End Using
                 End Sub)

        Assert.Equal(New String() {"first line", "second line"}, texts.ToArray())
        Assert.InRange(elapsed.TotalSeconds, 0.5, 10)
    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' The device windows load StartupPath &amp; "\bmp\..." without a guard, and under a test host
    ''' StartupPath is the host's folder. Mono opens such a path as StartupPath/bmp/... in managed
    ''' code (New Icon) but as a file named "&lt;host&gt;\bmp\..." beside the host folder in GDI+ (New
    ''' Bitmap). Where the art is missing there, both are linked to the art shipped beside the
    ''' program.
    ''' </summary>
    Private Shared Sub UseShippedArt()
        If m_ArtLinked OrElse Environment.OSVersion.Platform <> PlatformID.Unix Then Exit Sub
        m_ArtLinked = True
        Dim host As String = Application.StartupPath
        Dim exeDir As String = IO.Path.GetDirectoryName(New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath)
        Dim shipped As String = IO.Path.Combine(exeDir, "bmp")
        Dim links As New List(Of String)
        If Not IO.File.Exists(IO.Path.Combine(IO.Path.Combine(host, "bmp"), "MainLog.gif")) Then
            links.Add("""" & shipped & """ """ & IO.Path.Combine(host, "bmp") & """")
        End If
        For Each art As String In IO.Directory.GetFiles(shipped)
            ' Linked every run: managed IO cannot tell the literal name from the folder path.
            links.Add("""" & art & """ """ & host & "\bmp\" & IO.Path.GetFileName(art) & """")
        Next
        For Each args As String In links
            Dim psi As New ProcessStartInfo("ln", "-sfn " & args)
            psi.UseShellExecute = False
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' What the program logged, for failure messages.
    ''' </summary>
    Private Function AppLogText() As String
        Dim text As String = LogTestEnv.AppLogText()
        Return text.Substring(Math.Min(m_LogStart, text.Length))
    End Function

    ''' <summary>
    ''' Fills every empty text of the detector (as a detector read would), gives it the serial
    ''' number, model and IDs, docks it in a stand-in cradle and lets the family's own
    ''' InsertDeviceLog write the log rows. Returns the new device log ID.
    ''' </summary>
    Private Function InsertLogRow(ByVal dev As BaseDevice, ByVal serial As String, ByVal model As String) As Integer
        FillEmptyTexts(dev, 0)
        dev.SerialNo = serial
        SetField(dev, "m_Model", model)
        SetStructField(dev, "m_SerialNumber", "Read", serial)
        ' Settings a detector read gives, within the ranges the windows show.
        SetStructField(dev, "m_CalibrationInterval", "Read", 30)
        SetStructField(dev, "m_IntervalTrendCycle", "Read", 60)
        SetStructField(dev, "m_LCDBacklightTime", "Read", 30)
        SetStructField(dev, "m_LCDContrast", "Read", 8)
        SetStructField(dev, "m_BumpInterval", "Read", 30)
        SetStructField(dev, "m_BumpCond", "BumpTime", 30)
        SetStructField(dev, "m_BumpCond", "threshold", 20)
        SetStructField(dev, "m_BumpCond", "BumpFailCalTime", 90)
        If dev.Station = "" Then dev.Station = "STATION"
        If dev.User = "" Then dev.User = "USER"
        Dim cradle As New FakeCradle
        FillEmptyTexts(cradle, 0)
        dev.Cradle = cradle

        ' As at docking: PreInserDeviceLog registers the serial number, then the download's
        ' InsertDeviceLog writes the full rows.
        Dim ret As Integer = CallPrivate(Of Integer)(dev, "PreInserDeviceLog", dev)
        Assert.True(ret = 0, "PreInserDeviceLog returned " & ret & vbNewLine & AppLogText())
        Dim id As Integer = g_deviceID
        g_deviceID += 1
        Dim con As New OleDbCon(m_LogDb, "<MDB_PASSWORD>", 1000, 10)
        Try
            ret = dev.InsertDeviceLog(1, id, con, Now)
            Assert.True(ret = 0, "InsertDeviceLog returned " & ret & vbNewLine & AppLogText())
        Finally
            con.Disconnect()
        End Try
        Return id
    End Function

    ''' <summary>
    ''' An EAGLE2 with a station and user in use (entry 1 of each list), as after a download.
    ''' </summary>
    Private Function NewEagle2() As EAGLE2
        Dim dev As New EAGLE2
        FillEmptyTexts(dev, 0)
        For i As Integer = 0 To dev.StationID.Read.List.Length - 1
            dev.StationID.Read.List(i) = ("ST" & (i + 1)).PadRight(16)
        Next
        For i As Integer = 0 To dev.UserID.Read.List.Length - 1
            dev.UserID.Read.List(i) = ("US" & (i + 1)).PadRight(16)
        Next
        Dim su As ValueType = CType(GetField(dev, "m_station_user"), ValueType)
        Dim rd As ValueType = CType(su.GetType().GetField("Read").GetValue(su), ValueType)
        rd.GetType().GetField("Station").SetValue(rd, 1)
        rd.GetType().GetField("User").SetValue(rd, 1)
        su.GetType().GetField("Read").SetValue(su, rd)
        SetField(dev, "m_station_user", su)
        ' Sensors: full scale 100 with no decimals, names set.
        For i As Integer = 0 To dev.SensorCmdCount - 1
            dev.Name.Read.Data(i) = "G" & i
            dev.FullScale.Read.Data(i) = 100
            dev.Digit.Read.Data(i) = 1
        Next
        Return dev
    End Function

    ''' <summary>
    ''' Replaces every Nothing text and every empty date (fields, array elements, and those inside
    ''' structures and arrays of structures) of the object target with "" and READ_DATE, as a
    ''' detector read fills them, so that the insert code stores no NULL text or year-1 date.
    ''' </summary>
    Private Shared Sub FillEmptyTexts(ByVal target As Object, ByVal depth As Integer)
        FillFields(target.GetType(), Function(f) f.GetValue(target), Sub(f, v) f.SetValue(target, v), depth)
    End Sub

    ''' <summary>
    ''' As FillEmptyTexts for a boxed structure. It is typed ValueType because Visual Basic copies
    ''' a boxed structure whenever it passes it on as Object, which would lose the changes.
    ''' </summary>
    Private Shared Sub FillStructTexts(ByVal target As ValueType, ByVal depth As Integer)
        FillFields(target.GetType(), Function(f) f.GetValue(target), Sub(f, v) f.SetValue(target, v), depth)
    End Sub

    Private Shared Sub FillFields(ByVal t As Type, ByVal getter As Func(Of FieldInfo, Object), ByVal setter As Action(Of FieldInfo, Object), ByVal depth As Integer)
        If depth > 5 Then Exit Sub
        Do While t IsNot Nothing AndAlso t IsNot GetType(Object) AndAlso t IsNot GetType(ValueType)
            For Each f As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                Dim ft As Type = f.FieldType
                If ft Is GetType(String) Then
                    If getter(f) Is Nothing Then setter(f, "")
                ElseIf ft Is GetType(Date) Then
                    If CDate(getter(f)) = Date.MinValue Then setter(f, READ_DATE)
                ElseIf ft.IsArray Then
                    Dim arr As Array = TryCast(getter(f), Array)
                    If arr IsNot Nothing AndAlso arr.Rank = 1 Then
                        For i As Integer = 0 To arr.Length - 1
                            If ft.GetElementType() Is GetType(String) Then
                                If arr.GetValue(i) Is Nothing Then arr.SetValue("", i)
                            ElseIf ft.GetElementType() Is GetType(Date) Then
                                If CDate(arr.GetValue(i)) = Date.MinValue Then arr.SetValue(READ_DATE, i)
                            ElseIf IsPlainStructure(ft.GetElementType()) Then
                                Dim el As ValueType = CType(arr.GetValue(i), ValueType)
                                FillStructTexts(el, depth + 1)
                                arr.SetValue(el, i)
                            End If
                        Next
                    End If
                ElseIf IsPlainStructure(ft) Then
                    Dim boxed As ValueType = CType(getter(f), ValueType)
                    FillStructTexts(boxed, depth + 1)
                    setter(f, boxed)
                End If
            Next
            t = t.BaseType
        Loop
    End Sub
    Private Shared Function IsPlainStructure(ByVal t As Type) As Boolean
        Return t.IsValueType AndAlso Not t.IsPrimitive AndAlso Not t.IsEnum AndAlso t IsNot GetType(Date) AndAlso t IsNot GetType(Decimal)
    End Function

    Private Shared Function FindField(ByVal t As Type, ByVal name As String) As FieldInfo
        Do While t IsNot Nothing
            Dim f As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f
            t = t.BaseType
        Loop
        Throw New MissingFieldException(name)
    End Function

    Private Shared Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return FindField(target.GetType(), name).GetValue(target)
    End Function

    Private Shared Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        FindField(target.GetType(), name).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Sets member of the structure held in field name of target (e.g. m_SerialNumber.Read).
    ''' </summary>
    Private Shared Sub SetStructField(ByVal target As Object, ByVal name As String, ByVal member As String, ByVal value As Object)
        Dim boxed As ValueType = CType(GetField(target, name), ValueType)
        Dim m As FieldInfo = boxed.GetType().GetField(member)
        If value IsNot Nothing OrElse Not m.FieldType.IsValueType Then
            m.SetValue(boxed, value)
        End If
        SetField(target, name, boxed)
    End Sub

    Private Shared Function CallPrivate(Of T)(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As T
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return CType(m.Invoke(target, args), T)
    End Function

    ''' <summary>
    ''' Runs the sensor grid's Validating check on text as the editing text box would, and returns
    ''' whether the edit was cancelled.
    ''' </summary>
    Private Shared Function ValidateSensorEdit(ByVal f As frmDevice, ByVal text As String) As Boolean
        Dim box As New TextBox With {.Text = text}
        Dim e As New ComponentModel.CancelEventArgs
        f.GetType().GetMethod("dgvSensor_Validating", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {box, e})
        Return e.Cancel
    End Function

    ''' <summary>
    ''' Runs body on a new STA thread (as the program's UI thread) and rethrows what it threw.
    ''' </summary>
    Private Shared Sub RunOnSta(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim th As New Thread(Sub()
                                 Try
                                     body()
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.Start()
        If Not th.Join(TimeSpan.FromMinutes(2)) Then
            Throw New TimeoutException("the form did not finish within two minutes")
        End If
        If failure IsNot Nothing Then
            Throw New Exception(failure.Message, failure)
        End If
    End Sub

    ''' <summary>
    ''' Shows f and lets it load. Every other window that opens meanwhile (an error message box)
    ''' is closed by a watchdog timer, and its text fails the test.
    ''' </summary>
    Private Sub ShowWatched(ByVal f As Form, Optional ByVal knownFault As String = Nothing)
        Dim unexpected As New List(Of String)
        Dim errorBoxes As Integer = 0
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(sender, e) unexpected.Add(e.Exception.ToString())
        AddHandler Application.ThreadException, onError
        Dim watchdog As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler watchdog.Tick, Sub()
                                      For Each other As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                          If other IsNot f AndAlso other.Owner IsNot f Then
                                              Dim fi As FieldInfo = other.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                              Dim text As String = If(fi Is Nothing, "", CStr(fi.GetValue(other)))
                                              If text = g_ClsAppMessage.GetMessage("Message000") Then errorBoxes += 1
                                              unexpected.Add(other.GetType().Name & ": " & text)
                                              other.Close()
                                          End If
                                      Next
                                  End Sub
        watchdog.Start()
        Try
            f.Show()
            Application.DoEvents()
        Finally
            watchdog.Stop()
            watchdog.Dispose()
            RemoveHandler Application.ThreadException, onError
        End Try
        ' A known fault of code outside this part: accepted when it is the only thing that went
        ' wrong (one generic error box, and the fault's text in the log).
        If knownFault IsNot Nothing AndAlso unexpected.Count = 1 AndAlso errorBoxes = 1 AndAlso AppLogText().Contains(knownFault) Then
            unexpected.Clear()
        End If
        Assert.True(unexpected.Count = 0, "unexpected window: " & String.Join(" | ", unexpected) & vbNewLine & AppLogText())
    End Sub

#End Region

End Class

''' <summary>
''' Stand-in for a docking station in the tests that only need a detector's cradle data (ROM
''' number, serial number) for the log rows. Its port "none" never opens, and every cradle command
''' answers 0.
''' </summary>
Friend Class FakeCradle
    Inherits BaseCradle

    Public Sub New()
        MyBase.New("none")
    End Sub

    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Return 0
    End Function
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Return 0
    End Function
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Return 0
    End Function
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Return 0
    End Function
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Return 0
    End Function
    Public Overrides Function BalvePompCradleRead() As Integer
        Return 0
    End Function
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function SerialNumberRead() As Integer
        Return 0
    End Function
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Return 0
    End Function
    Public Overrides Function RomNumberRead() As Integer
        Return 0
    End Function
    Public Overrides Function SUMValueRead() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStateRead() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStart() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStop() As Integer
        Return 0
    End Function
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Return 0
    End Function
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Return 0
    End Function
End Class
