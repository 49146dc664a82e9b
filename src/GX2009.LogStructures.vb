' Declares, inside the GX2009 device class, a set of private value-type record layouts for log
' data, a Boolean BumpVer flag and a long run of BaseDevice overrides. The code here only defines
' the structures' fields and never fills or reads them. BumpVer stores and returns the m_BumpVer
' field with no checks. Every override in the final region returns 0 at once, either as a literal
' or through Return Nothing, which an Integer function turns into 0. None of them reads its
' arguments or talks to the device, so the order in which they are called does not matter.
Option Strict On
Option Explicit On

Partial Public Class GX2009
    Inherits BaseDevice

#Region "Variable"

#End Region

#Region "Logの構造体"
    ''' <summary>
    ''' A Structure is a value type, so assigning a SnapValuesType copies its fields. Dim inside a
    ''' Structure makes each field Public, though the type itself stays Private to GX2009. Both
    ''' Values and Events are stored as Single.
    ''' </summary>
    Private Structure SnapValuesType
        Dim SeqNo As Long               '連番
        Dim Values As Single            'Gas値
        Dim Events As Single
    End Structure

    ''' <summary>
    ''' Header record for one interval log: Dcount holds its data count, and the three lo/hi pairs
    ''' of Long (LEL, ppm, vol) sit side by side with no rule here keeping lo below hi. A default
    ''' instance has Nothing in its String fields, DateTime.MinValue in Dates and Last, and 0 or
    ''' False elsewhere.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Dim Names As String             'Log名称
        Dim LogNo As Long               'ログ番号
        Dim Dates As DateTime           'ログの開始日時
        Dim Last As DateTime            'ログの終了日時
        Dim UserID As String            'ユーザーID
        Dim StationID As String         'ステーションID
        Dim SerialNo As String          'シリアルNo.
        Dim FolderID As String          'インターバルログID
        Dim Interval As Long            'インターバル時間
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long              'データカウント数
        Dim LunchBreak As Integer
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure

    ''' <summary>
    ''' One event row has a slot for each of six sensors, Gas1Event through Gas6Event, so a single
    ''' row cannot describe more than six. BaseDate is a second DateTime kept next to Dates, and
    ''' CommonData is free text.
    ''' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long               '連番
        Dim Dates As DateTime           'イベント発生日時
        Dim Gas1Event As Integer        '1番目のセンサーのイベント
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer
        Dim BaseDate As DateTime
        Dim CommonData As String
    End Structure

    ''' <summary>
    ''' Unlike the event row, an alarm row names a single sensor through GasNo and carries one
    ''' Integer Events code, so several gases alarming at once would need one row per gas.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long               '連番
        Dim GasNo As Integer
        Dim Dates As DateTime
        Dim Events As Integer
    End Structure
    ''' <summary>
    ''' Before and After form a pair of Single readings in each record, with the gas's display
    ''' settings (FullScale, Digit, point, unit, Ratio) held alongside. The IR_Hi_ fields repeat a
    ''' Chg, point, full-scale and unit group a second time, so one record carries two sets of scale
    ''' information.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Dim SeqNo As Long               '連番
        Dim Before As Single
        Dim After As Single
        Dim GasName As String
        Dim BumpJudge As Integer
        Dim LunchBreak As Integer
        Dim FullScale As Single
        Dim Digit As Single
        Dim point As Integer
        Dim unit As String
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
    End Structure
    ''' <summary>
    ''' Per-gas summary of a log: Avr, Max and Min are Singles, and MaxDate and MinDate sit next to
    ''' Max and Min. Enabled and CanInsert are separate Boolean flags, both False in a default
    ''' instance. The IR_Hi_ group matches the one in GasHistoryValuesType.
    ''' </summary>
    Private Structure GasIntervalListDataType 'ログAvrMax/Minデータ
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As DateTime
        Dim MinDate As DateTime
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean
    End Structure

#End Region

