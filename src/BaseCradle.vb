Imports System.Threading
Imports DockingE2.General

''' <summary>
''' Common base for one cradle on one serial port. Subclasses supply the protocol through the
''' MustOverride read and write commands, and each command returns 0 on success. The shared routines
''' below use those results to drive the instrument's status, the LEDs and the log.
''' </summary>
Public MustInherit Class BaseCradle
    Inherits BaseCommunication

#Region " Variable/Object  "
    Public Enum EnumLED
        OFF = 0
        ORANGE = 1
        BLINK_ORANGE = 2
        GREEN = 3
        BLINK_GREEN = 4
        RED = 5
        BLINK_RED = 6
        ' The blinking orange the station sets while a detector is expected (RK,W,p,2).
        SOFT_ORG = BLINK_ORANGE
    End Enum

    Public Enum EnumLEDPosition
        POWER = 1
        COPY = 2
        CAL = 3
        BUMP = 4
    End Enum
    Public Enum EnumChargeState
        Off = 0
        NoConnection = 1
        Charge = 2
        ChargeOk = 3
        Fail = 4
    End Enum
    Public Enum EnumErrString
        DuplicateSerialNo = -1
        Standby = 0
        NoError = Standby
        NoDSU = 1
    End Enum
    Public Enum EnumStatus
        ''' <summary>
        ''' Members without an explicit value count on from STS_NORMAL, so STS_ERROR through
        ''' STS_FAILURE are 1 to 4. Inserting a member in the middle shifts every value after it.
        ''' </summary>
        STS_NORMAL = 0
        STS_ERROR   '1
        STS_RESET   '2
        STS_COPY    '3
        STS_FAILURE '4
    End Enum


    Protected m_PollingThread As System.Threading.Thread            '20140321 Modify for multi Cradle Modbus
    Protected m_Polling As Boolean                                    '20140321 Modify for multi Cradle Modbus
    Protected m_Address As Short
    Protected m_DeviceId As String
    Protected m_CommPort As String
    Protected m_Confirm As Boolean
    Protected m_SolenoidCount As Short                              '20130404 Add for Multi Solenoid
    Protected m_CradleStatus As EnumStatus
    Protected m_CradleErrString As EnumErrString
    Protected m_Model As String
    Protected m_CradleErrorCount As Short                           '20130404 add for COMM Error Data
    Protected m_Devices As BaseDevice                               '20130601 Add for changing devices from Cradle

    Protected m_ElectromagneticValveControl As StructureCommandResponse3
    Protected m_DeviceConnectionConfirm As StructureCommandResponse9
    Protected m_CradleLED As StructureCommandResponse4
    Protected m_BalvePompCradle As StructureCommandResponse4
    Protected m_SerialNumber As StructureCommandResponse9
    Protected m_RomNumber As StructureCommandResponse9
    Protected m_SUMValue As StructureCommandResponse9
    Protected m_ChargeState As StructureCommandResponse37


    Protected m_InstrumentDisplayData As String                     '20140212 Add for Instrument Display
#End Region
    ''' <summary>
    ''' Class Constructor with port parameter
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <remarks></remarks>
    Protected Shared m_Cnt As Integer = 0
    ''' <summary>
    ''' The port name goes to the base class and is also kept here. Both copies must stay equal,
    ''' which is why the CommPort setter writes both.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_CommPort = pt
    End Sub

