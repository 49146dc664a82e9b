' Implements the GX2012 device's command exchanges for gas settings, calibration records and
' several one-character options. Each method builds a two-letter command with a mode letter ("R",
' "W" or "C") and a data field, and sends it through MakeCmdStrAndSendCmdStr. It then parses the
' reply from character index 10 onward. Parsed values go into shared member structures such as
' m_AllGasData, m_Point, m_LastCalibration and m_AutoZero, while the Integer result only reports
' how the exchange went. Parsing that scales gas values uses m_Point.Read.Point, which
' AllGasDataRead and AllGasDataWrite fill, so one of those should run before LastCalibrationRead
' or GasCalibrationWrite2.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Threading
Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region "(CMD:UX) Default Setting Write"

    '================================================================================
    'Name       : Function DefaultSetWrite() As Integer
    'Parameters :
    'Returns    : ErrCode <Integer>
    'Logic      : When to default setting ,function excute.
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20180126
    '================================================================================
    Public Overrides Function DefaultSetWrite() As Integer
        ' The flag is cleared before sending, so every failure path, including a thrown exception,
        ' leaves m_DefaultSet.Write False. Success is returned whenever the exchange itself
        ' completes, so callers read the flag, not the return value, to learn whether the device
        ' answered with ACK.
        Try
            '--------------------------------------------------------------------------------
            'Initialize Setting
            '--------------------------------------------------------------------------------
            m_DefaultSet.Write = False

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------

            Dim cmd As String = "UX"
            Dim cmdMode = "W"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            ' MakeCmdStrAndSendCmdStr fills ReceivedStr by reference. Any nonzero result is
            ' returned unchanged, and the reply is then never parsed; every command in this class
            ' follows the same pattern.
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            If ReceivedStr.Substring(10, 1) = CTRL_ACK Then
                ' Only an ACK as the first data character, at index 10, sets the flag; any other
                ' character leaves it False.
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            ' Any exception, such as a reply too short for Substring(10, 1), becomes Others, with
            ' the flag still False from the reset above.
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:SO) Last Calibration Date and Gas Content Read"

    '================================================================================
    'Name       : Function LastCalibrationRead() As Integer
    'Parameters :
    'Returns    : ErrCode <Integer>
    'Logic      :
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20110125
    'Modify     : 20170221 : ver2017 2-point cal about H2S and Flammable
    '================================================================================
    Public Overrides Function LastCalibrationRead() As Integer

        ' Each sensor occupies a 23-character block in the reply: 12 characters of date, 5 of the
        ' value before calibration, 5 after, and one further character before the next block. For
        ' sensor 3 the block starts at 10 + 2 * 23 = 56, so the date is 56-67, before is 68-72 and
        ' after is 73-77.
        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------

            Dim cmd As String = "SO"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            Dim i As Integer
            Dim data As String

            ' The loop runs over SensorCmdCount sensors, so the reply must hold at least 10 + 23 *
            ' SensorCmdCount - 1 characters. A shorter reply throws in Substring, and the method
            ' returns Others with the earlier sensors already stored.
            For i = 1 To SensorCmdCount

                ' Calibration Date Parsing
                data = ReceivedStr.Substring(10 + ((i - 1) * 23), 12)
                ' The 12-character date text is handed to yyMMddHHmmss2DateTime and stored at the
                ' zero-based sensor index.
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(data)

                Dim realityData As Single

                ' Before Calibration Data Parsing
                data = ReceivedStr.Substring(10 + ((i - 1) * 23) + 12, 5)
                ' The 5-character value is converted with this sensor's entry in
                ' m_Point.Read.Point, so the point positions from a prior GJ read must belong to
                ' the current sensor setup. Before and After use the same position.
                realityData = g_ClsOther.CheckToGasValuePoint(True, data, m_Point.Read.Point(i - 1))
                m_LastCalibration.Read.Before(i - 1) = realityData

                ' After Calibration Data Parsing
                data = ReceivedStr.Substring(10 + ((i - 1) * 23) + 12 + 5, 5)
                realityData = g_ClsOther.CheckToGasValuePoint(True, data, m_Point.Read.Point(i - 1))
                m_LastCalibration.Read.After(i - 1) = realityData
            Next
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:GJ) All Gas Data Read"

    '========================================================================================================
    '   AllGasDataRead() As Integer
    '   Date : 2006.8.12
    '   Description : 가스명과 전체 데이터를 읽는다.
    '   Revision History : 
    '   Date : 2006.8.25
    '   Description : FullScale -> AlarmRangeTo 추가
    '   Date : 2007.03.20
    '   Description : 전체가스데이타
    '   Date : 2009.04.03
    '   Description   : SensorType 정보를 읽기위한 소스추가
    '   2009.12.29   : Reply를 확인하지 않았던것을 수정
    '========================================================================================================
    Public Overrides Function AllGasDataRead() As Integer

        ' Each sensor slot in the GJ reply is 26 characters: 25 of data followed by one separator.
        ' Within the 25, counted from 1 as Mid does, are the name in 1-10, a flag character at 11,
        ' full scale in 12-16, the digit field in 17-21 and the unit in 22-25.
        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "GJ"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            ' The GJ read sends an empty data field and gets every slot back in one reply.
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            Dim i As Integer
            Dim strGas As String

            Dim realityData As Single

            For i = 1 To SensorCmdCount

                ' Slot i = 2 is read from index 10 + 26 = 36 through 60; the separator at index 61
                ' is stepped over by the 26-character stride.
                strGas = ReceivedStr.Substring(10 + ((i - 1) * 26), 25)
                ' A slot of 25 asterisks, or a name of ten dashes, counts as no sensor. Text
                ' fields become "---" or empty, numeric fields take the -101 sentinel, the unit
                ' code and combination entry become 0, and the type becomes None.
                If strGas = "".PadRight(25, "*") Or Mid(strGas, 1, 10) = "----------" Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = EnumGXSensorType.None
                Else
                    ' The point position is derived from the digit field (columns 17-21) before
                    ' any conversion, because both CheckToGasValuePoint calls below need it.
                    ' Moving this line later would convert the values with the position left by
                    ' the previous read.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(strGas, 17, 5))

                    m_AllGasData.Read.GasName(i - 1) = Mid(strGas, 1, 10).Trim

                    ' CheckToGasValuePoint receives the raw 5-character text and the point
                    ' position, and its Single result is what the cache stores.
                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 12, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.FullScale(i - 1) = realityData

                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 17, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = realityData

                    ' m_AllGasData keeps the unit as trimmed text. m_unit below keeps the code
                    ' that StrUnitCode returns for the same four characters.
                    m_AllGasData.Read.Unit(i - 1) = Mid(strGas, 22, 4).Trim

                    '2010.12.30 Combination
                    m_GasCombination.Read.Sensor(i - 1) = i

                    ' m_name, m_FullScale and m_digit receive the same values as the matching
                    ' m_AllGasData arrays. Both copies are filled by this one loop, so a change to
                    ' how a field is parsed must be made in both places.
                    m_name.Read.Data(i - 1) = Mid(strGas, 1, 10).Trim
                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 12, 5), m_Point.Read.Point(i - 1))
                    m_FullScale.Read.Data(i - 1) = realityData

                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 17, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = realityData

                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(strGas, 22, 4).Trim)

                    ' The sensor type follows the slot position, not the gas name. The exception
                    ' is slot 3, the fourth sensor, which is H2S only when its trimmed name is
                    ' exactly "H2S" and Other otherwise. Slots 5 and beyond match no case, so this
                    ' call assigns them no type.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = EnumGXSensorType.O2
                        Case 1
                            m_SensorType.Read.Type(i - 1) = EnumGXSensorType.CO
                        Case 2
                            m_SensorType.Read.Type(i - 1) = EnumGXSensorType.H2S
                        Case 3
                            If m_name.Read.Data(i - 1) <> "H2S" Then
                                m_SensorType.Read.Type(i - 1) = EnumGXSensorType.Other
                            Else
                                m_SensorType.Read.Type(i - 1) = EnumGXSensorType.H2S
                            End If
                        Case 4
                            m_SensorType.Read.Type(i - 1) = EnumGXSensorType.CMB_20
                    End Select
                End If
            Next
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            ' Unlike the single-value commands, this path logs the exception message and stack
            ' trace before returning Others.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:GJ) All Gas Data Send (Sensor Regist)"

    '========================================================================================================
    '   Public Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
    '   Date : 2013.11.01
    '   Description : 
    '   Return value : 
    '========================================================================================================
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer

        Try
            ' The four m_AllGasData arrays are re-created with SensorCmdCount entries before
            ' sending, so their old contents are gone even if the send then fails. The other
            ' arrays written below are not resized here and must already hold SensorCmdCount
            ' entries.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Write cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "GJ"
            Dim cmdMode = "W"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            '20140210
            '센서 설정 순서를 조절.
            Dim separator As String = ""

            ' Builds one 25-character slot per gas entry, in the layout the GJ read returns,
            ' joined by commas. For gas "CO", full scale "500", digit "1" and unit "ppm" the slot
            ' is the name padded to 10, a space flag, "  500", "    1" and "ppm ". PadLeft and
            ' PadRight never shorten, so an over-long entry shifts every later column. unit,
            ' fullscale and digit need at least as many entries as gas.
            For i As Integer = 0 To gas.GetUpperBound(0)
                ' A name of exactly ten asterisks gets "*" in the flag column, and any other name
                ' gets a space. A slot whose other fields are also asterisks therefore becomes the
                ' 25-asterisk marker that the parse below treats as empty.
                dataFld1 = dataFld1 + separator + gas(i).PadRight(10) + IIf(gas(i).PadRight(10) = "**********", "*", " ")
                dataFld1 = dataFld1 + fullscale(i).PadLeft(5)
                dataFld1 = dataFld1 + digit(i).PadLeft(5)
                dataFld1 = dataFld1 + unit(i).PadRight(4)
                separator = ","
            Next

            Dim error_num As Integer
            ' All slots go out in one GJ write. A nonzero code returns before the cache is
            ' refreshed, which leaves the four re-created arrays empty.
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'If write cmd return OK then read gas data and parsing.
            '--------------------------------------------------------------------------------
            '20140210
            '자동으로 GJ의 읽기 기능이 실행되도록 하여, 읽기 루틴 추가.
            ReceivedStr = ReceivedStr.Substring(0, 10) + dataFld1

            ' The reply's first ten characters were joined with dataFld1 above, so the loop parses
            ' the written field itself, not device data. gas must therefore have at least
            ' SensorCmdCount entries, or Substring throws and Others is returned.
            Dim i2 As Integer
            Dim strGas As String

            Dim realityData As Single

            ' The same slot parse as AllGasDataRead, so any change to the slot layout has to be
            ' mirrored in both loops.
            For i2 = 1 To SensorCmdCount

                strGas = ReceivedStr.Substring(10 + ((i2 - 1) * 26), 25)
                If strGas = "".PadRight(25, "*") Or Mid(strGas, 1, 10) = "----------" Then
                    m_Point.Read.Point(i2 - 1) = 0
                    m_AllGasData.Read.GasName(i2 - 1) = "---"
                    m_AllGasData.Read.Unit(i2 - 1) = ""
                    m_AllGasData.Read.FullScale(i2 - 1) = -101
                    m_AllGasData.Read.Digit(i2 - 1) = -101
                    m_GasCombination.Read.Sensor(i2 - 1) = 0
                    m_name.Read.Data(i2 - 1) = "---"
                    m_FullScale.Read.Data(i2 - 1) = -101
                    m_digit.Read.Data(i2 - 1) = -101
                    m_unit.Read.Data(i2 - 1) = 0
                    m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.None
                Else
                    ' As in the read, the point position is set first because the conversions
                    ' below depend on it.
                    m_Point.Read.Point(i2 - 1) = g_ClsOther.CheckPointPos(Mid(strGas, 17, 5))

                    m_AllGasData.Read.GasName(i2 - 1) = Mid(strGas, 1, 10).Trim

                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 12, 5), m_Point.Read.Point(i2 - 1))
                    m_AllGasData.Read.FullScale(i2 - 1) = realityData

                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 17, 5), m_Point.Read.Point(i2 - 1))
                    m_AllGasData.Read.Digit(i2 - 1) = realityData

                    m_AllGasData.Read.Unit(i2 - 1) = Mid(strGas, 22, 4).Trim

                    '2010.12.30 Combination
                    m_GasCombination.Read.Sensor(i2 - 1) = i2

                    m_name.Read.Data(i2 - 1) = Mid(strGas, 1, 10).Trim
                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 12, 5), m_Point.Read.Point(i2 - 1))
                    m_FullScale.Read.Data(i2 - 1) = realityData

                    realityData = g_ClsOther.CheckToGasValuePoint(True, Mid(strGas, 17, 5), m_Point.Read.Point(i2 - 1))
                    m_digit.Read.Data(i2 - 1) = realityData

                    m_unit.Read.Data(i2 - 1) = g_ClsOther.StrUnitCode(Mid(strGas, 22, 4).Trim)

                    ' Type assignment is slot-based, exactly as in AllGasDataRead, including the
                    ' name test for slot 3.
                    Select Case i2 - 1
                        Case 0
                            m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.O2
                        Case 1
                            m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.CO
                        Case 2
                            m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.H2S
                        Case 3
                            If m_name.Read.Data(i2 - 1) <> "H2S" Then
                                m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.Other
                            Else
                                m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.H2S
                            End If
                        Case 4
                            m_SensorType.Read.Type(i2 - 1) = EnumGXSensorType.CMB_20
                    End Select

                End If
            Next
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:DW) EEPROM Data Write"
    '================================================================================
    'Name       : Function EEPROMWrite() As Integer
    'Parameters :
    'Returns    : ErrCode <Integer>
    'Logic      :
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20110405
    '================================================================================
    Public Overrides Function EEPROMWrite() As Integer

        ' DW is sent as a write with an empty data field. Only the transport result is checked;
        ' the reply's content is not inspected.
        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------

            Dim cmd As String = "DW"
            Dim cmdMode = "W"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:AT) Oxygen Sensor Alarm Relay Type Read"

    '================================================================================
    'Name       : Function OxyAlarmTypeRead() As Integer
    'Parameters :
    'Returns    : ErrCode <Integer>
    'Logic      : 산소 센서 알람 유형을 읽어온다.
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080927
    '================================================================================
    Public Overrides Function OxyAlarmTypeRead() As Integer

        Try
            ' The cached type is reset to 0 first. It stays 0 when the send fails, when the reply
            ' begins with ACK, or when an exception occurs.
            m_OxyAlarmType.Read = 0 '데이타 읽기전 기본설정 

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "AT"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------

            If ReceivedStr.Substring(10, 1) <> CTRL_ACK Then
                ' Any first data character other than ACK is converted with CInt. A non-digit
                ' throws, and the method returns Others with the cache still 0.
                m_OxyAlarmType.Read = CInt(ReceivedStr.Substring(10, 1))
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:AT) Oxygen Sensor Alarm Relay Type Write"

    '================================================================================
    'Name       : Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
    'Parameters : ByVal OxyAlarmType As Integer
    'Returns    : ErrCode <Integer>
    'Logic      :
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080927
    '================================================================================
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer

        Try
        'Changed to receive timeout value.
        m_CommTimeOut = g_Setting.TimeOutA

        '--------------------------------------------------------------------------------
        'Send Write cmd
        '--------------------------------------------------------------------------------
        Dim cmd As String = "AT"
        ' As in the other writers, a reply shorter than the echo, or a non-numeric echo,
        ' returns Others.
        Dim cmdMode = "W"
        ' The value is sent as decimal text, so 2 becomes "2", and the same text is expected back
        ' at index 10.
        Dim data As String = CStr(OxyAlarmType)
        Dim ReceivedStr As String = ""

        Dim error_num As Integer
        Dim i As Integer = 1
        ' Resends until the echo matches. With MaxRetry = 2 the attempts run with i = 1, 2 and 3;
        ' after the third mismatch 3 > 2, so SettingError is returned after MaxRetry + 1 sends in
        ' all. A nonzero transport code ends the loop on any attempt. After a match, only the
        ' first echoed character is cached.
        Do
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            ' The echo is cut from index 10 at the sent text's length, so only those leading
            ' characters are compared and any trailing reply text is ignored.
            If data = ReceivedStr.Substring(10, data.Length) Then
                Exit Do
            ElseIf i > g_Setting.MaxRetry Then
                Return Cls_DockingE2.Ret.SettingError
            End If
            i += 1
        Loop

        '--------------------------------------------------------------------------------
        'If write cmd return OK then read Oxygen Sensor Alarm Relay Type
        '--------------------------------------------------------------------------------
        m_OxyAlarmType.Read = CInt(ReceivedStr.Substring(10, 1))
        Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:SJ) Auto Zero State Read"
    '================================================================================
    'Name       : Function AutoZeroRead() As Integer
    'Parameters : 
    'Returns    : ErrCode <Integer>
    'Logic      : 
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080725
    '================================================================================
    Public Overrides Function AutoZeroRead() As Integer

        Try
            ' The value is reset to 0 before the exchange and replaced only when the first data
            ' character is numeric. A non-digit reply therefore still returns Success with 0
            ' cached.
            m_AutoZero.Read = 0

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "SJ"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            If IsNumeric(ReceivedStr.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(ReceivedStr.Substring(10, 1))
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:SJ) Auto Zero State Write"
    '================================================================================
    'Name       : Function AutoZeroWrite(ByVal AutoZero As Integer)
    'Parameters : 
    'Returns    : ErrCode <Integer>
    'Logic      : 
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080725
    '================================================================================
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer

        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Write cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "SJ"
            Dim cmdMode = "W"
            Dim data As String = CStr(AutoZero)
            Dim ReceivedStr As String = ""
            Dim i As Integer
            Dim error_num As Integer
            i = 1
            ' The same echo-and-retry loop as OxyAlarmTypeWrite; on a match, the first echoed
            ' character becomes m_AutoZero.Read.
            Do
                error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
                If error_num <> 0 Then Return error_num

                If data = ReceivedStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop

            '--------------------------------------------------------------------------------
            'If write cmd return OK then read Auto Zero State
            '--------------------------------------------------------------------------------
            m_AutoZero.Read = CInt(ReceivedStr.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:SG) Demand Zero / Span Calibration Disp"

    ''' <summary>
    ''' Reads the SG setting as a single hexadecimal character, so "A" caches 10 and "F" caches 15.
    ''' A character outside 0-9 and A-F makes CInt throw, returning Others with Data1 left at the 0
    ''' set first.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            m_DemandZeroSpanFCDisp.Data1 = 0 '데이타 읽기전 기본설정 

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "SG"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & ReceivedStr.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer

        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Write cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "SG"
            Dim cmdMode = "W"
            ' Hex turns the value into hexadecimal text, so 11 is sent as "B", and the echo is
            ' compared in that same form. The loop then retries as the other single-value writers
            ' do.
            Dim data As String = Hex(DemandZero)
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            Dim i As Integer = 1
            Do
                error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
                If error_num <> 0 Then Return error_num

                If data = ReceivedStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop

            '--------------------------------------------------------------------------------
            'If write cmd return OK then read Demand Calibration Disp
            '--------------------------------------------------------------------------------
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & ReceivedStr.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:UJ) Display Language Read"

    '================================================================================
    'Name       : Function LanguageRead() As Integer
    'Parameters : 
    'Returns    : ErrCode <Integer>
    'Logic      : 
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080721
    '================================================================================
    Public Overrides Function LanguageRead() As Integer

        Try
            ' As in AutoZeroRead, 0 is kept unless the first data character is numeric.
            m_language.Read = 0 '데이타 읽기전 기본설정 

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "UJ"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            If IsNumeric(ReceivedStr.Substring(10, 1)) Then
                m_language.Read = CInt(ReceivedStr.Substring(10, 1))
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:UJ) Display Language Write"
    '================================================================================
    'Name       : Function LanguageWrite
    'Parameters : 
    'Returns    : ErrCode <Integer>
    'Logic      : 
    '--------------------------------------------------------------------------------
    'ErrCodes   : -1: No Response
    '             -2: Communication Error
    '             -3: Framing Error
    '             -4: Parameter Error
    '             -5: Setting Error
    '             -6: Data Length Error
    '             -9: Others
    '--------------------------------------------------------------------------------
    'Create     : 20080721
    '================================================================================
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer

        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Write cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "UJ"
            Dim cmdMode = "W"
            ' The decimal text of the language value is matched against the echo by the shared
            ' retry loop. The first echoed character is then cached in m_language.Read.
            Dim data As String = CStr(language)
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            Dim i As Integer = 1
            Do
                error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
                If error_num <> 0 Then Return error_num

                If data = ReceivedStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop

            '--------------------------------------------------------------------------------
            'If write cmd return OK then read language
            '--------------------------------------------------------------------------------
            m_language.Read = CInt(ReceivedStr.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "(CMD:LP) Flammable Pattern Read / Write (2017 test차 신규적용 Flammable 설정)"

    ''' <summary>
    ''' Sends LP in mode "C" and records in m_FlammableNew whether the first reply character is ACK.
    ''' Success is returned for ACK and non-ACK alike, so the caller reads m_FlammableNew for the
    ''' answer.
    ''' </summary>
    Public Function FlammableNewRead() As Integer

        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "LP"
            Dim cmdMode = "C"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            If ReceivedStr.Substring(10, 1) = CTRL_ACK Then
                '2017 test차 신규적용 Flammable 설정
                m_FlammableNew = True
            Else
                m_FlammableNew = False
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region

#Region "(CMD:LP) Flammable Pattern Read / Write"
    ''' <summary>
    ''' Reads the LP pattern as one decimal digit into Data1, with the same 0 default and numeric
    ''' guard as the other one-character reads.
    ''' </summary>
    Public Overrides Function FlammablePatternRead() As Integer

        Try
            m_FlammablePattern.Data1 = 0 '데이타 읽기전 기본설정 

            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Read cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "LP"
            Dim cmdMode = "R"
            Dim dataFld1 As String = ""
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, dataFld1, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            '--------------------------------------------------------------------------------
            'Extract ErrorCode From ReceivedData
            '--------------------------------------------------------------------------------
            If IsNumeric(ReceivedStr.Substring(10, 1)) Then
                m_FlammablePattern.Data1 = CInt(ReceivedStr.Substring(10, 1))
            End If
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends data1 as decimal text through the shared echo-and-retry loop.
    ''' </summary>
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer

        Try
            'Changed to receive timeout value.
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Write cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "LP"
            Dim cmdMode = "W"
            Dim data As String = CStr(data1)
            Dim ReceivedStr As String = ""

            Dim error_num As Integer
            Dim i As Integer = 1
            Do
                error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
                If error_num <> 0 Then Return error_num

                If data = ReceivedStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop

            '--------------------------------------------------------------------------------
            'If write cmd return OK then read Flammable Pattern
            '--------------------------------------------------------------------------------
            If data1 < 3 Then
                ' Only values below 3 update the cache: the previous Data1 moves to Data2, then
                ' the echoed digit is stored. With Data1 = 1, a write of 2 leaves Data2 = 1 and
                ' Data1 = 2. Values of 3 or more are sent and echoed but leave both fields
                ' unchanged.
                m_FlammablePattern.Data2 = m_FlammablePattern.Data1
                m_FlammablePattern.Data1 = CInt(ReceivedStr.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region

#Region "(CMD:S2) Gas Calibration 2"
    ''' <summary>
    ''' Sends one S2 write covering every sensor: a "1" or "0" mask character per sensor, a comma,
    ''' then one comma-separated value per sensor. A value of -1 skips that sensor, sending mask "0"
    ''' and the placeholder "    0". For three sensors {-1, 20.9, -1} the data is "010,
    ''' 0,&lt;v&gt;,    0", where &lt;v&gt; is 20.9 formatted by GasValueAtFormatSendPoint with that
    ''' sensor's point position.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Dim realityCalibrationValue As String
        Dim i As Integer, error_num As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '--------------------------------------------------------------------------------
            'Send Calibration cmd
            '--------------------------------------------------------------------------------
            Dim cmd As String = "S2"
            Dim cmdMode = "W"
            Dim data As String = ""
            Dim data2 As String = ""
            Dim separator As String = ""
            Dim ReceivedStr As String = ""

            For i = 0 To SensorCmdCount - 1
                If sensorValue(i) = -1 Then
                    data = data & "0"
                    data2 = data2 & separator & "    0"
                Else
                    data = data & "1"
                    realityCalibrationValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                    data2 = data2 & separator & realityCalibrationValue
                End If
                separator = ","
            Next

            ' After the loop the separator is "," whenever SensorCmdCount is at least 1, so it
            ' also divides the mask from the values.
            data = data & separator & data2

            error_num = MakeCmdStrAndSendCmdStr(cmd, cmdMode, data, CTRL_EOT, ReceivedStr, 10)
            If error_num <> 0 Then Return error_num

            ' The reply carries one result character per sensor, starting at index 10. Skipped
            ' sensors get -1, "1" maps to 0 and "0" maps to 1, so the stored code is the inverse
            ' of the reply digit. Any other character leaves that entry as it was. sensorValue
            ' must hold at least SensorCmdCount entries.
            For i = 1 To SensorCmdCount
                If sensorValue(i - 1) = -1 Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                Else
                    If ReceivedStr.Substring(10 + (i - 1), 1) = "1" Then
                        m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                    ElseIf ReceivedStr.Substring(10 + (i - 1), 1) = "0" Then
                        m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                    End If
                End If
            Next
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Returns Success without any device exchange and without reading m_GasCalibration.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return Cls_DockingE2.Ret.Success
    End Function

#End Region

End Class