#Region "バージョンチェック"
    ''' <summary>
    ''' Plain read/write wrapper over m_BumpVer. The setter accepts either value without checks and
    ''' the getter returns the last value stored, so after two writes in a row only the second
    ''' remains.
    ''' </summary>
    Public Property BumpVer() As Boolean
        Get
            Return Me.m_BumpVer
        End Get
        Set(ByVal value As Boolean)
            Me.m_BumpVer = value
        End Set
    End Property
#End Region

#Region "未対応"
    ''' <summary>
    ''' Return Nothing from a function declared As Integer yields 0, so this override returns 0
    ''' whatever sensorValue holds. The array is never indexed, so Nothing or an empty array gives
    ''' the same 0.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the literal 0, the same value every Return Nothing override in this region produces,
    ''' so a caller cannot tell this one apart from the others by its result.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function


    ''' <summary>
    ''' Returns 0 with no exchange with the device, so no state read by other members changes.
    ''' </summary>
    Public Overrides Function ConfirmationBeepRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function LBModeRead() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' All three arguments are ignored, so any combination of LBMenu, BarTime and LeakBuzzer,
    ''' including out-of-range ones, returns 0.
    ''' </summary>
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        Return Nothing
    End Function
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function IDVisibleOnOffRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function ZeroFollowerRead() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' sensorValue is not read, so its length need not match any sensor count for the call to
    ''' return 0.
    ''' </summary>
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
        Return Nothing
    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function ppmRangeRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function DataLogClearRead() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' isOn is not checked; 0, 1 or any other Integer gives the same result of 0.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function ShDryRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function BatteryRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function CATAlarmRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
        Return Nothing
    End Function
    Public Overrides Function LCDContrastRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function SubADValueRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function Station_UserRead() As Integer
        Return Nothing
    End Function
    ''' <summary>
    ''' Neither Station nor User is stored, so a later Station_UserRead still returns 0 rather than
    ''' these values.
    ''' </summary>
    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasCombinationRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer
        Return Nothing
    End Function
    Public Overrides Function GasFullScaleRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
        Return Nothing
    End Function
    Public Overrides Function GasDigitRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasUnitRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function
    Public Overrides Function ConversionOnOffRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PasswordOnOffRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PasswordRead() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' dat is not inspected, so a Nothing or empty String is accepted and the result is 0.
    ''' </summary>
    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer
        Return Nothing
    End Function

    Public Overrides Function IRAutoRangeRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
        Return Nothing
    End Function
    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
        Return Nothing
    End Function

    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' lname, sname and factor are discarded; a factor of 0 or a negative factor returns 0 just as
    ''' any other factor does.
    ''' </summary>
    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasRatioRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function ConvCntRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        Return Nothing
    End Function


    Public Overrides Function GasNameRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasSensorTypeRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasPointRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function ZeroSuppressRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function CatMeEVRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function CatMeH2DARead() As Integer
        Return Nothing
    End Function

    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function CatMeZeroDARead() As Integer
        Return Nothing
    End Function

    Public Overrides Function MEZeroSpanRead() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 0 immediately. FactoryRestoreWrite below does the same, so a save followed by a
    ''' restore has no effect through these overrides.
    ''' </summary>
    Public Overrides Function FactorySaveSetWrite() As Integer
        Return Nothing
    End Function

    Public Overrides Function FactoryRestoreWrite() As Integer
        Return Nothing
    End Function

    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' All eleven parameters are unused, so the call returns 0 regardless of how Warn, Alarm, Stel
    ''' and Twa relate to FullScale.
    ''' </summary>
    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
        Return Nothing
    End Function

    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
        Return Nothing
    End Function

    Public Overrides Function MEDispAliveDispRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function LogaRemainDispRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' The 0 returned here is a constant, not a pointer value obtained from the device.
    ''' </summary>
    Public Overrides Function LoggerPointerRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function SubBoardWrite() As Integer
        Return Nothing
    End Function

    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' type and the three Singles are ignored, and No is not range-checked, so any index gives 0.
    ''' </summary>
    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function OtherEVRead() As Integer
        Return Nothing
    End Function

    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function LogoDispRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function GasNameDispRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function DateTimeDispRead() As Integer
        Return Nothing
    End Function
    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer
        Return Nothing
    End Function

    Public Overrides Function UserLogoRead() As Integer
        Return Nothing
    End Function
    ''' <summary>
    ''' dat is never read, so a string of any length, or Nothing, returns 0 at once.
    ''' </summary>
    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer
        Return Nothing
    End Function

#End Region

End Class