#Region " Proprties "
    ''' <summary>
    ''' set or get Device ID, Device ID is SerialNo but SO (device not yet created serial no when manufacturing process)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DeviceID() As String                        '20130503 Add for DeviceID
        Get

            Return m_DeviceId
        End Get
        Set(ByVal value As String)

            m_DeviceId = value
        End Set
    End Property
    ''' <summary>
    ''' port (COM1, COM2, ...)
    ''' set or get commport
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommPort() As String
        Get

            Return m_CommPort
        End Get
        Set(ByVal value As String)

            m_CommPort = value
            ' Keeps the base class's PortName in step with m_CommPort. Setting only the field
            ' would log one port while the base class talks on another.
            PortName = value
        End Set
    End Property
    ''' <summary>
    ''' get or set command confirmation, True if receive echo or device response
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Confirm() As Boolean
        Get

            Return m_Confirm
        End Get
        Set(ByVal value As Boolean)

            m_Confirm = value
        End Set
    End Property
    ''' <summary>
    ''' get or set device object on this cradle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Device() As BaseDevice
        Get

            Return m_Devices
        End Get
        Set(ByVal value As BaseDevice)

            m_Devices = value
        End Set
    End Property
    ''' <summary>
    ''' get cradle address (display order)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Address() As Short
        Get

            Return m_Address
        End Get
    End Property
    ''' <summary>
    ''' get solenoid count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SolenoidCount() As Short
        Get

            Return m_SolenoidCount
        End Get
    End Property
    ''' <summary>
    ''' get or set cradle communication error count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CradleErrorCount() As Short
        Get

            Return m_CradleErrorCount
        End Get
        Set(ByVal value As Short)

            m_CradleErrorCount = value
        End Set
    End Property
    ''' <summary>
    ''' gets cradle status (normal, error etc.)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CradleStatus() As EnumStatus    '20130424 Add for multicradle
        Get

            Return m_CradleStatus
        End Get
        Set(ByVal value As EnumStatus)

            m_CradleStatus = value
        End Set
    End Property
    ''' <summary>
    ''' get or set cradle communcation error string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CradleErrString() As EnumErrString
        Get

            Return m_CradleErrString
        End Get
        Set(ByVal value As EnumErrString)

            m_CradleErrString = value
        End Set
    End Property
    Public ReadOnly Property Model() As String              '20130503 Add for Model
        Get

            Return m_Model
        End Get
    End Property
    ''' <summary>
    ''' get On/Off polling
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EnablePolling() As Boolean

        Get
            Return m_Polling
        End Get
        Set(value As Boolean)
            m_Polling = value
        End Set
    End Property
    ''' <summary>
    ''' object for cradle polling in thread
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PolingThread() As System.Threading.Thread
        Get

            Return m_PollingThread
        End Get
    End Property

#End Region
#Region " Class method "

    Public ReadOnly Property ElectromagneticValveControl() As StructureCommandResponse3
        Get

            Return m_ElectromagneticValveControl
        End Get
    End Property
    Public ReadOnly Property DeviceConnectionConfirm() As StructureCommandResponse9
        Get

            Return m_DeviceConnectionConfirm
        End Get
    End Property
    Public ReadOnly Property CradleLED() As StructureCommandResponse4
        Get

            Return m_CradleLED
        End Get
    End Property
    Public ReadOnly Property BalvePompCradle() As StructureCommandResponse4
        Get

            Return m_BalvePompCradle
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As StructureCommandResponse9
        Get

            Return m_SerialNumber
        End Get
    End Property
    Public ReadOnly Property RomNumber() As StructureCommandResponse9
        Get

            Return m_RomNumber
        End Get
    End Property
    Public ReadOnly Property SUMValue() As StructureCommandResponse9
        Get

            Return m_SUMValue
        End Get
    End Property
    Public ReadOnly Property ChargeState() As StructureCommandResponse37
        Get

            Return m_ChargeState
        End Get
    End Property
    Public MustOverride Function ElectromagneticValveControlRead() As Integer
    Public MustOverride Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
    Public MustOverride Function DeviceConnectionConfirmRead() As Integer
    Public MustOverride Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
    Public MustOverride Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
    Public MustOverride Function BalvePompCradleRead() As Integer
    Public MustOverride Function BalvePompCradleWrite(ByVal value As Integer) As Integer
    Public MustOverride Function SerialNumberRead() As Integer
    Public MustOverride Function SerialNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function RomNumberRead() As Integer
    Public MustOverride Function SUMValueRead() As Integer
    Public MustOverride Function ChargeStateRead() As Integer
    Public MustOverride Function ChargeStart() As Integer
    Public MustOverride Function ChargeStop() As Integer
    Friend MustOverride Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer     '20140212 Add for Instrument Display
    Friend MustOverride Function InstrumentDisplayRead() As Integer                     '20140212 Add for Instrument Display
#End Region

    ''' <summary>
    ''' SubRoutine to abort thread for radle polling 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AbortPolling()

        Try
            ' Any exception is swallowed, including the one thrown when no polling thread was ever
            ' assigned. In that case the debug line below is not written either, so a missing log
            ' entry does not prove the thread is still running.
            m_PollingThread.Abort()
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " + m_CommPort + " Polling Aborted")     '20130514 Add for Reconfirm thread existence
        Catch ex As UnauthorizedAccessException

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Check battery level
    ''' low battery status and set device object property if low
    ''' </summary>
    ''' <param name="oldDev"></param>
    ''' <remarks></remarks>
    Friend Sub BatteryCheck(ByVal oldDev As BaseDevice)
        ' Each time this raises it leaves through Err.Raise, so the caller must handle the error.
        ' On a raise, none of the status changes after that point happen.
        Dim iRet As Integer
        Dim msg As String
        Dim intBattery As Integer = 0                                       '20130228 Add for Calculating Battery Voltage
        Dim displayBattery As Integer = 0                                   '20140925 Modify for CX-2 Battery
        Dim intTmp As Integer                                   '20130802 change to Integer from Byte for over 255
        Dim intTmp2 As Integer

        ' intTmp first holds the command result. Later it is reused as the EAGLE2 low-battery
        ' flag.
        intTmp = oldDev.ADValueRead()                                       '20140226 CMD 07 Read ad value for battery , external power and pump system
        ' The A/D channels are only read after a zero result, so stale values from an earlier read
        ' are never judged.
        If intTmp <> 0 Then                                                 'response error value has none zero
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(m_Address, String), "", "")
            Err.Raise(vbObjectError + 513, , msg)             'abort checking battery
        End If
        If oldDev.Model = "EAGLE2" Then
            g_MainForm.WriteLogList(2, oldDev.SerialNo + " A/D ch11=" & oldDev.ADValue.Read.Ch(11))
        ElseIf oldDev.Model = "GX-2012" Then
            g_MainForm.WriteLogList(2, oldDev.SerialNo + " A/D ch5 (*4)=" & (oldDev.ADValue.Read.Ch(5) * 4))
        ElseIf oldDev.Model = "GX-2009" Then                                        '20130507 Modify for just indicate battery voltage relationship
            If oldDev.ADValue.Read.Ch(7) >= 2000 Then                   '20130507 Standby Battery Voltage criterion
                ' Both channels are rescaled by 1023/3300, and the Integer assignment rounds. For
                ' example, Ch(6)=1650 gives 511.5, which rounds to 512, and Ch(7)=3300 gives 1023.
                intBattery = (oldDev.ADValue.Read.Ch(6) * 1023 / 3300)                  '20130507 criterion voltage A/D value for standby 
                intTmp2 = (oldDev.ADValue.Read.Ch(7) * 1023 / 3300)                     '20130507 charge voltage A/D value
                If intTmp2 <> 0 Then
                    ' Continuing the example: 2500 * (512 * 2) / 1023 = 2502.44, stored as 2502.
                    ' This value, not the raw channel, is the one compared with the threshold for
                    ' GX-2009.
                    displayBattery = ((2500 * (intBattery * 2)) / intTmp2)             '20140729 Modify for calculating due to regulated voltage
                Else
                    displayBattery = (oldDev.ADValue.Read.Ch(6) * 2)
                End If
            Else                                                                                            '20130507 None Quiescent Offset
                displayBattery = (oldDev.ADValue.Read.Ch(6) * 2)                         '20130507 A/D Battery valeu indication
            End If
            g_MainForm.WriteLogList(2, oldDev.SerialNo + " A/D mA = " & displayBattery)
        ElseIf oldDev.Model = "CX-2" Then               '20140925 Add for CX-2 Battery
            g_MainForm.WriteLogList(2, oldDev.SerialNo + " A/D ch2 (*2)=" & (oldDev.ADValue.Read.Ch(2) * 2))
        ElseIf oldDev.Model = "GP-03" Or oldDev.Model = "HS-03" Or oldDev.Model = "CO-03" Or oldDev.Model = "OX-03" Then
            g_MainForm.WriteLogList(2, oldDev.SerialNo + " A/D ch2 (*2)=" & (oldDev.ADValue.Read.Ch(2) * 2))
        End If

        ' An instrument already charging skips the voltage test. Instead it polls the cradle's
        ' charge state so that charging can be stopped when finished.
        If oldDev.Status <> BaseDevice.EnumStatus.Charge Then                'when device in charging, check charge state
            ' A Battery.Read of 0 uses the alkali threshold, and a low reading fails the
            ' instrument. Any other value uses the NiMH threshold, and a low reading starts
            ' charging.
            If oldDev.Battery.Read = 0 Then                          '20140328 change for all Alkali Battery
                Dim intErrorVoltage As Short = oldDev.BatteryErrorAlkali                                           '20130410 for low Alkali Battery
                If oldDev.Model = "EAGLE2" AndAlso oldDev.ADValue.Read.Ch(11) < intErrorVoltage Then '20130410 for low Alkali Battery
                    intTmp = 1
                Else
                    intTmp = 0
                End If
                ' intTmp2 still holds the GX-2009 charge A/D value at this point and is
                ' overwritten here. displayBattery must therefore be worked out before these flags
                ' are set.
                If oldDev.Model = "GX-2012" AndAlso oldDev.ADValue.Read.Ch(5) * 4 < intErrorVoltage Then '20130410 for low Alkali Battery
                    intTmp2 = 1
                Else
                    intTmp2 = 0
                End If
                ' Each flag can only be set for its own model. For any other model it stays at its
                ' default of 0, so the Or below reflects just the current instrument. The test is
                ' "<", so a reading equal to the threshold is not low.
                Dim intTemp3 As Integer                                         '20130309 Add for CX-2
                If oldDev.Model = "CX-2" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then
                        intTemp3 = 1
                    Else
                        intTemp3 = 0
                    End If
                End If

                Dim intGP3 As Integer
                If oldDev.Model = "GP-03" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then
                        intGP3 = 1
                    Else
                        intGP3 = 0
                    End If
                End If

                Dim intHS3 As Integer
                If oldDev.Model = "HS-03" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then '20131003 Add for HS-03
                        intHS3 = 1
                    Else
                        intHS3 = 0
                    End If
                End If

                Dim intCO As Integer
                If oldDev.Model = "CO-03" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then '20130430 Add for CO BUMP
                        intCO = 1
                    Else
                        intCO = 0
                    End If
                End If

                Dim intOX As Integer
                If oldDev.Model = "OX-03" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then
                        intOX = 1
                    Else
                        intOX = 0
                    End If
                End If

                Dim intGX9 As Integer
                If oldDev.Model = "GX-2009" Then
                    If displayBattery < intErrorVoltage Then
                        intGX9 = 1
                    Else
                        intGX9 = 0
                    End If
                End If

                ' A model that is not listed in any flag block is never reported as low.
                If (intTmp Or intTmp2 Or intTemp3 Or intGP3 Or intHS3 Or intCO Or intOX Or intGX9) <> 0 Then     '20140925 Add for CX-2
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message112"), Trim(oldDev.SerialNo), "", "")
                    g_MainForm.WriteLogList(1, msg)
                    If oldDev.Model = "EAGLE2" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType(oldDev.ADValue.Read.Ch(11), String))
                    ElseIf oldDev.Model = "GX-2012" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType(oldDev.ADValue.Read.Ch(5) * 4, String))
                    ElseIf oldDev.Model = "GX-2009" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType((displayBattery), String))
                    ElseIf oldDev.Model = "CX-2" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType((oldDev.ADValue.Read.Ch(2) * 2), String))        '20140925 Add for CX-2 Battery
                    ElseIf oldDev.Model = "GP-03" Or oldDev.Model = "HS-03" Or oldDev.Model = "CO-03" Or oldDev.Model = "OX-03" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType((oldDev.ADValue.Read.Ch(2) * 2), String))
                    End If

                    ' BatteryFail with err -6 is the only outcome for a low alkali battery.
                    ' Nothing is charged.
                    oldDev.Status = BaseDevice.EnumStatus.BatteryFail             '20130302 Low Battery Handle
                    oldDev.err = -6                                                '20130307 Add for Low Battery (battery voltage low)
                    g_MainForm.RefreshDeviceList()
                End If
            Else                                '20130226 Add for NiMH Battery Auto Charing
                ' Only EAGLE2, GX-2012, CX-2 and GX-2009 are tested on this branch. GP-03, HS-03,
                ' CO-03 and OX-03 are never auto-charged.
                Dim intErrorVoltage As Short = oldDev.BatteryErrorNiMH                                            '20130410 Setting this to DB or CONF
                If oldDev.Model = "EAGLE2" AndAlso oldDev.ADValue.Read.Ch(11) < intErrorVoltage Then
                    intTmp = 1
                Else
                    intTmp = 0
                End If
                If oldDev.Model = "GX-2012" AndAlso oldDev.ADValue.Read.Ch(5) * 4 < intErrorVoltage Then
                    intTmp2 = 1
                Else
                    intTmp2 = 0
                End If
                Dim intTemp3 As Integer                                         '20130309 Add for CX-2
                If oldDev.Model = "CX-2" Then
                    If oldDev.ADValue.Read.Ch(2) * 2 < intErrorVoltage Then
                        intTemp3 = 1
                    Else
                        intTemp3 = 0
                    End If
                End If
                Dim intGX9 As Integer
                If oldDev.Model = "GX-2009" Then
                    If displayBattery < intErrorVoltage Then
                        intGX9 = 1
                    Else
                        intGX9 = 0
                    End If
                End If
                If (intTmp Or intTmp2 Or intTemp3 Or intGX9) <> 0 Then
                    If oldDev.Model = "EAGLE2" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType(oldDev.ADValue.Read.Ch(11), String))
                    ElseIf oldDev.Model = "GX-2012" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType(oldDev.ADValue.Read.Ch(5) * 4, String))
                    ElseIf oldDev.Model = "GX-2009" Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " + CType(intErrorVoltage, String) + ">" + CType((displayBattery), String))
                    End If
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message113"), Trim(oldDev.SerialNo), "", "")
                    g_MainForm.WriteLogList(1, msg)
                    ' The status is set to Charge before ChargeStart is sent. If the start fails
                    ' and the error is raised, the instrument still shows Charge, and the next
                    ' call takes the charge-state branch.
                    oldDev.Status = BaseDevice.EnumStatus.Charge          '20130226 Add for Auto NiMH Charge
                    g_MainForm.RefreshDeviceList()                                  '20130226 Add for Auto NiMH Charge
                    iRet = ChargeStart()                                            '20130228 Add for Auto NiMH Charge
                    If iRet <> 0 Then                                               '20130228 Add for Auto NiMH Charge
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(m_Address, String), "", "")
                        Err.Raise(vbObjectError + 513, , msg)             'abort checking battery
                    End If
                    ' 0 means no connection loss has been seen since charging began. It gates the
                    ' reconnection message further down.
                    oldDev.intTmp = 0                                               '20140107 Add for Charging status
                End If
            End If
        Else
            '20140106 Parallel Checking for Charging Status
            iRet = ChargeStateRead()
            ' The ChargeState fields are only trusted after a zero result.
            If iRet <> 0 Then                                                   'response error value has none zero
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(m_Address, String), "", "")
                Err.Raise(vbObjectError + 513, , msg)             'abort checking battery
            End If
            ' Only EAGLE2 reports a lost connection here. intTmp = 1 remembers the loss until the
            ' state is next read as Charge.
            If oldDev.Model = "EAGLE2" AndAlso Me.ChargeState.State = EnumChargeState.NoConnection Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message111"), Trim(oldDev.SerialNo), "", "")
                g_MainForm.WriteLogList(1, msg)
                oldDev.intTmp = 1                                       '20140107 Add for ReConnection Message
            ElseIf Me.ChargeState.State = EnumChargeState.Off Or Me.ChargeState.State = EnumChargeState.Charge Or Me.ChargeState.State = EnumChargeState.ChargeOk Then  '20140107 Add for Charging Stopped
                ' A remaining time of 0 in Off, Charge or ChargeOk is taken as charging finished.
                ' The cradle is told to stop, and the instrument returns to Standby. Fail, and
                ' NoConnection on other models, fall through with no action.
                If Me.ChargeState.Sec = 0 Then
                    iRet = ChargeStop()                              '20140106 Add for Completion Charging
                    If iRet <> 0 Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(m_Address, String), "", "")
                        Err.Raise(vbObjectError + 513, , msg)             'abort checking battery
                    End If
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message114"), Trim(oldDev.SerialNo), "", "")
                    g_MainForm.WriteLogList(1, msg)
                    oldDev.Status = BaseDevice.EnumStatus.Standby                              '20140107 Add for Completion Charging Message
                    g_MainForm.RefreshDeviceList()
                Else
                    If Me.ChargeState.State = EnumChargeState.Charge Then
                        ' The message is written only on the read where the state changes into
                        ' Charge. While it stays in Charge, nothing more is logged. oldDev.intTmp
                        ' is not cleared here, so a later change back into Charge logs it again.
                        If Me.ChargeState.LastState <> EnumChargeState.Charge Then                            '20140107 Add for one time for out of USB Connection
                            If oldDev.intTmp = 1 Then                                               '20140107 Add for Reconnection Message Out of USB
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message115"), Trim(oldDev.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, msg)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' check auto flow at what status
    ''' </summary>
    ''' <param name="oldDev"></param>
    ''' <remarks></remarks>
    Friend Sub AutoCheck(ByVal oldDev As BaseDevice)
        Dim iRet As Integer
        Dim msg As String
        g_MainForm.CheckBumpAndCalibrationDate(oldDev)

        If oldDev.Status = BaseDevice.EnumStatus.Download Then oldDev.Status = BaseDevice.EnumStatus.Standby                     '20140202 Add for Fail Download DierectShow
        ' Each call pushes the power-off deadline forward. With a wait of 300 seconds, the
        ' instrument becomes eligible 5 minutes after the last AutoCheck, not after the first.
        oldDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)                              '20140103 Add for Auto Power Off 
        oldDev.IsAutoPowerOff = True                                                                                '20140103 Add for Auto Power Off
        ' LED rule: Standby lights both CAL and BUMP orange. BumpStandby lights only CAL, and
        ' CalibrationStandby lights only BUMP, so the lit LED marks the test still to be done.
        ' Other statuses leave the LEDs as they are.
        If oldDev.Status = BaseDevice.EnumStatus.Standby Then       '20130409 Modify cradle check
            iRet = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
            If iRet <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(vbObjectError + 513, , msg)             'abort checking cradle
            End If
            iRet = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
            If iRet <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(vbObjectError + 513, , msg)             'abort checking cradle
            End If
        ElseIf oldDev.Status = BaseDevice.EnumStatus.BumpStandby Then       '20130409 Modify cradle check
            iRet = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
            If iRet <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(vbObjectError + 513, , msg)             'abort checking cradle
            End If
        ElseIf oldDev.Status = BaseDevice.EnumStatus.CalibrationStandby Then
            iRet = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
            If iRet <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(vbObjectError + 513, , msg)             'abort checking cradle
            End If
        End If  '20130822 Add for Alkali Battery Gas Cradle

    End Sub
    ''' <summary>
    ''' auto powerOff
    ''' </summary>
    ''' <param name="oldDev"></param>
    ''' <remarks></remarks>
    Friend Sub AutoPowerOff(ByVal oldDev As BaseDevice)
        Dim iRet As Integer
        Dim msg As String

        ' A wait of 0 or less turns auto power-off off entirely, and nothing is logged.
        If g_Setting.WaitingTimeForAutoPowerOff > 0 Then        '20130418 Add for not Auto Power Off
            If (oldDev.IsAutoPowerOff AndAlso (oldDev.AutoPowerOffTime <= Now)) Then     '20140103 Add for Auto Power Off
                ' Only idle statuses and finished bump or calibration results are powered off. An
                ' instrument that is busy or charging waits and is logged as "Wait PowerOff" on
                ' each call.
                If (oldDev.Status = BaseDevice.EnumStatus.Standby Or _
                   oldDev.Status = BaseDevice.EnumStatus.BumpSuccess Or _
                   oldDev.Status = BaseDevice.EnumStatus.BumpFail Or _
                   oldDev.Status = BaseDevice.EnumStatus.BumpError Or _
                   oldDev.Status = BaseDevice.EnumStatus.CalibrationSuccess Or _
                   oldDev.Status = BaseDevice.EnumStatus.CalibrationFail Or _
                   oldDev.Status = BaseDevice.EnumStatus.CalibrationError) Then
                    g_MainForm.WriteLogList(2, "GO PowerOff : " + oldDev.SerialNo)
                    iRet = oldDev.PowerOffWrite()                        'go power off                
                    If iRet <> 0 Then                               'check GO power off OK
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(m_Address, String), "", "")
                        Err.Raise(vbObjectError + 513, , msg)             'abort checking cradle
                    Else                                                                                    '20130612 Add for not removing Device for COMM Error
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message569"), oldDev.SerialNo, "", "")
                        g_MainForm.WriteLogList(1, msg)
                        ' The instrument is removed from the cradle list only after the power-off
                        ' command has succeeded. A communication error raises instead and leaves
                        ' it listed.
                        g_Cradles.RemoveDeviceByID(oldDev.ID)
                        ' oldDev is passed ByVal, so this clears only the local copy. The caller's
                        ' reference is not affected.
                        oldDev = Nothing                                '20140314 Modify for auto power off

                        g_MainForm.RefreshDeviceList()                  '20130319 Add for Refresh POWER OFF
                    End If
                Else
                    g_MainForm.WriteLogList(2, "Wait PowerOff : " + oldDev.SerialNo)
                End If
            Else
                g_MainForm.WriteLogList(2, "until PowerOff : " + oldDev.SerialNo)   '20140103 Add for Auto Power Off
            End If
        End If
    End Sub
    ''' <summary>
    ''' SubRoutine to remove device
    ''' </summary>
    ''' <param name="oldSerialNo"></param>
    ''' <remarks></remarks>
    Friend Sub Delete_object(ByVal oldSerialNo As String)     '20130428 Add for Execution Winsock Error
        Dim strModel As String
        Dim msg As String
        ' The model must be read before Device is cleared. After that, Device is Nothing and
        ' cannot be read.
        strModel = Device.Model
        Device = Nothing
        g_MainForm.CheckDeviceWin(oldSerialNo, strModel)

        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message069"), Trim(oldSerialNo), m_CommPort, "")
        g_MainForm.WriteLogList(1, msg)
    End Sub
    ''' <summary>
    ''' subRoutine Read cradle serial number and check with device list, if exist return 0 or new serial number 20130903 add for DB Update
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReadCradle() As Integer
        Dim msg As String = ""
        Dim iRet As Integer
        Dim sqlStr As String
        Dim dbCon As OleDbCon
        Dim objTmp As Object

        Try
            ' Read failures here do not stop the method. The return value is the result of
            ' SerialNumberRead alone, so a failed ROM or SUM read still returns 0 if the serial
            ' read succeeds.
            iRet = RomNumberRead()
            If iRet <> 0 Then               'response error value has none zero
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(Address, String), "", "")
            End If
            iRet = SUMValueRead()
            If iRet <> 0 Then               'response error value has none zero
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(Address, String), "", "")
            End If
            iRet = SerialNumberRead()
            If iRet <> 0 Then               'response error value has none zero
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CType(Address, String), "", "")
            End If
            dbCon = Nothing
            sqlStr = ""
            Try
                ' The connection is closed in the Finally block below, even when a query throws.
                dbCon = New OleDbCon(g_SysDataLocation, "DB_PASSWORD", 1000, 10)
                sqlStr = "SELECT"
                sqlStr = sqlStr & " DISPLAY_ORDER"
                sqlStr = sqlStr & " FROM M_CRADLE"
                sqlStr = sqlStr & " WHERE"
                sqlStr = sqlStr & " CRADLE_SNO = " & dbCon.Val2SqlStr(m_SerialNumber.Read)
                objTmp = dbCon.SelectSqlScalar(sqlStr)
                ' A cradle serial already in M_CRADLE keeps its stored DISPLAY_ORDER as its
                ' address. This keeps the display position the same across restarts.
                If Not objTmp Is DBNull.Value And objTmp <> Nothing Then
                    m_Address = CType(objTmp, Short)

                Else
                    sqlStr = "SELECT"
                    sqlStr = sqlStr & " MAX(DISPLAY_ORDER)"
                    sqlStr = sqlStr & " FROM M_CRADLE"
                    objTmp = dbCon.SelectSqlScalar(sqlStr)
                    ' On an empty table MAX returns NULL, which is treated as 0, so the first
                    ' cradle gets order 1. Otherwise the order is the highest stored value plus
                    ' one. For example, a highest stored value of 3 gives the new cradle order 4.
                    If objTmp Is DBNull.Value Then
                        objTmp = 0
                    End If
                    sqlStr = "INSERT INTO M_CRADLE ("
                    sqlStr = sqlStr & " DISPLAY_ORDER,"
                    sqlStr = sqlStr & " CRADLE_SNO"
                    sqlStr = sqlStr & " )"
                    sqlStr = sqlStr & " VALUES ("
                    sqlStr = sqlStr & dbCon.Val2SqlStr(CType(objTmp, Short) + 1) & ","
                    sqlStr = sqlStr & dbCon.Val2SqlStr(m_SerialNumber.Read)
                    sqlStr = sqlStr & " );"

                    ' The address is assigned before the insert runs. If the insert throws, the
                    ' cradle keeps this address for the session, but no row is stored for it.
                    m_Address = CType(objTmp, Short) + 1

                    dbCon.ExecuteSql(sqlStr)
                End If
            Finally
                If Not dbCon Is Nothing Then dbCon.Disconnect()
            End Try
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch ex As Exception

            ' Database and other errors are only logged. The caller still receives iRet from the
            ' serial read and cannot tell that the address lookup failed.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
        End Try
        Return iRet
    End Function

End Class
