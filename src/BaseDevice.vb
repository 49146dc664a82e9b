' Provides the abstract base for a model-specific sensor device that inherits BaseCommunication
' and keeps a BaseCradle reference. It holds identity, status and calibration or bump flags,
' caches device command replies behind read-only properties, and declares every device command as
' MustOverride for each model to implement. Its concrete logic works on a binary flash-dump file.
' InitializeBinary creates one filled with 0xFF; getAlarmSp and getAdderss find where records
' begin and end in the alarm-head and interval regions; NextOne then walks the interval region
' sector by sector, driven by a rec_type and eSec of the kind getAdderss produces. getFlashDump
' and search_EEEE sit beneath all of them and turn 0-based offsets into the 1-based positions that
' FileGet uses.
Imports System.IO
Imports System.Math

''' <summary>
''' MustInherit, so only subclasses are ever created. They supply every command declared at the end,
''' while the flash-dump helpers and the record decoders here are shared by all of them.
''' </summary>
Public MustInherit Class BaseDevice
    Inherits BaseCommunication

    ''' <summary>
    ''' Value of an erased flash byte. InitializeBinary fills new files with it, and getAlarmSp and
    ''' getAdderss count a sector as empty when four head bytes equal it. It is a Long, so each Byte
    ''' is widened before the comparison, which is still an exact match on 255.
    ''' </summary>
    Protected Const BLANK = &HFFL
    ''' <summary>
    ''' Two 0xEE bytes in a row. getAlarmSp and search_EEEE detect this marker by testing single
    ''' bytes against &amp;HEE.
    ''' </summary>
    Protected Const START = &HEEEEL

    ''' <summary>
    ''' Interval region of the dump. Sp is the offset of the first sector, Ep the offset where the
    ''' last sector starts, and Sz the sector length. getAdderss steps from Sp to Ep in Sz strides
    ''' and takes Ep + Sz - 1 as the region's last byte, so Ep - Sp must be a whole multiple of Sz
    ''' for the loops to land exactly on Ep. These methods only read the values, so they must be set
    ''' before getAdderss or NextOne runs.
    ''' </summary>
    Protected IntervalSectorSp As Long
    Protected IntervalSectorEp As Long
    Protected IntervalSectorSz As Long

    Protected CalibrationSectorSp As Long
    Protected CalibrationSectorEp As Long
    Protected CalibrationSectorSz As Long

    Protected AlarmTrendSectorSp As Long
    Protected AlarmTrendSectorEp As Long
    Protected AlarmTrendSectorSz As Long
    Protected AlarmTrendSectorGap As Long

    ''' <summary>
    ''' Alarm-head region read by getAlarmSp. Four bytes are read at Sp and four at Ep, so Ep is
    ''' also a sector start, and Sz is the stride of the scan between them. The values must be set
    ''' before getAlarmSp is called.
    ''' </summary>
    Protected AlarmHeadSectorSp As Long
    Protected AlarmHeadSectorEp As Long
    Protected AlarmHeadSectorSz As Long

    Protected EventAlarmSectorSp As Long
    Protected EventAlarmSectorEp As Long
    Protected EventAlarmSectorSz As Long

    Protected EventTroubleSectorSp As Long
    Protected EventTroubleSectorEp As Long
    Protected EventTroubleSectorSz As Long

    Protected AlarmWorkSectorSp As Long
    Protected AlarmWorkSectorEp As Long
    Protected AlarmWorkSectorESp As Long
    Protected AlarmWorkSectorSz As Long

    Protected PowerSectorSp As Long
    Protected PowerSectorEp As Long
    Protected PowerSectorSz As Long

    'レコードレイアウト毎の長さ
    Protected LG_POWER_SZ As Integer
    Protected LG_CALIBRATION_SZ As Integer
    Protected LG_ALARM_EVENT_SZ As Integer
    Protected LG_TROUBLE_EVENT_SZ As Integer
    Protected LG_ALARM_TREND_SZ As Integer
    Protected LG_ALARM_HEAD_SZ As Integer
    Protected LG_ALARM_DATA_SZ As Integer
    Protected LG_ALARM_RECORD As Integer
    Protected LG_SNAP_REC_SZ As Integer

    Protected FLASH_SIZE As Long

    Protected IRDA_GETN As Integer

    Protected m_lastCalpage As Long

    ''' <summary>
    ''' The three sensor counters start at 0, and their public properties have no setter, so only
    ''' subclasses can change them.
    ''' </summary>
    Protected m_SensorCount As Short = 0
    Protected m_SensorCmdCount As Short = 0
    Protected m_SensorDataCount As Short = 0
    Protected m_Model As String
    Protected m_SerialNo As String = ""
    Protected m_Station As String = ""
    Protected m_User As String = ""
    ''' <summary>
    ''' ID returns -1 until a value is assigned, and m_SendNo also starts at -1.
    ''' </summary>
    Protected m_ID As Integer = -1
    Protected m_SendNo As Integer = -1

    '----------------------------
    'map infos to cradle ports
    '----------------------------
    Protected m_DockingModule As BaseCradle
    Protected m_IsSelected As Boolean = False
    Protected m_did As Boolean = False
    Protected m_CylinderGasMap() As String 'gas map to physical device
    Protected m_CylinderGasMapOrg() As String 'gas map to physical device
    ''' <summary>
    ''' Replaces both maps with new arrays of idx + 1 slots, indices 0 through idx, each starting as
    ''' Nothing. ReDim without Preserve drops any mapping already stored, so this must run before
    ''' the indexed setters fill the maps.
    ''' </summary>
    Sub CylinderGasMapRedim(ByVal idx As Integer)
        ReDim m_CylinderGasMap(idx)
        ReDim m_CylinderGasMapOrg(idx)
    End Sub
    ''' <summary>
    ''' Default property, so device(i) reads or writes the working map. The getter turns any failure
    ''' into an empty string, such as reading before CylinderGasMapRedim has allocated the array or
    ''' using an index past idx. A slot that was allocated but never written returns Nothing, not
    ''' "". The setter has no Try and raises for those same bad inputs.
    ''' </summary>
    Default Property CylinderGasMap(ByVal idx As Integer) As String
        Get
            Try
                Return m_CylinderGasMap(idx)
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            m_CylinderGasMap(idx) = Value
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as CylinderGasMap, but over the second array that
    ''' CylinderGasMapRedim creates. The two arrays are separate objects, so writing one never
    ''' changes the other.
    ''' </summary>
    Property CylinderGasMapOrg(ByVal idx As Integer) As String
        Get
            Try
                Return m_CylinderGasMapOrg(idx)
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            m_CylinderGasMapOrg(idx) = Value
        End Set
    End Property

    Protected m_AutoPowerOffTime As DateTime
    Protected m_IsAutoPowerOff As Boolean = False
    Protected m_Downloaded As Boolean = False

    '----------------------------
    'device status
    '----------------------------
    Public Enum EnumStatus As Integer
        ''' <summary>
        ''' Each value is given explicitly and declaration order does not match numeric order; for
        ''' example BumpFail is 8 but is declared before CalibrationStandby at 5. Reordering members
        ''' is therefore harmless, but renumbering one changes the meaning of any status already
        ''' held as an Integer.
        ''' </summary>
        Standby = 0    ' 0. 待機中
        Download = 1    ' 1. ダウンロード中
        BumpStandby = 2    ' 2. バンプ待機中
        Bump = 3    ' 3. バンプ中
        ''' <summary>
        ''' The bump and calibration outcomes interleave numerically: the error states are 4 and 7,
        ''' the fail states 8 and 9, and the success states 10 and 11.
        ''' </summary>
        BumpError = 4    ' 4. バンプ異常
        BumpFail = 8    ' 8. バンプNG
        BumpSuccess = 10    '10. バンプ成功
        CalibrationStandby = 5    ' 5. キャリブレーション待機中
        Calibration = 6    ' 6. キャリブレーション中
        CalibrationError = 7    ' 7. キャリブレーション異常
        CalibrationFail = 9    ' 9. キャリブレーションNG
        CalibrationSuccess = 11    '11. キャリブレーション成功
        CommunicationError = 12    '12. 通信異常
        ClearLogs = 13    '13. データクリア中
        Discharge = 14    '14. 放電中
        Charge = 15    '15. 充電中
        BatteryFail = 16    '16. 亜鉛剤寿命
        GoOff = 17    '17. 電源停止中
        Busy = 18    '18. BUSY
        ' The members below are only compared (frmMain.DeviceForms, .BumpStart and
        ' .BackgroundChecks); each has its own value so that no Case of those Select blocks hides
        ' another. Available is the idle state and
        ' COMM_ERROR the communication error, so both reuse those values.
        Available = Standby
        COMM_ERROR = CommunicationError
        ''' <summary>
        ''' From here the values continue from 19, after Busy at 18, so none of them collides with a
        ''' numbered state above.
        ''' </summary>
        BattLowAndBump = 19
        BattLowAndCal = 20
        BattLowAndFirstCal = 21
        CalibrationFailed = 22
        CradleBusy = 23
        DeviceChanged = 24
        DeviceError = 25
        DeviceExpire = 26
        DeviceResetFailed = 27
        ExtendOperation = 28
        FalseAlarm = 29
        FirstCal = 30
        GasApplyTimerExpiredSingle = 31
        LowMemory = 32
        MultipleSensor = 33
        NO_POWER = 34
        NoSensor = 35
        ReadLogs = 36
        Stabilization = 37
        SwitchMode = 38
        UnknownDevice = 39
    End Enum


    ''' <summary>
    ''' Status and LastStatus start at Standby (0), the enum's default value, until they are
    ''' assigned.
    ''' </summary>
    Protected m_Status As EnumStatus
    Property Status() As EnumStatus
        Get
            Return m_Status
        End Get
        Set(ByVal Value As EnumStatus)
            m_Status = Value
        End Set
    End Property

    Protected m_LastStatus As EnumStatus
    Property LastStatus() As EnumStatus
        Get
            Return m_LastStatus
        End Get
        Set(ByVal Value As EnumStatus)
            m_LastStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the gas maps, m_Sensor is not allocated by any method here. The Sensor property
    ''' indexes it directly with no Try, so reading or writing Sensor(i) raises until a subclass
    ''' creates the array with room for index i.
    ''' </summary>
    Protected m_Sensor() As String
    Public ReadOnly Property SensorCount() As Short
        Get
            Return m_SensorCount
        End Get
    End Property
    Public ReadOnly Property SensorCmdCount() As Short
        Get
            Return m_SensorCmdCount
        End Get
    End Property
    Public ReadOnly Property SensorDataCount() As Short
        Get
            Return m_SensorDataCount
        End Get
    End Property
    ''' <summary>
    ''' Model has no initial value, so it returns Nothing until a subclass assigns m_Model.
    ''' SerialNo, Station and User start as empty strings instead.
    ''' </summary>
    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property
    Property SerialNo() As String
        Get
            Return m_SerialNo
        End Get
        Set(ByVal Value As String)
            m_SerialNo = Value
        End Set
    End Property
    Property Station() As String
        Get
            Return m_Station
        End Get
        Set(ByVal Value As String)
            m_Station = Value
        End Set
    End Property
    Property User() As String
        Get
            Return m_User
        End Get
        Set(ByVal Value As String)
            m_User = Value
        End Set
    End Property
    Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores and returns the given BaseCradle as is, with no check for Nothing.
    ''' </summary>
    Property Cradle() As BaseCradle
        Get
            Return m_DockingModule
        End Get
        Set(ByVal Value As BaseCradle)
            m_DockingModule = Value
        End Set
    End Property
    Property AutoPowerOffTime() As Date
        Get
            Return m_AutoPowerOffTime
        End Get
        Set(ByVal Value As Date)
            m_AutoPowerOffTime = Value
        End Set
    End Property
    Property IsAutoPowerOff() As Boolean
        Get
            Return m_IsAutoPowerOff
        End Get
        Set(ByVal Value As Boolean)
            m_IsAutoPowerOff = Value
        End Set
    End Property
    Property Downloaded() As Boolean
        Get
            Return m_Downloaded
        End Get
        Set(ByVal Value As Boolean)
            m_Downloaded = Value
        End Set
    End Property

    '-----------------------------
    'Calibration and Bump functions
    '-----------------------------

    Property Sensor(ByVal idx As Integer) As String
        Get
            Return m_Sensor(idx)
        End Get
        Set(ByVal Value As String)
            m_Sensor(idx) = Value
        End Set
    End Property

    Protected m_SensorBitNum As Integer

    Property SensorBitNum() As Integer
        Get
            Return m_SensorBitNum
        End Get
        Set(ByVal Value As Integer)
            m_SensorBitNum = Value
        End Set
    End Property

    Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal Value As Boolean)
            m_IsSelected = Value
        End Set
    End Property

    Property Did() As Boolean
        Get
            Return m_did
        End Get
        Set(ByVal Value As Boolean)
            m_did = Value
        End Set
    End Property

    Protected m_AutoBumpProcDone As Boolean     'bump is completed if TRUE
    Protected m_AutoCalProcDone As Boolean      'calibration is completed if TRUE
    Protected m_BumpIsFail As Boolean
    Protected m_CalibrationIsFail As Boolean
    Protected m_BumpToCal As Boolean

    '----------------------------
    'Error Settings 2009.06.25
    '----------------------------
    Protected m_FlowError As Integer
    Protected m_BaseFlow As Integer
    Protected m_BatteryErrorAlkali As Integer
    Protected m_BatteryErrorNiMH As Integer
    Protected m_MaxFlow As Integer

    Property BumpIsFail() As Boolean
        Get
            Return m_BumpIsFail
        End Get
        Set(ByVal Value As Boolean)
            m_BumpIsFail = Value
        End Set
    End Property
    Property AutoBumpProcDone() As Boolean
        Get
            Return m_AutoBumpProcDone
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpProcDone = Value
        End Set
    End Property
    Property AutoCalProcDone() As Boolean
        Get
            Return m_AutoCalProcDone
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalProcDone = Value
        End Set
    End Property
    Property CalibrationIsFail() As Boolean
        Get
            Return m_CalibrationIsFail
        End Get
        Set(ByVal Value As Boolean)
            m_CalibrationIsFail = Value
        End Set
    End Property
    Property BumpToCal() As Boolean
        Get
            Return m_BumpToCal
        End Get
        Set(ByVal Value As Boolean)
            m_BumpToCal = Value
        End Set
    End Property
    ''' <summary>
    ''' FlowUpperLevel reads and writes m_FlowError; no field carries that property's name.
    ''' </summary>
    Property FlowUpperLevel() As Integer
        Get
            Return m_FlowError
        End Get

        Set(ByVal Value As Integer)
            m_FlowError = Value
        End Set
    End Property
    Property BaseFlow() As Integer
        Get
            Return m_BaseFlow
        End Get
        Set(ByVal Value As Integer)
            m_BaseFlow = Value
        End Set
    End Property

    Property BatteryErrorAlkali() As Integer
        Get
            Return m_BatteryErrorAlkali
        End Get

        Set(ByVal Value As Integer)
            m_BatteryErrorAlkali = Value
        End Set
    End Property

    Property BatteryErrorNiMH() As Integer
        Get
            Return m_BatteryErrorNiMH
        End Get

        Set(ByVal Value As Integer)
            m_BatteryErrorNiMH = Value
        End Set
    End Property
    Property MaxFlow() As Integer
        Get
            Return m_MaxFlow
        End Get

        Set(ByVal Value As Integer)
            m_MaxFlow = Value
        End Set
    End Property


    ''' <summary>
    ''' err and ErrDescription are plain public slots with no logic. None of the shown methods sets
    ''' them, so err stays 0 and ErrDescription stays Nothing until someone assigns them.
    ''' </summary>
    Protected m_err As Integer
    Protected m_ErrDescription As String

    ''' <summary>
    ''' These scratch values are exposed through the matching public properties below. None of the
    ''' logic in this class reads or writes them.
    ''' </summary>
    Protected m_booleanTmp As Boolean
    Protected m_booleanTmp2 As Boolean
    Protected m_intTmp As Integer
    Protected m_intTmp2 As Integer
    Protected m_datetimeTmp As DateTime

    Property err() As Integer
        Get
            Return m_err
        End Get
        Set(ByVal Value As Integer)
            m_err = Value
        End Set
    End Property

    Property ErrDescription() As String
        Get
            Return m_ErrDescription
        End Get
        Set(ByVal Value As String)
            m_ErrDescription = Value
        End Set
    End Property
    Property booleanTmp() As Boolean
        Get
            Return m_booleanTmp
        End Get
        Set(ByVal Value As Boolean)
            m_booleanTmp = Value
        End Set
    End Property
    Property booleanTmp2() As Boolean
        Get
            Return m_booleanTmp2
        End Get
        Set(ByVal Value As Boolean)
            m_booleanTmp2 = Value
        End Set
    End Property
    Property intTmp() As Integer
        Get
            Return m_intTmp
        End Get
        Set(ByVal Value As Integer)
            m_intTmp = Value
        End Set
    End Property
    Property intTmp2() As Integer
        Get
            Return m_intTmp2
        End Get
        Set(ByVal Value As Integer)
            m_intTmp2 = Value
        End Set
    End Property
    Property datetimeTmp() As DateTime
        Get
            Return m_datetimeTmp
        End Get
        Set(ByVal Value As DateTime)
            m_datetimeTmp = Value
        End Set
    End Property

    '--------------------------------------
    'code added for data transfer 
    '--------------------------------------

    Protected mCount As Short
    ''' <summary>
    ''' Declared with upper bound 512, so it has 513 elements, indices 0 through 512, each starting
    ''' at DateTime's default value.
    ''' </summary>
    Protected mDates(512) As DateTime
    ''' <summary>
    ''' Each invalid flag starts False and is exposed read-write by a property that drops the m_
    ''' prefix.
    ''' </summary>
    Protected m_invalidHE As Boolean
    Protected m_invalidWB As Boolean
    Protected m_invalidFF As Boolean
    Protected m_invalidLO As Boolean
    Protected m_invalidLB As Boolean
    Protected m_invalidLA As Boolean
    Protected m_invalidFL As Boolean
    Protected m_invalidGN As Boolean
    Protected m_invalidLP As Boolean
    Protected m_invalidLI As Boolean
    Protected m_invalidG1 As Boolean
    Protected m_invalidLJ As Boolean


    ''' <summary>
    ''' Initialised to False explicitly. Unlike the invalid flags, these have no public properties,
    ''' so only subclasses can read or set them.
    ''' </summary>
    Protected NAK_AF As Boolean = False
    Protected NAK_UI As Boolean = False
    Protected NAK_UW As Boolean = False
    Protected NAK_BN As Boolean = False
    Protected NAK_UA As Boolean = False
    Protected NAK_LB As Boolean = False
    Protected NAK_LA As Boolean = False
    Protected NAK_G1 As Boolean = False
    Protected NAK_LJ As Boolean = False

    '----------------------------
    'command responses
    '----------------------------
    Protected m_Point As StructureCommandResponse22
    Protected m_SensorType As StructureCommandResponse26
    Protected m_Ratio As StructureCommandResponse27
    Protected m_FullScale As StructureCommandResponse27
    Protected m_digit As StructureCommandResponse27
    Protected m_unit As StructureCommandResponse28
    Protected m_name As StructureCommandResponse28
    Protected m_station_user As StructureCommandResponse24
    Protected m_ZeroCalibration As StructureCommandResponse1
    Protected m_GasCalibration As StructureCommandResponse1
    Protected m_SerialNumber As StructureCommandResponse3
    Protected m_ManufactureNumber As StructureCommandResponse3
    Protected m_StationID As StructureCommandResponse23
    Protected m_UserID As StructureCommandResponse25
    Protected m_GasCombination As StructureCommandResponse7
    Protected m_DateTime As StructureCommandResponse6
    Protected m_FirstAlarm As StructureCommandResponse2
    Protected m_SecondAlarm As StructureCommandResponse2
    Protected m_STELAlarm As StructureCommandResponse2
    Protected m_TWAAlarm As StructureCommandResponse2
    Protected m_AutoCALDensity As StructureCommandResponse2
    Protected m_FlammableNew As Boolean
    Protected m_FlammablePattern As StructureCommandResponse29
    Protected m_AlarmPattern As StructureCommandResponse4
    Protected m_CalibrationInterval As StructureCommandResponse4
    Protected m_IntervalTrendCycle As StructureCommandResponse4
    Protected m_IDVisibleOnOff As StructureCommandResponse4
    Protected m_CalibrationReminder As StructureCommandResponse4
    Protected m_CalibrationPeriodCheckMethod As StructureCommandResponse4
    Protected m_LaunchBreakOnOff As StructureCommandResponse4
    Protected m_AlarmSilenceOnOff As StructureCommandResponse4
    Protected m_ConfirmationBeep As StructureCommandResponse4
    Protected m_DataLogOverwriteOnOff As StructureCommandResponse4
    Protected m_LCDBacklightTime As StructureCommandResponse4
    Protected m_NowDensityValue As StructureCommandResponse8
    Protected m_RomNumber As StructureCommandResponse9
    Protected m_SUMValue As StructureCommandResponse9
    Protected m_ADValue As StructureCommandResponse10
    Protected m_DataLogClear As StructureCommandResponse11
    Protected m_PowerOff As StructureCommandResponse11
    Protected m_DefaultSet As StructureCommandResponse11
    Protected m_FactorySaveSet As StructureCommandResponse11
    Protected m_FactoryRestore As StructureCommandResponse11
    Protected m_LCDContrast As StructureCommandResponse4
    Protected m_LastCalibration As StructureCommandResponse19
    Protected m_LastBump As StructureCommandResponse19
    Protected m_AllGasData As StructureCommandResponse15
    Protected m_ZeroSuppress As StructureCommandResponse31
    Protected m_ZeroFollower As StructureCommandResponse7
    Protected m_Complete As StructureCommandResponse18
    Protected m_BalvePomp As StructureCommandResponse4
    Protected m_MEZeroSpan As StructureCommandResponse31
    Protected m_OxyAlarmType As StructureCommandResponse4
    Protected m_language As StructureCommandResponse4
    Protected m_AutoZero As StructureCommandResponse4
    Protected m_DemandZeroSpanFCDisp As StructureCommandResponse29
    Protected m_MEDispAliveDisp As StructureCommandResponse29
    Protected m_CatMeEV As StructureCommandResponse29
    Protected m_CatMeH2DA As StructureCommandResponse29
    Protected m_CatMeZeroDA As StructureCommandResponse29
    Protected m_LBMode As StructureCommandResponse29
    Protected m_ConversionOnOff As StructureCommandResponse4
    Protected m_AlrRangeOnOff As StructureCommandResponse29
    Protected m_ppmRange As StructureCommandResponse4
    Protected m_ShDry As StructureCommandResponse4
    Protected m_PasswordOnOff As StructureCommandResponse4
    Protected m_Password As StructureCommandResponse9
    Protected m_IRAutoRange As StructureCommandResponse32
    Protected m_LongName As StructureCommandResponse28
    Protected m_CATAlarm As StructureCommandResponse8
    Protected m_LoggerPointer As StructureCommandResponse33
    Protected m_UserConv As StructureCommandResponse34
    Protected m_PreDefConv As StructureCommandResponse34
    Protected m_ConvInfo As StructureCommandResponse35
    Protected m_ConvCnt As StructureCommandResponse4
    Protected m_PIDtable As StructureCommandResponse36
    Protected m_battery As StructureCommandResponse4
    Protected m_OtherEV As StructureCommandResponse4
    Protected m_LogoDisp As StructureCommandResponse4
    Protected m_LogaRemainDisp As StructureCommandResponse4
    Protected m_AlarmPointDisp As StructureCommandResponse4
    Protected m_GasNameDisp As StructureCommandResponse4
    Protected m_DateTimeDisp As StructureCommandResponse4
    Protected m_UserLogo As StructureCommandResponse9
    Protected m_PressureOffset As StructureCommandResponse12
    Protected m_FlowValueThreshold As StructureCommandResponse21
    Protected m_FlowVolume As StructureCommandResponse21
    Protected m_BumpCond As StructureCommandResponse40
    Protected m_BumpFunc As StructureCommandResponse4
    Protected m_BumpInterval As StructureCommandResponse4
    Protected m_BumpResult As StructureCommandResponse41
    Protected m_catOnOff As Integer

    Property invalidLJ() As Boolean
        Get
            Return m_invalidLJ
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLJ = Value
        End Set
    End Property
    Property invalidG1() As Boolean
        Get
            Return m_invalidG1
        End Get
        Set(ByVal Value As Boolean)
            m_invalidG1 = Value
        End Set
    End Property
    Property invalidLI() As Boolean
        Get
            Return m_invalidLI
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLI = Value
        End Set
    End Property
    Property invalidLP() As Boolean
        Get
            Return m_invalidLP
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLP = Value
        End Set
    End Property


    Property invalidGN() As Boolean
        Get
            Return m_invalidGN
        End Get
        Set(ByVal Value As Boolean)
            m_invalidGN = Value
        End Set
    End Property
    Property invalidFL() As Boolean
        Get
            Return m_invalidFL
        End Get
        Set(ByVal Value As Boolean)
            m_invalidFL = Value
        End Set
    End Property
    Property invalidLA() As Boolean
        Get
            Return m_invalidLA
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLA = Value
        End Set
    End Property
    Property invalidLB() As Boolean
        Get
            Return m_invalidLB
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLB = Value
        End Set
    End Property
    Property invalidLO() As Boolean
        Get
            Return m_invalidLO
        End Get
        Set(ByVal Value As Boolean)
            m_invalidLO = Value
        End Set
    End Property
    Property invalidFF() As Boolean
        Get
            Return m_invalidFF
        End Get
        Set(ByVal Value As Boolean)
            m_invalidFF = Value
        End Set
    End Property

    Property invalidWB() As Boolean
        Get
            Return m_invalidWB
        End Get
        Set(ByVal Value As Boolean)
            m_invalidWB = Value
        End Set
    End Property

    Property invalidHE() As Boolean
        Get
            Return m_invalidHE
        End Get
        Set(ByVal Value As Boolean)
            m_invalidHE = Value
        End Set
    End Property

    ''' <summary>
    ''' Every reply field is published through a ReadOnly property, so callers can read the cached
    ''' replies but only subclasses can replace them. LastBump is the only exception and has a
    ''' setter.
    ''' </summary>
    Public ReadOnly Property Point() As StructureCommandResponse22
        Get
            Return m_Point
        End Get
    End Property
    Public ReadOnly Property SensorType() As StructureCommandResponse26
        Get
            Return m_SensorType
        End Get
    End Property
    Public ReadOnly Property Ratio() As StructureCommandResponse27
        Get
            Return m_Ratio
        End Get
    End Property
    Public ReadOnly Property FullScale() As StructureCommandResponse27
        Get
            Return m_FullScale
        End Get
    End Property
    Public ReadOnly Property Digit() As StructureCommandResponse27
        Get
            Return m_digit
        End Get
    End Property
    Public ReadOnly Property Unit() As StructureCommandResponse28
        Get
            Return m_unit
        End Get
    End Property
    Public ReadOnly Property Name() As StructureCommandResponse28
        Get
            Return m_name
        End Get
    End Property
    Public ReadOnly Property Station_User() As StructureCommandResponse24
        Get
            Return m_station_user
        End Get
    End Property
    Public ReadOnly Property ZeroCalibration() As StructureCommandResponse1
        Get
            Return m_ZeroCalibration
        End Get
    End Property
    Public ReadOnly Property GasCalibration() As StructureCommandResponse1
        Get
            Return m_GasCalibration
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As StructureCommandResponse3
        Get
            Return m_SerialNumber
        End Get
    End Property
    Public ReadOnly Property ManufactureNumber() As StructureCommandResponse3
        Get
            Return m_ManufactureNumber
        End Get
    End Property
    Public ReadOnly Property StationID() As StructureCommandResponse23
        Get
            Return m_StationID
        End Get
    End Property
    Public ReadOnly Property UserID() As StructureCommandResponse25
        Get
            Return m_UserID
        End Get
    End Property
    Public ReadOnly Property GasCombination() As StructureCommandResponse7
        Get
            Return m_GasCombination
        End Get
    End Property
    Public ReadOnly Property DateTime() As StructureCommandResponse6
        Get
            Return m_DateTime
        End Get
    End Property
    Public ReadOnly Property FirstAlarm() As StructureCommandResponse2
        Get
            Return m_FirstAlarm
        End Get
    End Property
    Public ReadOnly Property SecondAlarm() As StructureCommandResponse2
        Get
            Return m_SecondAlarm
        End Get
    End Property
    Public ReadOnly Property STELAlarm() As StructureCommandResponse2
        Get
            Return m_STELAlarm
        End Get
    End Property
    Public ReadOnly Property TWAAlarm() As StructureCommandResponse2
        Get
            Return m_TWAAlarm
        End Get
    End Property
    Public ReadOnly Property AutoCALDensity() As StructureCommandResponse2
        Get
            Return m_AutoCALDensity
        End Get
    End Property
    Public ReadOnly Property FlammableNew() As Boolean
        Get
            Return m_FlammableNew
        End Get
    End Property
    Public ReadOnly Property FlammablePattern() As StructureCommandResponse29
        Get
            Return m_FlammablePattern
        End Get
    End Property
    Public ReadOnly Property AlarmPattern() As StructureCommandResponse4
        Get
            Return m_AlarmPattern
        End Get
    End Property
    Public ReadOnly Property CalibrationInterval() As StructureCommandResponse4
        Get
            Return m_CalibrationInterval
        End Get
    End Property
    Public ReadOnly Property IntervalTrendCycle() As StructureCommandResponse4
        Get
            Return m_IntervalTrendCycle
        End Get
    End Property
    Public ReadOnly Property IDVisibleOnOff() As StructureCommandResponse4
        Get
            Return m_IDVisibleOnOff
        End Get
    End Property
    Public ReadOnly Property CalibrationReminder() As StructureCommandResponse4
        Get
            Return m_CalibrationReminder
        End Get
    End Property
    Public ReadOnly Property CalibrationPeriodCheckMethod() As StructureCommandResponse4
        Get
            Return m_CalibrationPeriodCheckMethod
        End Get
    End Property
    Public ReadOnly Property LaunchBreakOnOff() As StructureCommandResponse4
        Get
            Return m_LaunchBreakOnOff
        End Get
    End Property
    Public ReadOnly Property AlarmSilenceOnOff() As StructureCommandResponse4
        Get
            Return m_AlarmSilenceOnOff
        End Get
    End Property
    Public ReadOnly Property ConfirmationBeep() As StructureCommandResponse4
        Get
            Return m_ConfirmationBeep
        End Get
    End Property
    Public ReadOnly Property DataLogOverwriteOnOff() As StructureCommandResponse4
        Get
            Return m_DataLogOverwriteOnOff
        End Get
    End Property
    Public ReadOnly Property LCDBacklightTime() As StructureCommandResponse4
        Get
            Return m_LCDBacklightTime
        End Get
    End Property
    Public ReadOnly Property NowDensityValue() As StructureCommandResponse8
        Get
            Return m_NowDensityValue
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
    Public ReadOnly Property ADValue() As StructureCommandResponse10
        Get
            Return m_ADValue
        End Get
    End Property
    Public ReadOnly Property DataLogClear() As StructureCommandResponse11
        Get
            Return m_DataLogClear
        End Get
    End Property
    Public ReadOnly Property PowerOff() As StructureCommandResponse11
        Get
            Return m_PowerOff
        End Get
    End Property
    Public ReadOnly Property DefaultSet() As StructureCommandResponse11
        Get
            Return m_DefaultSet
        End Get
    End Property
    Public ReadOnly Property FactorySaveSet() As StructureCommandResponse11
        Get
            Return m_FactorySaveSet
        End Get
    End Property
    Public ReadOnly Property FactoryRestore() As StructureCommandResponse11
        Get
            Return m_FactoryRestore
        End Get
    End Property
    Public ReadOnly Property LCDContrast() As StructureCommandResponse4
        Get
            Return m_LCDContrast
        End Get
    End Property
    Public ReadOnly Property LastCalibration() As StructureCommandResponse19
        Get
            Return m_LastCalibration
        End Get
    End Property
    ''' <summary>
    ''' The only reply property with a setter. Assigning it overwrites m_LastBump directly.
    ''' </summary>
    Property LastBump() As StructureCommandResponse19
        Get
            Return m_LastBump
        End Get
        Set(ByVal Value As StructureCommandResponse19)
            m_LastBump = Value
        End Set
    End Property
    Public ReadOnly Property AllGasData() As StructureCommandResponse15
        Get
            Return m_AllGasData
        End Get
    End Property
    Public ReadOnly Property ZeroSuppress() As StructureCommandResponse31
        Get
            Return m_ZeroSuppress
        End Get
    End Property
    Public ReadOnly Property ZeroFollower() As StructureCommandResponse7
        Get
            Return m_ZeroFollower
        End Get
    End Property
    ''' <summary>
    ''' Check exposes m_Complete; despite the different names, that field is what stands behind it.
    ''' </summary>
    Public ReadOnly Property Check() As StructureCommandResponse18
        Get
            Return m_Complete
        End Get
    End Property
    Public ReadOnly Property BalvePomp() As StructureCommandResponse4
        Get
            Return m_BalvePomp
        End Get
    End Property
    Public ReadOnly Property MEZeroSpan() As StructureCommandResponse31
        Get
            Return m_MEZeroSpan
        End Get
    End Property
    Public ReadOnly Property OxyAlarmType() As StructureCommandResponse4
        Get
            Return m_OxyAlarmType
        End Get
    End Property
    Public ReadOnly Property Language() As StructureCommandResponse4
        Get
            Return m_language
        End Get
    End Property
    Public ReadOnly Property AutoZero() As StructureCommandResponse4
        Get
            Return m_AutoZero
        End Get
    End Property
    Public ReadOnly Property DemandZeroSpanFCDisp() As StructureCommandResponse29
        Get
            Return m_DemandZeroSpanFCDisp
        End Get
    End Property
    Public ReadOnly Property MEDispAliveDisp() As StructureCommandResponse29
        Get
            Return m_MEDispAliveDisp
        End Get
    End Property
    Public ReadOnly Property CatMeEV() As StructureCommandResponse29
        Get
            Return m_CatMeEV
        End Get
    End Property
    Public ReadOnly Property CatMeH2DA() As StructureCommandResponse29
        Get
            Return m_CatMeH2DA
        End Get
    End Property
    Public ReadOnly Property CatMeZeroDA() As StructureCommandResponse29
        Get
            Return m_CatMeZeroDA
        End Get
    End Property
    Public ReadOnly Property LBMode() As StructureCommandResponse29
        Get
            Return m_LBMode
        End Get
    End Property
    Public ReadOnly Property ConversionOnOff() As StructureCommandResponse4
        Get
            Return m_ConversionOnOff
        End Get
    End Property
    Public ReadOnly Property AlrRangeOnOff() As StructureCommandResponse29
        Get
            Return m_AlrRangeOnOff
        End Get
    End Property
    Public ReadOnly Property ppmRange() As StructureCommandResponse4
        Get
            Return m_ppmRange
        End Get
    End Property
    Public ReadOnly Property ShDry() As StructureCommandResponse4
        Get
            Return m_ShDry
        End Get
    End Property
    Public ReadOnly Property PasswordOnOff() As StructureCommandResponse4
        Get
            Return m_PasswordOnOff
        End Get
    End Property
    Public ReadOnly Property Password() As StructureCommandResponse9
        Get
            Return m_Password
        End Get
    End Property
    Public ReadOnly Property IRAutoRange() As StructureCommandResponse32
        Get
            Return m_IRAutoRange
        End Get
    End Property
    Public ReadOnly Property LongName() As StructureCommandResponse28
        Get
            Return m_LongName
        End Get
    End Property
    Public ReadOnly Property CATAlarm() As StructureCommandResponse8
        Get
            Return m_CATAlarm
        End Get
    End Property
    Public ReadOnly Property LoggerPointer() As StructureCommandResponse33
        Get
            Return m_LoggerPointer
        End Get
    End Property
    Public ReadOnly Property UserConv() As StructureCommandResponse34
        Get
            Return m_UserConv
        End Get
    End Property
    Public ReadOnly Property PreDefConv() As StructureCommandResponse34
        Get
            Return m_PreDefConv
        End Get
    End Property
    Public ReadOnly Property ConvInfo() As StructureCommandResponse35
        Get
            Return m_ConvInfo
        End Get
    End Property
    Public ReadOnly Property ConvCnt() As StructureCommandResponse4
        Get
            Return m_ConvCnt
        End Get
    End Property
    Public ReadOnly Property PIDtable() As StructureCommandResponse36
        Get
            Return m_PIDtable
        End Get
    End Property
    Public ReadOnly Property Battery() As StructureCommandResponse4
        Get
            Return m_battery
        End Get
    End Property
    Public ReadOnly Property OtherEV() As StructureCommandResponse4
        Get
            Return m_OtherEV
        End Get
    End Property
    Public ReadOnly Property LogoDisp() As StructureCommandResponse4
        Get
            Return m_LogoDisp
        End Get
    End Property
    Public ReadOnly Property LogaRemainDisp() As StructureCommandResponse4
        Get
            Return m_LogaRemainDisp
        End Get
    End Property
    Public ReadOnly Property AlarmPointDisp() As StructureCommandResponse4
        Get
            Return m_AlarmPointDisp
        End Get
    End Property
    Public ReadOnly Property GasNameDisp() As StructureCommandResponse4
        Get
            Return m_GasNameDisp
        End Get
    End Property
    Public ReadOnly Property DateTimeDisp() As StructureCommandResponse4
        Get
            Return m_DateTimeDisp
        End Get
    End Property
    Public ReadOnly Property UserLogo() As StructureCommandResponse9
        Get
            Return m_UserLogo
        End Get
    End Property
    Public ReadOnly Property PressureOffset() As StructureCommandResponse12
        Get
            Return m_PressureOffset
        End Get
    End Property
    Public ReadOnly Property FlowValueThreshold() As StructureCommandResponse21
        Get
            Return m_FlowValueThreshold
        End Get
    End Property
    Public ReadOnly Property FlowVolume() As StructureCommandResponse21
        Get
            Return m_FlowVolume
        End Get
    End Property
    Public ReadOnly Property BumpCond() As StructureCommandResponse40
        Get
            Return m_BumpCond
        End Get
    End Property
    Public ReadOnly Property BumpFunc() As StructureCommandResponse4
        Get
            Return m_BumpFunc
        End Get
    End Property
    Public ReadOnly Property BumpInterval() As StructureCommandResponse4
        Get
            Return m_BumpInterval
        End Get
    End Property
    Public ReadOnly Property BumpResult() As StructureCommandResponse41
        Get
            Return m_BumpResult
        End Get
    End Property
    Public ReadOnly Property catOnOff() As Integer
        Get
            Return m_catOnOff
        End Get
    End Property

    ''' <summary>
    ''' Splits a yyMMddHHmmss string into six two-character fields and puts 20 in front of the year,
    ''' so only years 2000 through 2099 can result. Characters after the twelfth are ignored.
    ''' </summary>
    Public Function yyMMddHHmmss2DateTime(ByVal dateTimeStr As String) As DateTime
        Try
            Dim yyyy As String = "20" & dateTimeStr.Substring(0, 2)
            Dim MM As String = dateTimeStr.Substring(2, 2)
            Dim dd As String = dateTimeStr.Substring(4, 2)
            Dim HH As String = dateTimeStr.Substring(6, 2)
            Dim nn As String = dateTimeStr.Substring(8, 2)
            Dim ss As String = dateTimeStr.Substring(10, 2)
            ' The string parts reach the DateTime constructor through implicit conversion to
            ' Integer. A Nothing or short string, a non-numeric field, or an impossible value such
            ' as month 13 raises inside the Try.
            Return New DateTime(yyyy, MM, dd, HH, nn, ss)
        Catch ex As Exception
            ' Every failure returns this fixed 1900 value. Since a successful parse always lands
            ' in 2000 or later, callers can tell the two apart.
            Return New DateTime(1900, 1, 1)
        End Try
    End Function

    ''' <summary>
    ''' Decodes six consecutive binary bytes starting at st as year, month, day, hour, minute and
    ''' second. It joins them into a date string and parses that with CDate, which follows the
    ''' current culture's date rules. An index past the end of vData, or a byte combination CDate
    ''' rejects (month byte 0, for instance), returns the same 1900 fallback as
    ''' yyMMddHHmmss2DateTime.
    ''' </summary>
    Public Function logDate(ByVal vData() As Byte, _
                            ByVal st As Integer) As DateTime
        Try
            ' Only the year is padded, because "20" followed by an unpadded "5" would read as year
            ' 205. Right keeps the last two digits, so byte 123 becomes "0123", then "23", then
            ' "2023".
            Dim yy As String = "20" & Right("0" & vData(st), 2)
            ' The other fields stay as plain decimal text with no padding; for example, byte 3
            ' becomes "3", which CDate accepts.
            Dim mm As String = vData(st + 1)
            Dim dd As String = vData(st + 2)
            Dim HH As String = vData(st + 3)
            Dim nn As String = vData(st + 4)
            Dim ss As String = vData(st + 5)
            Return CDate(yy & "/" & mm & "/" & dd & " " & HH & ":" & nn & ":" & ss)
        Catch ex As Exception
            Return New DateTime(1900, 1, 1)
        End Try
    End Function

    ''' <summary>
    ''' Builds one character per byte through Chr for the ln bytes starting at st, with each zero
    ''' byte written as a space. The result therefore always has exactly ln characters; for example,
    ''' bytes &amp;H41 &amp;H42 0 with ln 3 give "AB ". An ln of 0 or less gives an empty string.
    ''' There is no Try, so an index beyond vData raises to the caller.
    ''' </summary>
    Public Function logStr(ByVal vData() As Byte, _
                           ByVal st As Integer, _
                           ByVal ln As Integer) As String
        Dim idx As Integer
        logStr = ""
        For idx = st To st + ln - 1
            If vData(idx) = 0 Then
                logStr &= " "
            Else
                logStr &= Chr(vData(idx))
            End If
        Next
    End Function

    ''' <summary>
    ''' Classifies a two-byte concentration field by its marker pair. DD DD, FE FE and FF FF map to
    ''' three enumGasEvent constants, and any other pair returns 0, including mixed ones such as DD
    ''' FE. FF FF is the erased-flash pattern that BLANK also tests for.
    ''' </summary>
    Public Function isConcentration(ByVal v1 As Byte, ByVal v2 As Byte) As Integer
        isConcentration = 0
        If v1 = &HDD And v2 = &HDD Then
            isConcentration = enumGasEventNODATA
        ElseIf v1 = &HFE And v2 = &HFE Then
            isConcentration = enumGasEventIMPOSSIBLE
        ElseIf v1 = &HFF And v2 = &HFF Then
            isConcentration = enumGasEventNONE
        End If
    End Function

    ''' <summary>
    ''' Creates the file at FilePath, truncating any existing one, and fills it with FileSize bytes
    ''' of 0xFF. To getAlarmSp and getAdderss the result reads as wholly erased flash. A FileSize of
    ''' 0 gives an empty file.
    ''' </summary>
    Public Sub InitializeBinary(ByVal FilePath As String, ByVal FileSize As Integer)
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(FilePath, FileMode.Create)
            Dim w As BinaryWriter = New BinaryWriter(fs, System.Text.Encoding.ASCII)

            Dim s As String = "".PadLeft(FileSize, Chr(255))
            ' Code page 28591 (ISO-8859-1) maps character 255 to the single byte 0xFF; ASCII would
            ' turn it into a question mark. The writer's own ASCII setting does not apply because
            ' a byte array is written.
            Dim byteData() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(s)

            w.Write(byteData)
            ' Closing the writer flushes it and also closes fs. The Finally block still closes fs
            ' when an exception skips this line.
            w.Close()
        Catch ex As Exception
            ' The exception is only logged with its stack trace and is not rethrown. A negative
            ' FileSize rejected by PadLeft, or an unwritable path, therefore leaves the caller
            ' with no sign of failure.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.StackTrace)
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the used span of the alarm-head region from the marker at the heads of its first and
    ''' last sectors. It returns the start offset in sp, an end sector in eSec and a case code 0 to
    ''' 3 in rec_type. The file is opened read-only, and opened a second time only for the case 1
    ''' scan.
    ''' </summary>
    Public Sub getAlarmSp(ByVal fpath As String, _
                          ByRef sp As Long, _
                          ByRef eSec As Long, _
                          ByRef rec_type As Integer)

        Dim fno As Integer
        Dim sEd() As Byte
        Dim eEd() As Byte
        Dim ln As Integer = 4
        'イベントレイアウト変更によるイレギュラーに対応
        Dim ck As Byte

        fno = FreeFile()
        FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

        ' Reads the 4-byte head of the first sector and of the sector starting at
        ' AlarmHeadSectorEp. Only bytes 0 and 1 of each are tested for the marker.
        sEd = getFlashDump(fno, AlarmHeadSectorSp, ln)
        eEd = getFlashDump(fno, AlarmHeadSectorEp, ln)
        FileClose(fno)

        ' ck becomes a two-bit code: 1 if the first sector starts with EE EE, 2 if the last one
        ' does, 3 if both do. For example, a first head of EE EE 01 00 and a last head of FF FF FF
        ' FF give 1, which leads to the scan for the end.
        ck = 0
        If sEd(0) = &HEE And sEd(1) = &HEE Then
            ck += 1
        End If
        If eEd(0) = &HEE And eEd(1) = &HEE Then
            ck += 2
        End If

        Select Case ck
            ' With no marker at either end, sp and eSec both stay on the first sector.
            Case 0
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp
                rec_type = 0
                Exit Sub
            ' Marker only at the start: records run from the first sector, and the scan below
            ' finds eSec.
            Case 1
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp

                'FIND END SCTOR
                fno = FreeFile()
                FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
                ' Steps one sector at a time from the first sector. It stops at the first sector
                ' whose four leading bytes all equal BLANK, so eSec ends on that blank sector, not
                ' on the last written one. With no blank sector it stops at AlarmHeadSectorEp.
                Do
                    ' The loop tests after each step, so eSec always moves at least one sector and
                    ' the first sector is never tested for blankness. With Sp 0, Sz &H1000 and the
                    ' third sector blank, eSec goes to &H1000, then &H2000, and stops there.
                    eSec += AlarmHeadSectorSz
                    eEd = getFlashDump(fno, eSec, ln)
                Loop Until (eEd(0) = BLANK And eEd(1) = BLANK And eEd(2) = BLANK And eEd(3) = BLANK) Or eSec >= AlarmHeadSectorEp
                FileClose(fno)

                ' sp stays on the first sector in this case, and rec_type 1 tells the caller that
                ' eSec came from the scan.
                rec_type = 1
                Exit Sub
            ' Marker only in the last sector. sp skips the first sector, and eSec is set to the
            ' last sector's start without any scan.
            Case 2
                sp = AlarmHeadSectorSp + AlarmHeadSectorSz
                eSec = AlarmHeadSectorEp
                rec_type = 2
                Exit Sub
            ' Markers at both ends. sp and eSec are set exactly as in case 0, so only rec_type 3
            ' tells the two cases apart.
            Case 3
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp
                rec_type = 3
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Finds, in the interval region, the marker offset to start reading from (sp), the last
    ''' position to read (eSec) and a case code (rec_type) that NextOne uses to decide whether to
    ''' wrap. Two sector scans over the 4-byte heads set the bounds: one runs downward to the
    ''' highest non-blank sector, the other upward to the lowest blank sector. search_EEEE then
    ''' looks byte by byte between those bounds.
    ''' </summary>
    Public Sub getAdderss(ByVal fpath As String, _
                          ByRef sp As Integer, _
                          ByRef eSec As Integer, _
                          ByRef rec_type As Integer)

        Dim fno As Integer
        Dim eEd() As Byte
        Dim ln As Integer = 4
        Dim adr As Integer
        Dim next_blank As Integer
        Dim ec As Integer
        Dim sz As Integer
        Dim st As Integer
        Dim ep As Integer
        Dim ofst As Integer


        fno = FreeFile()
        FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

        'get last EEEE sector.
        st = IntervalSectorEp
        ep = IntervalSectorSp
        ' A negative stride makes the For run from Ep down to Sp. If every sector is blank, the
        ' loop ends with adr one stride below Sp, and that value becomes next_blank.
        ofst = -1 * IntervalSectorSz
        For adr = st To ep Step ofst
            eEd = getFlashDump(fno, adr, ln)
            ' A sector counts as blank when its first four bytes are FF; bytes after the head are
            ' not examined.
            If eEd(0) = BLANK And eEd(1) = BLANK And eEd(2) = BLANK And eEd(3) = BLANK Then
                Continue For
            Else
                Exit For
            End If
        Next

        ' next_blank holds the start of the highest non-blank sector, or Sp - Sz when all sectors
        ' are blank. next_blank + Sz - 1 below is therefore the last byte of the highest written
        ' sector.
        next_blank = adr

        'get first black sector
        st = IntervalSectorSp
        ec = IntervalSectorEp
        sz = IntervalSectorSz
        ' adr stops on the lowest blank sector. If no sector is blank, this loop ends one stride
        ' past Ep, which the first If below reads as a full region.
        For adr = st To ec Step sz
            eEd = getFlashDump(fno, adr, ln)
            If eEd(0) = BLANK And eEd(1) = BLANK And eEd(2) = BLANK And eEd(3) = BLANK Then
                Exit For
            Else
                Continue For
            End If
        Next

        ' Full region: sp is -1, and neither eSec nor rec_type is assigned, so the caller's ByRef
        ' variables keep whatever values they held before.
        If adr > IntervalSectorEp Then
            'full
            sp = -1
        ElseIf adr <> IntervalSectorEp Then
            'last EEEE not found in this block. searching next block.
            sp = search_EEEE(fno, _
                             adr + IntervalSectorSz, _
                             next_blank + IntervalSectorSz - 1)
            ' The search covered only the sectors above the lowest blank one, up to the end of the
            ' highest written one. Example with Sp 0, Sz &H1000, Ep &H3000 and only sectors 0 and
            ' &H1000 written: adr is &H2000 and next_blank is &H1000. The range &H3000 to &H1FFF
            ' is empty, so search_EEEE returns -1 at once.
            If sp = -1 Then
                'last EEEE not found in this block.

                If adr <> IntervalSectorSp Then
                    'searching from first block.
                    sp = search_EEEE(fno, _
                                     IntervalSectorSp, _
                                     IntervalSectorSp + IntervalSectorSz - 1)
                    If sp = -1 Then
                        'last EEEE was not found.
                        sp = IntervalSectorSp
                    End If
                    ' Continuing that example: adr is not Sp, so sector 0 alone is searched. sp
                    ' becomes the marker found there, or 0 if there is none, and eSec becomes
                    ' &H1000, the sector just below the blank one.
                    eSec = adr - IntervalSectorSz
                    rec_type = 1
                Else
                    ' First sector blank and no marker above it. This includes a wholly blank
                    ' region, where next_blank sits below Sp and the search range is empty. sp and
                    ' eSec both point at the first sector.
                    sp = IntervalSectorSp
                    eSec = IntervalSectorSp
                    rec_type = 0
                End If
            Else
                ' A marker was found above the blank gap. When the gap starts at the very first
                ' sector, the data runs from sp to the region's last byte, so eSec is Ep + Sz - 1:
                ' a byte offset, not a sector start.
                If adr = IntervalSectorSp Then
                    rec_type = 2
                    eSec = IntervalSectorEp + IntervalSectorSz - 1
                Else
                    '回り続けている場合
                    rec_type = 3
                    ' Otherwise the written data wraps: reading runs from sp up to Ep and then
                    ' resumes at Sp through eSec, the sector just below the lowest blank one. For
                    ' example, with only sector &H1000 blank and a marker in sector &H2000 or
                    ' &H3000, eSec is 0.
                    eSec = adr - IntervalSectorSz
                End If
            End If
        Else
            ' Only the last sector is blank, so the search runs from the first sector through the
            ' end of the highest written sector. A miss sets sp to IntervalSectorSp.
            sp = search_EEEE(fno, _
                            IntervalSectorSp, _
                            next_blank + IntervalSectorSz - 1)
            If sp = -1 Then sp = IntervalSectorSp
            ' Here adr is Ep, so eSec is the sector just before it, the highest one written.
            eSec = adr - IntervalSectorSz
            rec_type = 1
        End If

        FileClose(fno)
    End Sub
    '-------------------------------------------------
    Public Function search_EEEE(ByVal fno As Integer, _
                                ByVal address As Integer, _
                                ByVal ed As Integer) As Integer
        ' Scans byte offsets address through ed for two consecutive 0xEE bytes where the byte four
        ' positions after the first EE is 0x00 or 0x40. It returns the 0-based offset of the first
        ' EE, or -1 if no such pair exists. An ed below address gives an empty loop and -1.
        Dim adr As Integer
        Dim ck As Integer
        Dim data As Byte
        Dim buf(3) As Byte

        ' The loop counter is a 1-based FileGet position, so offset n is read at position n + 1.
        ' For a pair that ends at ed, buf reads up to three bytes past ed.
        For adr = address + 1 To ed + 1

            FileGet(fno, data, adr)

            If data = &HEE Then

                ' ck acts as a small state: 0 means no EE pending, 1 means one EE just seen, 2
                ' means a match. A second EE whose check fails resets ck to 0 rather than 1, so in
                ' EE EE EE the third EE starts a new pair instead of pairing with the second.
                If ck = 0 Then
                    ck = 1
                    Continue For
                Else

                    For i = 0 To 3
                        FileGet(fno, buf(i), adr + i)
                    Next

                    If buf(3) = &H0 Then
                        ck = 2
                        ' This Exit For leaves the outer byte loop, because the inner For i loop
                        ' has already finished, so adr still holds the position of the second EE.
                        Exit For
                    ElseIf buf(3) = &H40 Then
                        ck = 2
                        Exit For
                    Else
                        ck = 0
                    End If

                End If

            Else
                ck = 0
            End If

        Next

        If ck = 2 Then
            ' adr is the 1-based position of the second EE, so adr - 2 is the 0-based offset of
            ' the first. Example: EE bytes at offsets 100 and 101 sit at positions 101 and 102;
            ' the match stops at 102 and returns 100.
            search_EEEE = adr - 2
        Else
            search_EEEE = -1
        End If
    End Function

    '-------------------------------------------------
    Public Function getFlashDump(ByVal fno As Integer, _
                                 ByVal address As Long, _
                                 ByVal bytes As Integer) As Byte()
        ' Returns the bytes consecutive bytes that start at 0-based offset address of open file
        ' fno, reading one byte per FileGet at 1-based position address + i. A bytes value of 0
        ' yields an empty array.
        Dim data(bytes - 1) As Byte

        For i As Integer = 1 To bytes
            FileGet(fno, data(i - 1), address + i)
        Next
        Return data
    End Function
    '-------------------------------------------------

    Public Function NextOne(ByRef rec_type As Integer, _
                            ByVal fno As Integer, _
                            ByVal eSec As Long, _
                            ByRef adr As Long, _
                            ByRef st As Integer, _
                            ByRef stp As Integer, _
                            ByRef bt() As Byte) As Boolean
        ' Moves adr to the next interval sector, reads stp bytes there into bt, and returns False
        ' once the region is done or the new sector starts with FF FF. rec_type 3 marks wrapped
        ' data: adr climbs to Ep, then jumps back to Sp, and rec_type becomes -1. Later calls then
        ' take the first branch and stop after passing eSec. stp must be at least 2, because bt(0)
        ' and bt(1) are tested.
        NextOne = True

        If rec_type <> 3 Then
            'EEEE is last, then searching recursively.
            If adr <= eSec Then
                ' The step is taken whenever adr is at or below eSec. With eSec &H1000 and Sz
                ' &H1000, adr goes from 0 to &H1000, then to &H2000, and the call after that
                ' returns False.
                adr += +IntervalSectorSz
            Else
                NextOne = False
            End If

        Else
            'Last EEEE exist in blocks. when overtaken last block, searching recursively from first block.
            If adr < IntervalSectorEp Then
                adr += +IntervalSectorSz
            ElseIf adr = IntervalSectorEp Then
                ' Wrap point: the sector after Ep is Sp. rec_type is ByRef, so setting it to -1
                ' also changes the caller's variable and switches later calls to the eSec-bounded
                ' branch.
                adr = IntervalSectorSp
                rec_type = -1
            End If
        End If

        ' st is handed back as 0 on every call, whichever branch ran.
        st = 0

        ' The sector is read even when NextOne is already False, so bt always holds the bytes at
        ' the final adr.
        bt = getFlashDump(fno, adr, stp)
        ' FF FF at the head is erased flash (see BLANK), which ends the walk.
        If bt(0) = 255 And bt(1) = 255 Then
            NextOne = False
        Else

        End If

    End Function

    '----------------------------
    'device commands
    '----------------------------
    Public MustOverride Function GasPointRead() As Integer
    Public MustOverride Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasSensorTypeRead() As Integer
    Public MustOverride Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasRatioRead() As Integer
    Public MustOverride Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasFullScaleRead() As Integer
    Public MustOverride Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasDigitRead() As Integer
    Public MustOverride Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasUnitRead() As Integer
    Public MustOverride Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasNameRead() As Integer
    Public MustOverride Function GasNameWrite(ByVal sensorValue() As String) As Integer
    Public MustOverride Function Station_UserRead() As Integer
    Public MustOverride Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
    Public MustOverride Function ZeroCalibrationRead() As Integer
    Public MustOverride Function ZeroCalibrationWrite() As Integer
    Public MustOverride Function ZeroCalibrationCheck() As Integer
    Public MustOverride Function GasCalibrationRead() As Integer
    Public MustOverride Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
    Public MustOverride Function GasCalibrationCheck() As Integer
    Public MustOverride Function SerialNumberRead() As Integer
    Public MustOverride Function SerialNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function ManufactureNumberRead() As Integer
    Public MustOverride Function ManufactureNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function StationIDRead() As Integer
    Public MustOverride Function StationIDWrite(ByVal lst() As String) As Integer
    Public MustOverride Function UserIDRead() As Integer
    Public MustOverride Function UserIDWrite(ByVal uid() As String) As Integer
    Public MustOverride Function GasCombinationRead() As Integer
    Public MustOverride Function GasCombinationWrite(ByVal lst() As Integer) As Integer
    Public MustOverride Function DateTimeRead() As Integer
    Public MustOverride Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
    Public MustOverride Function FirstAlarmRead() As Integer
    Public MustOverride Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function SecondAlarmRead() As Integer
    Public MustOverride Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function STELAlarmRead() As Integer
    Public MustOverride Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function TWAAlarmRead() As Integer
    Public MustOverride Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function AutoCALDensityRead() As Integer
    Public MustOverride Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function FlammablePatternRead() As Integer
    Public MustOverride Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    Public MustOverride Function AlarmPatternRead() As Integer
    Public MustOverride Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function CalibrationIntervalRead() As Integer
    Public MustOverride Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
    Public MustOverride Function IntervalTrendCycleRead() As Integer
    Public MustOverride Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
    Public MustOverride Function IDVisibleOnOffRead() As Integer
    Public MustOverride Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function CalibrationReminderRead() As Integer
    Public MustOverride Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodRead() As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
    Public MustOverride Function LaunchBreakOnOffRead() As Integer
    Public MustOverride Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function AlarmSilenceOnOffRead() As Integer
    Public MustOverride Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function ConfirmationBeepRead() As Integer
    Public MustOverride Function ConfirmationBeepWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function DataLogOverwriteOnOffRead() As Integer
    Public MustOverride Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function LCDBacklightTimeRead() As Integer
    Public MustOverride Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
    Public MustOverride Function NowDensityValueRead() As Integer
    Public MustOverride Function RomNumberRead() As Integer
    Public MustOverride Function SUMValueRead() As Integer
    Public MustOverride Function ADValueRead() As Integer
    Public MustOverride Function SubADValueRead() As Integer
    Public MustOverride Function EEPROMWrite() As Integer
    Public MustOverride Function DataLogClearExec() As Integer
    Public MustOverride Function DataLogClearRead() As Integer
    Public MustOverride Function DataLogClearWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function PowerOffWrite() As Integer
    Public MustOverride Function FlashMemoryDumpRead(ByVal filename As String) As Integer
    Public MustOverride Function DefaultSetWrite() As Integer
    Public MustOverride Function FactorySaveSetWrite() As Integer
    Public MustOverride Function FactoryRestoreWrite() As Integer
    Public MustOverride Function LCDContrastRead() As Integer
    Public MustOverride Function LCDContrastWrite(ByVal contrast As Integer) As Integer
    Public MustOverride Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasCalibrationCheck2() As Integer
    Public MustOverride Function LastCalibrationRead() As Integer
    ''' <summary>
    ''' These Subs take the OleDbCon to use from the caller, because this class holds no connection
    ''' of its own.
    ''' </summary>
    Public MustOverride Sub InsertLastCalHist(ByVal logOleDB As General.OleDbCon)
    Public MustOverride Sub UpdatePortCal(ByVal logOleDB As General.OleDbCon)
    Public MustOverride Function LastBumpRead() As Integer
    Public MustOverride Sub UpdatePortBump(ByVal logOleDB As General.OleDbCon)
    Public MustOverride Function AllGasDataRead() As Integer
    Public MustOverride Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
    Public MustOverride Function ZeroSuppressRead() As Integer
    Public MustOverride Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function ZeroFollowerRead() As Integer
    Public MustOverride Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
    ''' <summary>
    ''' The only Function here that returns Boolean rather than an Integer.
    ''' </summary>
    Public MustOverride Function CheckComplete(ByVal cmd As String) As Boolean
    ''' <summary>
    ''' Friend limits this member to code in the same assembly, unlike the Public commands.
    ''' </summary>
    Friend MustOverride Function RefreshDisplay(ByVal dat As String) As Integer
    Public MustOverride Function BalvePompRead() As Integer
    Public MustOverride Function BalvePompWrite(ByVal value As Integer) As Integer
    Public MustOverride Function MEZeroSpanRead() As Integer
    Public MustOverride Function OxyAlarmTypeRead() As Integer
    Public MustOverride Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
    Public MustOverride Function LanguageRead() As Integer
    Public MustOverride Function LanguageWrite(ByVal language As Integer) As Integer
    Public MustOverride Function AutoZeroRead() As Integer
    Public MustOverride Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
    Public MustOverride Function DemandZeroSpanFCDispRead() As Integer
    Public MustOverride Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
    Public MustOverride Function MEDispAliveDispRead() As Integer
    Public MustOverride Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
    Public MustOverride Function CatMeEVRead() As Integer
    Public MustOverride Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer
    Public MustOverride Function CatMeH2DARead() As Integer
    Public MustOverride Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer
    Public MustOverride Function CatMeZeroDARead() As Integer
    Public MustOverride Function LBModeRead() As Integer
    Public MustOverride Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
    Public MustOverride Function ConversionOnOffRead() As Integer
    Public MustOverride Function ConversionOnOffWrite(ByVal OnOff As Integer) As Integer
    Public MustOverride Function AlrRangeOnOffRead() As Integer
    Public MustOverride Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
    Public MustOverride Function ppmRangeRead() As Integer
    Public MustOverride Function ppmRangeWrite(ByVal isppm As Integer) As Integer
    Public MustOverride Function ShDryRead() As Integer
    Public MustOverride Function ShDryWrite(ByVal isDry As Integer) As Integer
    Public MustOverride Function PasswordOnOffRead() As Integer
    Public MustOverride Function PasswordOnOffWrite(ByVal OnOff As Integer) As Integer
    Public MustOverride Function PasswordRead() As Integer
    Public MustOverride Function PasswordWrite(ByVal data As String) As Integer
    Public MustOverride Function IRAutoRangeRead() As Integer
    Public MustOverride Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
    Public MustOverride Function LongNameRead(ByVal typ As Integer) As Integer
    Public MustOverride Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
    Public MustOverride Function CATAlarmRead() As Integer
    Public MustOverride Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function LoggerPointerRead() As Integer
    Public MustOverride Function UserConvRead(ByVal No As Integer) As Integer
    Public MustOverride Function UserConvWrite(ByVal No As Integer, ByVal sname As String, ByVal lname As String, ByVal factor As Single) As Integer
    Public MustOverride Function PreDefConvRead(ByVal No As Integer) As Integer
    Public MustOverride Function PreDefConvWrite(ByVal No As Integer, ByVal sname As String, ByVal lname As String, ByVal factor As Single) As Integer
    Public MustOverride Function ConvInfoRead(ByVal No As Integer) As Integer
    Public MustOverride Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal [type] As Integer) As Integer
    Public MustOverride Function ConvCntRead() As Integer
    Public MustOverride Function ConvCntWrite(ByVal cnt As Integer) As Integer
    Public MustOverride Function PIDNameRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDNameWrite(ByVal No As Integer, ByVal sname As String, ByVal lname As String) As Integer
    Public MustOverride Function PIDHighRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    Public MustOverride Function PIDLowRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    Public MustOverride Function SubBoardWrite() As Integer
    Public MustOverride Function BatteryRead() As Integer
    Public MustOverride Function BatteryWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function OtherEVRead() As Integer
    Public MustOverride Function OtherEVWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LogoDispRead() As Integer
    Public MustOverride Function LogoDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LogaRemainDispRead() As Integer
    Public MustOverride Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function AlarmPointDispRead() As Integer
    Public MustOverride Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function GasNameDispRead() As Integer
    Public MustOverride Function GasNameDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function DateTimeDispRead() As Integer
    Public MustOverride Function DateTimeDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function UserLogoRead() As Integer
    Public MustOverride Function UserLogoWrite(ByVal data As String) As Integer
    Public MustOverride Function FlowValueThresholdRead() As Integer
    Public MustOverride Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
    Public MustOverride Function FlowVolumeRead() As Integer
    Public MustOverride Function BumpFuncRead() As Integer
    Public MustOverride Function BumpIntervalRead() As Integer
    Public MustOverride Function BumpExec() As Integer
    Public MustOverride Function catOnOffRead() As Integer
    Public MustOverride Function catOnOffWrite(ByVal data1 As Integer) As Integer
    ''' <summary>
    ''' Several of these Friend members take a cradle string and a calDatePc DateTime as a pair, and
    ''' the history inserters also take the OleDbCon. These values therefore travel with each call
    ''' rather than being stored in fields here.
    ''' </summary>
    Friend MustOverride Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As DateTime) As Integer
    Friend MustOverride Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
    Friend MustOverride Sub MakeCalErrHeader(ByVal dates As DateTime)
    Friend MustOverride Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
    Friend MustOverride Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
    Friend MustOverride Sub setHistBuffer(ByVal dates As DateTime)
    Friend MustOverride Sub setHeaderBuffer()
    Friend MustOverride Function DownloadLogs() As Integer
    Friend MustOverride Function getAllParameter() As Integer
    Friend MustOverride Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As DateTime) As Integer

    'ログ操作用サブルーチン郡
    Friend MustOverride Sub Prepare_read()


End Class
