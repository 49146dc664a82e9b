' Overrides a large set of BaseDevice read and write commands on the CX2 partial class. Each one
' immediately returns the constant 0, ignores its arguments and touches no field, port or other
' state. Because every body is a bare return, callers going through BaseDevice get 0 from any of
' these members, in any order and any number of times, with no earlier call needed. The class also
' declares private structures that group fields for gas alarm records, gas history, interval-log
' headers, interval events, per-gas display list rows and snapshot values.
Imports System.IO.Ports

Partial Public Class CX2
    Inherits BaseDevice


    ''' <summary>
    ''' isDry is never read, so 0, 1 and out-of-range values all give the same result of 0.
    ''' </summary>
    Public Overrides Function ShDryWrite(isDry As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' dat is discarded, and no battery setting is sent or kept.
    ''' </summary>
    Public Overrides Function BatteryWrite(dat As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function CATAlarmRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' sensorValue is never indexed, so an array that is Nothing, empty or of any length still
    ''' returns 0 without an exception from this method.
    ''' </summary>
    Public Overrides Function CATAlarmWrite(sensorValue() As Single) As Integer
        Return 0
    End Function

    Public Overrides Function LCDContrastRead() As Integer
        Return 0
    End Function

    Public Overrides Function LCDContrastWrite(contrast As Integer) As Integer
        Return 0
    End Function


    Public Overrides Function SubADValueRead() As Integer
        Return 0
    End Function


#Region "Docakage"

    ''' <summary>
    ''' Returns 0 without reading anything.
    ''' </summary>
    Public Overrides Function Station_UserRead() As Integer
        Return 0
    End Function


    ''' <summary>
    ''' Station and User are both ignored, so a later Station_UserRead cannot report them back; it
    ''' also returns only 0.
    ''' </summary>
    Public Overrides Function Station_UserWrite(Station As Integer, User As Integer) As Integer
        Return 0
    End Function

#End Region

#Region "Sensor"

    Public Overrides Function GasCombinationRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' lst is not inspected, so duplicate entries or a Nothing array are accepted the same as valid
    ''' input.
    ''' </summary>
    Public Overrides Function GasCombinationWrite(lst() As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function GasFullScaleRead() As Integer
        Return 0
    End Function


    Public Overrides Function GasFullScaleWrite(sensorValue() As Single) As Integer
        Return 0
    End Function


    Public Overrides Function GasDigitRead() As Integer
        Return 0
    End Function

    Public Overrides Function GasDigitWrite(sensorValue() As Single) As Integer
        Return 0
    End Function

    Public Overrides Function GasUnitRead() As Integer
        Return 0
    End Function

    Public Overrides Function GasUnitWrite(sensorValue() As Integer) As Integer
        Return 0
    End Function


    Public Overrides Function ConversionOnOffRead() As Integer
        Return 0
    End Function


    Public Overrides Function ConversionOnOffWrite(isOn As Integer) As Integer
        Return 0
    End Function


    Public Overrides Function PasswordRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' dat is not checked for length or content, so an empty string or Nothing returns 0 like any
    ''' other password.
    ''' </summary>
    Public Overrides Function PasswordWrite(dat As String) As Integer
        Return 0
    End Function

    Public Overrides Function IRAutoRangeRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Neither dat nor the Subdat array is read, so the two need not agree in size or meaning for
    ''' the call to succeed.
    ''' </summary>
    Public Overrides Function IRAutoRangeWrite(dat As Integer, Subdat() As Integer) As Integer
        Return 0
    End Function


#End Region

#Region "User Defined Conversion"

    Public Overrides Function LongNameRead(typ As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function LongNameWrite(typ As Integer, dat As String) As Integer
        Return 0
    End Function
    Public Overrides Function UserConvRead(No As Integer) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' factor is not validated, so zero, negative or NaN values pass through silently, and lname
    ''' and sname are also dropped.
    ''' </summary>
    Public Overrides Function UserConvWrite(No As Integer, lname As String, sname As String, factor As Single) As Integer
        Return 0
    End Function

    Public Overrides Function GasRatioRead() As Integer
        Return 0
    End Function

    Public Overrides Function GasRatioWrite(sensorValue() As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function ConvCntRead() As Integer
        Return 0
    End Function
    Public Overrides Function ConvCntWrite(cnt As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function PreDefConvRead(No As Integer) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' Same behaviour as UserConvWrite: No is not range-checked, and all four arguments are
    ''' discarded.
    ''' </summary>
    Public Overrides Function PreDefConvWrite(No As Integer, lname As String, sname As String, factor As Single) As Integer
        Return 0
    End Function
    Public Overrides Function GasNameRead() As Integer
        Return 0
    End Function
    Public Overrides Function GasNameWrite(sensorValue() As String) As Integer
        Return 0
    End Function
    Public Overrides Function GasSensorTypeRead() As Integer
        Return 0
    End Function
    Public Overrides Function GasSensorTypeWrite(sensorValue() As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function GasPointRead() As Integer
        Return 0
    End Function
    Public Overrides Function GasPointWrite(sensorValue() As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function ZeroSuppressRead() As Integer
        Return 0
    End Function
    Public Overrides Function ZeroSuppressWrite(sensorValue() As Integer) As Integer
        Return 0
    End Function
#End Region

#Region "CATME CAL"
    Public Overrides Function CatMeEVRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' CATData and MEData are ignored, so paired values are not stored for CatMeEVRead, which
    ''' returns 0 by itself.
    ''' </summary>
    Public Overrides Function CatMeEVWrite(CATData As Integer, MEData As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function CatMeH2DARead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' All three data arguments are discarded in the same way as CatMeEVWrite.
    ''' </summary>
    Public Overrides Function CatMeH2DAWrite(CATData As Integer, MEData As Integer, H2Data As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function CatMeZeroDARead() As Integer
        Return 0
    End Function


    Public Overrides Function MEZeroSpanRead() As Integer
        Return 0
    End Function


#End Region


#Region "other"
    ''' <summary>
    ''' Nothing is saved, so a following FactoryRestoreWrite has nothing to restore; both simply
    ''' return 0.
    ''' </summary>
    Public Overrides Function FactorySaveSetWrite() As Integer
        Return 0
    End Function
    Public Overrides Function FactoryRestoreWrite() As Integer
        Return 0
    End Function

#End Region

#Region "PID"
    Public Overrides Function PIDLowRead(No As Integer) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' All eleven arguments, from No through Factor, are ignored, so threshold order such as Warn
    ''' below Alarm is never checked here.
    ''' </summary>
    Public Overrides Function PIDLowWrite(No As Integer, Digit As Single, Point As Integer, Unit As Integer, FullScale As Single, Warn As Single, Alarm As Single, Stel As Single, Twa As Single, AutoCal As Single, Factor As Single) As Integer
        Return 0
    End Function
    Public Overrides Function PIDHighRead(No As Integer) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' Matches PIDLowWrite: the same eleven parameters are accepted and dropped, with a result of
    ''' 0.
    ''' </summary>
    Public Overrides Function PIDHighWrite(No As Integer, Digit As Single, Point As Integer, Unit As Integer, FullScale As Single, Warn As Single, Alarm As Single, Stel As Single, Twa As Single, AutoCal As Single, Factor As Single) As Integer
        Return 0
    End Function

#End Region


#Region "Display Setting"

    Public Overrides Function MEDispAliveDispRead() As Integer
        Return 0

    End Function

    ''' <summary>
    ''' MEDisp and AliveDisp are not written anywhere, so MEDispAliveDispRead cannot return them.
    ''' </summary>
    Public Overrides Function MEDispAliveDispWrite(MEDisp As Integer, AliveDisp As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function LogaRemainDispRead() As Integer
        Return 0
    End Function

    Public Overrides Function LogaRemainDispWrite(dat As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function LoggerPointerRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Takes no arguments and performs no transfer before returning 0.
    ''' </summary>
    Public Overrides Function SubBoardWrite() As Integer
        Return 0
    End Function


#End Region
#Region "Conv information setting"

    Public Overrides Function ConvInfoRead(No As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Warn, Alarm, Ratio and type are ignored, and No is not bounds-checked, so any index returns
    ''' 0.
    ''' </summary>
    Public Overrides Function ConvInfoWrite(No As Integer, Warn As Single, Alarm As Single, Ratio As Single, type As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function OtherEVRead() As Integer
        Return 0
    End Function

    Public Overrides Function OtherEVWrite(dat As Integer) As Integer
        Return 0
    End Function

#End Region
#Region "Display Setting2"

    Public Overrides Function LogoDispRead() As Integer
        Return 0
    End Function
    Public Overrides Function LogoDispWrite(dat As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function GasNameDispRead() As Integer
        Return 0
    End Function
    Public Overrides Function GasNameDispWrite(dat As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function DateTimeDispRead() As Integer
        Return 0
    End Function
    Public Overrides Function DateTimeDispWrite(dat As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function UserLogoRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' The logo string is not parsed or length-limited; an empty string or Nothing behaves like any
    ''' other value.
    ''' </summary>
    Public Overrides Function UserLogoWrite(dat As String) As Integer
        Return 0
    End Function

#End Region
#Region "Trigger"



    Public Overrides Function IntervalTrendCycleRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Zero or negative cycle values are accepted because the argument is never read.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(intervalTrendCycle As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function CalibrationReminderRead() As Integer
        Return 0
    End Function

    Public Overrides Function CalibrationReminderWrite(isOn As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Return 0
    End Function

    Public Overrides Function CalibrationPeriodCheckMethodWrite(checkMethod As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function CalibrationIntervalRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' calibrationPeriod is discarded, so CalibrationIntervalRead afterwards still returns 0 rather
    ''' than the written period.
    ''' </summary>
    Public Overrides Function CalibrationIntervalWrite(calibrationPeriod As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Return 0
    End Function

    Public Overrides Function DataLogOverwriteOnOffWrite(isOn As Integer) As Integer
        Return 0
    End Function


#End Region
    Public Overrides Function SUMValueRead() As Integer
        Return 0
    End Function

    Public Overrides Function AutoZeroRead() As Integer
        Return 0
    End Function


    Public Overrides Function AutoZeroWrite(AutoZero As Integer) As Integer
        Return 0
    End Function


    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Return 0
    End Function
    Public Overrides Function DemandZeroSpanFCDispWrite(DemandZero As Integer, SpanFCDisp As Integer) As Integer
        Return 0
    End Function

    Public Overrides Function LastBumpRead() As Integer
        Return 0
    End Function

    Public Overrides Function BumpIntervalRead() As Integer
        Return 0
    End Function
    Public Overrides Function BumpFuncRead() As Integer
        Return 0
    End Function
    ''' <summary>
    ''' No bump test is started; the call returns 0 at once.
    ''' </summary>
    Public Overrides Function BumpExec() As Integer
        Return 0
    End Function

    Public Overrides Function catOnOffRead() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' data1 is ignored; as with every other member here, the lowercase name is matched by the
    ''' override it declares.
    ''' </summary>
    Public Overrides Function catOnOffWrite(data1 As Integer) As Integer
        Return 0
    End Function

    ' <summary>
    ' ガスアラーム
    ' </summary>
    Private Structure GasAlarmValuesType
        ''' <summary>
        ''' SeqNo is a 64-bit Long, so sequence numbers beyond the Integer range fit without
        ''' overflow.
        ''' </summary>
        Dim SeqNo As Long
        Dim GasNo As Integer
        ''' <summary>
        ''' When it is not assigned, a DateTime field in a structure holds DateTime.MinValue rather
        ''' than Nothing.
        ''' </summary>
        Dim Dates As DateTime
        Dim Events As Integer
    End Structure

    ' <summary>
    ' ガスヒストリデータ
    ' </summary>
    Private Structure GasHistoryValuesType

        ''' <summary>
        ''' Before and After are Single values, so they carry about seven significant digits.
        ''' </summary>
        Dim SeqNo As Long
        Dim Before As Single
        Dim After As Single

        ''' <summary>
        ''' String fields in a fresh structure start as Nothing, not as an empty string, so readers
        ''' must allow for both.
        ''' </summary>
        Dim GasName As String
        Dim BumpJudge As Integer
        Dim LunchBreak As Integer
        Dim FullScale As Single
        Dim Digit As Single
        Dim point As Integer
        Dim unit As String
        Dim Ratio As Single
        ''' <summary>
        ''' This group of IR_Hi fields mirrors FullScale, point and unit for a second range. Note
        ''' that IR_Hi_Unit is a String, while the unit in PIDLowWrite is passed as an Integer.
        ''' </summary>
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
    End Structure

    ' <summary>
    ' ガスインターバルログデータ関連
    ' </summary>
    Private Structure GasIntervalBaseInfoType

        '-----履歴--------------------------------
        Dim Names As String     ' ファイル名
        ''' <summary>
        ''' Copying a structure copies LogNo and the dates by value, so changes to a copy do not
        ''' reach the original.
        ''' </summary>
        Dim LogNo As Long ' 記録No
        Dim Dates As DateTime ' 開始日時
        Dim Last As DateTime ' 最終記録
        Dim UserID As String
        Dim StationID As String  ' 設定中のデータ名
        Dim SerialNo As String
        Dim FolderID As String
        '-----基本情報--------------------------------
        Dim Interval As Long
        ''' <summary>
        ''' Sampling and LunchBreak are Integer, while Interval and Dcount use Long.
        ''' </summary>
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long
        Dim LunchBreak As Integer
        ''' <summary>
        ''' The lo and hi bounds come in pairs for LEL, ppm and vol, all stored as Long, so
        ''' fractional bounds cannot be held here.
        ''' </summary>
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long

    End Structure

    ' <summary>
    ' ガスインターバルイベントデータ
    ' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long                ' 測定SEQNO
        Dim Dates As DateTime '   タイムスタンプ
        Dim Gas1Event As Integer            ' イベント
        ''' <summary>
        ''' Per the existing note, this one field carries either an event or an infrared
        ''' concentration, so readers must know which case applies before they use it.
        ''' </summary>
        Dim Gas2Event As Integer             ' イベント/赤外線濃度
        Dim BaseDate As DateTime '   基準日時
        ''' <summary>
        ''' CommonData is free text with no fixed format that this file enforces.
        ''' </summary>
        Dim CommonData As String

    End Structure

    ' <summary>
    ' ガスインターバルリストデータ関連
    ' </summary>
    Private Structure GasIntervalListDataType
        '表示リストデータ
        Dim Names As String    ' ガスの名前
        ''' <summary>
        ''' FullScale and Digit are Single, while Points is an Integer, matching the Digit and Point
        ''' parameter types of PIDLowWrite.
        ''' </summary>
        Dim FullScale As Single ' フルスケール
        Dim Digit As Single     ' 小数点以下桁数
        Dim Points As Integer   ' 小数点位置
        Dim Units As String ' 単位

        ''' <summary>
        ''' Avr, Max and Min start at 0 and MaxDate and MinDate at DateTime.MinValue until they are
        ''' assigned.
        ''' </summary>
        Dim Avr As Single       ' 平均値
        Dim Max As Single       ' 最大値
        Dim Min As Single       ' 最小値
        Dim MaxDate As DateTime '   最大値タイムスタンプ
        Dim MinDate As DateTime '   最小値タイムスタンプ

        ''' <summary>
        ''' Enabled defaults to False in a new structure, so a row is disabled until it is set.
        ''' </summary>
        Dim Enabled As Boolean ' ガスの有効無効
        Dim Warning As Single '警告
        Dim Alarm As Single '警報
        Dim Stel As Single 'B
        Dim Twa As Single 'C

        Dim Ratio As Single '   フラグ用　ガス倍率
        Dim IR_Hi_Chg As Single '   IRの場合　ch毎判定値(整数値での比較)
        Dim IR_Hi_Point As Integer   ' 小数点位置
        Dim IR_Hi_FullScale As Single ' フルスケール
        Dim IR_Hi_Unit As String ' 単位

        ''' <summary>
        ''' CanInsert defaults to False whenever a row is created without setting it.
        ''' </summary>
        Dim CanInsert As Boolean ' CXI／XGP6の場合

    End Structure

    ' <summary>
    ' スナップショデータ
    ' </summary>
    Private Structure SnapValuesType
        ''' <summary>
        ''' SeqNo is a Long here, as in the other sequence-bearing structures.
        ''' </summary>
        Dim SeqNo As Long                ' 測定SEQNO
        Dim Values As Single             ' 測定値
        ''' <summary>
        ''' Events is a Single here, unlike the Integer Events in GasAlarmValuesType, so moving
        ''' values between the two needs a conversion.
        ''' </summary>
        Dim Events As Single            ' イベント
    End Structure


End Class
