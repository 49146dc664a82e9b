Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.IO
Imports DockingE2.General

''' <summary>
''' Loads, holds and saves the application's settings from three stores. The first is the M_RIGHTUSE
''' table in the system database at g_SysDataLocation, which holds rights, the password and log-list
''' check flags. The second is the main INI file whose path the constructor takes, and the third is
''' CylinderList.ini in that file's folder, which pairs cylinder names with part numbers.
''' ReadSetting must run before the properties are used: it loads the rights first, builds default
''' files when they are absent, then reads the INI key by key and the cylinder list, returning 0 or
''' -2 or letting some exceptions through. WriteSetting commits the rights in one transaction,
''' reloads the cylinder list and rewrites the INI through WriteIniFile. The public properties feed
''' a property grid through the nested attribute and converter classes, most setters clamp or reject
''' values and raise ValueChanged, and Clone builds a new instance from the global g_Setting through
''' those setters.
''' </summary>
Public Class Setting
    ''' <summary>
    ''' The folder part of this path, up to and including the last backslash, also locates
    ''' CylinderList.ini in ReadSetting, WriteSetting and MakeCylinderListFile. With no backslash,
    ''' InStrRev gives 0, Mid(path, 1, 0) gives an empty string, and the list file name is used on
    ''' its own.
    ''' </summary>
    Protected m_IniFileName As String     'INIファイルへのパス
    ''' <summary>
    ''' Set and read only through IsModify. No method in this class changes it, so callers decide
    ''' what it means and when it is reset.
    ''' </summary>
    Protected m_IsModify As Boolean
    '-----CylinderList.ini---------------
    Private Const CYLINDER_LIST_FILENAME As String = "CylinderList.ini"
    ''' <summary>
    ''' Parallel to m_PartNo: both arrays have the same length, and the same index names the same
    ''' cylinder.
    ''' </summary>
    Protected m_Cylinder() As String 'シリンダー名称
    ''' <summary>
    ''' Holds the text after the first comma of each CylinderList.ini entry. Both arrays stay
    ''' Nothing until a list is read or built, so indexing them before ReadSetting throws.
    ''' </summary>
    Protected m_PartNo() As String  'パーツナンバー
    '------------------------------------

    '-----DeviceE2.ini--------------------
    '--->Last
    Protected m_CylinderListVersion As Int16

    '--->Communication
    Protected m_TimeOutA As Single         ' データを読み込む際のTimeOut
    ''' <summary>
    ''' Whole seconds stored as Int16. The TimeOutB setter raises anything below 1 to 1, but
    ''' ReadSetting loads the file value without that limit, so a 0 in the file is kept as 0.
    ''' </summary>
    Protected m_TimeOutB As Int16          ' 各振分け時のTimeOut
    ''' <summary>
    ''' These defaults are written by MakeIniFile and also named in DefaultValue attributes, which
    ''' let the property grid tell default from changed values and offer Reset. Changing one changes
    ''' both the first-run file and the grid's notion of default.
    ''' </summary>
    Private Const DEFAULT_TIMEOUT_A As Single = 20
    Private Const DEFAULT_TIMEOUT_B As Int16 = 3

    '--->DatabaseLocation
    Protected m_DataLocation As String         ' データベースファイル名（パス付）

    '--->Last
    Protected m_Certificate As String      ' Certificateの種類

    '--->IntervalSetting
    Protected m_CalibrationInterval As Int16
    ''' <summary>
    ''' Day counts read from the [IntervalSetting] section. The setters clamp them to their ranges,
    ''' but ReadSetting stores whatever number the file holds.
    ''' </summary>
    Protected m_BumpTestInterval As Int16
    ''' <summary>
    ''' Minutes between downloads, where 0 means off, per the setter's range of 0 to 60.
    ''' </summary>
    Protected m_DownLoadInterval As Int16
    ''' <summary>
    ''' Used when CalibrationInterval is missing from the INI as well as on first run, so it is the
    ''' only interval with a fallback at read time.
    ''' </summary>
    Private Const DEFAULT_CALIBRATION_INTERVAL As Int16 = 90
    Private Const DEFAULT_BUMP_TEST_INTERVAL As Int16 = 30
    Private Const DEFAULT_DOWNLOAD_INTERVAL As Int16 = 1
    ''' <summary>
    ''' Points, the default unit of the Font(name, size) constructor that MakeIniFile uses, so this
    ''' is the size a new install shows.
    ''' </summary>
    Private Const DEFAULT_FONT_SIZE As Single = 11.25

    '--->Display
    Protected m_Font As Font
    ''' <summary>
    ''' Day counts for the display notices. A missing CylinderWillExpireNotice falls back to its
    ''' default, while a missing ReCalibrationNotice makes ReadSetting fail.
    ''' </summary>
    Protected m_CylinderWillExpireNotice As Int16
    Protected m_ReCalibrationNotice As Int16
    ''' <summary>
    ''' The six trend colours are stored in the INI as signed ARGB integers and rebuilt with
    ''' Color.FromArgb, so a colour's name does not survive a save and reload.
    ''' </summary>
    Protected m_TrendColor1 As Color
    Protected m_TrendColor2 As Color
    Protected m_TrendColor3 As Color
    Protected m_TrendColor4 As Color
    Protected m_TrendColor5 As Color
    Protected m_TrendColor6 As Color
    ''' <summary>
    ''' Name of the printer chosen in the grid. MakeIniFile writes an empty string, and ReadSetting
    ''' accepts any text for it, empty included, without failing.
    ''' </summary>
    Protected m_Printer As String
    Private Const DEFAULT_CYLINDER_WILL_EXPIRE_NOTICE As Int16 = 10
    Private Const DEFAULT_RECALIBRATION_NOTICE As Int16 = 10
    ''' <summary>
    ''' Colour names resolved by Color.FromName in MakeIniFile and by the DefaultValue attributes of
    ''' the TrendColor properties. A name FromName does not know yields a colour whose ARGB is 0,
    ''' and ReadSetting treats 0 as a missing key.
    ''' </summary>
    Private Const DEFAULT_TRENDCOLOR1_STRING As String = "Lime"
    Private Const DEFAULT_TRENDCOLOR2_STRING As String = "Blue"
    Private Const DEFAULT_TRENDCOLOR3_STRING As String = "Orange"
    Private Const DEFAULT_TRENDCOLOR4_STRING As String = "Red"
    Private Const DEFAULT_TRENDCOLOR5_STRING As String = "Violet"
    Private Const DEFAULT_TRENDCOLOR6_STRING As String = "Yellow"

    '--->Last
    Private Const DEFAULT_LAST_CERTIFICATE As String = "pt-BR"

    '--->Alarm
    Protected WithEvents m_DefaultAlarmSetting As New DataTable
    ''' <summary>
    ''' Both tables start empty and are exposed through DefaultAlarmSetting and AlarmRefference.
    ''' ReadSetting, WriteSetting and WriteIniFile never fill or save them, and only
    ''' DefaultAlarmSetting has a ColumnChanged handler in this class.
    ''' </summary>
    Protected WithEvents m_AlarmRefference As New DataTable

    '--->ParameterSetting
    Protected m_AutoCalibrationEveryTime As Boolean
    ''' <summary>
    ''' Flags from the [ParameterSetting] section. ReadSetting fails when AutoCalibration,
    ''' AutoBumpTest, CalibrationAfterTestFailure, ClearLogAfterStored, MustReadLogs, CSALimit or
    ''' VisibleManagementCode is missing, and tolerates a missing AutoCalibrationEveryTime,
    ''' AutoCalAllGas, AutoBumpAllGas or FastBump.
    ''' </summary>
    Protected m_AutoCalibration As Boolean
    Protected m_AutoBumpTest As Boolean
    Protected m_AutoCalAllGas As Boolean
    Protected m_AutoBumpAllGas As Boolean
    Protected m_CalibrationAfterTestFailure As Boolean
    ''' <summary>
    ''' Numeric parameters held as Int16. ReadSetting converts the INI text with CType, so text that
    ''' is not numeric, or a number outside -32768 to 32767, throws out of ReadSetting instead of
    ''' returning -2.
    ''' </summary>
    Protected m_WaitingTimeForAutoProcess As Int16
    Protected m_ClearLogAfterStored As Boolean
    Protected m_InquiryInterval As Int16
    Protected m_WaitingTimeForAutoPowerOff As Int16
    Protected m_WaitingTimeForAutoPowerOffAfterSuccess As Int16
    Protected m_MaxRetry As Int16
    Protected m_MustReadLogs As Boolean
    ''' <summary>
    ''' ReadSetting always resets this to DEFAULT_FLOW_CHECK_START_TIME, although WriteIniFile
    ''' writes it to the file.
    ''' </summary>
    Protected m_FlowCheckStartTime As Int16
    Protected m_ValveOpenTimeAirCalibration As Int16
    Protected m_ValveOpenTimeAirBumpTest As Int16
    ''' <summary>
    ''' Strings, so that "Auto" can be stored next to second counts such as "60". The grid offers
    ''' the values from CalTimeConverter and BumpTimeConverter.
    ''' </summary>
    Protected m_ValveOpenTimeCalibration As String
    Protected m_ValveOpenTimeBumpTest As String
    Protected m_BumpTestThreshold As Int16
    ''' <summary>
    ''' Only 0 or 1 gets through the setter, but ReadSetting stores whatever number the file holds.
    ''' </summary>
    Protected m_MixGasType As Int16
    Protected m_FastBump As Boolean
    Protected m_CSA_Limit As Boolean
    Protected m_VisibleManagementCode As Boolean
    ''' <summary>
    ''' Not read from or written to the INI and not copied by Clone, so it is False on every new
    ''' instance until set through InitializeDisplayOrder.
    ''' </summary>
    Protected m_InitializeDisplayOrder As Boolean

    Private Const DEFAULT_INITIALIZE_DISPLAY_ORDER As Boolean = False
    Private Const DEFAULT_MIXGASTYPE As Int16 = 0
    Private Const DEFAULT_SHISDRY As Int16 = 0
    Private Const DEFAULT_AUTO_CALIBRATION_EVERY_TIME As Boolean = False
    Private Const DEFAULT_AUTO_CALIBRATION As Boolean = False
    Private Const DEFAULT_AUTO_BUMP_TEST As Boolean = False
    Private Const DEFAULT_AUTO_CAL_ALL_GAS As Boolean = False
    Private Const DEFAULT_AUTO_BUMP_ALL_GAS As Boolean = False
    Private Const DEFAULT_CALIBRATION_AFTER_TEST_FAILURE As Boolean = False
    Private Const DEFAULT_CLEAR_LOG_AFTER_STORED As Boolean = False
    Private Const DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS As Int16 = 60
    Private Const DEFAULT_INQUIRY_INTERVAL As Int16 = 10
    ''' <summary>
    ''' 3600 fits in Int16, whose upper limit is 32767, and is also the top of the
    ''' WaitingTimeForAutoPowerOff setter's range, so the default cannot be raised through the grid.
    ''' </summary>
    Private Const DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF As Int16 = 3600
    Private Const DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF_AFTER_SUCCESS As Int16 = 15
    Private Const DEFAULT_MAX_RETRY As Int16 = 5
    Private Const DEFAULT_MUST_READ_LOGS As Boolean = False
    Private Const DEFAULT_CSA_LIMIT As Boolean = False
    ''' <summary>
    ''' FastBump is the only parameter flag whose default is True, and ReadSetting also falls back
    ''' to True when its key is missing.
    ''' </summary>
    Private Const DEFAULT_FAST_BUMP As Boolean = True
    Private Const DEFAULT_FLOW_CHECK_START_TIME As Int16 = 5
    Private Const DEFAULT_VALVE_OPEN_TIME_AIR_CALIBRATION As Int16 = 15
    Private Const DEFAULT_VALVE_OPEN_TIME_AIR_BUMP_TEST As Int16 = 15
    ''' <summary>
    ''' Strings because the two time properties are strings. BumpTimeConverter and CalTimeConverter
    ''' put these two values into their drop-down lists, so changing them changes the offered times
    ''' as well.
    ''' </summary>
    Private Const DEFAULT_VALVE_OPEN_TIME_CALIBRATION As String = "60"
    Private Const DEFAULT_VALVE_OPEN_TIME_BUMP_TEST As String = "30"
    ''' <summary>
    ''' THRESHOLD_MAX, i.e. 50.
    ''' </summary>
    Private Const DEFAULT_BUMP_TEST_THRESHOLD As Int16 = THRESHOLD_MAX
    Private Const DEFAULT_VIEW_EVENT_IN_ALARAM_TREND As Boolean = False
    Private Const DEFAULT_VISIBLE_MANAGEMENT_CODE As Boolean = False
    ''' <summary>
    ''' Public limits for the bump test threshold. Inside this class, THRESHOLD_MAX feeds
    ''' DEFAULT_BUMP_TEST_THRESHOLD and the upper check in the BumpTestThreshold setter.
    ''' </summary>
    Public Const THRESHOLD_MIN As Integer = 20
    Public Const THRESHOLD_MAX As Integer = 50

    '--->Security
    Protected m_Password As String
    ''' <summary>
    ''' Rights loaded from M_RIGHTUSE, where an ADMIN value of -1 means True. They are not part of
    ''' the INI, so MakeIniFile and WriteIniFile never touch them.
    ''' </summary>
    Protected m_CanDeviceParameterSetting As Boolean
    Protected m_CanDeviceSensorSetting As Boolean
    Protected m_CanCalibration As Boolean
    Protected m_CanBumpTest As Boolean
    Protected m_VisiblePowerEvent As Boolean
    Protected m_CanDeviceSensorChoice As Boolean

    ''' <summary>
    ''' These appear only in DefaultValue attributes of the Can properties. ReadSetting and
    ''' MakeIniFile never assign them, so a right with no database row stays False and the grid
    ''' shows it as changed.
    ''' </summary>
    Private Const DEFAULT_CAN_DEVICE_PARAMETER_SETTING As Boolean = True
    Private Const DEFAULT_CAN_DEVICE_SENSOR_SETTING As Boolean = True
    Private Const DEFAULT_CAN_CALIBRATION As Boolean = True
    Private Const DEFAULT_CAN_BUMP_TEST As Boolean = True
    Private Const DEFAULT_VISIBLE_POWER_EVENT As Boolean = False
    Private Const DEFAULT_CAN_DEVICE_SENSOR_CHOICE As Boolean = False

    '--->LogList
    Protected m_frmLog_chkSerialNo As Boolean
    ''' <summary>
    ''' Log-list check states that ReadSetting loads from M_RIGHTUSE in the same loop as the rights.
    ''' The updates in WriteSetting do not include these rows.
    ''' </summary>
    Protected m_frmLog_chkStationID As Boolean
    Protected m_frmLog_chkUserID As Boolean
    Protected m_frmLog_rdbType As Boolean
    Private Const DEFAULT_FRMLOG_CHKSERIALNO As Boolean = True
    Private Const DEFAULT_FRMLOG_CHKSTATIONID As Boolean = False
    Private Const DEFAULT_FRMLOG_CHKUSERID As Boolean = False
    Private Const DEFAULT_FRMLOG_RDBTYPE As Boolean = False

    '--->Last
    Protected m_LastGas As String

    '--->LogList
    Protected m_LogListMode As Integer
    ''' <summary>
    ''' ReadSetting converts this through Int16, so a stored row count above 32767 throws, even
    ''' though the field is Integer.
    ''' </summary>
    Protected m_LogListRows As Integer
    Protected m_LogListSaveFile As Boolean
    ''' <summary>
    ''' Mode 1, 1000 rows and TRUE are what MakeIniFile writes to the [LogList] section on first
    ''' run.
    ''' </summary>
    Private Const DEFAULT_LOGLISTMODE As Integer = 1
    Private Const DEFAULT_LOGLISTROWS_SETTING As Integer = 1000
    Private Const DEFAULT_LOGLISTSAVEFILE As Boolean = True

    '-----------------------------------

    Public Event ValueChanged()
    ''' <summary>
    ''' Raised from the ColumnChanged handler of whichever table DefaultAlarmSetting currently
    ''' holds. sender and e are passed through untouched, so listeners see the table and column that
    ''' changed.
    ''' </summary>
    Public Event DefaultAlarmSettingValueChanged(ByVal sender As System.Object, ByVal e As System.Data.DataColumnChangeEventArgs)

    ''' <summary>
    ''' Only stores the path. Nothing is loaded until ReadSetting runs.
    ''' </summary>
    Sub New(ByVal fileName As String)
        MyBase.New()
        m_IniFileName = fileName
    End Sub

    'Return  0        : 成功   
    '        -2       : エラー
    Public Function ReadSetting() As Integer
        ' s, buf, wk and buf2 all hold raw INI text from the keys read below; v holds colour
        ' integers and f the font size before the Font is built.
        Dim s As String
        Dim objIniFile As IniFile
        Dim v As Integer
        Dim cylList As String
        Dim buf As String, wk As String
        Dim f As Single
        Dim str As String
        Dim No As Integer
        Dim i As Int16

        ' The rights come from the system database at g_SysDataLocation, not from the DataLocation
        ' key that is read later from the INI.
        Dim objDB As DockingE2.General.OleDbCon = Nothing
        Dim rec As OleDb.OleDbDataReader
        Dim buf2 As String

        ' The database step runs before any INI check, so the rights are loaded even on a first
        ' run that returns early after building the default files.
        Try
            objDB = New DockingE2.General.OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' The columns are read by position: index 0 is OBJECT and index 1 is ADMIN.
            buf2 = "SELECT MR.OBJECT, MR.ADMIN"
            buf2 = buf2 & " FROM M_RIGHTUSE AS MR"
            rec = objDB.SelectSql(buf2)
            ' Rows are handled in the order the reader returns them, so when two rows share an
            ' OBJECT name the later one wins.
            While rec.Read
                ' OBJECT names not listed here are ignored. A right with no row keeps its current
                ' value, which is False on a new instance; the DEFAULT_CAN_ constants are not
                ' applied in this step.
                Select Case CStr(rec.GetValue(0))
                    Case "Password"
                        m_Password = g_ClsStringHandler.DBNull2NullStr(rec.GetValue(1))
                    Case "CanDeviceParameterSetting"
                        ' A right is True only when ADMIN reads as -1. WriteSetting stores
                        ' CType(True, Integer), which is -1 in Visual Basic, so the two sides
                        ' round-trip.
                        m_CanDeviceParameterSetting = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "CanDeviceSensorChoice"
                        ' When the table has no CanDeviceSensorChoice row this field stays False.
                        ' WriteSetting inserts that row when its update matches nothing.
                        m_CanDeviceSensorChoice = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "CanDeviceSensorSetting"
                        m_CanDeviceSensorSetting = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "CanCalibration"
                        m_CanCalibration = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "CanBumpTest"
                        m_CanBumpTest = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "VisiblePowerEvent"
                        m_VisiblePowerEvent = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    ' The four frmLog flags use the same -1 test as the rights, so any other ADMIN
                    ' value, including 1, reads as False.
                    Case "frmLog_chkSerialNo"
                        m_frmLog_chkSerialNo = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "frmLog_chkStationID"
                        m_frmLog_chkStationID = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "frmLog_chkUserID"
                        m_frmLog_chkUserID = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                    Case "frmLog_rdbType"
                        m_frmLog_rdbType = CType(IIf(rec.GetValue(1) = "-1", True, False), Boolean)
                End Select
            End While
            ' Closed before the Finally disconnects the connection, so the reader is finished with
            ' before the connection goes away.
            rec.Close()
        Finally
            ' The database step has no Catch, so an error opening or reading M_RIGHTUSE reaches
            ' the caller as an exception rather than -2. The connection is still closed.
            If Not objDB Is Nothing Then objDB.Disconnect() : objDB = Nothing
        End Try
        ' Initialize whether it reads an tools file CylinderList.Ini

        cylList = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & CYLINDER_LIST_FILENAME
        ' On first run the defaults are written. When the cylinder list is also built, 0 is
        ' returned without reading any INI keys; otherwise the new INI is read below and the
        ' existing list is loaded. The rights loaded from the database above are kept.
        If Not File.Exists(m_IniFileName) Then
            ' MakeIniFile resets every INI-backed field to its default, marks the cylinder list as
            ' version 1 and writes the whole file.
            MakeIniFile()
            ' If the list file already exists, the new INI says version 1, so that list is read
            ' below as it stands and the seven version 1 cylinders are not appended to it.
            If Not File.Exists(cylList) Then
                MakeCylinderListFile()
                Return 0
            End If
        End If

        ' From here the keys are read in a fixed order, and the first bad one returns -2. Fields
        ' read before it keep their new values and later fields keep their old ones, so a failed
        ' read can leave a mix of both.
        objIniFile = New IniFile
        ' The "-1" default makes a missing key fail the check below. A value that is not numeric
        ' throws from CType instead. This part of the function is outside any Try, so that
        ' exception reaches the caller.
        m_TimeOutA = CType(objIniFile.ReadValueFromIniFile("Communication", "TimeOutA", "-1", m_IniFileName), Single)
        ' A file value of exactly -1 is rejected the same as a missing key; 0 or any other number
        ' passes.
        If m_TimeOutA = -1 Then
            Return -2
        End If
        ' Converted to Int16 with CType, which rounds half to even: a file value of 2.5 becomes 2
        ' and 3.5 becomes 4.
        m_TimeOutB = CType(objIniFile.ReadValueFromIniFile("Communication", "TimeOutB", "-1", m_IniFileName), Int16)
        If m_TimeOutB = -1 Then
            Return -2
        End If
        ' Read straight into the field, so the .MDB check in the DataLocation setter is not
        ' applied here and any non-empty text is accepted.
        m_DataLocation = objIniFile.ReadValueFromIniFile("DatabaseLocation", "DataLocation", "", m_IniFileName)
        If m_DataLocation = "" Then
            Return -2
        End If
        m_Certificate = objIniFile.ReadValueFromIniFile("Last", "Certificate", "", m_IniFileName)
        If m_Certificate = "" Then
            '初期値は全てブラジルにておく。
            m_Certificate = DEFAULT_LAST_CERTIFICATE
        End If
        ' A missing key reads as 0, which triggers the cylinder list migration further down.
        m_CylinderListVersion = CType(objIniFile.ReadValueFromIniFile("Last", "CylinderListVersion", "0", m_IniFileName), Int16)


        ' Unlike the other intervals, a missing CalibrationInterval falls back to 90 instead of
        ' failing.
        m_CalibrationInterval = CType(objIniFile.ReadValueFromIniFile("IntervalSetting", "CalibrationInterval", "-1", m_IniFileName), Int16)
        If m_CalibrationInterval = -1 Then
            m_CalibrationInterval = DEFAULT_CALIBRATION_INTERVAL
        End If
        ' Unlike CalibrationInterval, a missing BumpTestInterval fails the whole read.
        m_BumpTestInterval = CType(objIniFile.ReadValueFromIniFile("IntervalSetting", "BumpTestInterval", "-1", m_IniFileName), Int16)
        If m_BumpTestInterval = -1 Then
            Return -2
        End If
        ' DownLoadInterval has no fallback either; a file value of 0, meaning off, passes.
        m_DownLoadInterval = CType(objIniFile.ReadValueFromIniFile("IntervalSetting", "DownLoadInterval", "-1", m_IniFileName), Int16)
        If m_DownLoadInterval = -1 Then
            Return -2
        End If

        'フォント
        str = objIniFile.ReadValueFromIniFile("DisplaySetting", "FontName", "", m_IniFileName)
        ' An empty or missing FontName fails the read before any Font is built.
        If str = "" Then
            Return -2
        End If
        ' FontSize uses the same -1 check; the text is parsed as Single, so fractional sizes such
        ' as 11.25 keep their fraction.
        f = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "FontSize", "-1", m_IniFileName), Single)
        If f = -1 Then
            Return -2
        End If
        ' The size is in points, matching m_Font.Size as WriteIniFile stores it, so 11.25 reads
        ' back as 11.25.
        m_Font = New Font(str, f)

        'シリンダー期限切れ表示
        m_CylinderWillExpireNotice = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "CylinderWillExpireNotice", "-1", m_IniFileName), Int16)
        If m_CylinderWillExpireNotice = -1 Then
            m_CylinderWillExpireNotice = DEFAULT_CYLINDER_WILL_EXPIRE_NOTICE
        End If
        'ReCalibration表示
        m_ReCalibrationNotice = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "ReCalibrationNotice", "-1", m_IniFileName), Int16)
        ' Unlike CylinderWillExpireNotice, a missing ReCalibrationNotice fails the read.
        If m_ReCalibrationNotice = -1 Then
            Return -2
        End If

        'Trend色
        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor1", "0", m_IniFileName), Integer)
        ' 0 marks a missing key here. A colour whose ARGB is 0 (fully transparent black) therefore
        ' reads back as an error.
        If v = 0 Then
            Return -2
        End If
        ' FromArgb gives an unnamed colour. Lime is stored as -16711936 and comes back with the
        ' same ARGB, but it does not equal Color.Lime, because Color equality also compares the
        ' name.
        m_TrendColor1 = System.Drawing.Color.FromArgb(v)
        ' TrendColor2 to TrendColor6 repeat the same check, so one missing colour stops the read
        ' with the earlier colours already replaced.
        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor2", "0", m_IniFileName), Integer)
        If v = 0 Then
            Return -2
        End If
        m_TrendColor2 = System.Drawing.Color.FromArgb(v)
        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor3", "0", m_IniFileName), Integer)
        If v = 0 Then
            Return -2
        End If
        m_TrendColor3 = System.Drawing.Color.FromArgb(v)
        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor4", "0", m_IniFileName), Integer)
        If v = 0 Then
            Return -2
        End If
        m_TrendColor4 = System.Drawing.Color.FromArgb(v)

        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor5", "0", m_IniFileName), Integer)
        If v = 0 Then
            Return -2
        End If
        m_TrendColor5 = System.Drawing.Color.FromArgb(v)
        v = CType(objIniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor6", "0", m_IniFileName), Integer)
        If v = 0 Then
            Return -2
        End If
        m_TrendColor6 = System.Drawing.Color.FromArgb(v)

        'プリンタ
        m_Printer = objIniFile.ReadValueFromIniFile("DisplaySetting", "Printer", "", m_IniFileName)


        'パラメーターセッティング

        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalibration", "", m_IniFileName)
        ' Only TRUE or FALSE in any letter case is accepted. Anything else, including a missing
        ' key, fails the read with -2.
        If s.ToUpper = "TRUE" Then
            m_AutoCalibration = True
        ElseIf s.ToUpper = "FALSE" Then
            m_AutoCalibration = False
        Else
            Return -2
        End If

        ' A missing or unrecognised value leaves the field as it was instead of failing the read.
        buf = objIniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalibrationEveryTime", "", m_IniFileName)
        If buf.ToUpper = "TRUE" Then
            m_AutoCalibrationEveryTime = True
        ElseIf buf.ToUpper = "FALSE" Then
            m_AutoCalibrationEveryTime = False
        End If

        ' Strict like AutoCalibration: only TRUE or FALSE in any letter case passes.
        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "AutoBumpTest", "", m_IniFileName)
        If s.ToUpper = "TRUE" Then
            m_AutoBumpTest = True
        ElseIf s.ToUpper = "FALSE" Then
            m_AutoBumpTest = False
        Else
            Return -2
        End If

        ' A missing key reads as True.
        wk = objIniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalAllGas", "TRUE", m_IniFileName)
        ' Text that is neither TRUE nor FALSE, such as "yes", keeps the field's current value.
        ' MakeIniFile writes False for this key, so the TRUE fallback only applies to a file that
        ' lacks the key.
        If wk.ToUpper = "TRUE" Then
            m_AutoCalAllGas = True
        ElseIf wk.ToUpper = "FALSE" Then
            m_AutoCalAllGas = False
        End If
        ' Same rule as AutoCalAllGas: a missing key reads as True and unknown text is ignored.
        wk = objIniFile.ReadValueFromIniFile("ParameterSetting", "AutoBumpAllGas", "TRUE", m_IniFileName)
        If wk.ToUpper = "TRUE" Then
            m_AutoBumpAllGas = True
        ElseIf wk.ToUpper = "FALSE" Then
            m_AutoBumpAllGas = False
        End If

        ' A missing FastBump reads as True, the same as DEFAULT_FAST_BUMP, so a new file and a
        ' file without the key agree.
        buf = objIniFile.ReadValueFromIniFile("ParameterSetting", "FastBump", "TRUE", m_IniFileName)
        If buf.ToUpper = "TRUE" Then
            m_FastBump = True
        ElseIf buf.ToUpper = "FALSE" Then
            m_FastBump = False
        End If

        ' Strict: a missing or unrecognised CalibrationAfterTestFailure fails the read.
        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "CalibrationAfterTestFailure", "", m_IniFileName)
        If s.ToUpper = "TRUE" Then
            m_CalibrationAfterTestFailure = True
        ElseIf s.ToUpper = "FALSE" Then
            m_CalibrationAfterTestFailure = False
        Else
            Return -2
        End If

        ' Strict like the flag above.
        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "ClearLogAfterStored", "", m_IniFileName)
        If s.ToUpper = "TRUE" Then
            m_ClearLogAfterStored = True
        ElseIf s.ToUpper = "FALSE" Then
            m_ClearLogAfterStored = False
        Else
            Return -2
        End If

        ' The seconds values below all use the -1 sentinel, so each of them is required in the
        ' file.
        m_WaitingTimeForAutoProcess = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "WaitingTimeForAutoProcess", "-1", m_IniFileName), Int16)
        If m_WaitingTimeForAutoProcess = -1 Then
            Return -2
        End If

        m_InquiryInterval = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "InquiryInterval", "-1", m_IniFileName), Int16)
        If m_InquiryInterval = -1 Then
            Return -2
        End If

        ' Read without the 0 to 3600 clamp of the setter, so a file value of 5000 loads as 5000.
        m_WaitingTimeForAutoPowerOff = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "WaitingTimeForAutoPowerOff", "-1", m_IniFileName), Int16)
        If m_WaitingTimeForAutoPowerOff = -1 Then
            Return -2
        End If
        ' The default here is "15", not "-1", so a missing key loads 15. Only an explicit -1 in
        ' the file fails.
        m_WaitingTimeForAutoPowerOffAfterSuccess = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "WaitingTimeForAutoPowerOffAfterSuccess", CStr(DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF_AFTER_SUCCESS), m_IniFileName), Int16)
        If m_WaitingTimeForAutoPowerOffAfterSuccess = -1 Then
            Return -2
        End If

        ' Read without the setter's minimum of 1, so a 0 in the file is kept.
        m_MaxRetry = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "MaxRetry", "-1", m_IniFileName), Int16)
        If m_MaxRetry = -1 Then
            Return -2
        End If

        ' Strict like the other required flags.
        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "MustReadLogs", "", m_IniFileName)
        If s.ToUpper = "TRUE" Then
            m_MustReadLogs = True
        ElseIf s.ToUpper = "FALSE" Then
            m_MustReadLogs = False
        Else
            Return -2
        End If

        ' The key is CSALimit while the field and property are CSA_Limit; WriteIniFile uses the
        ' same key, so the two stay in step.
        s = objIniFile.ReadValueFromIniFile("ParameterSetting", "CSALimit", "", m_IniFileName)
        If s.ToUpper = "TRUE" Then
            m_CSA_Limit = True
        ElseIf s.ToUpper = "FALSE" Then
            m_CSA_Limit = False
        Else
            Return -2
        End If

        'この値は固定にすることとするが、デバイスパラメータの読み込みを省略するのであえて定数であるこの項目を
        'ファイルに押しこんでおく
        m_FlowCheckStartTime = DEFAULT_FLOW_CHECK_START_TIME

        ' A missing key yields 15. The setter's minimum of 15 is not applied here, so a file value
        ' of 10 loads as 10.
        m_ValveOpenTimeAirCalibration = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "ValveOpenTimeAirCalibration",
        CStr(DEFAULT_VALVE_OPEN_TIME_AIR_CALIBRATION), m_IniFileName), Int16)
        m_ValveOpenTimeAirBumpTest = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "ValveOpenTimeAirBumpTest",
        CStr(DEFAULT_VALVE_OPEN_TIME_AIR_BUMP_TEST), m_IniFileName), Int16)
        ' Kept as a string because the time list offers "Auto" besides numbers.
        m_ValveOpenTimeCalibration = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "ValveOpenTimeCalibration", "-1", m_IniFileName), String)
        ' Compared as text, so only the exact string "-1" fails; "Auto", "60" or any other text is
        ' accepted.
        If m_ValveOpenTimeCalibration = "-1" Then
            Return -2
        End If
        ' The missing-key value is "30", so this key never fails the read.
        m_ValveOpenTimeBumpTest = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "ValveOpenTimeBumpTest",
        DEFAULT_VALVE_OPEN_TIME_BUMP_TEST, m_IniFileName), String)
        ' Read without the 0 or 1 check the MixGasType setter applies.
        m_MixGasType = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "MixGasType", "0", m_IniFileName), Int16)
        ' Not range checked here: a file value of 80 loads as 80, although the setter accepts only
        ' 10 to 50.
        m_BumpTestThreshold = CType(objIniFile.ReadValueFromIniFile("ParameterSetting", "BumpTestThreshold",
        CStr(DEFAULT_BUMP_TEST_THRESHOLD), m_IniFileName), Int16)

        'マネージメントコード
        buf2 = objIniFile.ReadValueFromIniFile("ParameterSetting", "VisibleManagementCode", "", m_IniFileName)
        ' Strict: only TRUE or FALSE passes.
        If buf2.ToUpper = "TRUE" Then
            m_VisibleManagementCode = True
        ElseIf buf2.ToUpper = "FALSE" Then
            m_VisibleManagementCode = False
        Else
            Return -2
        End If

        'LogList
        m_LogListMode = CType(objIniFile.ReadValueFromIniFile("LogList", "LogListMode", "-1", m_IniFileName), Int16)
        ' Converted through Int16 although the field is Integer, and -1 fails the read.
        If m_LogListMode = -1 Then
            Return -2
        End If
        m_LogListRows = CType(objIniFile.ReadValueFromIniFile("LogList", "LogListRows", "-1", m_IniFileName), Int16)
        If m_LogListRows = -1 Then
            Return -2
        End If
        buf = objIniFile.ReadValueFromIniFile("LogList", "LogListSaveFile", "", m_IniFileName)
        ' Strict like the ParameterSetting flags.
        If buf.ToUpper = "TRUE" Then
            m_LogListSaveFile = True
        ElseIf buf.ToUpper = "FALSE" Then
            m_LogListSaveFile = False
        Else
            Return -2
        End If

        ' Only the cylinder list stage turns exceptions into a logged -2.
        Try
            ' Reached only when the INI already existed. The list is rebuilt with all 26 entries,
            ' and the fields already loaded from the INI are kept.
            If Not File.Exists(cylList) Then
                MakeCylinderListFile()
                Return 0
            End If

            ' No is the 1-based key; after the loop, No - 1 entries have been read.
            No = 1
            Do
                'No=x ※x=1,2,3,…n（nは、シリンダ層の種類に従う）を順番であることが不変である。
                str = objIniFile.ReadValueFromIniFile("Cylinder List", CStr(No), "", cylList)
                ' Keys must run 1, 2, 3 with no gap. Reading stops at the first missing or empty
                ' key, so any entries after a gap are never loaded.
                If str = "" Then Exit Do
                ' Each entry grows both arrays by one slot, so after the loop they have exactly No
                ' - 1 elements and stay parallel. When key 1 is absent the loop body never runs
                ' and the arrays are left as they were.
                ReDim Preserve m_Cylinder(No - 1)
                ReDim Preserve m_PartNo(No - 1)
                ' Each entry is "name,part number", split at the first comma. "CO2 (5000
                ' ppm),81-0071RK-03" gives the name "CO2 (5000 ppm)" and the part number
                ' "81-0071RK-03". A name cannot hold a comma. An entry with no comma makes Mid get
                ' length -1 and throw, and the Catch returns -2.
                m_Cylinder(No - 1) = Mid(str, 1, InStr(str, ",") - 1)
                ' Everything after the first comma goes to the part number, so a part number may
                ' itself contain commas.
                m_PartNo(No - 1) = Mid(str, InStr(str, ",") + 1)
                No = No + 1
            Loop

            ' Version 0 lists get seven more cylinders appended after the existing entries. With
            ' 19 entries read, No is 20: the arrays grow to upper bound 25, indices 19 to 25 are
            ' filled, and only keys 20 to 26 are written, so existing keys are untouched.
            ' MakeCylinderListVer1 stores version 1 in the main INI, so this runs once.
            If m_CylinderListVersion = 0 Then
                ReDim Preserve m_Cylinder(No - 1 + 6)
                ReDim Preserve m_PartNo(No - 1 + 6)
                MakeCylinderListVer1(CShort(No - 1))
                ' i is Int16 and starts at the first appended index, so keys already in the file
                ' are not written again.
                For i = CShort(No - 1) To CShort(UBound(m_Cylinder))
                    objIniFile.WriteValueToIniFile("Cylinder List", CStr(i + 1), m_Cylinder(i) & "," & m_PartNo(i), cylList)
                Next
            End If

            ' When nothing was read and no migration ran, m_Cylinder is still Nothing on a fresh
            ' instance, so Length throws and the Catch logs it and returns -2. An instance that
            ' read a list before keeps its old arrays and returns 0.
            If m_Cylinder.Length = 0 Then
                Return -2 'No m_Cylinder(s) have been yet fetched.
            End If
            Return 0
        Catch ex As Exception
            ' Logged in RELEASE mode with the message and the stack trace before -2 is returned.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -2
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：デフォルト値でINIFileを作成
    '-------------------------------------------------------------------------------
    Private Sub MakeIniFile()
        '引数：なし
        '戻値：なし

        'PUBLIC変数にデフォルト値を設定する

        m_TimeOutA = DEFAULT_TIMEOUT_A
        m_TimeOutB = DEFAULT_TIMEOUT_B

        ' The database location comes from g_DefLogDataLocation, not from a constant here.
        m_DataLocation = g_DefLogDataLocation

        ' The certificate default matches the fallback ReadSetting uses for an empty Certificate
        ' key.
        m_Certificate = DEFAULT_LAST_CERTIFICATE

        ' The default list built by MakeCylinderListFile already contains the version 1 cylinders,
        ' so a new install starts at version 1 and never runs the migration.
        m_CylinderListVersion = 1

        ' The three intervals start at 90, 30 and 1.
        m_CalibrationInterval = DEFAULT_CALIBRATION_INTERVAL
        m_BumpTestInterval = DEFAULT_BUMP_TEST_INTERVAL
        m_DownLoadInterval = DEFAULT_DOWNLOAD_INTERVAL

        ' Uses the system menu font's name at 11.25 points.
        m_Font = New Font(SystemInformation.MenuFont.Name, DEFAULT_FONT_SIZE)
        ' Both notices start at 10 days.
        m_CylinderWillExpireNotice = DEFAULT_CYLINDER_WILL_EXPIRE_NOTICE
        m_ReCalibrationNotice = DEFAULT_RECALIBRATION_NOTICE

        ' FromName gives named colours here, but WriteIniFile stores only ToArgb, so after the
        ' next read they come back unnamed.
        m_TrendColor1 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR1_STRING)
        m_TrendColor2 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR2_STRING)
        m_TrendColor3 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR3_STRING)
        m_TrendColor4 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR4_STRING)
        m_TrendColor5 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR5_STRING)
        m_TrendColor6 = System.Drawing.Color.FromName(DEFAULT_TRENDCOLOR6_STRING)
        ' No printer is chosen on first run.
        m_Printer = ""

        ' The parameter defaults below are the values a new INI contains; ReadSetting then reads
        ' them back on later runs.
        m_AutoCalibrationEveryTime = DEFAULT_AUTO_CALIBRATION_EVERY_TIME
        m_AutoCalibration = DEFAULT_AUTO_CALIBRATION
        m_AutoBumpTest = DEFAULT_AUTO_BUMP_TEST
        m_AutoCalAllGas = DEFAULT_AUTO_CAL_ALL_GAS
        m_AutoBumpAllGas = DEFAULT_AUTO_BUMP_ALL_GAS
        m_CalibrationAfterTestFailure = DEFAULT_CALIBRATION_AFTER_TEST_FAILURE
        m_ClearLogAfterStored = DEFAULT_CLEAR_LOG_AFTER_STORED
        m_WaitingTimeForAutoProcess = DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS
        m_InquiryInterval = DEFAULT_INQUIRY_INTERVAL
        m_WaitingTimeForAutoPowerOff = DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF
        m_WaitingTimeForAutoPowerOffAfterSuccess = DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF_AFTER_SUCCESS
        m_MaxRetry = DEFAULT_MAX_RETRY
        m_MustReadLogs = DEFAULT_MUST_READ_LOGS
        m_CSA_Limit = DEFAULT_CSA_LIMIT
        m_FastBump = DEFAULT_FAST_BUMP
        m_FlowCheckStartTime = DEFAULT_FLOW_CHECK_START_TIME
        m_ValveOpenTimeAirCalibration = DEFAULT_VALVE_OPEN_TIME_AIR_CALIBRATION
        m_ValveOpenTimeAirBumpTest = DEFAULT_VALVE_OPEN_TIME_AIR_BUMP_TEST
        m_ValveOpenTimeCalibration = DEFAULT_VALVE_OPEN_TIME_CALIBRATION
        m_ValveOpenTimeBumpTest = DEFAULT_VALVE_OPEN_TIME_BUMP_TEST
        m_MixGasType = DEFAULT_MIXGASTYPE
        ' 50, taken from THRESHOLD_MAX.
        m_BumpTestThreshold = DEFAULT_BUMP_TEST_THRESHOLD
        m_VisibleManagementCode = DEFAULT_VISIBLE_MANAGEMENT_CODE

        ' LogList defaults: mode 1, 1000 rows, saving on.
        m_LogListMode = DEFAULT_LOGLISTMODE
        m_LogListRows = DEFAULT_LOGLISTROWS_SETTING
        m_LogListSaveFile = DEFAULT_LOGLISTSAVEFILE
        ' Writes every INI-backed field. Rights, the password, the log-list check flags,
        ' InitializeDisplayOrder and LastGas are not part of the file.
        WriteIniFile() 'INIファイルを作成

    End Sub

    '-------------------------------------------------------------------------------
    '　機能：CylinderList.iniを作成
    '-------------------------------------------------------------------------------
    Private Sub MakeCylinderListFile()
        '引数：なし
        '戻値：なし

        Dim objIniFile As New IniFile()
        Dim strFile As String
        Dim i As Integer

        ' 26 slots: 19 fixed entries at 0 to 18, plus the seven from MakeCylinderListVer1 at 19 to
        ' 25.
        ReDim m_Cylinder(25)
        ' Both arrays are sized together, so indices 0 to 25 are valid before any entry is
        ' assigned.
        ReDim m_PartNo(25)

        ' Names must not contain a comma, because the reader splits each entry at the first comma;
        ' these fixed names have none.
        m_Cylinder(0) = "CH4(50 % LEL)/O2(12%)/H2S (25 ppm)/CO(50 ppm)"
        m_PartNo(0) = "81-0154RK-02"
        m_Cylinder(1) = "Isobutane(50 % LEL)/O2(12%)/H2S (25 ppm)/CO(50 ppm)"
        m_PartNo(1) = "81-0158RK-02"
        m_Cylinder(2) = "Hexane(15 % LEL)/O2(12%)/H2S (25 ppm)/CO(50 ppm)"
        m_PartNo(2) = "81-0155RK-02"
        m_Cylinder(3) = "CH4(50 % LEL)/O2(12%)CO(50 ppm)"
        m_PartNo(3) = "81-0090RK-03"
        m_Cylinder(4) = "Hexane(15 % LEL)/O2(12%)/CO(50 ppm)"
        m_PartNo(4) = "81-0089RK-03"
        m_Cylinder(5) = "Propane(50 % LEL)/O2(12%)CO(50 ppm)"
        m_PartNo(5) = "81-0092RK-03"
        m_Cylinder(6) = "Pentane(25 % LEL)/O2(12%)CO(50 ppm)"
        m_PartNo(6) = "81-0093RK-03"
        m_Cylinder(7) = "CO2 (5000 ppm)"
        m_PartNo(7) = "81-0071RK-03"
        m_Cylinder(8) = "CO2 (2.5 % vol.)"
        m_PartNo(8) = "81-0072RK-03"
        m_Cylinder(9) = "CO2 (15 % vol.)"
        m_PartNo(9) = "81-0073RK-03"
        m_Cylinder(10) = "CH4 (100 % Vol.)"
        m_PartNo(10) = "81-0016RK-05"
        m_Cylinder(11) = "H2 (50 % LEL)"
        m_PartNo(11) = "81-0002RK-03"
        m_Cylinder(12) = "SO2 (5 ppm)"
        m_PartNo(12) = "81-0170RK-02"
        m_Cylinder(13) = "NH3 (10 ppm)"
        m_PartNo(13) = "81-0175RK-02"
        m_Cylinder(14) = "PH3 (0.55 ppm)"
        m_PartNo(14) = "81-0185RK-02"
        m_Cylinder(15) = "Cl2 (2 ppm)"
        m_PartNo(15) = "81-0192RK-02"
        m_Cylinder(16) = "HCN (10 ppm)"
        m_PartNo(16) = "81-0196RK-02"
        m_Cylinder(17) = "Isobutylene (10 ppm)"
        m_PartNo(17) = "81-0103RK-03"
        m_Cylinder(18) = "Isobutylene (100 ppm)"
        m_PartNo(18) = "81-0104RK-03"

        ' Fills indices 19 to 25 and also stores CylinderListVersion 1 in the main INI.
        MakeCylinderListVer1(19)

        ' Same folder rule as in ReadSetting: the INI path up to its last backslash, followed by
        ' the list file name.
        strFile = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & CYLINDER_LIST_FILENAME
        ' Array index i is stored under key i + 1, because the reader starts at key 1.
        For i = 0 To UBound(m_Cylinder)
            ' Index 0 becomes key 1 with the text "CH4(50 % LEL)/O2(12%)/H2S (25 ppm)/CO(50
            ' ppm),81-0154RK-02". Any keys above 26 already in the file are left as they are.
            objIniFile.WriteValueToIniFile("Cylinder List", CType(i + 1, String), m_Cylinder(i) & "," & m_PartNo(i), strFile)
        Next

    End Sub

    ''' <summary>
    ''' Fills seven slots from index no through no + 6, so the caller must size both arrays to an
    ''' upper bound of at least no + 6. It also writes CylinderListVersion 1 to the main INI before
    ''' either caller writes the list entries.
    ''' </summary>
    Private Sub MakeCylinderListVer1(ByVal no As Int16)
        Dim objIniFile As New IniFile()
        ' Sets the version in memory and writes it straight to the main INI, independently of
        ' WriteIniFile.
        m_CylinderListVersion = 1
        ' Because the version is stored before the entries, a later ReadSetting sees version 1
        ' even if writing the entries then fails, and does not append these seven again.
        objIniFile.WriteValueToIniFile("Last", "CylinderListVersion", CType(m_CylinderListVersion, String), m_IniFileName)
        ' Index no and the six after it are overwritten; with no = 19 this fills 19 to 25.
        m_Cylinder(no) = "CH4 (50 %LEL)"
        m_PartNo(no) = "81-0012RK-01"
        m_Cylinder(no + 1) = "Isobutane (50 %LEL)"
        m_PartNo(no + 1) = "81-0018RK-03"
        m_Cylinder(no + 2) = "Hexane (15 %LEL)"
        m_PartNo(no + 2) = "81-0007RK-01"
        m_Cylinder(no + 3) = "Propane (50 %LEL)"
        m_PartNo(no + 3) = "81-0004RK-03"
        m_Cylinder(no + 4) = "CO (50 ppm)"
        m_PartNo(no + 4) = "81-0064RK-03"
        m_Cylinder(no + 5) = "H2S (25 ppm)"
        m_PartNo(no + 5) = "81-0151RK-02"
        m_Cylinder(no + 6) = "Nitrogen (100 %vol.)"
        m_PartNo(no + 6) = "81-0078RK-03"
    End Sub

    'Return  0        : 成功   
    '        -1       : エラー
    '        -2       : ファイル無し
    Public Function WriteSetting() As Integer

        '-----DeviceE2.ini--------------

        Dim cylList As String, objIniFile As IniFile
        Dim No As Integer
        Dim str As String
        Cursor.Current = Cursors.WaitCursor

        Dim objDB As DockingE2.General.OleDbCon = Nothing
        Dim sqls As String
        ' Holds the result of the CanDeviceSensorChoice update, the only ExecuteSql result this
        ' method inspects.
        Dim RetFlg As Integer
        ' Initialize whether or not it reads an tools file CylinderList.Ini

        Try
            ' Opening the connection and BeginTrans sit in an outer Try that has only a Finally,
            ' so their failures reach the caller as exceptions, not as -1.
            objDB = New DockingE2.General.OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' All right updates share one transaction. Nothing is committed unless every statement
            ' succeeds; a failure rolls back and returns -1.
            objDB.BeginTrans()
            RetFlg = 0
            Try
                'M_RIGHTUSE(Security) 更新
                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                ' The password is written as text to the Password row, the same row ReadSetting
                ' reads it from, so the two sides round-trip.
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(m_Password)
                sqls = sqls & " WHERE OBJECT = 'Password'"
                ' The update's result is not checked, so a right whose row is absent stays absent;
                ' only CanDeviceSensorChoice gains a row below.
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                ' CType(Boolean, Integer) gives -1 or 0, which is the form ReadSetting tests for.
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_CanDeviceParameterSetting, Integer))
                sqls = sqls & " WHERE OBJECT = 'CanDeviceParameterSetting'"
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                ' Holds the same value as CanDeviceParameterSetting whenever either was last set
                ' through its property, because each setter sets both.
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_CanDeviceSensorSetting, Integer))
                sqls = sqls & " WHERE OBJECT = 'CanDeviceSensorSetting'"
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_CanCalibration, Integer))
                sqls = sqls & " WHERE OBJECT = 'CanCalibration'"
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_CanBumpTest, Integer))
                sqls = sqls & " WHERE OBJECT = 'CanBumpTest'"
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_VisiblePowerEvent, Integer))
                sqls = sqls & " WHERE OBJECT = 'VisiblePowerEvent'"
                objDB.ExecuteSql(sqls)

                sqls = "UPDATE M_RIGHTUSE"
                sqls = sqls & " SET"
                sqls = sqls & " ADMIN = " & objDB.Val2SqlStr(CType(m_CanDeviceSensorChoice, Integer))
                sqls = sqls & " WHERE OBJECT = 'CanDeviceSensorChoice'"
                ' A result of 0 is taken to mean no row matched, so the row is inserted. This lets
                ' a database without a CanDeviceSensorChoice row gain one.
                RetFlg = objDB.ExecuteSql(sqls)
                If RetFlg = 0 Then
                    ' The column list names ADMIN first, matching the order of the VALUES tuple.
                    sqls = "INSERT INTO M_RIGHTUSE (ADMIN, [OBJECT]) VALUES "
                    sqls = sqls & "(" & objDB.Val2SqlStr(CType(m_CanDeviceSensorChoice, Integer))
                    sqls = sqls & " , 'CanDeviceSensorChoice')"
                    objDB.ExecuteSql(sqls)
                End If
                ' The commit comes before the cylinder list reload, so a later list failure
                ' returns -2 with the rights already saved and the INI not rewritten.
                objDB.CommitTrans()

                ' The cylinder list is read back from the file here. In-memory edits to the arrays
                ' are not written by this step.
                cylList = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & CYLINDER_LIST_FILENAME
                '-----------------------------------------------
                'Version1
                objIniFile = New IniFile()
                Try
                    ' When the list file is missing, it is rebuilt, the INI is written and 0 is
                    ' returned; the outer Finally still disconnects.
                    If Not File.Exists(cylList) Then
                        MakeCylinderListFile()
                        WriteIniFile()
                        Return 0
                    End If

                    ' Same reading loop as in ReadSetting, but without the version 0 migration.
                    No = 1
                    Do
                        'No=x ※x=1,2,3,…n（nは、シリンダ層の種類に従う）を順番であることが不変である。
                        str = objIniFile.ReadValueFromIniFile("Cylinder List", CStr(No), "", cylList)
                        If str = "" Then Exit Do
                        ReDim Preserve m_Cylinder(No - 1)
                        ReDim Preserve m_PartNo(No - 1)
                        m_Cylinder(No - 1) = Mid(str, 1, InStr(str, ",") - 1)
                        m_PartNo(No - 1) = Mid(str, InStr(str, ",") + 1)
                        No = No + 1
                    Loop

                    ' If key 1 is missing, the arrays keep what they held. On a fresh instance
                    ' m_Cylinder is Nothing, so Length throws and the Catch returns -2.
                    If m_Cylinder.Length = 0 Then
                        Return -2 'No m_Cylinder(s) have been yet fetched.
                    End If
                Catch ex As Exception
                    g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    ' Here -2 means the cylinder list could not be read; the rights are already
                    ' committed at this point.
                    Return -2
                End Try

            Catch ex As Exception
                ' Reached when any UPDATE, the INSERT or the commit throws.
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                ' Undoes every right update made in this call, so the table keeps its earlier
                ' values.
                objDB.RollbackTrans()
                Return -1
            End Try

        Finally
            ' Runs on every exit, including the early Returns inside the inner Try.
            If Not objDB Is Nothing Then objDB.Disconnect()
        End Try
        ' The INI is written only after the rights are committed and the list is reloaded.
        WriteIniFile()

        ' Reached only after the rights were committed, the list was reloaded and the INI was
        ' written.
        Return 0
    End Function

    '-------------------------------------------------------------------------------
    '　機能：INIFileを書き込み
    '-------------------------------------------------------------------------------
    Private Sub WriteIniFile()
        '引数：なし
        '戻値：なし
        Dim objIniFile As New IniFile()

        '-----DeviceE2.ini--------------
        '--->Communication
        objIniFile.WriteValueToIniFile("Communication", "TimeOutA", CType(m_TimeOutA, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("Communication", "TimeOutB", CType(m_TimeOutB, String), m_IniFileName)

        '--->DatabaseLocation
        objIniFile.WriteValueToIniFile("DatabaseLocation", "DataLocation", m_DataLocation, m_IniFileName)

        '--->IntervalSetting
        objIniFile.WriteValueToIniFile("IntervalSetting", "CalibrationInterval", CType(m_CalibrationInterval, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("IntervalSetting", "BumpTestInterval", CType(m_BumpTestInterval, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("IntervalSetting", "DownLoadInterval", CType(m_DownLoadInterval, String), m_IniFileName)

        '--->DisplaySetting
        'フォント
        objIniFile.WriteValueToIniFile("DisplaySetting", "FontName", m_Font.Name, m_IniFileName)
        ' CType formats the Single with the current culture, so 11.25 may be written as "11,25"
        ' where the comma is the decimal separator. ReadSetting parses with the current culture
        ' too, so the value reads back on the same culture.
        objIniFile.WriteValueToIniFile("DisplaySetting", "FontSize", CType(m_Font.Size, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "CylinderWillExpireNotice", CType(m_CylinderWillExpireNotice, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "ReCalibrationNotice", CType(m_ReCalibrationNotice, String), m_IniFileName)
        'Trend色
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor1", CType(m_TrendColor1.ToArgb, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor2", CType(m_TrendColor2.ToArgb, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor3", CType(m_TrendColor3.ToArgb, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor4", CType(m_TrendColor4.ToArgb, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor5", CType(m_TrendColor5.ToArgb, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("DisplaySetting", "TrendColor6", CType(m_TrendColor6.ToArgb, String), m_IniFileName)
        'プリンタ
        objIniFile.WriteValueToIniFile("DisplaySetting", "Printer", m_Printer, m_IniFileName)

        '--->ParameterSetting
        objIniFile.WriteValueToIniFile("ParameterSetting", "AutoCalibrationEveryTime", m_AutoCalibrationEveryTime.ToString, m_IniFileName)
        ' Boolean.ToString writes True or False, which ReadSetting accepts after ToUpper.
        objIniFile.WriteValueToIniFile("ParameterSetting", "AutoCalibration", m_AutoCalibration.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "AutoBumpTest", m_AutoBumpTest.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "AutoCalAllGas", m_AutoCalAllGas.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "AutoBumpAllGas", m_AutoBumpAllGas.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "FastBump", m_FastBump.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "CalibrationAfterTestFailure", m_CalibrationAfterTestFailure.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "ClearLogAfterStored", m_ClearLogAfterStored.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "WaitingTimeForAutoProcess", CType(m_WaitingTimeForAutoProcess, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "InquiryInterval", CType(m_InquiryInterval, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "WaitingTimeForAutoPowerOff", CType(m_WaitingTimeForAutoPowerOff, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "WaitingTimeForAutoPowerOffAfterSuccess", CType(m_WaitingTimeForAutoPowerOffAfterSuccess, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "MaxRetry", CType(m_MaxRetry, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "MustReadLogs", m_MustReadLogs.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "CSALimit", m_CSA_Limit.ToString, m_IniFileName)
        ' ReadSetting does not read this key back; it always sets DEFAULT_FLOW_CHECK_START_TIME.
        objIniFile.WriteValueToIniFile("ParameterSetting", "FlowCheckStartTime", CType(m_FlowCheckStartTime, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "ValveOpenTimeAirCalibration", CType(m_ValveOpenTimeAirCalibration, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "ValveOpenTimeAirBumpTest", CType(m_ValveOpenTimeAirBumpTest, String), m_IniFileName)
        ' Written as the raw string, so "Auto" is stored as Auto and read back as the same text.
        objIniFile.WriteValueToIniFile("ParameterSetting", "ValveOpenTimeCalibration", m_ValveOpenTimeCalibration, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "ValveOpenTimeBumpTest", m_ValveOpenTimeBumpTest, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "VisibleManagementCode", m_VisibleManagementCode.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "MixGasType", m_MixGasType.ToString, m_IniFileName)
        objIniFile.WriteValueToIniFile("ParameterSetting", "BumpTestThreshold", m_BumpTestThreshold.ToString, m_IniFileName)

        '-----------------------------------
        '--->LogList
        objIniFile.WriteValueToIniFile("LogList", "LogListMode", CType(m_LogListMode, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("LogList", "LogListRows", CType(m_LogListRows, String), m_IniFileName)
        objIniFile.WriteValueToIniFile("LogList", "LogListSaveFile", m_LogListSaveFile.ToString, m_IniFileName)
        '-----------------------------------
        '--->Last
        objIniFile.WriteValueToIniFile("Last", "Certificate", m_Certificate, m_IniFileName)
        ' MakeCylinderListVer1 also writes this key directly, so both paths leave the same value.
        objIniFile.WriteValueToIniFile("Last", "CylinderListVersion", CType(m_CylinderListVersion, String), m_IniFileName)

        '-----------------------------------

    End Sub

#Region "プロパティー"
    ''' <summary>
    ''' Changing the path moves later INI reads and writes as well as the CylinderList.ini location,
    ''' since that location is derived from this path each time.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property IniFileName() As String
        Get
            Return m_IniFileName
        End Get
        Set(ByVal Value As String)
            m_IniFileName = Value
        End Set
    End Property

    '変更の有無
    <System.ComponentModel.Browsable(False)> _
    Public Property IsModify() As Boolean
        Get
            Return m_IsModify
        End Get
        Set(ByVal Value As Boolean)
            m_IsModify = Value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the localized category name for the grid. CategoryAttribute calls
    ''' GetLocalizedString the first time Category is read and keeps that result.
    ''' </summary>
    Private Class LocalCategoryAttribute
        Inherits CategoryAttribute

        Public Sub New(ByVal value As String)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' value is a message id such as "String501", looked up through g_ClsAppMessage.
        ''' </summary>
        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            Dim retVal As String
            ' The id, such as String501 for the Communication properties, is passed to
            ' g_ClsAppMessage unchanged.
            retVal = g_ClsAppMessage.GetMessage(value)
            Return retVal
        End Function

    End Class

    ''' <summary>
    ''' Supplies the localized description text shown under the grid for the selected property.
    ''' </summary>
    Private Class LocalDescriptionAttribute
        Inherits DescriptionAttribute

        Public Sub New(ByVal value As String)
            MyBase.New(value)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                Dim retVal As String
                ' The lookup runs on every read, so the text follows the current message set.
                retVal = g_ClsAppMessage.GetMessage(DescriptionValue)
                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' Returning False keeps the grid from treating this as an empty, default description.
        ''' </summary>
        Public Overrides Function IsDefaultAttribute() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Offers the serial port names recorded in the registry as an exclusive drop-down list.
    ''' </summary>
    Private Class PortConverter
        Inherits StringConverter

        ''' <summary>
        ''' Returning True makes the grid show a drop-down built from GetStandardValues.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The registry is read on each call, so the list reflects the ports recorded at the moment
        ''' it is opened.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim ports() As String = Nothing
            Dim Key As RegistryKey
            ' Each value under SERIALCOMM holds a port name such as COM1, which is what the list
            ' shows. When the key is absent, ports stays Nothing.
            Key = Registry.LocalMachine.OpenSubKey("HARDWARE\DEVICEMAP\SERIALCOMM")
            If Not Key Is Nothing Then
                Dim i As Integer
                ' The value names identify devices; the values themselves are the port names that
                ' end up in the list.
                Dim Keys() As String = Key.GetValueNames
                ' With no values, GetUpperBound(0) is -1 and ports becomes an empty array.
                ReDim ports(Keys.GetUpperBound(0))
                For i = 0 To Keys.GetUpperBound(0)
                    ports(i) = CStr(Key.GetValue(Keys(i)))
                Next
                Key.Close()
            End If
            GetStandardValues = New TypeConverter.StandardValuesCollection(ports)
        End Function

        ''' <summary>
        ''' Exclusive lists limit the grid to the offered values; free typing is not accepted.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Offers eight fixed rates from 2400 to 128000 as integers, and only these can be chosen.
    ''' </summary>
    Private Class BaudrateConverter
        Inherits StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' An upper bound of 7 gives eight slots, filled in rising order.
            Dim baudrate(7) As Integer
            baudrate(0) = 2400
            baudrate(1) = 4800
            baudrate(2) = 9600
            baudrate(3) = 19200
            baudrate(4) = 38400
            baudrate(5) = 57600
            baudrate(6) = 115200
            baudrate(7) = 128000
            Return New TypeConverter.StandardValuesCollection(baudrate)
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Offers only EVEN, ODD and NONE, in that order.
    ''' </summary>
    Private Class ParityConverter
        Inherits StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim parity(2) As String
            parity(0) = "EVEN"
            parity(1) = "ODD"
            parity(2) = "NONE"
            Return New TypeConverter.StandardValuesCollection(parity)
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Used by the Printer property; lists installed printer names in the order InstalledPrinters
    ''' reports them.
    ''' </summary>
    Private Class PrinterConverter
        Inherits StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The installed printers are read on each call, so a printer added later appears the next
        ''' time the list is opened.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim i As Integer
            ' With no printers installed the bound is -1, which gives an empty array and an empty
            ' list.
            Dim printers(PrinterSettings.InstalledPrinters.Count - 1) As String
            For i = 0 To printers.GetUpperBound(0)
                printers(i) = PrinterSettings.InstalledPrinters(i)
            Next i
            Return New TypeConverter.StandardValuesCollection(printers)
        End Function

        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Offers the two bump test types; the strings are shown as they stand.
    ''' </summary>
    Private Class BumpTestTypeConverter
        Inherits System.ComponentModel.StringConverter
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Two entries, shown in this order.
            Dim BumpTestType(1) As String
            BumpTestType(0) = "Alaram Check"
            BumpTestType(1) = "Accuracy Check"
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(BumpTestType)
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Used by ValveOpenTimeBumpTest. The entries are strings so that "Auto" can sit beside the
    ''' second counts.
    ''' </summary>
    Private Class BumpTimeConverter
        Inherits System.ComponentModel.StringConverter
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' With the two constants the list is 20, 30, 45, 60, 90, 120 and Auto.
            Dim BumpTestTime(6) As String
            BumpTestTime(0) = "20"
            BumpTestTime(1) = DEFAULT_VALVE_OPEN_TIME_BUMP_TEST
            BumpTestTime(2) = "45"
            BumpTestTime(3) = DEFAULT_VALVE_OPEN_TIME_CALIBRATION
            BumpTestTime(4) = "90"
            BumpTestTime(5) = "120"
            BumpTestTime(6) = "Auto"
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(BumpTestTime)
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Used by ValveOpenTimeCalibration. It builds its own copy of the same list as
    ''' BumpTimeConverter, so the two lists stay alike only when both are edited together.
    ''' </summary>
    Private Class CalTimeConverter
        Inherits System.ComponentModel.StringConverter
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Same choices as BumpTimeConverter: 20, 30, 45, 60, 90, 120 and Auto.
            Dim BumpTestTime(6) As String
            BumpTestTime(0) = "20"
            BumpTestTime(1) = DEFAULT_VALVE_OPEN_TIME_BUMP_TEST
            BumpTestTime(2) = "45"
            BumpTestTime(3) = DEFAULT_VALVE_OPEN_TIME_CALIBRATION
            BumpTestTime(4) = "90"
            BumpTestTime(5) = "120"
            BumpTestTime(6) = "Auto"
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(BumpTestTime)
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class

    '-------------------
    'Communication 

    'Float 20[s] 
    'minimum is 0.1
    <LocalCategory("String501"), LocalDescription("Message506"), System.ComponentModel.DefaultValue(DEFAULT_TIMEOUT_A)> _
    Public Property TimeOutA() As Single
        Get
            Return m_TimeOutA
        End Get
        Set(ByVal Value As Single)
            ' Zero and negative values become 0.1 s, e.g. -3 is stored as 0.1.
            If Value <= 0 Then
                Value = 0.1
            End If
            m_TimeOutA = Math.Abs(Value)
            ' ValueChanged fires on every assignment, even when the stored value does not change.
            RaiseEvent ValueChanged()
        End Set
    End Property

    'Integer 3[s] 
    'minimum is 1
    <LocalCategory("String501"), LocalDescription("Message507"), System.ComponentModel.DefaultValue(DEFAULT_TIMEOUT_B)> _
    Public Property TimeOutB() As Short
        Get
            Return m_TimeOutB
        End Get
        Set(ByVal Value As Short)

            ' Values under 1 become 1 s.
            If Value < 1 Then Value = 1
            ' For example 0 is stored as 1, and 5 is stored as 5.
            m_TimeOutB = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property

    'DatabaseLocation 

    <LocalCategory("String502"), LocalDescription("Message511")> _
    <System.ComponentModel.Editor(GetType(System.Windows.Forms.Design.ComponentEditorForm), GetType(Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.Browsable(False)> _
    Public Property DataLocation() As String
        Get
            Return m_DataLocation
        End Get
        Set(ByVal Value As String)
            Dim Msg As String
            ' Compares the last four characters case-insensitively: "log.MDB" passes and
            ' "log.accdb" raises. The raise comes before the assignment, so a rejected value is
            ' not stored and no event fires.
            If Right$(Value, 4).ToUpper <> ".MDB" Then
                ' Message000 is the text carried by the raised error.
                Msg = g_ClsAppMessage.GetMessage("Message000")
                ' vbObjectError + 513 is -2147220991. A Nothing value also raises, because Right$
                ' of Nothing returns an empty string, and so does "MDB", which is shorter than
                ' four characters.
                Err.Raise(vbObjectError + 513, , Msg)
            End If
            m_DataLocation = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'IntervalSetting 
    'CalibrationInterval -> Integer 
    '[day]
    '制限：1 <= m_CalibrationInterval <= 180
    <LocalCategory("String503"), LocalDescription("Message521"), System.ComponentModel.DefaultValue(DEFAULT_CALIBRATION_INTERVAL)> _
    Public Property CalibrationInterval() As Int16
        Get
            Return m_CalibrationInterval
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 1 through 180 days, e.g. 365 becomes 180.
            If Value < 1 Then
                Value = 1
            ElseIf Value > 180 Then
                Value = 180
            End If
            m_CalibrationInterval = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'BumpTestInterval -> Integer
    '[day]
    '制限：0 <= m_BumpTestInterval <= 30
    <LocalCategory("String503"), LocalDescription("Message522"), System.ComponentModel.DefaultValue(DEFAULT_BUMP_TEST_INTERVAL)> _
    Public Property BumpTestInterval() As Int16
        Get
            Return m_BumpTestInterval
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 0 through 30 days.
            If Value < 0 Then
                ' For example -5 becomes 0 and 45 becomes 30.
                Value = 0
            ElseIf Value > 30 Then
                Value = 30
            End If
            m_BumpTestInterval = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'DownLoadInterval -> Integer
    '[min]
    '0  : OFF
    '1- : ON
    '制限：0<= m_DownLoadInterval <= 60
    <LocalCategory("String503"), LocalDescription("Message523"), System.ComponentModel.DefaultValue(DEFAULT_DOWNLOAD_INTERVAL)> _
    Public Property DownLoadInterval() As Int16
        Get
            Return m_DownLoadInterval
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 0 through 60 minutes; 0 means downloading is off.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 60 Then
                ' For example 90 becomes 60, while 0 is kept and turns downloading off.
                Value = 60
            End If
            m_DownLoadInterval = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'DisplaySetting 
    'Font -> Font 
    <LocalCategory("String504"), LocalDescription("Message531")> _
    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As Font)
            ' Nothing is ignored, so m_Font keeps its old value once set.
            If Not Value Is Nothing Then
                ' The Font object is held by reference; Clone gives the copy its own object
                ' through Font.Clone.
                m_Font = Value
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    'CylinderWillExpireNotice -> Integer 
    '[day]
    '制限：1<= CylinderWillExpireNotice <= 180
    <LocalCategory("String504"), LocalDescription("Message532"), System.ComponentModel.DefaultValue(DEFAULT_CYLINDER_WILL_EXPIRE_NOTICE)> _
    Public Property CylinderWillExpireNotice() As Int16
        Get
            Return m_CylinderWillExpireNotice
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 1 through 180 days.
            If Value < 1 Then
                ' For example 0 becomes 1 and 200 becomes 180.
                Value = 1
            ElseIf Value > 180 Then
                Value = 180
            End If
            m_CylinderWillExpireNotice = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'ReCalibrationNotice -> Integer
    '[day]
    '制限：1 <= m_ReCalibrationNotice
    <LocalCategory("String504"), LocalDescription("Message533"), System.ComponentModel.DefaultValue(DEFAULT_RECALIBRATION_NOTICE)> _
    Public Property ReCalibrationNotice() As Int16
        Get
            Return m_ReCalibrationNotice
        End Get
        Set(ByVal Value As Int16)
            ' Raised to at least 1, with no upper limit.
            If Value < 1 Then Value = 1
            m_ReCalibrationNotice = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String504"), LocalDescription("Message534"), System.ComponentModel.TypeConverter(GetType(PrinterConverter))> _
    Public Property Printer() As String
        Get
            Return m_Printer
        End Get
        Set(ByVal Value As String)
            ' Any string is accepted here; the grid offers only PrinterConverter's list, and
            ' ReadSetting likewise accepts any name.
            m_Printer = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'TrendColor1～6 -> Color  
    <LocalCategory("String504"), LocalDescription("Message535"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR1_STRING)> _
    Public Property TrendColor1() As System.Drawing.Color
        Get
            ' Colours read from the INI are unnamed, so they never equal the named Lime default,
            ' and the grid treats them as changed even when they are lime.
            Return m_TrendColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor1 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' TrendColor2 to TrendColor6 follow the same pattern, each with its own default name and
    ''' description id.
    ''' </summary>
    <LocalCategory("String504"), LocalDescription("Message536"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR2_STRING)> _
    Public Property TrendColor2() As System.Drawing.Color
        Get
            Return m_TrendColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor2 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String504"), LocalDescription("Message537"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR3_STRING)> _
    Public Property TrendColor3() As System.Drawing.Color
        Get
            Return m_TrendColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor3 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String504"), LocalDescription("Message538"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR4_STRING)> _
    Public Property TrendColor4() As System.Drawing.Color
        Get
            Return m_TrendColor4
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor4 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String504"), LocalDescription("Message539"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR5_STRING)> _
    Public Property TrendColor5() As System.Drawing.Color
        Get
            Return m_TrendColor5
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor5 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String504"), LocalDescription("Message540"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), DEFAULT_TRENDCOLOR6_STRING)> _
    Public Property TrendColor6() As System.Drawing.Color
        Get
            Return m_TrendColor6
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_TrendColor6 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'Alarm
    <System.ComponentModel.Browsable(False)> _
    Public Property DefaultAlarmSetting() As DataTable
        Get
            Return m_DefaultAlarmSetting
        End Get
        Set(ByVal Value As DataTable)
            ' Assigning a new table moves the WithEvents handler, so
            ' m_DefaultAlarmSetting_ColumnChanged then follows the new table.
            m_DefaultAlarmSetting = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property AlarmRefference() As DataTable
        Get
            Return m_AlarmRefference
        End Get
        Set(ByVal Value As DataTable)
            ' No handler is attached to this table in this class, so its column edits raise no
            ' event here.
            m_AlarmRefference = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'ParameterSetting 
    <LocalCategory("String505"), LocalDescription("Message646"), System.ComponentModel.DefaultValue(DEFAULT_AUTO_CALIBRATION_EVERY_TIME)> _
    Public Property AutoCalibrationEveryTime() As Boolean
        Get
            Return m_AutoCalibrationEveryTime
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibrationEveryTime = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' The Boolean parameter properties here store any value and raise ValueChanged on every
    ''' assignment.
    ''' </summary>
    <LocalCategory("String505"), LocalDescription("Message541"), System.ComponentModel.DefaultValue(DEFAULT_AUTO_CALIBRATION)> _
    Public Property AutoCalibration() As Boolean
        Get
            Return m_AutoCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibration = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String505"), LocalDescription("Message542"), System.ComponentModel.DefaultValue(DEFAULT_AUTO_BUMP_TEST)> _
    Public Property AutoBumpTest() As Boolean
        Get
            Return m_AutoBumpTest
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpTest = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message642"), System.ComponentModel.DefaultValue(DEFAULT_AUTO_CAL_ALL_GAS)> _
    Public Property AutoCalAllGas() As Boolean
        Get
            Return m_AutoCalAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalAllGas = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message643"), System.ComponentModel.DefaultValue(DEFAULT_AUTO_BUMP_ALL_GAS)> _
    Public Property AutoBumpAllGas() As Boolean
        Get
            Return m_AutoBumpAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpAllGas = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message543"), System.ComponentModel.DefaultValue(DEFAULT_CALIBRATION_AFTER_TEST_FAILURE)> _
    Public Property CalibrationAfterTestFailure() As Boolean
        Get
            Return m_CalibrationAfterTestFailure
        End Get
        Set(ByVal Value As Boolean)
            m_CalibrationAfterTestFailure = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message613"), System.ComponentModel.DefaultValue(DEFAULT_CLEAR_LOG_AFTER_STORED)> _
    Public Property ClearLogAfterStored() As Boolean
        Get
            Return m_ClearLogAfterStored
        End Get
        Set(ByVal Value As Boolean)
            m_ClearLogAfterStored = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'WaitingTimeForAutoProcess　-> Integer 
    <LocalCategory("String505"), LocalDescription("Message544"), System.ComponentModel.DefaultValue(DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS)> _
    Public Property WaitingTimeForAutoProcess() As Int16
        Get
            Return m_WaitingTimeForAutoProcess
        End Get
        Set(ByVal Value As Int16)
            ' There is no clamp before Abs. -5 is stored as 5, and -32768 throws an overflow
            ' because +32768 does not fit in Int16.
            m_WaitingTimeForAutoProcess = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property
    'InquiryInterval -> Integer 
    '[sec]
    '制限：1<= m_InquiryInterval 
    <LocalCategory("String505"), LocalDescription("Message545"), System.ComponentModel.DefaultValue(DEFAULT_INQUIRY_INTERVAL)> _
    Public Property InquiryInterval() As Int16
        Get
            Return m_InquiryInterval
        End Get
        Set(ByVal Value As Int16)
            ' Raised to at least 1 second.
            If Value < 1 Then
                ' For example 0 and -4 both become 1.
                m_InquiryInterval = 1
            Else
                m_InquiryInterval = Value
            End If
            RaiseEvent ValueChanged()
        End Set
    End Property
    'WaitingTimeForAutoPowerOff -> Integer
    '制限：0<= m_WaitingTimeForAutoPowerOff <= 3600
    <LocalCategory("String505"), LocalDescription("Message546"), System.ComponentModel.DefaultValue(DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF)> _
    Public Property WaitingTimeForAutoPowerOff() As Int16
        Get
            Return m_WaitingTimeForAutoPowerOff
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 0 through 3600; the default, 3600, is the top of the range.
            If Value < 0 Then
                ' For example -10 becomes 0 and 5000 becomes 3600.
                Value = 0
            ElseIf Value > 3600 Then
                Value = 3600
            End If
            m_WaitingTimeForAutoPowerOff = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' Shares the 0 to 3600 clamp of WaitingTimeForAutoPowerOff but defaults to 15.
    ''' </summary>
    <LocalCategory("String505"), LocalDescription("Message629"), System.ComponentModel.DefaultValue(DEFAULT_WAITING_TIME_FOR_AUTO_POWER_OFF_AFTER_SUCCESS)> _
    Public Property WaitingTimeForAutoPowerOffAfterSuccess() As Int16
        Get
            Return m_WaitingTimeForAutoPowerOffAfterSuccess
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 0 through 3600.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 3600 Then
                Value = 3600
            End If
            m_WaitingTimeForAutoPowerOffAfterSuccess = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    'MaxRetry -> Integer 
    'minimum is 1
    <LocalCategory("String505"), LocalDescription("Message547"), System.ComponentModel.DefaultValue(DEFAULT_MAX_RETRY)> _
    Public Property MaxRetry() As Int16
        Get
            Return m_MaxRetry
        End Get
        Set(ByVal Value As Int16)
            ' Raised to at least 1.
            If Value < 1 Then Value = 1
            ' For example 0 becomes 1; values of 1 or more are stored as they are.
            m_MaxRetry = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String505"), LocalDescription("Message548"), System.ComponentModel.DefaultValue(DEFAULT_MUST_READ_LOGS)> _
    Public Property MustReadLogs() As Boolean
        Get
            Return m_MustReadLogs
        End Get
        Set(ByVal Value As Boolean)
            m_MustReadLogs = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message645"), System.ComponentModel.DefaultValue(DEFAULT_FAST_BUMP)> _
    Public Property FastBump() As Boolean
        Get
            Return m_FastBump
        End Get
        Set(ByVal Value As Boolean)
            m_FastBump = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String505"), LocalDescription("Message623"), System.ComponentModel.DefaultValue(DEFAULT_CSA_LIMIT)> _
    Public Property CSA_Limit() As Boolean
        Get
            Return m_CSA_Limit
        End Get
        Set(ByVal Value As Boolean)
            m_CSA_Limit = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid. WriteIniFile saves what is set here, but the next ReadSetting replaces
    ''' it with 5.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property FlowCheckStartTime() As Int16
        Get
            Return m_FlowCheckStartTime
        End Get
        Set(ByVal Value As Int16)
            ' Same Abs rule as WaitingTimeForAutoProcess: -32768 throws an overflow.
            m_FlowCheckStartTime = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' ValveOpenTimeAirCalibration and ValveOpenTimeAirBumpTest share the description id
    ''' Message558, so the grid shows the same text for both.
    ''' </summary>
    <LocalCategory("String505"), LocalDescription("Message558"), System.ComponentModel.DefaultValue(DEFAULT_VALVE_OPEN_TIME_AIR_CALIBRATION)> _
    Public Property ValveOpenTimeAirCalibration() As Int16
        Get
            Return m_ValveOpenTimeAirCalibration
        End Get
        Set(ByVal Value As Int16)
            ' Values under 15 are dropped without raising ValueChanged, so the old value stays.
            If Value >= 15 Then
                m_ValveOpenTimeAirCalibration = Math.Abs(Value)
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message558"), System.ComponentModel.DefaultValue(DEFAULT_VALVE_OPEN_TIME_AIR_BUMP_TEST)> _
    Public Property ValveOpenTimeAirBumpTest() As Int16
        Get
            Return m_ValveOpenTimeAirBumpTest
        End Get
        Set(ByVal Value As Int16)
            ' Values under 15 are dropped without raising ValueChanged, so the old value stays.
            If Value >= 15 Then
                m_ValveOpenTimeAirBumpTest = Math.Abs(Value)
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message564"), System.ComponentModel.TypeConverter(GetType(CalTimeConverter)), System.ComponentModel.DefaultValue(DEFAULT_VALVE_OPEN_TIME_CALIBRATION)> _
    Public Property ValveOpenTimeCalibration() As String
        Get
            Return m_ValveOpenTimeCalibration
        End Get
        Set(ByVal Value As String)
            ' Any string is stored. The grid only offers the CalTimeConverter list.
            m_ValveOpenTimeCalibration = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String505"), LocalDescription("Message565"), System.ComponentModel.TypeConverter(GetType(BumpTimeConverter)), System.ComponentModel.DefaultValue(DEFAULT_VALVE_OPEN_TIME_BUMP_TEST)> _
    Public Property ValveOpenTimeBumpTest() As String
        Get
            Return m_ValveOpenTimeBumpTest
        End Get
        Set(ByVal Value As String)
            ' Any string is stored. The grid only offers the BumpTimeConverter list.
            m_ValveOpenTimeBumpTest = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String505"), LocalDescription("Message559"), System.ComponentModel.DefaultValue(DEFAULT_MIXGASTYPE)> _
    Public Property MixGasType() As Int16
        Get
            Return m_MixGasType
        End Get
        Set(ByVal Value As Int16)
            ' Only 0 or 1 is stored; other values are dropped without an event.
            If Value = 0 Or Value = 1 Then
                m_MixGasType = Math.Abs(Value)
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property

    <LocalCategory("String505"), LocalDescription("Message622"), System.ComponentModel.DefaultValue(DEFAULT_BUMP_TEST_THRESHOLD)> _
    Public Property BumpTestThreshold() As Int16
        Get
            Return m_BumpTestThreshold
        End Get
        Set(ByVal Value As Int16)
            ' Accepts 10 through 50 (DEFAULT_BUMP_TEST_THRESHOLD 50 minus 40 is 10). Other values
            ' are dropped without raising ValueChanged.
            If Value >= DEFAULT_BUMP_TEST_THRESHOLD - 40 And Value <= THRESHOLD_MAX Then
                ' For example 30 is stored, while 60 and 5 are dropped.
                m_BumpTestThreshold = Math.Abs(Value)
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' This value is not persisted: ReadSetting and WriteIniFile ignore it, and Clone does not copy
    ''' it.
    ''' </summary>
    <LocalCategory("String505"), LocalDescription("Message630"), System.ComponentModel.DefaultValue(DEFAULT_INITIALIZE_DISPLAY_ORDER)> _
    Public Property InitializeDisplayOrder() As Boolean
        Get
            Return m_InitializeDisplayOrder
        End Get
        Set(ByVal value As Boolean)
            m_InitializeDisplayOrder = value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'Managementコード
    <LocalCategory("String505"), LocalDescription("Message550"), System.ComponentModel.DefaultValue(DEFAULT_VISIBLE_MANAGEMENT_CODE)> _
    Public Property VisibleManagementCode() As Boolean
        Get
            Return Me.m_VisibleManagementCode
        End Get
        Set(ByVal value As Boolean)
            Me.m_VisibleManagementCode = value
            RaiseEvent ValueChanged()
        End Set
    End Property

    'セキュリティ
    <System.ComponentModel.Browsable(False)> Public Property Password() As String
        Get
            ' Hidden from the grid, and the setter raises no ValueChanged. Only WriteSetting saves
            ' it, into the Password row of M_RIGHTUSE.
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    '最後に使用した証明書の種類
    <System.ComponentModel.Browsable(False)> Public Property LastCertificateType() As String
        Get
            ' Backs the Certificate key of the [Last] section, which ReadSetting fills with pt-BR
            ' when empty. The setter raises no event.
            Return m_Certificate
        End Get
        Set(ByVal Value As String)
            m_Certificate = Value
        End Set
    End Property

    'Deviceの項目毎の設定可否
    <LocalCategory("String506"), LocalDescription("Message597"), System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_SENSOR_CHOICE)> _
    Public Property CanDeviceSensorChoice() As Boolean
        Get
            ' Saved by WriteSetting, which inserts the row when its update matches none.
            Return m_CanDeviceSensorChoice
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceSensorChoice = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String506"), LocalDescription("Message553"), System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_PARAMETER_SETTING)> _
    Public Property CanDeviceParameterSetting() As Boolean
        Get
            Return m_CanDeviceParameterSetting
        End Get
        Set(ByVal Value As Boolean)
            ' Both rights are set together. CanDeviceSensorSetting is hidden from the grid, so
            ' this property controls both there.
            m_CanDeviceParameterSetting = Value
            m_CanDeviceSensorSetting = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String506"), LocalDescription("Message554"), System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_SENSOR_SETTING), System.ComponentModel.Browsable(False)> _
    Public Property CanDeviceSensorSetting() As Boolean
        Get
            Return m_CanDeviceSensorSetting
        End Get
        Set(ByVal Value As Boolean)
            ' Also sets CanDeviceParameterSetting, keeping the two rights equal when set through
            ' either property.
            m_CanDeviceSensorSetting = Value
            m_CanDeviceParameterSetting = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <LocalCategory("String506"), LocalDescription("Message555"), System.ComponentModel.DefaultValue(DEFAULT_CAN_CALIBRATION)> _
    Public Property CanCalibration() As Boolean
        Get
            Return m_CanCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_CanCalibration = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String506"), LocalDescription("Message556"), System.ComponentModel.DefaultValue(DEFAULT_CAN_BUMP_TEST)> _
    Public Property CanBumpTest() As Boolean
        Get
            Return ((m_CanBumpTest))
        End Get
        Set(ByVal Value As Boolean)
            m_CanBumpTest = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <LocalCategory("String506"), LocalDescription("Message557"), System.ComponentModel.DefaultValue(DEFAULT_VISIBLE_POWER_EVENT)> _
    Public Property VisiblePowerEvent() As Boolean
        Get
            Return m_VisiblePowerEvent
        End Get
        Set(ByVal Value As Boolean)
            m_VisiblePowerEvent = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    '-----------------------------------
    '--->LogList
    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkSerialNo() As Boolean
        Get
            ' Loaded from M_RIGHTUSE by ReadSetting. WriteSetting does not write these four back,
            ' and the setters raise no event.
            Return m_frmLog_chkSerialNo
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkSerialNo = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkStationID() As Boolean
        Get
            Return m_frmLog_chkStationID
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkStationID = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkUserID() As Boolean
        Get
            Return m_frmLog_chkUserID
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkUserID = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property frmLog_rdbType() As Boolean
        Get
            Return m_frmLog_rdbType
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_rdbType = Value
        End Set
    End Property

    '-----------------------------------
    '--->Last
    <System.ComponentModel.Browsable(False)> Public Property LastGas() As String
        Get
            ' Not read or written by ReadSetting, WriteSetting or WriteIniFile; only Clone copies
            ' it.
            Return m_LastGas
        End Get
        Set(ByVal Value As String)
            m_LastGas = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property LogListMode() As Integer
        Get
            ' Any Integer is stored. WriteIniFile saves it, and ReadSetting reads it back through
            ' Int16, failing on -1.
            Return m_LogListMode
        End Get
        Set(ByVal Value As Integer)
            m_LogListMode = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property LogListRows() As Integer
        Get
            Return m_LogListRows
        End Get
        Set(ByVal Value As Integer)
            m_LogListRows = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property LogListSaveFile() As Boolean
        Get
            Return m_LogListSaveFile
        End Get
        Set(ByVal Value As Boolean)
            m_LogListSaveFile = Value
        End Set
    End Property

    ''Cylinder list
    <System.ComponentModel.Browsable(False)> ReadOnly Property CylinderCount() As Integer
        Get
            ' m_Cylinder is Nothing until a list is read or built, and Length then throws.
            CylinderCount = m_Cylinder.Length
        End Get
    End Property

    ''' <summary>
    ''' As the default property, setting(3) reads m_Cylinder(3). An index outside 0 to CylinderCount
    ''' - 1 throws IndexOutOfRangeException.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Default Public Property Cylinder(ByVal index As Integer) As String
        Get
            ' Index is 0-based, while keys in CylinderList.ini start at 1.
            Cylinder = m_Cylinder(index)
        End Get
        Set(ByVal Value As String)
            ' An edit here lasts only until the next ReadSetting or WriteSetting, both of which
            ' refill the arrays from CylinderList.ini.
            m_Cylinder(index) = Value
        End Set
    End Property

    Public Property PartNo(ByVal index As Integer) As String
        Get
            ' Uses the same index as Cylinder: PartNo(i) is the part number of Cylinder(i).
            PartNo = m_PartNo(index)
        End Get
        Set(ByVal Value As String)
            m_PartNo(index) = Value
        End Set
    End Property

    Public Function Clone() As Setting
        ' Every value is copied from g_Setting, not from the instance this is called on. Copies go
        ' through the property setters, so limits apply to the copy: a CalibrationInterval of 365
        ' read from the file stays 365 in g_Setting but becomes 180 here. A setter that rejects
        ' rather than clamps leaves the copy's field at its zero default, e.g. MixGasType 2 or
        ' ValveOpenTimeAirCalibration 10.
        Dim newSetting As Setting = New Setting(g_Setting.IniFileName)
        '-----DeviceE2.ini--------------
        '--->Communication
        newSetting.TimeOutA = g_Setting.TimeOutA
        ' TimeOutA and TimeOutB are clamped again by their setters. The DataLocation copy that
        ' follows runs the .MDB check, so Clone raises if g_Setting holds a path with another
        ' ending.
        newSetting.TimeOutB = g_Setting.TimeOutB
        '--->DatabaseLocation
        newSetting.DataLocation = g_Setting.DataLocation
        'IntervalSetting
        newSetting.CalibrationInterval = g_Setting.CalibrationInterval
        newSetting.BumpTestInterval = g_Setting.BumpTestInterval
        newSetting.DownLoadInterval = g_Setting.DownLoadInterval
        '--->DisplaySetting
        newSetting.Font = CType(g_Setting.Font.Clone, Font)
        ' The copy's Font is a separate object made by Font.Clone, so disposing one does not
        ' affect the other.
        newSetting.CylinderWillExpireNotice = g_Setting.CylinderWillExpireNotice
        newSetting.ReCalibrationNotice = g_Setting.ReCalibrationNotice
        newSetting.TrendColor1 = g_Setting.TrendColor1
        newSetting.TrendColor2 = g_Setting.TrendColor2
        newSetting.TrendColor3 = g_Setting.TrendColor3
        newSetting.TrendColor4 = g_Setting.TrendColor4
        newSetting.TrendColor5 = g_Setting.TrendColor5
        newSetting.TrendColor6 = g_Setting.TrendColor6
        newSetting.Printer = g_Setting.Printer
        '--->Alarm
        newSetting.DefaultAlarmSetting = g_Setting.DefaultAlarmSetting.Copy
        ' DataTable.Copy copies both structure and rows, so edits to the copy's tables do not
        ' reach g_Setting. The copy's ColumnChanged handler follows the copied
        ' DefaultAlarmSetting.
        newSetting.AlarmRefference = g_Setting.AlarmRefference.Copy
        '--->ParameterSetting
        newSetting.AutoCalibration = g_Setting.AutoCalibration
        newSetting.AutoCalibrationEveryTime = g_Setting.AutoCalibrationEveryTime
        newSetting.AutoBumpTest = g_Setting.AutoBumpTest
        ' AutoCalAllGas and the lines that follow copy plain values with no setter limits.
        newSetting.AutoCalAllGas = g_Setting.AutoCalAllGas
        newSetting.AutoBumpAllGas = g_Setting.AutoBumpAllGas
        newSetting.FastBump = g_Setting.FastBump
        newSetting.CalibrationAfterTestFailure = g_Setting.CalibrationAfterTestFailure
        newSetting.ClearLogAfterStored = g_Setting.ClearLogAfterStored
        ' Passes through Math.Abs, so a negative value in g_Setting arrives positive.
        newSetting.WaitingTimeForAutoProcess = g_Setting.WaitingTimeForAutoProcess
        newSetting.InquiryInterval = g_Setting.InquiryInterval
        newSetting.WaitingTimeForAutoPowerOff = g_Setting.WaitingTimeForAutoPowerOff
        newSetting.WaitingTimeForAutoPowerOffAfterSuccess = g_Setting.WaitingTimeForAutoPowerOffAfterSuccess
        newSetting.MaxRetry = g_Setting.MaxRetry
        newSetting.MustReadLogs = g_Setting.MustReadLogs
        newSetting.CSA_Limit = g_Setting.CSA_Limit

        newSetting.FlowCheckStartTime = g_Setting.FlowCheckStartTime
        newSetting.ValveOpenTimeAirCalibration = g_Setting.ValveOpenTimeAirCalibration
        newSetting.ValveOpenTimeAirBumpTest = g_Setting.ValveOpenTimeAirBumpTest
        newSetting.ValveOpenTimeCalibration = g_Setting.ValveOpenTimeCalibration
        newSetting.ValveOpenTimeBumpTest = g_Setting.ValveOpenTimeBumpTest
        newSetting.MixGasType = g_Setting.MixGasType
        ' A value outside 10 to 50 leaves the copy at 0; for example 80 loaded from the file.
        newSetting.BumpTestThreshold = g_Setting.BumpTestThreshold

        'マネージメントコード
        newSetting.VisibleManagementCode = g_Setting.VisibleManagementCode

        '--->Security
        newSetting.Password = g_Setting.Password
        ' The CanDeviceParameterSetting and CanDeviceSensorSetting setters each set both fields.
        ' Because SensorSetting is assigned second, the copy ends with both equal to the source's
        ' CanDeviceSensorSetting.
        newSetting.CanDeviceParameterSetting = g_Setting.CanDeviceParameterSetting

        newSetting.CanDeviceSensorSetting = g_Setting.CanDeviceSensorSetting
        newSetting.CanCalibration = g_Setting.CanCalibration
        newSetting.CanBumpTest = g_Setting.CanBumpTest
        newSetting.VisiblePowerEvent = g_Setting.VisiblePowerEvent
        newSetting.CanDeviceSensorChoice = g_Setting.CanDeviceSensorChoice

        '-----------------------------------
        '--->LogList
        newSetting.frmLog_chkSerialNo = g_Setting.frmLog_chkSerialNo
        newSetting.frmLog_chkStationID = g_Setting.frmLog_chkStationID
        newSetting.frmLog_chkUserID = g_Setting.frmLog_chkUserID
        newSetting.frmLog_rdbType = g_Setting.frmLog_rdbType
        '-----------------------------------
        '--->Last
        newSetting.LastGas = g_Setting.LastGas
        newSetting.LogListMode = g_Setting.LogListMode
        newSetting.LogListRows = g_Setting.LogListRows
        newSetting.LogListSaveFile = g_Setting.LogListSaveFile
        newSetting.LastCertificateType = g_Setting.LastCertificateType
        ' Set on the field directly, since there is no property for it. The cylinder arrays,
        ' IsModify and InitializeDisplayOrder are not copied, so the copy's CylinderCount throws
        ' until the copy reads a list.
        newSetting.m_CylinderListVersion = g_Setting.m_CylinderListVersion
        '-----------------------------------

        Return newSetting
    End Function

    ''' <summary>
    ''' The field is declared WithEvents, so assigning a new table through DefaultAlarmSetting moves
    ''' this handler to that table. Column edits in the current table are passed on to listeners.
    ''' </summary>
    Private Sub m_DefaultAlarmSetting_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles m_DefaultAlarmSetting.ColumnChanged
        ' Runs for each column change in the current table, after the new value is set.
        RaiseEvent DefaultAlarmSettingValueChanged(sender, e)
    End Sub
#End Region

End Class
