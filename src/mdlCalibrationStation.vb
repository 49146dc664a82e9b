''' <summary>
''' Starts the application and holds the constants, shared globals and helpers that the rest of the
''' program reads. Main first makes sure only one instance runs. It then reads the command-line
''' switches, opens the log and brings the system database and the log database up to the expected
''' schema. After that it runs the one-time update script through updateMaster, builds g_Cradles and
''' shows the main form modally. getGasGroup sorts the docked devices that wait for calibration or a
''' bump test into gas groups in dtbGasGroup, and setSolenoidGas then turns that table into
''' dtbSolenoidAndGas, so setSolenoidGas must run after getGasGroup. isSTD, IsSameGas and isEnableHC
''' decide how each sensor port joins a group, and the last functions convert numbers using the
''' decimal symbol stored in the user's regional settings.
''' </summary>
Public Module mdlCalibrationStation

    '---------------------------------------------------------------------------------------------
    '模块定号
    '---------------------------------------------------------------------------------------------
    '语言
    Friend curCul As String

    '部品番号
    Friend Const PNO As String = "06890"
    '部品名称
    Friend Const PNAME As String = "SDM-E2"
    'VID_PID(SDM-E2)
    Friend Const VIDPID_E2 As String = "\VID_23B1&PID_0002\"
    'VID_PID(SDM-2012)
    Friend Const VIDPID_2012 As String = "\dummy2012\"
    'VID_PID(SDM-2009)
    Friend Const VIDPID_2009 As String = "\dummy2009\"
    'VID_PID(SDM-CX2)
    Friend Const VIDPID_CX2 As String = "\dummyCX2\"
    'VID_PID(03-Series)
    Friend Const VIDPID_03 As String = "\dummy03\"

    ' File Name
    Friend Const COMMON_FILE_NAME As String = "SDM"
    ''' <summary>
    ''' Main joins this name to the startup folder to build g_Setting. ReadSetting must return 0 for
    ''' startup to go on; any other result shows an error box and ends Main.
    ''' </summary>
    Friend Const INITIAL_FILE_NAME As String = "SDM-E2.ini"
    Friend Const HELP_FILE_NAME As String = "SDM.hlp"
    ''' <summary>
    ''' updateMaster returns at once when no file of this name is in the startup folder. When the
    ''' file is there, each of its sections runs at most once per database, as described at
    ''' updateMaster.
    ''' </summary>
    Friend Const UPDATE_FILE_NAME As String = "SDM.upd"
    ' Database Password
    Friend Const MDB_PASSWORD As String = "<MDB_PASSWORD>"
    ' Login Password
    Friend Const MAKER_PASSWORD As String = "<MAKER_PASSWORD>"
    Friend Const USER_PASSWORD As String = "<USER_PASSWORD>"

    ' Form Size
    Friend Const DEFAULT_FORM_WIDTH1 As Integer = 800
    Friend Const DEFAULT_FORM_HEIGHT1 As Integer = 600
    Friend Const DEFAULT_FORM_WIDTH2 As Integer = 640
    Friend Const DEFAULT_FORM_HEIGHT2 As Integer = 480

    Friend g_LoadTestAlternately As Boolean

    ''' <summary>
    ''' Main assigns this just before showing it modally. ElemNumbers reads its device list, so
    ''' ElemNumbers only works after Main has created the form.
    ''' </summary>
    Friend g_MainForm As frmMain

    ''' <summary>
    ''' Main creates and loads this before it opens any database other than the system one.
    ''' updateMaster, getTrendFolder and PonPoff open DataLocation from it, and getGasGroup and
    ''' isSTD read MixGasType, so none of them can run before Main has loaded it.
    ''' </summary>
    Friend g_Setting As Setting

    ''' <summary>
    ''' Main opens this after the log folder exists and closes it in Main's Finally. updateMaster
    ''' saves its Mode and restores it when done. getGasGroup and setSolenoidGas write caught
    ''' exceptions here instead of passing them on.
    ''' </summary>
    Friend g_AppLog As General.AppLog

    '証明書一覧
    Friend g_CertificateGUID As String      '個体を区別するID
    ''' <summary>
    ''' Main sets this to 0 whenever it creates a fresh CERTIFICATE_COUNT row in M_RIGHTUSE; on its
    ''' other paths Main leaves it untouched.
    ''' </summary>
    Friend g_CertificateCnt As Integer      '追加上限

    ''' <summary>
    ''' getGasGroup sets this to 4. In dtbGasGroup, rows 0 to g_MixCnt - 1 hold one gas name per mix
    ''' slot, and each row from index g_MixCnt on belongs to one device and holds its counts.
    ''' setSolenoidGas reads the same bound and treats 0 as 1.
    ''' </summary>
    Friend g_MixCnt As Short

    ' Gas Name
    Friend Const STDGAS As String = "STD="

    Friend Const SDM_E2U_COMMNAME As String = "\Device\Serial"

    ''' <summary>
    ''' Main creates this after the databases are updated and before frmMain. getGasGroup walks it
    ''' for devices sitting on cradles, and ElemNumbers looks up devices in it by serial number.
    ''' </summary>
    Friend g_Cradles As Cradles

    '---------------------------------------------------------------------------------------------
    '共通モジュールインスタンス化(Class General)
    '---------------------------------------------------------------------------------------------
    ' Message Hash Instance
    Friend g_ClsAppMessage As General.AppMessage

    ' String Handle Instance
    Friend g_ClsStringHandler As General.StringHandler

    ' Other Instance
    Friend g_ClsOther As General.Other

    ' ConvertUnit Instance
    Friend g_ClsConvertUnit As ConvertUnit

    '---------------------------------------------------------------------------------------------
    '共通グローバル定数
    '---------------------------------------------------------------------------------------------
    ' Communication Check
    Friend g_EnableComCheck As Boolean

    'ガスの状態(自動生成部)
    '　ヘッダを出力する時と、データを出力する時で使い分けること
    '
    'データ数値以外を出力する時
    '"---"
    Friend Const NA_STR As String = "---"
    '"----"
    Friend Const NOCOMM As String = "----"
    '　数値以外を出力する時は、一度NotNumericStringをセットして、数値が入った場合にStringをセットする
    Friend Const NonValueString As String = "-----"
    ''' <summary>
    ''' This renders the same as NonValueString, while NoDataString below uses a different mark, so
    ''' output can tell that state apart.
    ''' </summary>
    Friend Const ImpossibleString As String = "-----"
    Friend Const NoDataString As String = "*****"
    ''' <summary>
    ''' IsSameGas matches this placeholder only to itself and skips the number-based comparison for
    ''' it. setSolenoidGas ignores slot cells that hold it, so it never becomes a gas column.
    ''' </summary>
    Public Const NoGasNameFull As String = "---(---)"
    '-----------------------------------------------------------------------------------------------
    'モジュール変数
    '-----------------------------------------------------------------------------------------------
    ' スペース入力済み
    Friend Space1stOK As Boolean

    'ガスイベントカウンタ(Caption表示方法)
    Friend EventType As Integer

    ''' <summary>
    ''' Main sets this to the largest ID in the IDS table plus one; for example, a highest stored ID
    ''' of 41 gives 42.
    ''' </summary>
    Friend g_deviceID As Integer

    'ガスの状態(自動生成部)
    '　ヘッダを出力する時と、データを出力する時で使い分けること
    '　データ数値以外を出力する時
    '
    Friend Const enumGasEventREADY As Integer = 0
    ''' <summary>
    ''' All event codes are zero or negative. READY is 0 and the rest run from -101 down in blocks
    ''' by kind: status codes, sensor failures from -130, body failures from -150, operations from
    ''' -170 and the DE block from -193. NA, OVER and FAIL below use -1 to -3, outside every block.
    ''' </summary>
    Friend Const enumGasEventNONE As Integer = -101
    Friend Const enumGasEventNORM As Integer = -102
    Friend Const enumGasEventWARN As Integer = -103
    Friend Const enumGasEventALRM As Integer = -104
    Friend Const enumGasEventSTL As Integer = -105
    Friend Const enumGasEventTWA As Integer = -106
    Friend Const enumGasEventOVER As Integer = -107
    '----
    Friend Const enumGasEventDEWARN As Integer = -193
    ''' <summary>
    ''' The DE codes mirror WARN to OVER with 90 subtracted: WARN -103 pairs with DEWARN -193, and
    ''' OVER -107 pairs with DEOVER -197.
    ''' </summary>
    Friend Const enumGasEventDEALRM As Integer = -194
    Friend Const enumGasEventDESTL As Integer = -195
    Friend Const enumGasEventDETWA As Integer = -196
    Friend Const enumGasEventDEOVER As Integer = -197
    Friend Const enumGasEventCAL As Integer = -108
    Friend Const enumGasEventCFAIL As Integer = -109
    Friend Const enumGasEventSFAIL As Integer = -110
    Friend Const enumGasEventCLG As Integer = -114
    Friend Const enumGasEventMAX As Integer = -115
    Friend Const enumGasEventMIN As Integer = -116
    Friend Const enumGasEventSAMPLING As Integer = -117
    Friend Const enumGasEventIMPOSSIBLE As Integer = -118
    Friend Const enumGasEventNODATA As Integer = -121
    ''' <summary>
    ''' -9999 lies far outside every block above, so it cannot collide with another event code.
    ''' </summary>
    Friend Const enumGasEventNODATA0000 As Integer = -9999
    '-----------------------
    'addad。Replace ZERO with PASS. replace SPAN with PASS 
    Friend Const enumGasEventFailZERO As Integer = -130
    Friend Const enumGasEventFailSPAN As Integer = -131
    Friend Const enumGasEventFailSensorSENSOR As Integer = -132
    Friend Const enumGasEventFailSensorCOMM As Integer = -133
    Friend Const enumGasEventFailSensorRAM As Integer = -134
    Friend Const enumGasEventFailSensorROM As Integer = -135
    Friend Const enumGasEventFailSensorEXROM As Integer = -136
    Friend Const enumGasEventFailSensorZeroFollower As Integer = -137
    '
    Friend Const enumGasEventFailBodyALKALI As Integer = -150
    Friend Const enumGasEventFailBodyNIMH As Integer = -151
    Friend Const enumGasEventFailBodyFLOW As Integer = -152
    Friend Const enumGasEventFailBodyRAM As Integer = -153
    Friend Const enumGasEventFailBodyROM As Integer = -154
    Friend Const enumGasEventFailBodyFRAM As Integer = -155
    Friend Const enumGasEventFailBodyFLASH As Integer = -156
    Friend Const enumGasEventFailBodyCLOCK As Integer = -157
    Friend Const enumGasEventFLOW_NORMAL As Integer = -158
    '-----------------------
    '
    Friend Const enumGasEventOpeCALON As Integer = -170
    Friend Const enumGasEventOpeCALOFF As Integer = -171
    Friend Const enumGasEventOpeCLEARLOG As Integer = -172
    Friend Const enumGasEventOpeLEL As Integer = -173
    Friend Const enumGasEventOpePPM As Integer = -174
    Friend Const enumGasEventOpeVOL As Integer = -175
    Friend Const enumGasEventOpeELEON As Integer = -176
    Friend Const enumGasEventOpeELEOFF As Integer = -177
    Friend Const enumGasEventOpeCATON As Integer = -178
    Friend Const enumGasEventOpeCATOFF As Integer = -179
    Friend Const enumGasEventOpeZEROON As Integer = -180
    Friend Const enumGasEventOpeN2ADJUST As Integer = -181
    Friend Const enumGasEventOpeSTATION As Integer = -182
    '
    '-----------------------------------------------------------------------------------------------
    ' "Short Date"
    Friend Const SDATE_FORMAT As String = "Short Date"
    ' "Long Date"
    Friend Const DATE_FORMAT As String = "Long Date"

    ''' <summary>
    ''' This holds the same day as NonValueDate, written as month/day/year text. dateNA further down
    ''' is set one day earlier, so the two "not available" dates cannot be swapped for each other.
    ''' </summary>
    Friend Const strdateNA As String = "12/31/1899"

    ''' <summary>
    ''' These small negative markers stay apart from the gas event codes, which begin at -101.
    ''' </summary>
    Friend Const NA As Integer = -1
    Friend Const OVER As Integer = -2
    Friend Const FAIL As Integer = -3

    '開発環境
    Friend g_DevEnv As Boolean = False
    ''' <summary>
    ''' Main sets this from the /CHECK switch, in the same loop that sets g_DevEnv from /DE.
    ''' </summary>
    Friend g_check As Boolean = False
    Friend Enum BatteryTypeEnum
        enumBatteryAlkali = 0
        enumBatteryNiMH = 1
    End Enum

    ''' <summary>
    ''' isAutoGas compares sensor types against enumSensorTC and enumSensorOTHER. enumSensorNONE is
    ''' 16, not the next number after 7.
    ''' </summary>
    Friend Enum SensorTypeEnum
        '
        enumSensorCAT = 0
        enumSensorOXY = 1
        enumSensorTOX = 2
        enumSensorESM = 3
        enumSensorIR = 4
        enumSensorPID = 5
        enumSensorTC = 6
        enumSensorOTHER = 7
        enumSensorNONE = 16
        '
    End Enum

    ''' <summary>
    ''' Many members share one value, because each device family reuses the common codes. Turning a
    ''' stored Types number back into a member name, for example with ToString, cannot tell which
    ''' family's name was meant, and .NET does not define which of the equal names it returns.
    ''' Compare the numbers instead.
    ''' </summary>
    Friend Enum HeaderTypeEnums
        ' Header Type
        enumHeadNone = 0
        enumHeadInterval = 1
        enumHeadAlarm = 2
        enumHeadHistory = 3
        enumHeadLastHist = 4
        enumHeadAlarmEvent = 5
        enumHeadTrouble = 6
        ''' <summary>
        ''' PonPoff filters LOG_HEAD.Types on this value, 7, to find the power event logs.
        ''' </summary>
        enumHeadPower = 7
        enumHeadSensorHistory = 8
        enumHeadBarhole = 9
        enumHeadBumpTest = 10
        enumHeadSnapShot = 11
        enumHeadLastBumpHist = 12
        enumHeadLeakSnapShot = 13

        ' The members below name the same LOG_HEAD Types codes in each family's CheckDuplicate.
        ' Those are called with the common members above, so a family member equals the Types
        ' its Case filters on, the code the family's own INSERT writes: 1 interval (9 with
        ' sampling), 2 alarm, 3 calibration history, 5 alarm events, 6 trouble, 7 power,
        ' 10 bump test, 11 snapshot, 13 leak snapshot. Members whose Case adds no Types filter,
        ' or filters on a code nothing writes, get values of their own from 20 up.
        ' CX2 (CX2.LogHeadInsert)
        enumHeadInitial = 11
        enumHeadMemoryReady = 7
        enumHeadMemoryPending = 6
        enumHeadMemoryActivate = 5
        enumHeadMemoryAutoStopped = 24
        enumHeadMemoryMaunalStopped = 25
        enumHeadMemoryFull_OverOneYear = 21
        enumHeadCalibration = 3
        enumHeadCalibrationNeeded = 10
        enumHeadBumpCheck = 22
        enumHeadBatteryDischarge = 20
        enumHeadSensorResponse = 23
        ' GX2009 (GX2009.AlarmLogs)
        enumHeadOnline = 11
        enumHeadNormal = 27
        enumHeadInstant = 26
        enumHeadPeak = 1
        enumHeadTwa = 6
        enumHeadIntEvent = 10
        enumHeadIntPeak = 9
        enumHeadIntTwa = 5
        enumHeadEvent = 7
        enumHeadUnknown = 28
        ' Series03 (Series03.IntervalAlarmTrend)
        enumHeadFresh = 3
        enumHeadFreshMix = 30
        enumHeadBurn = 13
        enumHeadRoll = 11
        enumHeadExpire = 5
        enumHeadPumpRun = 2
        enumHeadAlarmCount = 6
        enumHeadPeak1 = 31
        enumHeadPeak2 = 32
        enumHeadManualBump = 29
        ' EAGLE2 (EAGLE2.TrendLogInsert), with the Types codes in EAGLE2.HeadTypeCodesEnum
        enumHeadCommon = 3
        enumHeadDaily = 33
        enumHeadManual = 9
        enumHead26Commonfmt = 6
        enumHead26Interval = 34
        enumHead83CommonFmt = 5
        enumHead86CommonFmtGB = 7
        ' GX2012 (GX2012.AlarmLogs), where each Case writes its Types as a literal
        enumInterval = 1
        enumAlarmTrend = 11
        enumEventTrend = 13
        enumEventList = 35
        enumCalibration = 3
        enumZeroSetting = 2
        enumBumpPassEvent = 6
        enumBumpFailEvent = 5
        enumSensCalFailEvent = 7
        enumManDosage = 37
        enumOvDosage = 36
        enumMuteActivate = 10
        ' frmConfig.CsvExport, called with the Types read from LOG_HEAD while merging databases. The
        ' pair of SC_SINGLE members share one dated header: interval with and without sampling.
        OutPutCC = 11
        OutPutCD = 6
        OutPutSC = 7
        LampOnTimeCheck = 13
        AUTOZERO = 40
        ADJUST_LAMP_CC_FULL_CD = 2
        ADJUST_LAMP_CC_SINGLE_CD = 3
        ADJUST_LAMP_SC_CURVE_CD = 38
        ADJUST_LAMP_SC_SINGLE_CD = 1
        ADJUST_LAMP_SC_SINGLE_GAIN = 9
        ADJUST_LAMP_SC_GAIN_ALL_SET = 10
        SC_GC_SINGLE_ABSOLUTE = 5
        SC_GC_SINGLE_RATIO = 39

    End Enum

    ' "Long Time"
    Friend Const TIME_FORMAT As String = "Long Time"
    ' General Date/Time
    Friend Const DATE_TIME_FORMAT As String = "G"

    ''' <summary>
    ''' isSTD, getGasGroup and ElemNumbers compare BaseDevice.Model and Cradle.Model with these
    ''' strings by plain string equality.
    ''' </summary>
    Friend Const MODEL_EAGLE2 As String = "EAGLE2"
    Friend Const MODEL_SDME2 As String = "SDM-E2"
    Friend Const MODEL_GAS_TRACER As String = "Gas Tracer"
    Friend Const MODEL_GX2012 As String = "GX-2012"
    Friend Const MODEL_SDM2012 As String = "SDM-2012"
    Friend Const MODEL_GX2009 As String = "GX-2009"
    Friend Const MODEL_SDM2009 As String = "SDM-2009"
    Friend Const MODEL_CX2 As String = "CX-2"
    Friend Const MODEL_SDMCX2 As String = "SDM-CX2"
    Friend Const MODEL_03 As String = "03-Series"
    Friend Const MODEL_GP03 As String = "GP-03"
    Friend Const MODEL_EC03 As String = "EC-03"
    Friend Const MODEL_HS03 As String = "HS-03"
    Friend Const MODEL_CO03 As String = "CO-03"
    Friend Const MODEL_OX03 As String = "OX-03"
    Friend Const MODEL_SDM03 As String = "SDM-03"

    Friend Const AIR_CYLINDER_NO As Integer = 0

    ' Retry Value
    Friend Const SQL_RETRY_INTERVAL As Integer = 1000
    ''' <summary>
    ''' Every OleDbCon opened in this module gets these retry settings. Main's log database
    ''' connection passes the same numbers, 1000 and 10, as literals.
    ''' </summary>
    Friend Const SQL_RETRY_TIMES As Integer = 10

    Friend Const COMM_CHECK_INTERVAL As Integer = 1

    ' Datetime Not Value
    Friend ReadOnly NonValueDate As Date = New Date(1899, 12, 31, 0, 0, 0)

    ' Database File Location
    Friend ReadOnly g_SysDataLocation As String = Application.StartupPath & "\SDMSys.mdb"
    ''' <summary>
    ''' This path is fixed beside the executable. The log database that Main actually opens and
    ''' creates is g_Setting.DataLocation, which comes from the settings file.
    ''' </summary>
    Friend ReadOnly g_DefLogDataLocation As String = Application.StartupPath & "\SDMLog.mdb"
    ' Locale Date Format
    Friend ReadOnly LocaleDateFormat As String = "MM" & Chr(34) & "/" & Chr(34) & "dd" & Chr(34) & "/" & Chr(34) & "yyyy HH" & Chr(34) & ":" & Chr(34) & "mm" & Chr(34) & ":" & Chr(34) & "ss"

    Friend g_LoadTestInterval As Integer = -1

    ''' <summary>
    ''' When False, setSolenoidGas keeps every gas group and isAutoGas returns True. When True,
    ''' setSolenoidGas keeps only the columns passed in as Gas1 and Gas2.
    ''' </summary>
    Friend g_InAutoProcess As Boolean = False
    ''' <summary>
    ''' isAutoGas takes 0 as the calibration case and checks CalLimitChekALL; any other value makes
    ''' it check BumpLimitChekALL.
    ''' </summary>
    Friend g_AutoProcessType As Integer = -1

    Friend g_SHisDryGasZero As Integer = -1
    Friend g_SHisDryGasSpan As Integer = -1

    Friend g_MaxCharByRow As Integer = 58

    Friend InternalFlag As Boolean = False

    ''' <summary>
    ''' Registry path under HKEY_CURRENT_USER that holds the regional number settings.
    ''' getDecimalPoint reads sDecimal from it and separater reads sList.
    ''' </summary>
    Friend Const SDECIMAL As String = "Control Panel\International"

    ''' <summary>
    ''' Every getGasGroup call rebuilds this from scratch. Column 0 holds serial numbers, and each
    ''' further column is one gas group, named by its caption. Rows 0 to g_MixCnt - 1 hold the
    ''' group's gas in each mix slot, and each later row is one device with its count in the groups
    ''' it joined.
    ''' </summary>
    Friend dtbGasGroup As New DataTable()
    ''' <summary>
    ''' setSolenoidGas rebuilds this from dtbGasGroup: four fixed columns, then one Single column
    ''' per distinct gas string, with one row per kept group.
    ''' </summary>
    Friend dtbSolenoidAndGas As New DataTable()

    ''' <summary>
    ''' One day earlier than NonValueDate; see strdateNA.
    ''' </summary>
    Friend ReadOnly dateNA As New Date(1899, 12, 30, 0, 0, 0)

    '-----------------------------------------------------------------------------------------------
    '
    '　System Main Procedure
    '
    '-----------------------------------------------------------------------------------------------
    <STAThread()> _
    Friend Sub Main()
        ' Each startup step needs the earlier ones; for example, the settings must be loaded
        ' before the log database path is known, and updateMaster needs both databases ready.
        ' Every early exit passes through Finally, which closes the log, and Main returns when the
        ' main form closes.
        Dim strLogname As String

        '多重起動チェック
        Dim ObjectItemMutex As New Threading.Mutex(False, Global.DockingE2.PNAME)

        Dim ExistMutex As Boolean
        Dim Ret As Integer
        Dim oleDbCon As General.OleDbCon = Nothing
        Dim sql As String = ""
        Dim dr As Data.OleDb.OleDbDataReader
        Dim value As String = ""

        Dim num As Single
        Dim gasWithUnit As String = ""

        Try
            ' The culture is recorded before anything changes it. Further down only the UI culture
            ' is switched to en-US, so number and date formatting keep following the user's
            ' region.
            curCul = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
            System.Threading.Thread.CurrentThread.Name = "Main"

            '-----------------------------------------------------------------------------------
            '多重起動チェック
            '-----------------------------------------------------------------------------------
            ExistMutex = Not ObjectItemMutex.WaitOne(0, False)
            ' WaitOne with a 0 timeout returns at once. If another process already owns the mutex
            ' named PNAME, this instance leaves before it touches the log or either database.
            ' GC.KeepAlive in Finally keeps the mutex referenced while the main form runs.
            If ExistMutex = True Then
                Exit Sub
            End If

            ' Make Log
            Dim LogMode As General.AppLog.EnumLogMode

            ' Read command line parameters
            Dim args() As String = System.Environment.GetCommandLineArgs()

            Dim arg As String
            ' RELEASE is the default. Switches must match exactly, and when several log switches
            ' are given the last one wins; for example, /L2 /L0 ends with NONE. Element 0 of the
            ' array is the program path, which matches no case.
            LogMode = General.AppLog.EnumLogMode.RELEASE
            For Each arg In args
                Select Case arg
                    Case "/DE"
                        g_DevEnv = True
                    Case "/L0"
                        LogMode = General.AppLog.EnumLogMode.NONE
                    Case "/L1"
                        LogMode = General.AppLog.EnumLogMode.RELEASE
                    Case "/L2"
                        LogMode = General.AppLog.EnumLogMode.DEBUG
                    Case "/CHECK"
                        g_check = True
                End Select
            Next

            ' Make Directory For Working Approach
            If IO.Directory.Exists(Application.StartupPath & "\log") = False Then
                ' AppLog.Open below writes into this folder, so the folder must exist first.
                IO.Directory.CreateDirectory(Application.StartupPath & "\log")
            End If

            g_AppLog = New General.AppLog
            g_AppLog.Mode = LogMode

            ' Turns the sortable stamp yyyy-MM-ddTHH:mm:ss into yyyyMMdd-HHmmss for use in a file
            ' name: dashes and colons are dropped and the T becomes a dash. Each start gets its
            ' own log file, named down to the second.
            strLogname = Format(DateAndTime.Now, "s").Replace("-", "")
            strLogname = strLogname.Replace(":", "")
            strLogname = strLogname.Replace("T", "-")
            g_AppLog.Open(Application.StartupPath & "\log\SDMsys" & strLogname & ".log", 2)

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Start " & Application.ProductVersion)

            ' Cursorの動作をWAITに変更
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor()

            'スプラッシュ画面表示
            Dim frmSp As New frmSplash()
            frmSp.Show()
            frmSp.Refresh()

            '英語で処理を行う。戻すには下記をコメントアウト ----------------------------------
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")


            ' Instance Create ------------------------------------------------------------------
            ' Message Hash Instance
            g_ClsAppMessage = New General.AppMessage

            ' String Handle Instance
            g_ClsStringHandler = New General.StringHandler

            ' Other Instance
            g_ClsOther = New General.Other

            ' ConvertUnit Instance
            g_ClsConvertUnit = New ConvertUnit

            ' Objects Initialize
            oleDbCon = Nothing
            Dim oleDbConSys As General.OleDbCon = Nothing

            ' System Database File Exist Check "SDMSys.mdb"
            If IO.File.Exists(g_SysDataLocation) = False Then
                ' Nothing can go on without the system database. The message is shown and Exit Try
                ' jumps straight to Finally, so no form opens.
                value = g_ClsAppMessage.GetMessage("Message003")
                MessageBox.Show(value, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            ' Open Database
            oleDbConSys = New General.OleDbCon(g_SysDataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

            ' Check Table Existing
            Ret = oleDbConSys.chkTable("CRADLE_SNO", "M_CRADLE")
            ' chkTable results are read the same way throughout. 0 means the table is missing and
            ' gets created. -1 means the table exists without the named column and gets altered.
            ' T_CYLINDER below treats only 1 as up to date.
            If Ret = 0 Then
                sql = "CREATE TABLE M_CRADLE ("
                sql = sql & "DISPLAY_ORDER INTEGER CONSTRAINT DISPLAY_ORDER PRIMARY KEY,"
                sql = sql & "CRADLE_SNO VARCHAR(20));"
                oleDbConSys.DDL(sql)
            End If

            Ret = oleDbConSys.chkTable("SOLENOID", "M_STDGAS")
            If Ret = 0 Then
                sql = "CREATE TABLE M_STDGAS ("
                sql = sql & "GAS VARCHAR(30) CONSTRAINT GAS PRIMARY KEY,"
                sql = sql & "SOLENOID INTEGER);"

                oleDbConSys.DDL(sql)
            ElseIf Ret = -1 Then
                ' Rows that existed before the SOLENOID column all start on solenoid 1, so the
                ' flammable-gas pass below can move some of them to 2.
                sql = "ALTER TABLE M_STDGAS ADD SOLENOID INTEGER"
                oleDbConSys.DDL(sql)
                sql = "UPDATE M_STDGAS SET SOLENOID = 1"
                Ret = oleDbConSys.ExecuteSql(sql)
            End If

            ' 可燃性ガスのSolenoid設定
            sql = "SELECT GAS FROM M_STDGAS WHERE SOLENOID = 1 AND (GAS LIKE 'CH4%' OR GAS LIKE 'i-C4H10%')"
            ' Only solenoid-1 rows whose names start with CH4 or i-C4H10 are examined.
            ' PickupNumeric splits each name into its gas-and-unit text and its number. A CH4 in
            ' vol% above 5, or any CH4 or i-C4H10 in ppm, moves to solenoid 2; for example, a
            ' split of CH4(vol%) and 50 moves, while exactly 5 stays on 1.
            dr = oleDbConSys.SelectSql(sql)

            gasWithUnit = ""
            While dr.Read
                Dim GasNamed As String = dr.GetValue(0)
                g_ClsOther.PickupNumeric(GasNamed, gasWithUnit, num)

                If (gasWithUnit = "CH4(vol%)" And num > 5) OrElse gasWithUnit = "CH4(ppm)" OrElse gasWithUnit = "i-C4H10(ppm)" Then
                    sql = "UPDATE M_STDGAS SET SOLENOID = 2 "
                    ' Single quotes in the gas name are doubled so the name stays one SQL string
                    ' literal.
                    sql = sql & " WHERE GAS = '" & Replace(GasNamed, "'", "''") & "'"
                    Ret = oleDbConSys.ExecuteSql(sql)
                End If
            End While
            dr.Close()

            '証明書一覧
            'Tableがかわった
            'SeqNoかわった
            Ret = oleDbConSys.chkTable("EXTENT", "T_CYLINDER")
            ' An existing T_CYLINDER without the EXTENT column is dropped together with all its
            ' rows and created again with the current columns. A table that already has EXTENT is
            ' left alone.
            If Ret <> 1 Then
                'TABLEDATAを消す。
                sql = "DROP TABLE T_CYLINDER;"
                oleDbConSys.DDL(sql)

                sql = "CREATE TABLE T_CYLINDER ("
                sql = sql & "CYLINDERNO LONG CONSTRAINT CYLINDERNO PRIMARY KEY,"
                sql = sql & "LOTNO VARCHAR(20),"
                sql = sql & "EXPIRATION DATE,"
                sql = sql & "NAME VARCHAR(128),"
                sql = sql & "ACTIVE YESNO,"
                sql = sql & "EXTENT VARCHAR(128));"
                oleDbConSys.DDL(sql)
            End If

            ' GUID生成
            ' ID取得
            sql = "SELECT MR.OBJECT"
            sql = sql & " FROM M_RIGHTUSE AS MR WHERE MR.ADMIN='CERTIFICATE' "
            dr = oleDbConSys.SelectSql(sql)
            ' On a first run there is no CERTIFICATE row. A new random GUID, in its usual
            ' hyphenated lowercase form, becomes this installation's ID, and a CERTIFICATE_COUNT
            ' row starts at '0'. The ID row keeps the GUID in OBJECT and the word CERTIFICATE in
            ' ADMIN, while the count row keeps its name in OBJECT and the number in ADMIN, so the
            ' two are looked up by different columns.
            If Not dr.HasRows Then
                'id作成
                'uuidの形式は345a2a2f-7056-4bb3-9e87-c22d3caea5b1
                Dim guid As New System.Guid

                guid = System.Guid.NewGuid

                g_CertificateGUID = guid.ToString
                '           　guuidを個体識別として使用する
                sql = "INSERT INTO M_RIGHTUSE"
                sql = sql & " ([OBJECT], ADMIN)"
                sql = sql & " VALUES"
                sql = sql & " ('" & g_CertificateGUID & "','CERTIFICATE');"
                oleDbConSys.ExecuteSql(sql)

                '追加数の登録
                sql = "INSERT INTO M_RIGHTUSE"
                sql = sql & " ([OBJECT], ADMIN)"
                sql = sql & " VALUES"
                sql = sql & " ('CERTIFICATE_COUNT','0');"
                oleDbConSys.ExecuteSql(sql)
                g_CertificateCnt = 0
            Else
                'もってる
                dr.Read()
                ' When several CERTIFICATE rows exist, only the first one read is used.
                g_CertificateGUID = dr.GetValue(0)
                'Tableとの適合がうまくいっていない
                'きれいにやり直ししますか？

                If g_CertificateGUID = "3079349c-d1de-47c3-8e41-6e7470bf2cf0" Then
                    ' For this one stored ID, and only when its count is exactly 6, both rows are
                    ' deleted and rebuilt as on a first run, with a fresh GUID and a count of 0.
                    ' Any other ID or count keeps the stored rows, and g_CertificateCnt is not
                    ' loaded from them here.
                    sql = "SELECT ADMIN"
                    sql = sql & " FROM M_RIGHTUSE"
                    sql = sql & " WHERE [OBJECT] = 'CERTIFICATE_COUNT'"
                    dr = oleDbConSys.SelectSql(sql)
                    dr.Read()
                    ' The count is stored as text and compared as a number after CInt.
                    If CInt(dr.GetValue(dr.GetOrdinal("ADMIN"))) = 6 Then
                        sql = "DELETE FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_COUNT' OR [OBJECT] = '3079349c-d1de-47c3-8e41-6e7470bf2cf0'"
                        oleDbConSys.ExecuteSql(sql)

                        Dim guid As New System.Guid
                        guid = System.Guid.NewGuid
                        g_CertificateGUID = guid.ToString
                        sql = "INSERT INTO M_RIGHTUSE"
                        sql = sql & " ([OBJECT], ADMIN)"
                        sql = sql & " VALUES"
                        sql = sql & " ('" & g_CertificateGUID & "','CERTIFICATE');"
                        oleDbConSys.ExecuteSql(sql)
                        '追加数の登録
                        sql = "INSERT INTO M_RIGHTUSE"
                        sql = sql & " ([OBJECT], ADMIN)"
                        sql = sql & " VALUES"
                        sql = sql & " ('CERTIFICATE_COUNT','0');"
                        oleDbConSys.ExecuteSql(sql)
                        g_CertificateCnt = 0
                    End If
                End If
            End If
            dr.Close()


            ' Close Database
            oleDbConSys.Disconnect()
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "System database exist")

            '---------------------
            ' 初期設定ファイル読み込み
            g_Setting = New Setting(Application.StartupPath & "\" & Global.DockingE2.INITIAL_FILE_NAME)
            ' ReadSetting returns 0 on success. Only -2 gets its own message text. Any non-zero
            ' result logs the startup folder, where the settings file is looked for, shows the box
            ' and ends startup through Finally.
            Ret = g_Setting.ReadSetting()
            If Ret <> 0 Then
                Select Case Ret
                    Case -2
                        value = g_ClsAppMessage.GetMessage("Message002")
                End Select
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, Application.StartupPath)
                MessageBox.Show(value, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Initial file loaded")

            ' Log Data Create
            If Not IO.File.Exists(g_Setting.DataLocation) Then
                ' A missing log database is copied from the resource embedded in the program.
                ' CreateConfigDb and CreateLoggerDb then add any table the copy lacks, checking
                ' each table first so existing ones are kept, and the user is told that a new file
                ' was made.
                g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", g_Setting.DataLocation)

                CreateConfigDb(g_Setting.DataLocation)

                CreateLoggerDb(g_Setting.DataLocation)

                value = g_ClsAppMessage.GetMessage("Message010")
                MessageBox.Show(value, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' This runs on every start, for new and old files alike. It adds the columns that
            ' older files lack, as well as several SETUP2012, FACTORY2012 and OTHER2012 columns
            ' that CreateConfigDb does not create.
            AlterLoggerDb(g_Setting.DataLocation)
            ' New device log IDs follow the highest one stored (g_deviceID starts at 0).
            oleDbCon = New General.OleDbCon(g_Setting.DataLocation, MDB_PASSWORD, 1000, 10)
            g_deviceID = g_ClsStringHandler.DBNull2Zero(oleDbCon.SelectSqlScalar("SELECT MAX(ID) FROM IDS")) + 1
            oleDbCon.Disconnect()

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Log database exist")

            'データベースの更新
            '	(不要な行削除)
            updateMaster()
            ' updateMaster runs only after both databases have their schema, because it opens both
            ' of them. The settings are then read again, and this second result is not checked.
            g_Setting.ReadSetting()

            ' The cradles are built only after the databases and settings are final, and frmMain
            ' is created after them.
            g_Cradles = New DockingE2.Cradles()

            ' Open Window
            g_MainForm = New DockingE2.frmMain()

            ' Close SplashScreen.
            frmSp.Close()
            ' The splash screen is closed only once the main form exists, just before the form is
            ' shown.
            frmSp.Dispose()

            ' This blocks until the main form closes; Finally then closes the log.
            g_MainForm.ShowDialog()

        Catch ex As Exception
            ' (SystemLog)Write Log here.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            ' Every failure during startup ends here. It is logged with its stack trace, the
            ' generic Message000 is shown and Main returns.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "in Main ")
            value = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(value, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' g_AppLog is still Nothing when Main left before creating it, for example when
            ' another instance was already running.
            If Not g_AppLog Is Nothing Then
                g_AppLog.Close()
            End If
            ' Keeps the mutex reachable until Main ends, so a second start keeps failing its
            ' WaitOne while this instance runs.
            GC.KeepAlive(ObjectItemMutex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the update script found beside the executable. Lines of the form [SYS...], [LOG...] or
    ''' [CONF...] open sections: SYS sections run against the system database, and LOG and CONF
    ''' sections run against the log database. The section name also names a marker table. A section
    ''' runs only when chkTable reports that table missing, and it runs inside one transaction. On
    ''' success the marker table is created and stamped with this run's time, so later starts skip
    ''' the section.
    ''' </summary>
    Private Sub updateMaster()
        Dim strLine As String
        Dim sqlStatement As String = ""
        Dim updateDate As Date
        Dim oleDbConSys As General.OleDbCon = Nothing
        Dim oleDbConLog As General.OleDbCon = Nothing
        Dim fio As IO.StreamReader
        Dim blnSysSectionOpen As Boolean = False
        Dim lvl As General.AppLog.EnumLogMode
        Dim strTName As String
        Dim blnLogSectionOpen As Boolean = False

        ' Taken once, so every marker written in this run gets the same time.
        updateDate = Now

        '-----------------------
        ' 更新ファイルが存在するか否か
        '
        If Not IO.File.Exists(Application.StartupPath & "\" & UPDATE_FILE_NAME) Then
            ' With no update file there is nothing to do, and neither database is opened.
            Exit Sub
        End If

        ' Both databases are opened up front, even when the script only touches one of them.
        oleDbConSys = New General.OleDbCon(g_SysDataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)
        oleDbConLog = New General.OleDbCon(g_Setting.DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

        '-----------------------
        ' 更新ファイルのそれぞれの行を見る
        '    　　行の先頭がCOMMENT('--'以降)の場合は、条件判断を行わない

        fio = IO.File.OpenText(System.Windows.Forms.Application.StartupPath & "\" & UPDATE_FILE_NAME)

        ' Saved here and restored in Finally.
        lvl = g_AppLog.Mode

        Try
            strTName = ""

            Dim CommentOn As Boolean = False ' it means enter comment
            ' Peek returns -1 at the end of the file.
            While fio.Peek <> -1

                ' Comment Check
                ' Because of not understood  StreamReader easily.
                strLine = fio.ReadLine

                Dim strHead As String = ""
                If InStr(strLine, "/*") > 0 Then
                    If CommentOn = False Then strHead = strLine.Substring(0, InStr(strLine, "/*") - 1)
                    strLine = strLine.Substring(InStr(strLine, "/*") + 1)
                    CommentOn = True
                End If

                If CommentOn = True AndAlso InStr(strLine, "*/") > 0 Then
                    strLine = strHead & strLine.Substring(InStr(strLine, "*/") + 1)
                    CommentOn = False
                ElseIf CommentOn = True Then
                    ' The comment goes on past this line: only the text before its "/*" is kept.
                    strLine = strHead
                End If

                ' Everything from the first -- onward is dropped, wherever it appears in the line.
                If InStr(strLine, "--") > 0 Then
                    strLine = strLine.Substring(0, InStr(strLine, "--") - 1)
                End If

                ' A line that is empty after trimming, because it was blank or all comment, adds
                ' nothing.
                strLine = strLine.Trim

                If strLine.Length <> 0 Then

                    ' A header line first closes the section in progress: its transaction is
                    ' committed and its marker table is created and stamped, so that section will
                    ' not run again.
                    If strLine.Substring(0, 1) = "[" And strLine.Substring(strLine.Length - 1, 1) = "]" Then

                        'sysテーブル
                        If blnSysSectionOpen = True Then
                            blnSysSectionOpen = False
                            oleDbConSys.CommitTrans()

                            '更新テーブルなかったら作っておく
                            oleDbConSys.DDL("CREATE TABLE " & strTName & "(UPDATE_DATE DATE)")
                            ' The marker insert runs in its own transaction after the DDL.
                            oleDbConSys.BeginTrans()
                            oleDbConSys.ExecuteSql("INSERT INTO " & strTName & " (UPDATE_DATE) VALUES (" & oleDbConSys.Val2SqlStr(updateDate) & ")")
                            oleDbConSys.CommitTrans()

                        ElseIf blnLogSectionOpen = True Then
                            blnLogSectionOpen = False
                            oleDbConLog.CommitTrans()

                            '更新テーブルなかったら作っておく
                            oleDbConLog.DDL("CREATE TABLE " & strTName & "(UPDATE_DATE DATE)")
                            oleDbConLog.BeginTrans()
                            oleDbConLog.ExecuteSql("INSERT INTO " & strTName & " (UPDATE_DATE) VALUES (" & oleDbConLog.Val2SqlStr(updateDate) & ")")
                            oleDbConLog.CommitTrans()

                        End If

                        ' The section kind comes from the characters after the [: SYS, LOG, or the
                        ' four letters CONF. chkTable looks for the marker name without brackets,
                        ' while the marker is later created with the bracketed text, which Jet SQL
                        ' reads as the same name; for example, [SYS001] checks SYS001 and later
                        ' creates [SYS001]. A header shorter than four characters, such as [A],
                        ' cannot be cut and throws, which ends the whole run through the outer
                        ' Catch.
                        If strLine.Substring(1, 3) = "SYS" Then
                            Dim rt As Integer = oleDbConSys.chkTable("UPDATE_DATE", strLine.Substring(1, strLine.Length - 2))

                            '更新を見る
                            If rt = 0 Then 'テーブルがなかったら
                                ' The marker is absent, so the section runs. Any other result
                                ' leaves both flags False, so the section's statements are still
                                ' collected but never executed.
                                strTName = strLine
                                oleDbConSys.BeginTrans()
                                blnSysSectionOpen = True
                            Else
                                ' The marker already exists, which means the section ran on an
                                ' earlier start.
                                blnSysSectionOpen = False

                            End If
                        ElseIf strLine.Substring(1, 3) = "LOG" Then
                            Dim rt As Integer = oleDbConLog.chkTable("UPDATE_DATE", strLine.Substring(1, strLine.Length - 2))

                            '更新を見る
                            If rt = 0 Then 'テーブルがなかったら
                                strTName = strLine
                                oleDbConLog.BeginTrans()
                                blnLogSectionOpen = True
                            Else
                                blnLogSectionOpen = False
                            End If
                        ElseIf strLine.Substring(1, 4) = "CONF" Then
                            ' CONF sections go to the log database and share the LOG flag.
                            Dim rt As Integer = oleDbConLog.chkTable("UPDATE_DATE", strLine.Substring(1, strLine.Length - 2))

                            '更新を見る
                            If rt = 0 Then 'テーブルがなかったら
                                strTName = strLine
                                oleDbConLog.BeginTrans()
                                blnLogSectionOpen = True
                            Else
                                blnLogSectionOpen = False

                            End If
                        End If

                        ' Cleared so the header itself is not appended as SQL.
                        strLine = ""
                    End If

                    ' Every non-blank line is appended. A statement may span several lines, and
                    ' the pieces are joined with spaces.
                    If strLine.Length <> 0 AndAlso Not strLine.StartsWith("--") Then
                        '------------------
                        sqlStatement = sqlStatement & " " & strLine

                        Try
                            ' A statement is complete once the collected text ends in ';', and the
                            ' ';' is cut off before execution. For example, 'UPDATE T SET A = 1'
                            ' followed by 'WHERE B = 2;' runs as ' UPDATE T SET A = 1 WHERE B =
                            ' 2'.
                            If sqlStatement.EndsWith(";") Then

                                '------------------
                                If blnSysSectionOpen = True Then
                                    ' The statement runs on whichever section is open; when none
                                    ' is open, the text is discarded.
                                    oleDbConSys.ExecuteSql(sqlStatement.Substring(0, sqlStatement.Length - 1))
                                ElseIf blnLogSectionOpen = True Then
                                    oleDbConLog.ExecuteSql(sqlStatement.Substring(0, sqlStatement.Length - 1))
                                End If

                                sqlStatement = ""

                            End If
                        Catch exSql As Exception
                            ' A failing statement rolls back the whole section and closes it
                            ' without a marker. The section's remaining statements are skipped
                            ' now, and the section is tried again on the next start.
                            sqlStatement = ""
                            If blnSysSectionOpen = True Then
                                oleDbConSys.RollbackTrans()
                                blnSysSectionOpen = False
                            ElseIf blnLogSectionOpen = True Then
                                oleDbConLog.RollbackTrans()
                                blnLogSectionOpen = False
                            End If
                        End Try

                    End If ' strLine.Length <> 0 AndAlso Not strLine.StartsWith("--") Then
                End If 'strLine.Length <> 0 Then
            End While
            ' The last section has no header after it, so it is closed the same way here.
            If blnSysSectionOpen = True Then
                oleDbConSys.CommitTrans()

                '更新テーブルなかったら作っておく
                oleDbConSys.DDL("CREATE TABLE " & strTName & "(UPDATE_DATE DATE)")
                oleDbConSys.BeginTrans()
                oleDbConSys.ExecuteSql("INSERT INTO " & strTName & " (UPDATE_DATE) VALUES (" & oleDbConSys.Val2SqlStr(updateDate) & ")")
                oleDbConSys.CommitTrans()

            ElseIf blnLogSectionOpen = True Then
                oleDbConLog.CommitTrans()

                '更新テーブルなかったら作っておく
                oleDbConLog.DDL("CREATE TABLE " & strTName & "(UPDATE_DATE DATE)")
                oleDbConLog.BeginTrans()
                oleDbConLog.ExecuteSql("INSERT INTO " & strTName & " (UPDATE_DATE) VALUES (" & oleDbConLog.Val2SqlStr(updateDate) & ")")
                oleDbConLog.CommitTrans()

            End If

        Catch ex As Exception
            ' Any other failure rolls back the open section and leaves no marker for it.
            If blnSysSectionOpen = True Then
                oleDbConSys.RollbackTrans()
            ElseIf blnLogSectionOpen = True Then
                oleDbConLog.RollbackTrans()
            End If

        Finally
            ' The file and both connections are released on every path.
            fio.Close()

            oleDbConSys.Disconnect()

            oleDbConLog.Disconnect()

            g_AppLog.Mode = lvl
        End Try

    End Sub
    '-----------------------------------------------------------------------------------------------
    '　トレンドファイルの作成
    '　　引数ガス
    '
    '-----------------------------------------------------------------------------------------------
    Friend Sub getTrendFolder(ByVal logOleDB As General.OleDbCon, ByVal sqlStr As String, ByRef filePath() As String)
        ' Builds the path of each trend data file for the log headers selected by the caller's
        ' query. The first six characters of the trimmed sqlStr are dropped and the rest is
        ' appended after a fixed column list, so 'SELECT FROM LOG_HEAD WHERE ...' becomes 'SELECT
        ' DISTINCT FOLDERID, [NAMES], SERIALNO  FROM LOG_HEAD WHERE ...'. The logOleDB passed in
        ' is replaced by a fresh connection, which Finally disconnects.
        Dim i As Integer = 0
        Dim drLog As OleDb.OleDbDataReader

        Try
            logOleDB = New General.OleDbCon(g_Setting.DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

            drLog = logOleDB.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO " & Mid(Trim(sqlStr), 7))

            Do While drLog.Read
                ' The array grows by one slot per row, but i only advances for rows that have a
                ' folder ID, so the next row's path reuses the slot of a skipped row. When no row
                ' is read, filePath is left as the caller passed it.
                ReDim Preserve filePath(i)

                If g_ClsStringHandler.DBNull2NullStr(drLog.GetValue(0)) <> "" Then
                    ' The path is built from: the name GetMainFileName gives for the log database
                    ' plus '_Trend'; a folder made from the serial number through ValideName; the
                    ' folder ID through SwitchRL; and NAMES with '.Dat'.
                    filePath(i) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend" & "\" & ValideName(Trim(drLog.GetValue(2))) & "\" & g_ClsOther.SwitchRL(drLog.GetValue(0)) & "\" & drLog.GetValue(1) & ".Dat"
                    i = i + 1
                End If
            Loop

            drLog.Close()

        Finally
            ' This runs even when the query throws. Because there is no Catch, the exception still
            ' reaches the caller.
            If Not (logOleDB Is Nothing) Then
                logOleDB.Disconnect()
                logOleDB = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Brings an existing log database up to the current columns. Each check probes one column with
    ''' chkTable, and -1 (table present, column absent) adds it. Where one probe guards several
    ''' ALTERs, the whole group is added together, so a file that already has the probe column gets
    ''' none of the group's other columns. LEAK and T_CERTIFICATE are created when the table itself
    ''' is missing (0).
    ''' </summary>
    Public Sub AlterLoggerDb(ByVal DataLocation As String)
        Dim sql As String
        Dim oleDbConLog As General.OleDbCon = Nothing

        Dim Ret As Integer

        oleDbConLog = New General.OleDbCon(DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("COMMONDATA", "INTERVAL_EVENT")
        ' -1 here means INTERVAL_EVENT exists without COMMONDATA.
        If Ret = -1 Then

            oleDbConLog.DDL("ALTER TABLE INTERVAL_EVENT ADD COMMONDATA VARCHAR(20)")

        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("OXY_INERT", "CAT_ALARM")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE CAT_ALARM ADD OXY_INERT   INTEGER")
            oleDbConLog.DDL("ALTER TABLE CAT_ALARM ADD OXY_INERT_1 FLOAT")
            oleDbConLog.DDL("ALTER TABLE CAT_ALARM ADD OXY_INERT_2 FLOAT")

        End If

        '         GASNAME        CAT_OTHER_SELECT       INTEGER
        ' Check Table Existing
        Ret = oleDbConLog.chkTable("CAT_OTHER_SELECT", "GASNAME")
        ' Every chkTable call here passes the column first and the table second.
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE GASNAME ADD CAT_OTHER_SELECT INTEGER")
        End If
        'SETUP2012      BUMP_REMINDER_GAS      INTEGER
        Ret = oleDbConLog.chkTable("BUMP_REMINDER_GAS", "SETUP2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD BUMP_REMINDER_GAS INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD CAL_REMINDER_GAS INTEGER")

        End If

        Ret = oleDbConLog.chkTable("PUMP_ONOFF_DISP", "SETUP2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD PUMP_ONOFF_DISP INTEGER")
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "LEAK")
        ' Same definition as the LEAK table that CreateLoggerDb builds, for files made before that
        ' table existed.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE LEAK ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "DATES DATE,"
            sql = sql & "MODE VARCHAR(5),"
            sql = sql & "FOLDERID VARCHAR(10),"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4VAL FLOAT,"
            sql = sql & "GAS4STS INTEGER);"
            oleDbConLog.DDL(sql)
        End If

        ' Unlike CreateLoggerDb's version, this T_CERTIFICATE is keyed on C_NUMBER and CERTIFICATE
        ' together. New files already get CreateLoggerDb's single-column key before this runs, so
        ' this shape appears only in files that lacked the table.
        Ret = oleDbConLog.chkTable("C_NUMBER", "T_CERTIFICATE")
        If Ret = 0 Then
            'CertificatesHistory
            sql = "CREATE TABLE T_CERTIFICATE ("
            sql = sql & "C_NUMBER LONG,"
            sql = sql & "CERTIFICATE VARCHAR(50),"
            sql = sql & "SEQNO LONG,"
            sql = sql & "RELNO LONG,"
            sql = sql & "LABO_NAME MEMO,"
            sql = sql & "LABO_ADDRESS MEMO,"
            sql = sql & "STANDARD  MEMO,"
            sql = sql & "TRACEABILITY MEMO,"
            sql = sql & "ENVIRONMENTAL MEMO,"
            sql = sql & "OBSERVATIONS MEMO,"
            sql = sql & "EXECUTOR VARCHAR(40), CONSTRAINT C_NUMBERCERTIFICATEKEY PRIMARY KEY(C_NUMBER,CERTIFICATE) );"
            oleDbConLog.DDL(sql)

        End If


        Ret = oleDbConLog.chkTable("ALARM_PATTERN2ND", "FACTORY2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE FACTORY2012 ADD ALARM_PATTERN2ND INTEGER")
        End If

        Ret = oleDbConLog.chkTable("COLD_DISTRICTS", "OTHER2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE OTHER2012 ADD COLD_DISTRICTS INTEGER")
            oleDbConLog.DDL("ALTER TABLE OTHER2012 ADD DISP_WARMUP_TIME INTEGER")
            oleDbConLog.DDL("ALTER TABLE OTHER2012 ADD WARMUP_TIME INTEGER")
            oleDbConLog.DDL("ALTER TABLE OTHER2012 ADD VIBRATION INTEGER")

        End If

        ' Repeats the FACTORY2012 check above; by now the column exists, so this adds nothing.
        Ret = oleDbConLog.chkTable("ALARM_PATTERN2ND", "FACTORY2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE FACTORY2012 ADD ALARM_PATTERN2ND INTEGER")
        End If

        Ret = oleDbConLog.chkTable("TWA_TYPE", "OTHER2012")
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE OTHER2012 ADD TWA_TYPE INTEGER")
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("POWER_OFF_PASSWORD_ONOFF", "SETUP2012")
        ' This group of SETUP2012 columns is not in CreateConfigDb's table, so this is also how
        ' new files get them.
        If Ret = -1 Then
            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD POWER_OFF_PASSWORD_ONOFF INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD FAIL_ACT INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD DISP_MAX_SPAN INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD AUTO_WAKEUP INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD WAKEUP_TIME VARCHAR(10)")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD ONE_TOUCH_CAL_TIME INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD BUZZER_SELECT INTEGER")

            oleDbConLog.DDL("ALTER TABLE SETUP2012 ADD SENSOR_START VARCHAR(6)")

        End If


        oleDbConLog.Disconnect()
    End Sub

    ''' <summary>
    ''' Creates the per-device configuration tables in the log database, each only when chkTable
    ''' reports it missing, so tables already present are left as they are. Every table is keyed on
    ''' ID LONG through a separate ALTER TABLE after the CREATE. IDS is the table whose largest ID
    ''' Main uses to number new device logs.
    ''' </summary>
    Public Sub CreateConfigDb(ByVal DataLocation As String)
        Dim oleDbConConf As General.OleDbCon
        Dim sql As String
        Dim Ret As Integer

        ' Opens the file the caller gives; Main passes g_Setting.DataLocation.
        oleDbConConf = New General.OleDbCon(DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "IDS")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE IDS (ID LONG,"
            sql = sql & "TYPE INTEGER,"
            sql = sql & "MODEL VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "STATIONID INTEGER,"
            sql = sql & "USERID INTEGER,"
            sql = sql & "STATION VARCHAR(20),"
            sql = sql & "[USER] VARCHAR(20),"
            sql = sql & "DATE_TIME DATE,"
            sql = sql & "LOAD_DATE DATE,"
            sql = sql & "OPERATOR VARCHAR(40),"
            sql = sql & "[NOTE] MEMO,"
            sql = sql & "TREND_CYCLE INTEGER,"
            sql = sql & "ROMNO VARCHAR(5),"
            sql = sql & "[SUM] VARCHAR(4),"
            sql = sql & "CRADLE_ROMNO VARCHAR(5),"
            sql = sql & "CRADLE_SUM VARCHAR(4),"
            sql = sql & "CRADLE_SERIALNO VARCHAR(20)"
            sql = sql & ");"
            oleDbConConf.DDL(sql)
            ' The key is added after the CREATE; if the table already existed, neither statement
            ' runs.
            sql = "ALTER TABLE IDS ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "PORT")
        ' PORT repeats one block of twenty columns for channels 1 to 7, told apart only by the
        ' digit suffix, so any channel added later must repeat the whole block.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE PORT (ID LONG,"
            sql = sql & "GASNAME1 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE1 INTEGER,"
            sql = sql & "POINT1 INTEGER,"
            sql = sql & "ZERO_SUPPRESS1 INTEGER,"
            sql = sql & "FULL_SCALE1 FLOAT,"
            sql = sql & "DIGIT1 FLOAT,"
            sql = sql & "UNIT1 INTEGER,"
            sql = sql & "WARNING1 FLOAT,"
            sql = sql & "ALARM1 FLOAT,"
            sql = sql & "STEL1 FLOAT,"
            sql = sql & "TWA1 FLOAT,"
            sql = sql & "CAL_DATE1 DATE,"
            sql = sql & "CAL_BEFORE1 FLOAT,"
            sql = sql & "CAL_AFTER1 FLOAT,"
            sql = sql & "BUMP_DATE1 DATE,"
            sql = sql & "BUMP_RESULT1 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION1 FLOAT,"
            sql = sql & "AUTO_CAL1 FLOAT,"
            sql = sql & "ZERO_FOLLOWER1 INTEGER,"
            sql = sql & "CHANNEL_MAP1 INTEGER,"
            sql = sql & "GASNAME2 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE2 INTEGER,"
            sql = sql & "POINT2 INTEGER,"
            sql = sql & "ZERO_SUPPRESS2 INTEGER,"
            sql = sql & "FULL_SCALE2 FLOAT,"
            sql = sql & "DIGIT2 FLOAT,"
            sql = sql & "UNIT2 INTEGER,"
            sql = sql & "WARNING2 FLOAT,"
            sql = sql & "ALARM2 FLOAT,"
            sql = sql & "STEL2 FLOAT,"
            sql = sql & "TWA2 FLOAT,"
            sql = sql & "CAL_DATE2 DATE,"
            sql = sql & "CAL_BEFORE2 FLOAT,"
            sql = sql & "CAL_AFTER2 FLOAT,"
            sql = sql & "BUMP_DATE2 DATE,"
            sql = sql & "BUMP_RESULT2 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION2 FLOAT,"
            sql = sql & "AUTO_CAL2 FLOAT,"
            sql = sql & "ZERO_FOLLOWER2 INTEGER,"
            sql = sql & "CHANNEL_MAP2 INTEGER,"
            sql = sql & "GASNAME3 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE3 INTEGER,"
            sql = sql & "POINT3 INTEGER,"
            sql = sql & "ZERO_SUPPRESS3 INTEGER,"
            sql = sql & "FULL_SCALE3 FLOAT,"
            sql = sql & "DIGIT3 FLOAT,"
            sql = sql & "UNIT3 INTEGER,"
            sql = sql & "WARNING3 FLOAT,"
            sql = sql & "ALARM3 FLOAT,"
            sql = sql & "STEL3 FLOAT,"
            sql = sql & "TWA3 FLOAT,"
            sql = sql & "CAL_DATE3 DATE,"
            sql = sql & "CAL_BEFORE3 FLOAT,"
            sql = sql & "CAL_AFTER3 FLOAT,"
            sql = sql & "BUMP_DATE3 DATE,"
            sql = sql & "BUMP_RESULT3 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION3 FLOAT,"
            sql = sql & "AUTO_CAL3 FLOAT,"
            sql = sql & "ZERO_FOLLOWER3 INTEGER,"
            sql = sql & "CHANNEL_MAP3 INTEGER,"
            sql = sql & "GASNAME4 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE4 INTEGER,"
            sql = sql & "POINT4 INTEGER,"
            sql = sql & "ZERO_SUPPRESS4 INTEGER,"
            sql = sql & "FULL_SCALE4 FLOAT,"
            sql = sql & "DIGIT4 FLOAT,"
            sql = sql & "UNIT4 INTEGER,"
            sql = sql & "WARNING4 FLOAT,"
            sql = sql & "ALARM4 FLOAT,"
            sql = sql & "STEL4 FLOAT,"
            sql = sql & "TWA4 FLOAT,"
            sql = sql & "CAL_DATE4 DATE,"
            sql = sql & "CAL_BEFORE4 FLOAT,"
            sql = sql & "CAL_AFTER4 FLOAT,"
            sql = sql & "BUMP_DATE4 DATE,"
            sql = sql & "BUMP_RESULT4 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION4 FLOAT,"
            sql = sql & "AUTO_CAL4 FLOAT,"
            sql = sql & "ZERO_FOLLOWER4 INTEGER,"
            sql = sql & "CHANNEL_MAP4 INTEGER,"
            sql = sql & "GASNAME5 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE5 INTEGER,"
            sql = sql & "POINT5 INTEGER,"
            sql = sql & "ZERO_SUPPRESS5 INTEGER,"
            sql = sql & "FULL_SCALE5 FLOAT,"
            sql = sql & "DIGIT5 FLOAT,"
            sql = sql & "UNIT5 INTEGER,"
            sql = sql & "WARNING5 FLOAT,"
            sql = sql & "ALARM5 FLOAT,"
            sql = sql & "STEL5 FLOAT,"
            sql = sql & "TWA5 FLOAT,"
            sql = sql & "CAL_DATE5 DATE,"
            sql = sql & "CAL_BEFORE5 FLOAT,"
            sql = sql & "CAL_AFTER5 FLOAT,"
            sql = sql & "BUMP_DATE5 DATE,"
            sql = sql & "BUMP_RESULT5 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION5 FLOAT,"
            sql = sql & "AUTO_CAL5 FLOAT,"
            sql = sql & "ZERO_FOLLOWER5 INTEGER,"
            sql = sql & "CHANNEL_MAP5 INTEGER,"
            sql = sql & "GASNAME6 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE6 INTEGER,"
            sql = sql & "POINT6 INTEGER,"
            sql = sql & "ZERO_SUPPRESS6 INTEGER,"
            sql = sql & "FULL_SCALE6 FLOAT,"
            sql = sql & "DIGIT6 FLOAT,"
            sql = sql & "UNIT6 INTEGER,"
            sql = sql & "WARNING6 FLOAT,"
            sql = sql & "ALARM6 FLOAT,"
            sql = sql & "STEL6 FLOAT,"
            sql = sql & "TWA6 FLOAT,"
            sql = sql & "CAL_DATE6 DATE,"
            sql = sql & "CAL_BEFORE6 FLOAT,"
            sql = sql & "CAL_AFTER6 FLOAT,"
            sql = sql & "BUMP_DATE6 DATE,"
            sql = sql & "BUMP_RESULT6 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION6 FLOAT,"
            sql = sql & "AUTO_CAL6 FLOAT,"
            sql = sql & "ZERO_FOLLOWER6 INTEGER,"
            sql = sql & "CHANNEL_MAP6 INTEGER,"
            sql = sql & "GASNAME7 VARCHAR(10),"
            sql = sql & "SENSOR_TYPE7 INTEGER,"
            sql = sql & "POINT7 INTEGER,"
            sql = sql & "ZERO_SUPPRESS7 INTEGER,"
            sql = sql & "FULL_SCALE7 FLOAT,"
            sql = sql & "DIGIT7 FLOAT,"
            sql = sql & "UNIT7 INTEGER,"
            sql = sql & "WARNING7 FLOAT,"
            sql = sql & "ALARM7 FLOAT,"
            sql = sql & "STEL7 FLOAT,"
            sql = sql & "TWA7 FLOAT,"
            sql = sql & "CAL_DATE7 DATE,"
            sql = sql & "CAL_BEFORE7 FLOAT,"
            sql = sql & "CAL_AFTER7 FLOAT,"
            sql = sql & "BUMP_DATE7 DATE,"
            sql = sql & "BUMP_RESULT7 FLOAT,"
            sql = sql & "BUMP_CONCENTRATION7 FLOAT,"
            sql = sql & "AUTO_CAL7 FLOAT,"
            sql = sql & "ZERO_FOLLOWER7 INTEGER,"
            sql = sql & "CHANNEL_MAP7 INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE PORT ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "SETUP")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE SETUP (ID LONG,"
            sql = sql & "LBMODE INTEGER,"
            sql = sql & "BARHOLE_TIME INTEGER,"
            sql = sql & "AUTO_ZERO INTEGER,"
            sql = sql & "CONVERSION INTEGER,"
            sql = sql & "PASSWORD_ONOFF INTEGER,"
            sql = sql & "[PASSWORD] VARCHAR(4),"
            sql = sql & "[LANGUAGE] INTEGER,"
            sql = sql & "ALARM_PATTERN INTEGER,"
            sql = sql & "CAL_LIMIT INTEGER,"
            sql = sql & "ID_DISP INTEGER,"
            sql = sql & "CAL_PAST_DUE_ACT INTEGER,"
            sql = sql & "CAL_REMINDER INTEGER,"
            sql = sql & "LUNCH_BREAK INTEGER,"
            sql = sql & "ALARM_SILENCE INTEGER,"
            sql = sql & "CONFIRMATION_BEEP INTEGER,"
            sql = sql & "OVERWRITE INTEGER,"
            sql = sql & "BACKLIGHT_TIME INTEGER,"
            sql = sql & "CONTRAST INTEGER,"
            sql = sql & "OXY_ALARM_TYPE INTEGER,"
            sql = sql & "DATA_LOG_CLEAR INTEGER,"
            sql = sql & "HC_MODE INTEGER,"
            sql = sql & "BATTERY INTEGER,"
            sql = sql & "SPAN_FACTOR INTEGER,"
            sql = sql & "DATE_FORMAT INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE SETUP ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "FACTORY")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE FACTORY (ID LONG,"
            sql = sql & "IR_AUTO_RANGE INTEGER,"
            sql = sql & "LOGO_DISP INTEGER,"
            sql = sql & "DEMAND_ZERO INTEGER,"
            sql = sql & "ME_MARK_DISP INTEGER,"
            sql = sql & "ALIVE_MARK_DISP INTEGER,"
            sql = sql & "LOG_REMAIN_DISP INTEGER,"
            sql = sql & "ALARM_SETTING_DISP INTEGER,"
            sql = sql & "GAS_NAME_DISP INTEGER,"
            sql = sql & "USER_LOGO VARCHAR(20),"
            sql = sql & "ALTERNATE_RANGE INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE FACTORY ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "OTHER")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE OTHER (ID LONG,"
            sql = sql & "LEAK_BUZZER INTEGER,"
            sql = sql & "FACTORY_SERIAL VARCHAR(20),"
            sql = sql & "CAT_UNIT INTEGER,"
            sql = sql & "OTHER_EV INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE OTHER ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "OPT")
        ' OPT holds three option channels of five columns each, numbered 1 to 3.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE OPT (ID LONG,"
            sql = sql & "TYPE_FLAG1 INTEGER,"
            sql = sql & "CHG_CONCENTRATION1 FLOAT,"
            sql = sql & "FULL_SCALE1 FLOAT,"
            sql = sql & "POINT1 INTEGER,"
            sql = sql & "UNIT1 INTEGER,"
            sql = sql & "TYPE_FLAG2 INTEGER,"
            sql = sql & "CHG_CONCENTRATION2 FLOAT,"
            sql = sql & "FULL_SCALE2 FLOAT,"
            sql = sql & "POINT2 INTEGER,"
            sql = sql & "UNIT2 INTEGER,"
            sql = sql & "TYPE_FLAG3 INTEGER,"
            sql = sql & "CHG_CONCENTRATION3 FLOAT,"
            sql = sql & "FULL_SCALE3 FLOAT,"
            sql = sql & "POINT3 INTEGER,"
            sql = sql & "UNIT3 INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE OPT ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "INTERNAL")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE INTERNAL (ID LONG,"
            sql = sql & "NORMAL_EV INTEGER,"
            sql = sql & "ME_EV INTEGER,"
            sql = sql & "NORMAL_DA INTEGER,"
            sql = sql & "ME_DA INTEGER,"
            sql = sql & "H2_DA INTEGER,"
            sql = sql & "NORMAL_ZERO_DA INTEGER,"
            sql = sql & "ME_ZERO_DA INTEGER,"
            sql = sql & "ME_ZERO_L INTEGER,"
            sql = sql & "ME_ZERO_M INTEGER,"
            sql = sql & "ME_ZERO_H INTEGER,"
            sql = sql & "ME_SPAN INTEGER,"
            sql = sql & "CAT_ZERO_L INTEGER,"
            sql = sql & "CAT_ZERO_M INTEGER,"
            sql = sql & "CAT_ZERO_H INTEGER,"
            sql = sql & "OXY_ZERO INTEGER,"
            sql = sql & "H2S_ZERO INTEGER,"
            sql = sql & "CO_ZERO INTEGER,"
            sql = sql & "OP1_ZERO INTEGER,"
            sql = sql & "OP2_ZERO INTEGER,"
            sql = sql & "OP3_ZERO INTEGER,"
            sql = sql & "CAT_SPAN INTEGER,"
            sql = sql & "OXY_SPAN INTEGER,"
            sql = sql & "H2S_SPAN INTEGER,"
            sql = sql & "CO_SPAN INTEGER,"
            sql = sql & "OP1_SPAN INTEGER,"
            sql = sql & "OP2_SPAN INTEGER,"
            sql = sql & "OP3_SPAN INTEGER)"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE INTERNAL ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "GASNAME")
        ' CAT_OTHER_SELECT is created here; AlterLoggerDb adds it to GASNAME tables made without
        ' it.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE GASNAME (ID LONG,"
            sql = sql & "CAT_LNAME VARCHAR(20),"
            sql = sql & "CAT_OTHER_LNAME VARCHAR(20),"
            sql = sql & "OP1_LNAME VARCHAR(20),"
            sql = sql & "OP2_LNAME VARCHAR(20),"
            sql = sql & "OP3_LNAME VARCHAR(20),"
            sql = sql & "TC_OTHER_LNAME VARCHAR(20),"
            sql = sql & "CAT_RATIO LONG,"
            sql = sql & "CAT_OTHER_RATIO LONG,"
            sql = sql & "TC_OTHER_RATIO LONG,"
            sql = sql & "CAT_FACTOR_RATIO LONG,"
            sql = sql & "CAT_NAME VARCHAR(3),"
            sql = sql & "OXY_NAME VARCHAR(3),"
            sql = sql & "H2S_NAME VARCHAR(3),"
            sql = sql & "CO_NAME VARCHAR(3),"
            sql = sql & "CAT_OTHER_NAME VARCHAR(3),"
            sql = sql & "OPT1_NAME VARCHAR(3),"
            sql = sql & "OPT2_NAME VARCHAR(3),"
            sql = sql & "OPT3_NAME VARCHAR(3),"
            sql = sql & "TC_OTHER_NAME VARCHAR(3),"
            sql = sql & "CAT_OTHER_SELECT INTEGER)"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE GASNAME ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "CAT_ALARM")
        ' OXY_INERT and its two FLOAT companions are created here; AlterLoggerDb adds the same
        ' three columns to older files.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE CAT_ALARM (ID LONG,"
            sql = sql & "PPM_WARNING LONG,"
            sql = sql & "PPM_ALARM LONG,"
            sql = sql & "VOL_WARNING FLOAT,"
            sql = sql & "VOL_ALARM FLOAT,"
            sql = sql & "OXY_INERT INTEGER,"
            sql = sql & "OXY_INERT_1 FLOAT,"
            sql = sql & "OXY_INERT_2 FLOAT);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE CAT_ALARM ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "TABLE_DATA")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE TABLE_DATA (ID LONG,"
            sql = sql & "[USER] MEMO,"
            sql = sql & "STATION MEMO,"
            sql = sql & "CONVERSION_COUNT INTEGER,"
            sql = sql & "CAT_CONVERSION MEMO,"
            sql = sql & "PID_HIGH_RANGE MEMO,"
            sql = sql & "PID_LOW_RANGE MEMO);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE TABLE_DATA ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "SETUP2012")
        ' This table has BUMP_REMINDER_GAS, CAL_REMINDER_GAS and PUMP_ONOFF_DISP from the start;
        ' the POWER_OFF_PASSWORD_ONOFF group is left to AlterLoggerDb.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE SETUP2012 (ID LONG,"
            sql = sql & "BUMP_LIMIT INTEGER,"
            sql = sql & "BUMP_REMINDER INTEGER,"
            sql = sql & "BUMP_REMINDER_GAS INTEGER,"
            sql = sql & "BUMP_PAST_DUE_ACT INTEGER,"
            sql = sql & "BUMP_TIME INTEGER,"
            sql = sql & "BUMP_TOLERANCE INTEGER,"
            sql = sql & "BUMP_CAL_TIME INTEGER,"
            sql = sql & "BUMP_FAIL_CAL INTEGER,"
            sql = sql & "CONFIRMATION_BEEP INTEGER,"
            sql = sql & "OVERWRITE INTEGER,"
            sql = sql & "CAL_LIMIT INTEGER,"
            sql = sql & "CAL_REMINDER INTEGER,"
            sql = sql & "CAL_REMINDER_GAS INTEGER,"
            sql = sql & "CAL_PAST_DUE_ACT INTEGER,"
            sql = sql & "ID_DISP INTEGER,"
            sql = sql & "PUMP_ONOFF_DISP INTEGER,"
            sql = sql & "BACKLIGHT_TIME INTEGER,"
            sql = sql & "AUTO_ZERO INTEGER,"
            sql = sql & "DEMAND_ZERO INTEGER,"
            sql = sql & "PASSWORD_ONOFF INTEGER,"
            sql = sql & "[PASSWORD] VARCHAR(4));"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE SETUP2012 ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' ALARM_PATTERN2ND is not created here; AlterLoggerDb adds it.
        Ret = oleDbConConf.chkTable("ID", "FACTORY2012")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE FACTORY2012 (ID LONG,"
            sql = sql & "HC_MODE INTEGER,"
            sql = sql & "ALARM_PATTERN INTEGER,"
            sql = sql & "LBMODE INTEGER,"
            sql = sql & "BARHOLE_TIME INTEGER,"
            sql = sql & "LEAK_BUZZER INTEGER,"
            sql = sql & "PPM_AUTO INTEGER,"
            sql = sql & "ALARM_SILENCE INTEGER,"
            sql = sql & "LUNCH_BREAK INTEGER,"
            sql = sql & "DATA_LOG_CLEAR INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE FACTORY2012 ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "OTHER2012")
        ' COLD_DISTRICTS, DISP_WARMUP_TIME, WARMUP_TIME, VIBRATION and TWA_TYPE are added
        ' afterwards by AlterLoggerDb.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE OTHER2012 (ID LONG,"
            sql = sql & "SPEC_NO VARCHAR(10),"
            sql = sql & "FACTORY_SERIAL VARCHAR(20),"
            sql = sql & "BOARD_TYPE INTEGER,"
            sql = sql & "BUMP_FUNC INTEGER,"
            sql = sql & "OXY_ALARM_TYPE INTEGER,"
            sql = sql & "ALARM_FUNC INTEGER,"
            sql = sql & "STEL_TWA_FUNC INTEGER,"
            sql = sql & "DESTINATION INTEGER,"
            sql = sql & "BATTERY INTEGER,"
            sql = sql & "PEAK_BAR_DISP INTEGER);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE OTHER2012 ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "TABLE_DATA2012")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE TABLE_DATA2012 (ID LONG,"
            sql = sql & "[USER] MEMO,"
            sql = sql & "STATION MEMO,"
            sql = sql & "HC_NO INTEGER,"
            sql = sql & "HC_LIST MEMO);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE TABLE_DATA2012 ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConConf.chkTable("ID", "INTERNAL2012")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE INTERNAL2012 (ID LONG,"
            sql = sql & "FLOW_OFFSET INTEGER,"
            sql = sql & "FLOW_THRESHOLD INTEGER,"
            sql = sql & "LEL_ZERO FLOAT,"
            sql = sql & "OXY_ZERO FLOAT,"
            sql = sql & "H2S_ZERO FLOAT,"
            sql = sql & "CO_ZERO FLOAT,"
            sql = sql & "VOL_ZERO FLOAT,"
            sql = sql & "PPM_ZERO FLOAT,"
            sql = sql & "LEL_SPAN FLOAT,"
            sql = sql & "OXY_SPAN FLOAT,"
            sql = sql & "H2S_SPAN FLOAT,"
            sql = sql & "CO_SPAN  FLOAT,"
            sql = sql & "VOL_SPAN FLOAT);"
            oleDbConConf.DDL(sql)
            sql = "ALTER TABLE INTERNAL2012 ADD PRIMARY KEY (ID)"
            oleDbConConf.DDL(sql)
        End If
        oleDbConConf.Disconnect()
    End Sub

    ''' <summary>
    ''' Creates the log data tables. LOG_HEAD holds one row per stored log, keyed on SEQNO, and the
    ''' data and event tables carry RELNO pointing back to a LOG_HEAD.SEQNO; PonPoff joins
    ''' POWER_EVENT to its header this way. The gas columns repeat one block per gas: seven in
    ''' LOG_HEAD and CLATESTHIST, six in the interval, alarm, history and bump tables, and five in
    ''' SNAPSHOT and CLATESTBUMPHIST.
    ''' </summary>
    Public Sub CreateLoggerDb(ByVal DataLocation As String)
        Dim oleDbConLog As General.OleDbCon
        Dim sql As String
        Dim Ret As Integer

        oleDbConLog = New General.OleDbCon(DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "LOG_HEAD")
        ' Each table is built only when chkTable reports it missing (0). A table that exists but
        ' lacks columns is left to AlterLoggerDb.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE LOG_HEAD ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "[NAMES] VARCHAR(40),"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "ROMNUM INTEGER,"
            ' TYPES holds a HeaderTypeEnums value that tells which kind of log the row heads; for
            ' example, PonPoff filters on 7 for power events.
            sql = sql & "TYPES INTEGER,"
            sql = sql & "MODEL VARCHAR(20),"
            sql = sql & "LOGNO INTEGER,"
            sql = sql & "DCOUNT INTEGER,"
            sql = sql & "FOLDERID VARCHAR(10),"
            sql = sql & "DATES DATE,"
            sql = sql & "[LAST] DATE,"
            sql = sql & "[INTERVAL] INTEGER,"
            sql = sql & "SAMPLING INTEGER,"
            sql = sql & "LUNCHBREAK INTEGER,"
            sql = sql & "LEL_LO INTEGER,"
            sql = sql & "LEL_HI INTEGER,"
            sql = sql & "PPM_LO INTEGER,"
            sql = sql & "PPM_HI INTEGER,"
            sql = sql & "VOL_LO INTEGER,"
            sql = sql & "VOL_HI INTEGER,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1FULL FLOAT,"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1AVR FLOAT,"
            sql = sql & "GAS1MAX FLOAT,"
            sql = sql & "GAS1MIN FLOAT,"
            sql = sql & "GAS1WARNING FLOAT,"
            sql = sql & "GAS1ALARM FLOAT,"
            sql = sql & "GAS1TWA FLOAT,"
            sql = sql & "GAS1STEL FLOAT,"
            sql = sql & "GAS1MAXDATE DATE,"
            sql = sql & "GAS1MINDATE DATE,"
            sql = sql & "GAS1RATIO FLOAT,"
            sql = sql & "GAS1_IRHIFS FLOAT,"
            sql = sql & "GAS1_IRHICHG FLOAT,"
            sql = sql & "GAS1_IRHIPNT INTEGER,"
            sql = sql & "GAS1_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2FULL FLOAT,"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2AVR FLOAT,"
            sql = sql & "GAS2MAX FLOAT,"
            sql = sql & "GAS2MIN FLOAT,"
            sql = sql & "GAS2WARNING FLOAT,"
            sql = sql & "GAS2ALARM FLOAT,"
            sql = sql & "GAS2TWA FLOAT,"
            sql = sql & "GAS2STEL FLOAT,"
            sql = sql & "GAS2MAXDATE DATE,"
            sql = sql & "GAS2MINDATE DATE,"
            sql = sql & "GAS2RATIO FLOAT,"
            sql = sql & "GAS2_IRHIFS FLOAT,"
            sql = sql & "GAS2_IRHICHG FLOAT,"
            sql = sql & "GAS2_IRHIPNT INTEGER,"
            sql = sql & "GAS2_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3FULL FLOAT,"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3AVR FLOAT,"
            sql = sql & "GAS3MAX FLOAT,"
            sql = sql & "GAS3MIN FLOAT,"
            sql = sql & "GAS3WARNING FLOAT,"
            sql = sql & "GAS3ALARM FLOAT,"
            sql = sql & "GAS3TWA FLOAT,"
            sql = sql & "GAS3STEL FLOAT,"
            sql = sql & "GAS3MAXDATE DATE,"
            sql = sql & "GAS3MINDATE DATE,"
            sql = sql & "GAS3RATIO FLOAT,"
            sql = sql & "GAS3_IRHIFS FLOAT,"
            sql = sql & "GAS3_IRHICHG FLOAT,"
            sql = sql & "GAS3_IRHIPNT INTEGER,"
            sql = sql & "GAS3_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4AVR FLOAT,"
            sql = sql & "GAS4MAX FLOAT,"
            sql = sql & "GAS4MIN FLOAT,"
            sql = sql & "GAS4WARNING FLOAT,"
            sql = sql & "GAS4ALARM FLOAT,"
            sql = sql & "GAS4TWA FLOAT,"
            sql = sql & "GAS4STEL FLOAT,"
            sql = sql & "GAS4MAXDATE DATE,"
            sql = sql & "GAS4MINDATE DATE,"
            sql = sql & "GAS4RATIO FLOAT,"
            sql = sql & "GAS4_IRHIFS FLOAT,"
            sql = sql & "GAS4_IRHICHG FLOAT,"
            sql = sql & "GAS4_IRHIPNT INTEGER,"
            sql = sql & "GAS4_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5FULL FLOAT,"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5AVR FLOAT,"
            sql = sql & "GAS5MAX FLOAT,"
            sql = sql & "GAS5MIN FLOAT,"
            sql = sql & "GAS5WARNING FLOAT,"
            sql = sql & "GAS5ALARM FLOAT,"
            sql = sql & "GAS5TWA FLOAT,"
            sql = sql & "GAS5STEL FLOAT,"
            sql = sql & "GAS5MAXDATE DATE,"
            sql = sql & "GAS5MINDATE DATE,"
            sql = sql & "GAS5RATIO FLOAT,"
            sql = sql & "GAS5_IRHIFS FLOAT,"
            sql = sql & "GAS5_IRHICHG FLOAT,"
            sql = sql & "GAS5_IRHIPNT INTEGER,"
            sql = sql & "GAS5_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS6NAME VARCHAR(20),"
            sql = sql & "GAS6FULL FLOAT,"
            sql = sql & "GAS6DESIT FLOAT,"
            sql = sql & "GAS6ENABLE YESNO,"
            sql = sql & "GAS6POINT INTEGER,"
            sql = sql & "GAS6UNIT VARCHAR(5),"
            sql = sql & "GAS6AVR FLOAT,"
            sql = sql & "GAS6MAX FLOAT,"
            sql = sql & "GAS6MIN FLOAT,"
            sql = sql & "GAS6WARNING FLOAT,"
            sql = sql & "GAS6ALARM FLOAT,"
            sql = sql & "GAS6TWA FLOAT,"
            sql = sql & "GAS6STEL FLOAT,"
            sql = sql & "GAS6MAXDATE DATE,"
            sql = sql & "GAS6MINDATE DATE,"
            sql = sql & "GAS6RATIO FLOAT,"
            sql = sql & "GAS6_IRHIFS FLOAT,"
            sql = sql & "GAS6_IRHICHG FLOAT,"
            sql = sql & "GAS6_IRHIPNT INTEGER,"
            sql = sql & "GAS6_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS7NAME VARCHAR(20),"
            sql = sql & "GAS7FULL FLOAT,"
            sql = sql & "GAS7DESIT FLOAT,"
            sql = sql & "GAS7ENABLE YESNO,"
            sql = sql & "GAS7POINT INTEGER,"
            sql = sql & "GAS7UNIT VARCHAR(5),"
            sql = sql & "GAS7AVR FLOAT,"
            sql = sql & "GAS7MAX FLOAT,"
            sql = sql & "GAS7MIN FLOAT,"
            sql = sql & "GAS7WARNING FLOAT,"
            sql = sql & "GAS7ALARM FLOAT,"
            sql = sql & "GAS7TWA FLOAT,"
            sql = sql & "GAS7STEL FLOAT,"
            sql = sql & "GAS7MAXDATE DATE,"
            sql = sql & "GAS7MINDATE DATE,"
            sql = sql & "GAS7RATIO FLOAT,"
            sql = sql & "GAS7_IRHIFS FLOAT,"
            sql = sql & "GAS7_IRHICHG FLOAT,"
            sql = sql & "GAS7_IRHIPNT INTEGER,"
            sql = sql & "GAS7_IRHIUNIT VARCHAR(5));"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "INTERVAL_DATA")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE INTERVAL_DATA ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "DATETIMES DATE,"
            sql = sql & "EVTTIME DATE,"
            sql = sql & "GAS1VALUE FLOAT,"
            sql = sql & "GAS1CNT INTEGER,"
            sql = sql & "GAS2VALUE FLOAT,"
            sql = sql & "GAS2CNT INTEGER,"
            sql = sql & "GAS3VALUE FLOAT,"
            sql = sql & "GAS3CNT INTEGER,"
            sql = sql & "GAS4VALUE FLOAT,"
            sql = sql & "GAS4CNT INTEGER,"
            sql = sql & "GAS5VALUE FLOAT,"
            sql = sql & "GAS5CNT INTEGER,"
            sql = sql & "GAS6VALUE FLOAT,"
            sql = sql & "GAS6CNT INTEGER);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "INTERVAL_EVENT")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE INTERVAL_EVENT ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "DATETIMES DATE,"
            sql = sql & "BASEDATE DATE,"
            sql = sql & "GAS1EVENT INTEGER,"
            sql = sql & "GAS2EVENT INTEGER,"
            sql = sql & "GAS3EVENT INTEGER,"
            sql = sql & "GAS4EVENT INTEGER,"
            sql = sql & "GAS5EVENT INTEGER,"
            sql = sql & "GAS6EVENT INTEGER,"
            ' New tables include COMMONDATA; AlterLoggerDb adds it to older ones.
            sql = sql & "COMMONDATA VARCHAR(20));"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "ALARM_DATA")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE ALARM_DATA ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "DATETIMES DATE,"
            sql = sql & "GAS1VALUE FLOAT,"
            sql = sql & "GAS2VALUE FLOAT,"
            sql = sql & "GAS3VALUE FLOAT,"
            sql = sql & "GAS4VALUE FLOAT,"
            sql = sql & "GAS5VALUE FLOAT,"
            sql = sql & "GAS6VALUE FLOAT);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "CHISTORY")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE CHISTORY ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "DATES DATE,"
            sql = sql & "CRADLE VARCHAR(20),"
            sql = sql & "CAL_DATE_PC DATE,"
            sql = sql & "PROCESS_ERR INTEGER,"
            sql = sql & "LUNCHBREAK INTEGER,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1FULL FLOAT,"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1RATIO FLOAT,"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1BEFORE FLOAT,"
            sql = sql & "GAS1AFTER FLOAT,"
            sql = sql & "GAS1_IRHIFS FLOAT,"
            sql = sql & "GAS1_IRHICHG FLOAT,"
            sql = sql & "GAS1_IRHIPNT INTEGER,"
            sql = sql & "GAS1_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2FULL FLOAT,"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2RATIO FLOAT,"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2BEFORE FLOAT,"
            sql = sql & "GAS2AFTER FLOAT,"
            sql = sql & "GAS2_IRHIFS FLOAT,"
            sql = sql & "GAS2_IRHICHG FLOAT,"
            sql = sql & "GAS2_IRHIPNT INTEGER,"
            sql = sql & "GAS2_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3FULL FLOAT,"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3RATIO FLOAT,"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3BEFORE FLOAT,"
            sql = sql & "GAS3AFTER FLOAT,"
            sql = sql & "GAS3_IRHIFS FLOAT,"
            sql = sql & "GAS3_IRHICHG FLOAT,"
            sql = sql & "GAS3_IRHIPNT INTEGER,"
            sql = sql & "GAS3_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4RATIO FLOAT,"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4BEFORE FLOAT,"
            sql = sql & "GAS4AFTER FLOAT,"
            sql = sql & "GAS4_IRHIFS FLOAT,"
            sql = sql & "GAS4_IRHICHG FLOAT,"
            sql = sql & "GAS4_IRHIPNT INTEGER,"
            sql = sql & "GAS4_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5FULL FLOAT,"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5RATIO FLOAT,"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5BEFORE FLOAT,"
            sql = sql & "GAS5AFTER FLOAT,"
            sql = sql & "GAS5_IRHIFS FLOAT,"
            sql = sql & "GAS5_IRHICHG FLOAT,"
            sql = sql & "GAS5_IRHIPNT INTEGER,"
            sql = sql & "GAS5_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS6NAME VARCHAR(20),"
            sql = sql & "GAS6FULL FLOAT,"
            sql = sql & "GAS6DESIT FLOAT,"
            sql = sql & "GAS6POINT INTEGER,"
            sql = sql & "GAS6UNIT VARCHAR(5),"
            sql = sql & "GAS6RATIO FLOAT,"
            sql = sql & "GAS6ENABLE YESNO,"
            sql = sql & "GAS6BEFORE FLOAT,"
            sql = sql & "GAS6AFTER FLOAT,"
            sql = sql & "GAS6_IRHIFS FLOAT,"
            sql = sql & "GAS6_IRHICHG FLOAT,"
            sql = sql & "GAS6_IRHIPNT INTEGER,"
            sql = sql & "GAS6_IRHIUNIT VARCHAR(5));"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "BUMP")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE BUMP ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "DATES DATE,"
            sql = sql & "CRADLE VARCHAR(20),"
            sql = sql & "DATE_PC DATE,"
            sql = sql & "PROCESS_ERR INTEGER,"
            sql = sql & "LUNCHBREAK INTEGER,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1FULL FLOAT,"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1RATIO FLOAT,"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1BEFORE FLOAT,"
            sql = sql & "GAS1AFTER FLOAT,"
            sql = sql & "GAS1_IRHIFS FLOAT,"
            sql = sql & "GAS1_IRHICHG FLOAT,"
            sql = sql & "GAS1_IRHIPNT INTEGER,"
            sql = sql & "GAS1_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS1JUDGE INTEGER,"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2FULL FLOAT,"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2RATIO FLOAT,"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2BEFORE FLOAT,"
            sql = sql & "GAS2AFTER FLOAT,"
            sql = sql & "GAS2_IRHIFS FLOAT,"
            sql = sql & "GAS2_IRHICHG FLOAT,"
            sql = sql & "GAS2_IRHIPNT INTEGER,"
            sql = sql & "GAS2_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS2JUDGE INTEGER,"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3FULL FLOAT,"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3RATIO FLOAT,"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3BEFORE FLOAT,"
            sql = sql & "GAS3AFTER FLOAT,"
            sql = sql & "GAS3_IRHIFS FLOAT,"
            sql = sql & "GAS3_IRHICHG FLOAT,"
            sql = sql & "GAS3_IRHIPNT INTEGER,"
            sql = sql & "GAS3_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS3JUDGE INTEGER,"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4RATIO FLOAT,"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4BEFORE FLOAT,"
            sql = sql & "GAS4AFTER FLOAT,"
            sql = sql & "GAS4_IRHIFS FLOAT,"
            sql = sql & "GAS4_IRHICHG FLOAT,"
            sql = sql & "GAS4_IRHIPNT INTEGER,"
            sql = sql & "GAS4_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS4JUDGE INTEGER,"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5FULL FLOAT,"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5RATIO FLOAT,"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5BEFORE FLOAT,"
            sql = sql & "GAS5AFTER FLOAT,"
            sql = sql & "GAS5_IRHIFS FLOAT,"
            sql = sql & "GAS5_IRHICHG FLOAT,"
            sql = sql & "GAS5_IRHIPNT INTEGER,"
            sql = sql & "GAS5_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS5JUDGE INTEGER,"
            sql = sql & "GAS6NAME VARCHAR(20),"
            sql = sql & "GAS6FULL FLOAT,"
            sql = sql & "GAS6DESIT FLOAT,"
            sql = sql & "GAS6POINT INTEGER,"
            sql = sql & "GAS6UNIT VARCHAR(5),"
            sql = sql & "GAS6RATIO FLOAT,"
            sql = sql & "GAS6ENABLE YESNO,"
            sql = sql & "GAS6BEFORE FLOAT,"
            sql = sql & "GAS6AFTER FLOAT,"
            sql = sql & "GAS6_IRHIFS FLOAT,"
            sql = sql & "GAS6_IRHICHG FLOAT,"
            sql = sql & "GAS6_IRHIPNT INTEGER,"
            sql = sql & "GAS6_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS6JUDGE INTEGER);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "CLATESTHIST")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE CLATESTHIST ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "CALLIMIT INTEGER,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1FULL FLOAT,"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1RATIO FLOAT,"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1AUTOCAL FLOAT,"
            sql = sql & "GAS1CALDATE DATE,"
            sql = sql & "GAS1BEFORE FLOAT,"
            sql = sql & "GAS1AFTER FLOAT,"
            sql = sql & "GAS1_IRHIFS FLOAT,"
            sql = sql & "GAS1_IRHICHG FLOAT,"
            sql = sql & "GAS1_IRHIPNT INTEGER,"
            sql = sql & "GAS1_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2FULL FLOAT,"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2RATIO FLOAT,"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2AUTOCAL FLOAT,"
            sql = sql & "GAS2CALDATE DATE,"
            sql = sql & "GAS2BEFORE FLOAT,"
            sql = sql & "GAS2AFTER FLOAT,"
            sql = sql & "GAS2_IRHIFS FLOAT,"
            sql = sql & "GAS2_IRHICHG FLOAT,"
            sql = sql & "GAS2_IRHIPNT INTEGER,"
            sql = sql & "GAS2_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3FULL FLOAT,"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3RATIO FLOAT,"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3AUTOCAL FLOAT,"
            sql = sql & "GAS3CALDATE DATE,"
            sql = sql & "GAS3BEFORE FLOAT,"
            sql = sql & "GAS3AFTER FLOAT,"
            sql = sql & "GAS3_IRHIFS FLOAT,"
            sql = sql & "GAS3_IRHICHG FLOAT,"
            sql = sql & "GAS3_IRHIPNT INTEGER,"
            sql = sql & "GAS3_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4RATIO FLOAT,"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4AUTOCAL FLOAT,"
            sql = sql & "GAS4CALDATE DATE,"
            sql = sql & "GAS4BEFORE FLOAT,"
            sql = sql & "GAS4AFTER FLOAT,"
            sql = sql & "GAS4_IRHIFS FLOAT,"
            sql = sql & "GAS4_IRHICHG FLOAT,"
            sql = sql & "GAS4_IRHIPNT INTEGER,"
            sql = sql & "GAS4_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5FULL FLOAT,"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5RATIO FLOAT,"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5AUTOCAL FLOAT,"
            sql = sql & "GAS5CALDATE DATE,"
            sql = sql & "GAS5BEFORE FLOAT,"
            sql = sql & "GAS5AFTER FLOAT,"
            sql = sql & "GAS5_IRHIFS FLOAT,"
            sql = sql & "GAS5_IRHICHG FLOAT,"
            sql = sql & "GAS5_IRHIPNT INTEGER,"
            sql = sql & "GAS5_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS6NAME VARCHAR(20),"
            sql = sql & "GAS6FULL FLOAT,"
            sql = sql & "GAS6DESIT FLOAT,"
            sql = sql & "GAS6POINT INTEGER,"
            sql = sql & "GAS6UNIT VARCHAR(5),"
            sql = sql & "GAS6RATIO FLOAT,"
            sql = sql & "GAS6ENABLE YESNO,"
            sql = sql & "GAS6AUTOCAL FLOAT,"
            sql = sql & "GAS6CALDATE DATE,"
            sql = sql & "GAS6BEFORE FLOAT,"
            sql = sql & "GAS6AFTER FLOAT,"
            sql = sql & "GAS6_IRHIFS FLOAT,"
            sql = sql & "GAS6_IRHICHG FLOAT,"
            sql = sql & "GAS6_IRHIPNT INTEGER,"
            sql = sql & "GAS6_IRHIUNIT VARCHAR(5),"
            sql = sql & "GAS7NAME VARCHAR(20),"
            sql = sql & "GAS7FULL FLOAT,"
            sql = sql & "GAS7DESIT FLOAT,"
            sql = sql & "GAS7POINT INTEGER,"
            sql = sql & "GAS7UNIT VARCHAR(5),"
            sql = sql & "GAS7RATIO FLOAT,"
            sql = sql & "GAS7ENABLE YESNO,"
            sql = sql & "GAS7AUTOCAL FLOAT,"
            sql = sql & "GAS7CALDATE DATE,"
            sql = sql & "GAS7BEFORE FLOAT,"
            sql = sql & "GAS7AFTER FLOAT,"
            sql = sql & "GAS7_IRHIFS FLOAT,"
            sql = sql & "GAS7_IRHICHG FLOAT,"
            sql = sql & "GAS7_IRHIPNT INTEGER,"
            sql = sql & "GAS7_IRHIUNIT VARCHAR(5));"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "ALARM_EVENT")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE ALARM_EVENT ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "GASNO INTEGER,"
            sql = sql & "GASNAME VARCHAR(20),"
            sql = sql & "ALARM_TYPE INTEGER,"
            sql = sql & "DATES DATE);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "TROUBLE_EVENT")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE TROUBLE_EVENT ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "GASNO INTEGER,"
            sql = sql & "GASNAME VARCHAR(20),"
            sql = sql & "ALARM_TYPE INTEGER,"
            sql = sql & "DATES DATE);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "POWER_EVENT")
        ' POWER_TYPE is a YESNO flag. PonPoff reads a non-zero value as a power-on event and 0 as
        ' a power-off event.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE POWER_EVENT ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "LOGCNT LONG,"
            sql = sql & "DATES DATE,"
            sql = sql & "POWER_TYPE YESNO);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "SNAPSHOT")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE SNAPSHOT ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "DATES DATE,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1FULL FLOAT,"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1VAL FLOAT,"
            sql = sql & "GAS1STS INTEGER,"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2FULL FLOAT,"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2VAL FLOAT,"
            sql = sql & "GAS2STS INTEGER,"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3FULL FLOAT,"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3VAL FLOAT,"
            sql = sql & "GAS3STS INTEGER,"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4VAL FLOAT,"
            sql = sql & "GAS4STS INTEGER,"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5FULL FLOAT,"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5VAL FLOAT,"
            sql = sql & "GAS5STS INTEGER);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "LEAK")
        ' LEAK carries a single gas block numbered 4 instead of starting at 1.
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE LEAK ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "RELNO INTEGER,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "DATES DATE,"
            sql = sql & "MODE VARCHAR(5),"
            sql = sql & "FOLDERID VARCHAR(10),"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4FULL FLOAT,"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4VAL FLOAT,"
            sql = sql & "GAS4STS INTEGER);"
            oleDbConLog.DDL(sql)
        End If

        ' Check Table Existing
        Ret = oleDbConLog.chkTable("SEQNO", "CLATESTBUMPHIST")
        If Ret = 0 Then
            sql = ""
            sql = sql & "CREATE TABLE CLATESTBUMPHIST ("
            sql = sql & "SEQNO INTEGER CONSTRAINT SEQNOKEY PRIMARY KEY,"
            sql = sql & "USERID VARCHAR(20),"
            sql = sql & "STATIONID VARCHAR(20),"
            sql = sql & "SERIALNO VARCHAR(20),"
            sql = sql & "WRITEDATES DATE,"
            sql = sql & "BUMPLIMIT INTEGER,"
            sql = sql & "GAS1NAME VARCHAR(20),"
            sql = sql & "GAS1DESIT FLOAT,"
            sql = sql & "GAS1POINT INTEGER,"
            sql = sql & "GAS1UNIT VARCHAR(5),"
            sql = sql & "GAS1ENABLE YESNO,"
            sql = sql & "GAS1CONCENTRATION FLOAT,"
            sql = sql & "GAS1BUMPDATE DATE,"
            sql = sql & "GAS1RESULT FLOAT,"
            sql = sql & "GAS2NAME VARCHAR(20),"
            sql = sql & "GAS2DESIT FLOAT,"
            sql = sql & "GAS2POINT INTEGER,"
            sql = sql & "GAS2UNIT VARCHAR(5),"
            sql = sql & "GAS2ENABLE YESNO,"
            sql = sql & "GAS2CONCENTRATION FLOAT,"
            sql = sql & "GAS2BUMPDATE DATE,"
            sql = sql & "GAS2RESULT FLOAT,"
            sql = sql & "GAS3NAME VARCHAR(20),"
            sql = sql & "GAS3DESIT FLOAT,"
            sql = sql & "GAS3POINT INTEGER,"
            sql = sql & "GAS3UNIT VARCHAR(5),"
            sql = sql & "GAS3ENABLE YESNO,"
            sql = sql & "GAS3CONCENTRATION FLOAT,"
            sql = sql & "GAS3BUMPDATE DATE,"
            sql = sql & "GAS3RESULT FLOAT,"
            sql = sql & "GAS4NAME VARCHAR(20),"
            sql = sql & "GAS4DESIT FLOAT,"
            sql = sql & "GAS4POINT INTEGER,"
            sql = sql & "GAS4UNIT VARCHAR(5),"
            sql = sql & "GAS4ENABLE YESNO,"
            sql = sql & "GAS4CONCENTRATION FLOAT,"
            sql = sql & "GAS4BUMPDATE DATE,"
            sql = sql & "GAS4RESULT FLOAT,"
            sql = sql & "GAS5NAME VARCHAR(20),"
            sql = sql & "GAS5DESIT FLOAT,"
            sql = sql & "GAS5POINT INTEGER,"
            sql = sql & "GAS5UNIT VARCHAR(5),"
            sql = sql & "GAS5ENABLE YESNO,"
            sql = sql & "GAS5CONCENTRATION FLOAT,"
            sql = sql & "GAS5BUMPDATE DATE,"
            sql = sql & "GAS5RESULT FLOAT);"
            oleDbConLog.DDL(sql)
        End If

        'Tableがかわった
        'SeqNoかわった
        Ret = oleDbConLog.chkTable("C_NUMBER", "T_CERTIFICATE")
        If Ret = 0 Then
            'CertificatesHistory
            sql = "CREATE TABLE T_CERTIFICATE ("
            ' In new files T_CERTIFICATE is keyed on C_NUMBER alone; AlterLoggerDb's fallback uses
            ' a two-column key.
            sql = sql & "C_NUMBER LONG CONSTRAINT C_NUMBERKEY PRIMARY KEY,"
            sql = sql & "CERTIFICATE VARCHAR(50),"
            sql = sql & "SEQNO LONG,"
            sql = sql & "RELNO LONG,"
            sql = sql & "LABO_NAME MEMO,"
            sql = sql & "LABO_ADDRESS MEMO,"
            sql = sql & "STANDARD  MEMO,"
            sql = sql & "TRACEABILITY MEMO,"
            sql = sql & "ENVIRONMENTAL MEMO,"
            sql = sql & "OBSERVATIONS MEMO,"
            sql = sql & "EXECUTOR VARCHAR(40));"
            oleDbConLog.DDL(sql)
        End If
        oleDbConLog.Disconnect()

    End Sub

    '-----------------------------------------------------------------------------------------------
    '　ガスの切り替えの元になるテーブル
    '　　　dtbGasGroupのデータでmixの場合、気体グループが変わる
    '-----------------------------------------------------------------------------------------------
    Friend Sub getGasGroup(ByVal type As Short, ByRef gas1 As Short, ByRef gas2 As Short)
        ' Groups the devices waiting on cradles by the calibration gas they need. type 0 selects
        ' devices in CalibrationStandby and type 1 those in BumpStandby. The result is left in
        ' dtbGasGroup. gas1 returns the column index of the single STD mix group and gas2 that of
        ' the single other group, each -1 when there is none and -2 when there are several.
        ' setSolenoidGas takes these two numbers next.
        Dim headColumn As DataColumn = Nothing
        Dim ipRow As DataRow = Nothing

        '---------------------------------------------------------------------
        Dim maxColumnID As Integer = -1
        ' maxColumnID, maxColumnSum and addColumnSum are used after the device scan to find the
        ' busiest STD group.
        Dim maxColumnSum As Integer = 0
        Dim addColumnSum As Integer = 0
        '---------------------------------------------------------------------
        Dim i As Integer
        Dim ii As Integer

        Dim delcnt As Integer
        Dim c As Integer

        Dim gas(3) As String

        Dim itemAddOK As Short
        Dim cradle As BaseCradle
        Dim dev_device As DockingE2.BaseDevice

        Dim blnExist As Boolean
        Dim str_0 As String
        Dim addValue As String
        Dim sensorType As Short
        Dim sensorType2 As Short
        Dim gasFlag As Boolean
        Dim sensorCount As Integer

        Dim tmpOb As Object
        Dim tmpStr As String

        '----------------------------------------------------------------
        '   ガスグループのテーブル作成
        Try

            '2013.09.01 comment.  Gasgroup will have max the number of mix gas .  So it is in the for loop
            g_MixCnt = 4

            ' The whole table is reset on every call, so nothing carries over from an earlier
            ' call.
            dtbGasGroup.TableName = "GasGroup"
            dtbGasGroup.Columns.Clear()

            '   ヘッダ作成
            dtbGasGroup.Columns.Add("Unit SerialNo", System.Type.GetType("System.String"))
            dtbGasGroup.Rows.Clear()

            ' Rows 0 to 3 are the mix slots. Device rows follow from index g_MixCnt on, and the
            ' totals below depend on that.
            For i = 1 To g_MixCnt
                ipRow = dtbGasGroup.NewRow()
                ipRow("Unit SerialNo") = " "
                dtbGasGroup.Rows.Add(ipRow)
            Next

            '   ヘッダ作成
            addValue = ""
            itemAddOK = 0


            For Each cradle In g_Cradles
                dev_device = cradle.Device
                ' Cradles with no docked device are passed over.
                If dev_device Is Nothing = False Then
                    'MIX will only for cal station
                    'Only for calstandby
                    If type = 0 And dev_device.Status = DockingE2.BaseDevice.EnumStatus.CalibrationStandby Or type = 1 And dev_device.Status = DockingE2.BaseDevice.EnumStatus.BumpStandby Then
                        ipRow = dtbGasGroup.NewRow()
                        ipRow("Unit SerialNo") = dev_device.SerialNo
                        dtbGasGroup.Rows.Add(ipRow)
                        ' Every port whose GasCombination entry is above 0 is handled. While the
                        ' device is being counted, its row is the last row of the table.
                        For sensorType = 0 To cradle.Device.SensorCmdCount - 1
                            If dev_device.GasCombination.Read.Sensor(sensorType) > 0 Then

                                ' On MODEL_GX2012, isEnableHC can exclude port 0 or port 4,
                                ' depending on the flammable pattern.
                                If dev_device.Model = MODEL_GX2012 AndAlso isEnableHC(sensorType, dev_device) = False Then
                                    gasFlag = False
                                Else
                                    gasFlag = True
                                End If
                                If gasFlag = True Then

                                    ' A port that isSTD accepts brings in the device's whole STD
                                    ' mix, built from ports 0 to sensorCount. Any other port forms
                                    ' a single-gas group from its own name, unit, auto-calibration
                                    ' density and decimal point.
                                    If isSTD(sensorType, dev_device) = True Then
                                        str_0 = ""
                                        addValue = STDGAS
                                        ' The mix covers ports 0 to 3 in general, ports 0 to 1 on
                                        ' MODEL_CX2, and port 0 alone on the four 03 models
                                        ' listed.
                                        sensorCount = 3
                                        If dev_device.Model = MODEL_CX2 Then
                                            sensorCount = 1
                                        ElseIf dev_device.Model = MODEL_HS03 Or dev_device.Model = MODEL_CO03 Or dev_device.Model = MODEL_GP03 Or dev_device.Model = MODEL_OX03 Then
                                            '1枚目     CO/H2S か MET
                                            sensorCount = 0
                                        End If

                                        ' gas() has four slots, which limits an STD mix to ports 0
                                        ' to 3. Slots past sensorCount stay empty rather than keep
                                        ' the previous device's gases.
                                        ReDim gas(3)
                                        For sensorType2 = 0 To CShort(sensorCount)
                                            If dev_device.Model = MODEL_GX2012 AndAlso isEnableHC(sensorType2, dev_device) = False Then
                                                gasFlag = False
                                            Else
                                                gasFlag = True
                                            End If

                                            ' A skipped port leaves its slot empty but still
                                            ' counts as a slot. For example, with CH4 at 50 on
                                            ' port 0 and OXY at 12 on port 1, addValue becomes
                                            ' 'STD=CH4(50)+OXY(12)'; a + is added only between
                                            ' named gases.
                                            If gasFlag = False OrElse dev_device.GasCombination.Read.Sensor(sensorType2) = 0 OrElse Not isSTD(sensorType2, dev_device) Then
                                                gas(sensorType2) = ""
                                                If sensorType2 = 0 Then
                                                    addValue = STDGAS
                                                End If
                                            Else
                                                gas(sensorType2) = g_ClsOther.GasNameAndUnitStr(Trim(dev_device.Name.Read.Data(sensorType2)), g_ClsOther.CodeUnitStr(dev_device.Unit.Read.Data(sensorType2)), dev_device.AutoCALDensity.Read.SensorValue(sensorType2), dev_device.Point.Read.Point(sensorType2))
                                                addValue = addValue & str_0 & Trim(dev_device.Name.Read.Data(sensorType2)) & "(" & dev_device.AutoCALDensity.Read.SensorValue(sensorType2) & ")"
                                                str_0 = "+"
                                            End If
                                        Next
                                    Else
                                        ' This branch sets only slot 0. Slots 1 to 3 keep their
                                        ' earlier contents, but a single-gas group uses slot 0
                                        ' alone.
                                        gas(0) = g_ClsOther.GasNameAndUnitStr(Trim(dev_device.Name.Read.Data(sensorType)), g_ClsOther.CodeUnitStr(dev_device.Unit.Read.Data(sensorType)), dev_device.AutoCALDensity.Read.SensorValue(sensorType), dev_device.Point.Read.Point(sensorType))
                                        addValue = gas(0)
                                    End If

                                    blnExist = False

                                    ' Looks for an existing group column whose caption IsSameGas
                                    ' treats as equal to addValue. Column 0, which holds the
                                    ' serial numbers, is skipped.
                                    For ii = 1 To dtbGasGroup.Columns.Count - 1
                                        If IsSameGas(addValue, dtbGasGroup.Columns.Item(ii).Caption) Then
                                            ' STD groups compare all four slots; single-gas groups
                                            ' compare only slot 0.
                                            If InStr(addValue, STDGAS) > 0 Then
                                                itemAddOK = 3
                                            Else
                                                itemAddOK = 0
                                            End If

                                            For delcnt = 0 To itemAddOK
                                                ' 2013.09.01 Added.  related with cx2 , strange...: mix all slots: changed h2s part move to below
                                                If gas(delcnt) <> "" AndAlso ((Trim(dev_device.Name.Read.Data(delcnt)) <> "H2S") Or (g_Setting.MixGasType = 0)) Then
                                                    ipRow = dtbGasGroup.Rows(delcnt)
                                                    If Not IsSameGas(ipRow(ii), gas(delcnt)) Then
                                                        Exit For
                                                    End If
                                                End If

                                            Next
                                            ' A For loop that runs to the end leaves its counter
                                            ' one past the upper bound, so delcnt > itemAddOK
                                            ' means every slot matched. The device's count in that
                                            ' column then rises by one. The cell starts as DBNull
                                            ' and the column holds strings, so the count is stored
                                            ' as text such as '1' and late binding adds to it.
                                            If delcnt > itemAddOK Then
                                                '2013.09.01 remaining modified as in the for loop it will be every unit.
                                                ipRow = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)
                                                If ipRow(ii) Is System.DBNull.Value Then
                                                    ipRow(ii) = 1
                                                Else
                                                    ipRow(ii) += 1
                                                End If
                                                blnExist = True
                                            End If
                                        Else
                                            ' For a port numbered 4 or higher whose name differs
                                            ' from the caption, the port still joins any group
                                            ' whose slot 0 holds exactly the same gas string, and
                                            ' the search stops there.
                                            If sensorType >= 4 Then
                                                ipRow = dtbGasGroup.Rows(0)
                                                If ipRow(ii) = gas(0) Then
                                                    ipRow = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)
                                                    If ipRow(ii) Is System.DBNull.Value Then
                                                        ipRow(ii) = 1
                                                    Else
                                                        ipRow(ii) += 1
                                                    End If
                                                    blnExist = True
                                                    Exit For
                                                End If

                                            End If
                                        End If
                                    Next


                                    ' When no group matched, a new column named and captioned
                                    ' addValue is added, its slots are filled from gas(), and the
                                    ' device's count is set to 1.
                                    If blnExist = False Then
                                        'Make new gasgroup

                                        dtbGasGroup.Columns.Add(addValue, System.Type.GetType("System.String"))

                                        If InStr(addValue, STDGAS) > 0 Then
                                            itemAddOK = 3
                                        Else
                                            itemAddOK = 0
                                        End If

                                        ' Single-gas groups fill only slot 0; the other slot cells
                                        ' stay DBNull.
                                        For ii = 0 To itemAddOK
                                            ipRow = dtbGasGroup.Rows(ii)
                                            ipRow(dtbGasGroup.Columns.Count - 1) = gas(ii)
                                        Next

                                        '2013.09.01 remaining modified as in the for loop it will be every unit.
                                        ipRow = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)
                                        ipRow(dtbGasGroup.Columns.Count - 1) = 1
                                    End If
                                End If
                            End If
                        Next

                    End If
                End If
            Next

            '-------------------------------------------------------------------------------------------

        Catch ex As Exception
            ' Any exception ends the device scan, for example adding a column whose name is
            ' already in use. The table keeps whatever was built before the failure, and the
            ' reordering below still runs on it.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try


        maxColumnID = -1
        maxColumnSum = 0
        addColumnSum = 0

        ' Picks the STD group with the most devices by summing its count cells over the device
        ' rows; a tie keeps the lower column. For example, STD groups in columns 2 and 3 with
        ' totals 1 and 2 give maxColumnID 3.
        For i = 1 To dtbGasGroup.Columns.Count - 1
            If InStr(dtbGasGroup.Columns(i).Caption, STDGAS) <> 0 Then
                addColumnSum = 0
                Debug.Print(dtbGasGroup.Columns(i).Caption)
                ' Only device rows are summed; the slot rows above them hold gas names.
                For ii = g_MixCnt To dtbGasGroup.Rows.Count - 1
                    ipRow = dtbGasGroup.Rows(ii)
                    If ipRow(i) Is System.DBNull.Value = False Then
                        addColumnSum += ipRow(i)
                    End If
                Next
                If addColumnSum > maxColumnSum Then
                    maxColumnID = i
                    maxColumnSum = addColumnSum
                End If
            End If
        Next
        'makes highest number group the 2nd column(i.e. default)
        If maxColumnID > 1 Then
            ' Moves that group into column 1, the default, by swapping its cells and caption with
            ' column 1's. Only Caption moves, not ColumnName, so a column's name may no longer
            ' match its caption; the code after this reads captions only.
            For ii = 0 To dtbGasGroup.Rows.Count - 1
                ipRow = dtbGasGroup.Rows(ii)
                tmpOb = ipRow(1)
                ipRow(1) = ipRow(maxColumnID)
                ipRow(maxColumnID) = tmpOb
            Next
            tmpStr = dtbGasGroup.Columns(1).Caption
            dtbGasGroup.Columns(1).Caption = dtbGasGroup.Columns(maxColumnID).Caption
            dtbGasGroup.Columns(maxColumnID).Caption = tmpStr
        End If

        delcnt = 0
        ii = 0
        c = 0
        tmpStr = ""
        str_0 = ""
        '   configから置き換える場合


        'From here only mix
        For i = 2 To dtbGasGroup.Columns.Count - 1

            ' Every other STD group is trimmed against the default in column 1. Each slot gas it
            ' shares with any of column 1's slots is cleared, and for each such match every device
            ' counted in the group moves one count to column 1. The group's caption then becomes
            ' REMAIN, so it no longer reads as STD.
            If InStr(dtbGasGroup.Columns(i).Caption, STDGAS) > 0 Then
                '   ガス名が同一の場所、
                For ii = 0 To g_MixCnt - 1
                    For c = 0 To g_MixCnt - 1
                        ' Both cells must hold a non-empty gas name before they are compared.
                        If Not dtbGasGroup.Rows(c).Item(1) Is System.DBNull.Value AndAlso Not dtbGasGroup.Rows(ii).Item(i) Is System.DBNull.Value Then
                            If dtbGasGroup.Rows(c).Item(1) <> "" AndAlso dtbGasGroup.Rows(ii).Item(i) <> "" Then
                                '   起点(defaultガス) cloum 1 と同じガス名が見つかった場合
                                If IsSameGas(dtbGasGroup.Rows(c).Item(1), dtbGasGroup.Rows(ii).Item(i)) Then
                                    'may be some unit mix is the same type
                                    For delcnt = g_MixCnt To dtbGasGroup.Rows.Count - 1
                                        ipRow = dtbGasGroup.Rows(delcnt)
                                        If Not ipRow(i) Is System.DBNull.Value Then
                                            If ipRow(1) Is System.DBNull.Value Then
                                                ipRow(1) = 1
                                            Else
                                                ipRow(1) += 1
                                            End If
                                            ' For example, a device row with 1 here and nothing in
                                            ' column 1 ends with 0 here and 1 in column 1.
                                            ipRow(i) -= 1

                                        End If
                                    Next
                                    ' The shared slot is cleared, so only gases the default lacks
                                    ' remain in the group.
                                    dtbGasGroup.Rows(ii).Item(i) = System.DBNull.Value
                                Else
                                    '   置き換えガス取得
                                    tmpStr = tmpStr & str_0 & dtbGasGroup.Rows(ii).Item(i)
                                    str_0 = "+"
                                End If
                            End If
                        End If
                    Next
                Next
                '   カラム名を REMAIN に 変更
                dtbGasGroup.Columns.Item(i).Caption = "REMAIN"
            End If
        Next

        '   修正足らなかったrowを削除
        For i = dtbGasGroup.Columns.Count - 1 To 2 Step -1
            ' Walks from the last column down, so RemoveAt does not shift columns still to be
            ' visited. A REMAIN group is dropped as soon as one device row holds 0 in it, as left
            ' by the transfers above.
            If dtbGasGroup.Columns.Item(i).Caption = "REMAIN" Then
                For ii = g_MixCnt To dtbGasGroup.Rows.Count - 1
                    ipRow = dtbGasGroup.Rows(ii)
                    If Not ipRow(i) Is System.DBNull.Value Then
                        If ipRow(i) = 0 Then
                            ' 置き換えなくなったら、対象カラムを削除
                            dtbGasGroup.Columns.RemoveAt(i)
                            ' One zero is enough; the column is gone, so the row loop ends.
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        ' CH4,iC4H10で使う性とCOの2つがあるときOXYの列を加える
        ' その結果、セット数をするときにこれらのどれかを使うかが選ばれるようになる。

        'IBUより、CH4>300ppmの場合も1v%を条件としていたため、
        'CH4>1v%の場合も、対象に加える必要が出てきた。

        gas2 = -1
        ' When the default group is an STD mix, a single-gas group of CH4 or i-C4H10 in ppm is
        ' moved into column 1, ahead of the mix. The two InStr results are combined with bitwise
        ' Or, which is non-zero when either name appears.
        If InStr(dtbGasGroup.Columns.Item(1).Caption, STDGAS) > 0 Then

            For i = 2 To dtbGasGroup.Columns.Count - 1
                If (InStr(dtbGasGroup.Columns.Item(i).Caption, "CH4") Or InStr(dtbGasGroup.Columns.Item(i).Caption, "i-C4H10")) <> 0 AndAlso InStr(dtbGasGroup.Columns.Item(i).Caption, "ppm") <> 0 Then '=>modified >> changed to Or. so if one of them ,not both needed to create this  20130823

                    ' The move uses a spare column. It is added at the end and carried down to
                    ' column 1 by swapping neighbours, which shifts columns 1 onward one place to
                    ' the right. Captions are copied down along the way, so column 1 keeps its old
                    ' caption for now.
                    dtbGasGroup.Columns.Add()
                    For ii = dtbGasGroup.Columns.Count - 1 To 2 Step -1

                        For delcnt = 0 To dtbGasGroup.Rows.Count - 1
                            tmpOb = dtbGasGroup.Rows(delcnt).Item(ii)
                            dtbGasGroup.Rows(delcnt).Item(ii) = dtbGasGroup.Rows(delcnt).Item(ii - 1)
                            dtbGasGroup.Rows(delcnt).Item(ii - 1) = tmpOb
                        Next

                        dtbGasGroup.Columns.Item(ii).Caption = dtbGasGroup.Columns.Item(ii - 1).Caption
                    Next

                    ' The matched group has shifted one place to the right.
                    i = i + 1

                    ' Column 1, now the spare, trades cells and caption with the matched group,
                    ' which becomes column 1, and the spare, now carrying the old caption, is
                    ' removed. For example, [STD mix, A, CH4 ppm] ends as [CH4 ppm, STD mix, A].
                    For delcnt = 0 To dtbGasGroup.Rows.Count - 1
                        tmpOb = dtbGasGroup.Rows(delcnt).Item(1)
                        dtbGasGroup.Rows(delcnt).Item(1) = dtbGasGroup.Rows(delcnt).Item(i)
                        dtbGasGroup.Rows(delcnt).Item(i) = tmpOb
                    Next

                    tmpStr = dtbGasGroup.Columns.Item(1).Caption
                    dtbGasGroup.Columns.Item(1).Caption = dtbGasGroup.Columns.Item(i).Caption
                    dtbGasGroup.Columns.Item(i).Caption = tmpStr


                    dtbGasGroup.Columns.RemoveAt(i)
                End If
            Next
        End If

        ' -1 means no group of that kind, and -2 means more than one.
        gas1 = -1

        ' REMAIN groups count as non-STD here, so any that are left make gas2 -2. For example,
        ' [STD mix, CH4 ppm] ends as [CH4 ppm, STD mix], which gives gas2 = 1 and gas1 = 2.
        For i = 1 To dtbGasGroup.Columns.Count - 1
            If InStr(dtbGasGroup.Columns.Item(i).Caption, STDGAS) > 0 Then
                If gas1 = -1 Then
                    gas1 = i
                Else
                    gas1 = -2
                End If
            Else
                If gas2 = -1 Then
                    gas2 = i
                Else
                    gas2 = -2
                End If

            End If
        Next

    End Sub

    '-----------------------------------------------------------------------------------------------
    'STDガスの状態
    '
    '-----------------------------------------------------------------------------------------------
    Friend Function isSTD(ByVal port As Integer, ByRef dev As DockingE2.BaseDevice) As Boolean
        ' Decides whether a port belongs to the device's STD mix instead of forming its own group.
        ' MODEL_CX2 counts only port 0, and the four 03 models count every port. On other models:
        ' port 0 counts when named CH4, IBU or i-C4H10; port 1 always counts; port 2 counts on
        ' MODEL_GX2012 or when MixGasType is 0; port 3 counts off MODEL_GX2012, or on it when
        ' MixGasType is 0 and the sensor is SensorTOX; ports 4 and up never count.
        Dim blnSTD As Boolean = False

        If dev.Model = MODEL_CX2 Then
            If port = 0 Then
                blnSTD = True
            Else
                blnSTD = False
            End If
        ElseIf dev.Model = MODEL_HS03 Or dev.Model = MODEL_CO03 Or dev.Model = MODEL_GP03 Or dev.Model = MODEL_OX03 Then ' that cradle type
            '   String mode
            blnSTD = True

        Else
            Select Case port
                Case 0
                    If dev.Name.Read.Data(port) = "CH4" Or dev.Name.Read.Data(port) = "IBU" Or dev.Name.Read.Data(port) = "i-C4H10" Then
                        blnSTD = True
                    Else
                        blnSTD = False
                    End If

                Case 1
                    'STD for default only for port1
                    blnSTD = True

                Case 2
                    'gx2012 always show. else mode
                    If dev.Model = MODEL_GX2012 Then
                        blnSTD = True
                    Else
                        If g_Setting.MixGasType = 0 Then
                            blnSTD = True
                        Else
                            blnSTD = False
                        End If
                    End If

                Case 3
                    'gx2012 always h2s show. else mode h2s not on port 1 show
                    If dev.Model = MODEL_GX2012 Then
                        If g_Setting.MixGasType = 0 Then
                            If dev.SensorType.Read.Type(port) = BaseDevice.EnumSensor.SensorTOX Then
                                blnSTD = True
                            Else
                                blnSTD = False
                            End If
                        Else
                            blnSTD = False
                        End If
                    Else
                        blnSTD = True
                    End If

                Case Else
                    blnSTD = False
            End Select

        End If

        ' Whatever the model says, a device on a MODEL_SDM2009 or MODEL_SDM03 cradle with a single
        ' solenoid has every port in the mix.
        If dev.Cradle.Model = MODEL_SDM2009 Or dev.Cradle.Model = MODEL_SDM03 Then
            '
            If dev.Cradle.SolenoidCount = 1 Then
                blnSTD = True
            End If
        End If

        Return blnSTD
    End Function

    '-----------------------------------------------------------------------------------------------
    'ガス名は同一かどうか
    '
    '   (特殊)
    '   　ガス名にて、ガス比と単位を考虑する
    '       例： T4[vol%] 350[ppm]
    '
    '-----------------------------------------------------------------------------------------------
    Friend Function IsSameGas(ByVal a As String, ByVal b As String) As Boolean
        '           
        Dim ret As Boolean = False
        ' Decides whether two gas strings name the same gas. Equal text matches. An OXY( name
        ' matches the O2( name with the same remainder, because Mid from character 5 drops 'OXY(',
        ' so 'OXY(20.9)' is compared as 'O2(20.9)'. Otherwise, unless either side is
        ' NoGasNameFull, PickupNumeric splits both strings into text and number, and they match
        ' when both parts are equal, so numbers written 50 and 50.0 can match when the text parts
        ' agree.
        Dim str As String = ""
        Dim str2 As String = ""
        Dim val1 As Single
        Dim val2 As Single

        '-----------------------------------------------------------------------------------------------
        '----------
        ' 単純比較
        '----------
        If a = b Then
            ret = True
            '-------------------------
            ' Sensor Mix
            '-------------------------
        ElseIf InStr(a, "OXY(") = 1 And InStr(b, "O2(") = 1 Then
            str = "O2(" & Mid(a, 5)
            If str = b Then
                ret = True
            End If
        ElseIf InStr(b, "OXY(") = 1 And InStr(a, "O2(") = 1 Then
            str2 = "O2(" & Mid(b, 5)
            If str2 = a Then
                ret = True
            End If

            '----------
            ' 文字列からの数値抽出比較
            ' (gas&unit)
            '----------
        ElseIf a <> NoGasNameFull AndAlso b <> NoGasNameFull Then
            g_ClsOther.PickupNumeric(a, str, val1)
            g_ClsOther.PickupNumeric(b, str2, val2)

            If str = str2 And Val(val1) = Val(val2) Then
                ret = True
            End If
        End If
        '-----------------------------------------------------------------------------------------------
        Return ret
    End Function

    '-----------------------------------------------------------------------------------------------
    'HC test check
    '
    '-----------------------------------------------------------------------------------------------
    Friend Function isEnableHC(ByVal port As Integer, ByRef dev As DockingE2.BaseDevice) As Boolean
        ' Port 0 is left out when FlammablePattern.Data1 is 2 or 4, and port 4 when it is 1 or 3.
        ' Every other port, and every other pattern, is kept; for example, pattern 3 keeps port 0
        ' and drops port 4.
        Dim blnHC As Boolean = True

        If port = 0 And (dev.FlammablePattern.Data1 = 2 Or dev.FlammablePattern.Data1 = 4) Then
            blnHC = False
        End If

        If port = 4 And (dev.FlammablePattern.Data1 = 1 Or dev.FlammablePattern.Data1 = 3) Then
            blnHC = False
        End If

        Return blnHC
    End Function

    ''' <summary>
    ''' Returns False only while an automatic process runs, for a TC or OTHER sensor whose relevant
    ''' all-sensor limit check is 0; every other case returns True.
    ''' </summary>
    Friend Function isAutoGas(ByVal port As Integer, ByRef dev As DockingE2.GX2012) As Boolean
        Dim blnAuto As Boolean = True

        ' Outside an automatic process every gas counts.
        If g_InAutoProcess Then
            If dev.SensorType.Read.Type(port) = SensorTypeEnum.enumSensorTC _
                            Or dev.SensorType.Read.Type(port) = SensorTypeEnum.enumSensorOTHER Then
                If g_AutoProcessType = 0 Then
                    If dev.CalLimitChekALL = 0 Then blnAuto = False
                Else
                    If dev.BumpLimitChekALL = 0 Then blnAuto = False
                End If
            End If
        End If

        isAutoGas = blnAuto
    End Function

    '-----------------------------------------------------------------------------------------------
    'solenoid counterにsolenoid対象のガス名を
    '
    '
    '-----------------------------------------------------------------------------------------------
    Friend Sub setSolenoidGas(ByVal Gas1 As Short, ByVal Gas2 As Short)
        ' Turns dtbGasGroup into dtbSolenoidAndGas, with one row per group column that has a
        ' caption. Outside an automatic process every group is kept. During one, only the columns
        ' numbered Gas1 and Gas2 are kept, so getGasGroup's -1 and -2 results keep nothing. STD
        ' groups go to solenoid 2 and single gases to solenoid 3.
        Dim sensorType As Short
        Dim tmpFlo As Single
        Dim tmpSt As Integer = 0
        Dim cylIndex As Short = 0
        Dim res As Short = 0
        Dim tmpStr As String
        Try
            Dim addColumn As DataColumn = Nothing
            Dim ipRow_0 As DataRow = Nothing
            Dim ipRow As DataRow = Nothing

            ' 1st and 5th solenoid
            dtbSolenoidAndGas.Rows.Clear()
            dtbSolenoidAndGas.Columns.Clear()
            dtbSolenoidAndGas.TableName = "SolenoidAndGas"
            ' Head
            dtbSolenoidAndGas.Columns.Add("SolenoidNo", Type.GetType("System.Int16"))
            dtbSolenoidAndGas.Columns.Add("CylinderName", Type.GetType("System.String"))
            dtbSolenoidAndGas.Columns.Add("Experation", Type.GetType("System.DateTime"))
            'to start from 1.  0 is a dummy column and leads to overflow
            addColumn = dtbSolenoidAndGas.Columns.Add("Application", Type.GetType("System.Int16"))
            ' The Application column defaults to 0 for every row added here.
            addColumn.DefaultValue = 0

            ' Column 0 holds serial numbers and is skipped.
            For sensorType = 1 To dtbGasGroup.Columns.Count - 1
                If dtbGasGroup.Columns.Item(sensorType).Caption <> "" Then
                    If (g_InAutoProcess = False OrElse sensorType = Gas1) Or sensorType = Gas2 Then
                        ipRow = dtbSolenoidAndGas.NewRow()
                        ' Every row gets the same fixed placeholder expiry.
                        ipRow("Experation") = "9999/12/31"
                        ipRow("CylinderName") = dtbGasGroup.Columns.Item(sensorType).Caption
                        If InStr(ipRow("CylinderName"), STDGAS) > 0 Then
                            ipRow("SolenoidNo") = 2
                        Else
                            ipRow("SolenoidNo") = 3
                        End If

                        dtbSolenoidAndGas.Rows.Add(ipRow)
                        ' At least one slot row is read, even when g_MixCnt is 0.
                        tmpSt = g_MixCnt
                        If tmpSt = 0 Then tmpSt = 1

                        For cylIndex = 0 To CShort(tmpSt - 1)
                            ipRow_0 = dtbGasGroup.Rows(cylIndex)
                            If Not ipRow_0(sensorType) Is System.DBNull.Value Then
                                ' Empty slots and the NoGasNameFull placeholder add no gas column.
                                If ipRow_0(sensorType) <> "" And ipRow_0(sensorType) <> NoGasNameFull Then
                                    tmpStr = ""
                                    ' Only the number PickupNumeric extracts is kept. The column
                                    ' is named after the full slot text, so each distinct gas
                                    ' string gets its own column.
                                    g_ClsOther.PickupNumeric(ipRow_0(sensorType), tmpStr, tmpFlo)
                                    tmpStr = ipRow_0(sensorType)
                                    Debug.Print(tmpStr)
                                    'for solenoid equal to 1
                                    ' A gas that an earlier group already holds shares its column.
                                    If Not dtbSolenoidAndGas.Columns.Contains(tmpStr) Then
                                        ' When a new gas column is added, the rows already in the
                                        ' table get its default of -1, which marks a group without
                                        ' that gas; the current row then gets the number. For
                                        ' example, if the first group has CH4 and the second adds
                                        ' CO, the first row's CO cell reads -1.
                                        addColumn = dtbSolenoidAndGas.Columns.Add(tmpStr, Type.GetType("System.Single"))
                                        addColumn.DefaultValue = -1
                                    End If
                                    ipRow(tmpStr) = tmpFlo
                                End If
                            End If
                        Next
                        res = res + 1
                    End If
                End If
            Next

        Catch ex As Exception
            ' Write Log
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try


    End Sub

    '-----------------------------------------------------------------------------------------------
    ' ガスの名前はあるなら比較してセットする
    '
    '
    '-----------------------------------------------------------------------------------------------
    Friend Function sameGasCol(ByVal DataRow As DataRow, ByVal gas As String) As String
        ' Returns the caption of the first column, from index 4 on, that IsSameGas matches to gas,
        ' or "" when none matches. In dtbSolenoidAndGas, index 4 is the first gas column after the
        ' four fixed ones.
        Dim tmpSt As String = ""
        Dim ii As Integer
        For ii = 4 To DataRow.Table.Columns.Count - 1
            If IsSameGas(gas, DataRow.Table.Columns.Item(ii).Caption) Then
                tmpSt = DataRow.Table.Columns.Item(ii).Caption
                Exit For
            End If
        Next
        Return tmpSt
    End Function

    '-----------------------------------------------------------------------------------------------
    ' 指定時間の両端を求める
    '
    '-----------------------------------------------------------------------------------------------
    Friend Sub PonPoff(ByVal ModelName As String, ByVal SerialNo As String, ByVal Dates As Date, ByRef Pon As Date, ByRef Poff As Date)
        ' Finds the power-on/off window around Dates for one device. Pon is the latest power-on
        ' event before Dates and Poff the earliest power-off event after it, both taken from logs
        ' of type enumHeadPower with this serial number and model. When there is no earlier
        ' power-on, both become Dates; when there is a power-on but no later power-off, Poff
        ' becomes Dates.
        Dim drLog As System.Data.OleDb.OleDbDataReader
        Dim logOleDB As General.OleDbCon = Nothing
        Dim sql As String
        Dim logOleDBP As General.OleDbCon = Nothing


        logOleDB = New General.OleDbCon(g_Setting.DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)

        '　ソート無し、始めのレコード、終わりのレコードすること
        sql = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
        ' Quotes in the serial number and the model are doubled, so each stays a single SQL
        ' literal.
        sql = sql & " And SerialNo='" & Replace(SerialNo, "'", "''") & "' And Types=" & DockingE2.HeaderTypeEnums.enumHeadPower
        sql = sql & " And Model = '" & Replace(ModelName, "'", "''") & "'"

        '　Pe
        sql = sql & " And p.Dates < #" & Format(Dates, LocaleDateFormat) & "#"
        sql = sql & " And Power_Type <> 0"
        sql = sql & " ORDER BY p.Dates DESC;"

        drLog = logOleDB.SelectSql(sql)

        drLog = logOleDB.SelectSql(sql)

        ' Rows are sorted newest first, so the first row read is the nearest power-on before
        ' Dates.
        If drLog.HasRows Then
            drLog.Read()

            Pon = drLog.GetValue(0)
            drLog.Close()

            ' Poff
            sql = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
            sql = sql & " And SerialNo='" & Replace(SerialNo, "'", "''") & "' And Types=" & DockingE2.HeaderTypeEnums.enumHeadPower
            sql = sql & " And Model = '" & Replace(ModelName, "'", "''") & "'"

            '　Pe
            sql = sql & " And p.Dates > #" & Format(Dates, LocaleDateFormat) & "#"
            sql = sql & " And Power_Type = 0 "
            sql = sql & " ORDER BY p.Dates ;"

            drLog = logOleDB.SelectSql(sql)

            '　Logfile is Latest

            If drLog.HasRows Then
                ' Rows are sorted oldest first, so the first row read is the nearest power-off
                ' after Dates.
                drLog.Read()

                Poff = drLog.GetValue(0)

            Else
                Poff = Dates

            End If

            drLog.Close()
        Else
            drLog.Close()
            Pon = Dates
            Poff = Dates

        End If

        logOleDB.Disconnect()
        logOleDB = Nothing

    End Sub

    ''' <summary>
    ''' Reports which device kinds are among the rows selected in the main form's list: elem2 for
    ''' MODEL_CX2, elem1 for the 03 models including MODEL_03, and elemElse for anything else. All
    ''' three start False, and selected rows whose serial number g_Cradles does not know are
    ''' ignored.
    ''' </summary>
    Public Sub ElemNumbers(ByRef elem1 As Boolean, ByRef elem2 As Boolean, ByRef elemElse As Boolean)
        Dim dev As DockingE2.BaseDevice
        Dim item

        elem1 = False
        elem2 = False
        elemElse = False

        'SDM-CX2 単独は81
        For Each item In g_MainForm.lvwDevice.SelectedItems
            ' The serial number comes from the chdSerialNo column of each selected row.
            dev = g_Cradles.DeviceBySerialNo(item.SubItems(g_MainForm.chdSerialNo.Index).Text)

            If dev Is Nothing = False Then
                If dev.Model = MODEL_CX2 Then
                    elem2 = True
                ElseIf dev.Model = MODEL_GP03 Or dev.Model = MODEL_HS03 Or dev.Model = MODEL_CO03 Or dev.Model = MODEL_OX03 Or dev.Model = MODEL_03 Then
                    elem1 = True
                Else
                    elemElse = True
                End If
            End If
        Next
    End Sub

    '-----------------------------------------------------------------------------------------------
    '地域で異なる小数点記号を考慮する
    '-----------------------------------------------------------------------------------------------

    '-----------------------------------------------------------------------------------------------
    '単数を返す
    '  type
    '  output Single
    '-----------------------------------------------------------------------------------------------
    Public Function CSngComma(ByVal dat As Object) As Single
        ' When the user's decimal symbol is not '.', dots are turned into commas before CSng,
        ' which converts using the current culture; for example, '1.5' becomes '1,5' and converts
        ' to 1.5. Main changes only the UI culture, so the thread culture stays the user's own.
        If getDecimalPoint() = "." Then
            Return CSng(dat)
        End If

        ' Replace turns dat into a string first.
        Return CSng(Replace(dat, ".", ","))

    End Function

    '-----------------------------------------------------------------------------------------------
    '   Get separator
    '   output String
    '-----------------------------------------------------------------------------------------------
    Public Function separater() As String
        ' Returns the list separator stored as sList under SDECIMAL, read again on every call.
        Dim cKey As Microsoft.Win32.RegistryKey
        Dim ret As String = ""

        cKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SDECIMAL, False)

        ret = cKey.GetValue("sList")

        Return ret
    End Function

    '-----------------------------------------------------------------------------------------------
    '地域設定が「,」であるかチェック
    '  output Boolean (true:「,」である)
    '-----------------------------------------------------------------------------------------------
    Public Function DecimalComma() As Boolean
        ' True for any decimal symbol other than '.', not only for a comma.
        If getDecimalPoint() = "." Then
            Return False
        Else
            Return True
        End If
    End Function

    '-----------------------------------------------------------------------------------------------
    '数値化を返す
    '  type   
    '  output Boolean
    '-----------------------------------------------------------------------------------------------
    Public Function IsNumericComma(ByVal OrgStr As String) As Boolean

        ' Uses the same dot-to-comma rewrite as CSngComma before IsNumeric, so in a comma locale
        ' '1.5' is judged as '1,5'.
        Dim ChkStr As String = OrgStr
        '
        If DecimalComma() = True Then
            ChkStr = Replace(OrgStr, ".", ",")
        End If
        '
        If IsNumeric(ChkStr) = True Then
            Return True
        End If
        '
        Return False
    End Function

    '-----------------------------------------------------------------------------------------------
    '   Get Decimal Point
    '   output String
    '-----------------------------------------------------------------------------------------------
    Public Function getDecimalPoint() As String
        ' Reads sDecimal from HKEY_CURRENT_USER on every call. CSngComma, DecimalComma and
        ' IsNumericComma each call it, so every conversion costs one registry read.
        Dim cKey As Microsoft.Win32.RegistryKey
        Dim ret As String = ""

        cKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SDECIMAL, False)

        ret = cKey.GetValue("sDecimal")

        Return ret
    End Function

End Module
