' Sends setting and gas-data commands to a Series03 device and stores each reply in the matching
' m_... .Read field. Each method first sets m_CommTimeOut from g_Setting.TimeOutA. It then passes
' a two-letter header, an R or W flag and a data string to MakeCmdStrAndSendCmdStr, which ends the
' frame with EOT. The device's answer is parsed from offset 10 of the reply. A nonzero send result
' is returned unchanged, and an exception becomes CommErr.ERR_EXECPTION. Several writers resend
' until the device echoes the sent data. LastCalibrationRead scales its values with the point
' positions that AllGasDataRead or AllGasDataWrite stored in m_Point.
#Region " Imports "

Imports System.IO.Ports 'Add Serial Port'

#End Region

Partial Public Class Series03
    Inherits BaseDevice

#Region " Variable Declarations "

#End Region

#Region " Implementations of ABstract Method "

    ''' <summary>
    ''' The device's answer is reported through m_DefaultSet.Write, not through the return value. A
    ''' return of 0 only means the exchange completed; the flag tells whether the device
    ''' acknowledged.
    ''' </summary>
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            ' Clearing the flag first means a send error or an exception leaves it False instead
            ' of keeping an earlier success.
            m_DefaultSet.Write = False
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "UX"
            Const CommandFlag As String = "W"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            ' A transport error code from the send is passed straight back, so the flag keeps the
            ' False set above.
            If Ret <> 0 Then Return Ret
            ' Only an ACK at offset 10 counts as success; any other character there leaves the
            ' flag False.
            If ReturnData.Substring(10, 1) = CommCommand.ACK Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#Region " Last Calibration "

    ''' <summary>
    ''' Reads the last calibration of every sensor in one SO exchange. The before and after values
    ''' are scaled with m_Point.Read.Point. In this file only AllGasDataRead and AllGasDataWrite set
    ''' that array, so call one of them first or the values are scaled with old or default
    ''' positions.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "SO"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            Dim Temp As String
            ' Each sensor uses a 23-character block: a 12-character date, a 5-character before
            ' value, a 5-character after value and one more character. For sensor 2 the date
            ' starts at 10 + 23 = 33, the before value at 45 and the after value at 50.
            For i As Integer = 1 To SensorCmdCount
                'Last Calibration Date 
                Temp = ReturnData.Substring(10 + (i - 1) * 23, 12)
                ' The 12 characters go to yyMMddHHmmss2DateTime, so the device must send the date
                ' in that digit order.
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(Temp)
                'Last Calibration Before
                Temp = ReturnData.Substring(10 + (i - 1) * 23 + 12, 5)
                ' The raw 5-character field is turned into a gas value using this sensor's point
                ' position from the gas-data read.
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Temp, m_Point.Read.Point(i - 1))
                'Last Calibration After
                Temp = ReturnData.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Temp, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#End Region

#Region " All Gas Data Read & Write "

    ''' <summary>
    ''' Reads name, full scale, digit and unit for every sensor with one GJ exchange. It fills the
    ''' gas-data, point, combination, per-parameter and sensor-type arrays, and it can change
    ''' m_Model. AllGasDataWrite parses the same way, so a change to the record layout must be made
    ''' in both places.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "GJ"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            Dim Temp As String
            For i As Integer = 1 To SensorCmdCount
                ' Sensor blocks are 19 characters apart: 18 characters of data plus a separator.
                ' Sensor 1 starts at offset 10 and sensor 3 at 10 + 2 * 19 = 48.
                Temp = ReturnData.Substring(10 + (i - 1) * 19, 18)
                ' An empty slot is either 18 asterisks or a name beginning with "----". Such a
                ' slot gets "---" as its name, -101 as full scale and digit, and 0 as its point,
                ' unit code, combination and type.
                If Temp = "".PadRight(18, "*"c) Or Mid(Temp, 1, 4) = "----" Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    'Sensor Format & Parameter Format
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = 0
                Else
                    ' The point position comes from characters 10 to 14, which is the same field
                    ' that supplies Digit. It is stored first because the conversions below read
                    ' it.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(Temp, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(Temp, 1, 4).Trim
                    ' Mid counts from 1, so 10 - 5 and 15 - 5 select characters 5 to 9 (full
                    ' scale) and 10 to 14 (digit). Likewise 20 - 5 selects the 4-character unit at
                    ' 15 to 18.
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 10 - 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 15 - 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(Temp, 20 - 5, 4).Trim
                    ' A configured slot holds its 1-based sensor number, and an empty slot holds
                    ' 0.
                    m_GasCombination.Read.Sensor(i - 1) = i
                    'Sensor Format & Parameter Format
                    m_name.Read.Data(i - 1) = Mid(Temp, 1, 4).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 10 - 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 15 - 5, 5), m_Point.Read.Point(i - 1))
                    ' The unit is kept twice: as trimmed text in m_AllGasData and as the code
                    ' returned by StrUnitCode in m_unit.
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(Temp, 20 - 5, 4).Trim)
                    ' m_Model is reset from Cradle.Model for each configured sensor. For models
                    ' other than GP-03 and OX-03 it is then rebuilt from the gas name, so after
                    ' the loop it reflects the last configured sensor. For example "H2S" gives
                    ' "HS-03" and "CO" gives "CO-03".
                    m_Model = Cradle.Model
                    If Model = "GP-03" Then
                        m_SensorType.Read.Type(i - 1) = 0
                    ElseIf Model = "OX-03" Then
                        m_SensorType.Read.Type(i - 1) = 1
                    Else
                        m_SensorType.Read.Type(i - 1) = 2
                        If m_AllGasData.Read.GasName(i - 1) = "H2S" Then
                            m_Model = "HS-03"
                        Else
                            m_Model = Microsoft.VisualBasic.Left(m_AllGasData.Read.GasName(i - 1), 2) & "-03"
                        End If
                    End If
                End If
            Next
            Return 0
        Catch Ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, Ex.Message + vbCrLf + Ex.StackTrace)
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Sends new gas definitions, then fills the same arrays as AllGasDataRead from the data that
    ''' was sent. The ReDim statements clear the name, unit, full-scale and digit arrays to
    ''' SensorCmdCount empty entries. If the send fails, those arrays stay cleared.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        Try
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "GJ"
            Const CommandFlag As String = "W"
            Dim Data As String = ""
            Dim tempdata As String = ""
            ' Each record is 4 + 5 + 5 + 4 = 18 characters, and a comma goes before every record
            ' except the first, which gives the 19-character stride the parser expects. For
            ' example "CO", "500", "1", "ppm" becomes "CO  " + "  500" + "    1" + "ppm ". Padding
            ' does not shorten longer values, so a longer value shifts every later record.
            For i As Integer = 0 To gas.GetUpperBound(0)
                Data &= tempdata & gas(i).PadRight(4)
                Data &= fullscale(i).PadLeft(5)
                Data &= digit(i).PadLeft(5)
                Data &= unit(i).PadRight(4)
                tempdata = ","
            Next
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            ' The reply keeps its 10-character prefix, and its body is replaced by the sent Data.
            ' The loop below therefore records what was sent. If fewer than SensorCmdCount records
            ' were sent, Substring throws and the result is ERR_EXECPTION.
            ReturnData = ReturnData.Substring(0, 10) + Data
            Dim Temp As String
            For i As Integer = 1 To SensorCmdCount
                Temp = ReturnData.Substring(10 + (i - 1) * 19, 18)
                If Temp = "".PadRight(18, "*"c) Or Mid(Temp, 1, 4) = "----" Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    'Sensor Format & Parameter Format
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = 0
                Else
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(Temp, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(Temp, 1, 4).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 10 - 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 15 - 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(Temp, 20 - 5, 4).Trim
                    m_GasCombination.Read.Sensor(i - 1) = i
                    'Sensor Format & Parameter Format
                    m_name.Read.Data(i - 1) = Mid(Temp, 1, 4).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 10 - 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(Temp, 15 - 5, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(Temp, 20 - 5, 4).Trim)
                    ' Here m_Model is not reset from Cradle.Model before the model check, unlike
                    ' in AllGasDataRead.
                    If Model = "GP-03" Then
                        m_SensorType.Read.Type(i - 1) = 0
                    ElseIf Model = "OX-03" Then
                        m_SensorType.Read.Type(i - 1) = 1
                    Else
                        m_SensorType.Read.Type(i - 1) = 2
                        If m_AllGasData.Read.GasName(i - 1) = "H2S" Then
                            m_Model = "HS-03"
                        Else
                            m_Model = Microsoft.VisualBasic.Left(m_AllGasData.Read.GasName(i - 1), 2) & "-03"
                        End If
                    End If
                End If
            Next
            Return 0
        Catch Ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, Ex.Message + vbCrLf + Ex.StackTrace)
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sends DW with no data and does not examine the reply. A result of 0 only means the exchange
    ''' itself succeeded.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "DW"
            Const CommandFlag As String = "W"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' The stored type is reset to 0 first. A failed exchange or an ACK reply therefore leaves 0,
    ''' not the previous value.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Try
            m_OxyAlarmType.Read = 0
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Dim CommandHeader As String = "AT"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            'OX Alarm Type Read
            If ReturnData.Substring(10, 1) = CommCommand.ACK Then
            Else
                m_OxyAlarmType.Read = ReturnData.Substring(10, 1)
            End If
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' As in the other writers, an exception such as a short reply becomes -9 instead of reaching
    ''' the caller.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        ' Each send can be repeated if the echo does not match, but a send error returns at once
        ' without a retry.
        Try
        'Set command time out for programming
        m_CommTimeOut = g_Setting.TimeOutA
        'Prepare command header and data field
        Dim CommandHeader As String = "AT"
        Const CommandFlag As String = "W"
        Dim Data As String = OxyAlarmType
        Dim ReturnData As String = ""
        Dim j, Ret As Integer
        j = 1
        ' j starts at 1 and is checked only after a mismatch, so the command goes out at most
        ' MaxRetry + 1 times. With MaxRetry = 3, the fourth mismatch returns ERR_RETRYOVER.
        Do
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            ' The sent text is compared with the same number of characters at offset 10, so a
            ' one-digit type is checked against one reply character.
            If Data = ReturnData.Substring(10, Data.Length) Then Exit Do
            If j > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
            j += 1
        Loop
        ' The stored value is the first echoed character, which the comparison above has matched
        ' to the sent data.
        m_OxyAlarmType.Read = ReturnData.Substring(10, 1)
        Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' The setting is reset to 0 before the read. If the character at offset 10 is not a digit, 0
    ''' is kept.
    ''' </summary>
    Public Overrides Function AutoZeroRead() As Integer
        Try
            m_AutoZero.Read = 0
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "SJ"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            If IsNumeric(ReturnData.Substring(10, 1)) = True Then
                m_AutoZero.Read = ReturnData.Substring(10, 1)
            End If
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Writes the auto-zero value and repeats it until the device echoes it. The echo then becomes
    ''' the stored setting.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "SJ"
            Const CommandFlag As String = "W"
            Dim Data As String = AutoZero
            Dim ReturnData As String = ""
            Dim j, Ret As Integer
            j = 1
            Do
                ' Same loop as OxyAlarmTypeWrite: at most MaxRetry + 1 sends, and a send error
                ' returns at once.
                Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
                If Ret <> 0 Then Return Ret
                If Data = ReturnData.Substring(10, Data.Length) Then Exit Do
                If j > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
                j += 1
            Loop
            m_AutoZero.Read = ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Data1 is reset to 0 first, so a failed exchange leaves 0.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            m_DemandZeroSpanFCDisp.Data1 = 0
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "SG"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            ' The "&H" prefix makes a numeric conversion read the character as hexadecimal. For
            ' example "A" gives 10.
            m_DemandZeroSpanFCDisp.Data1 = "&H" & ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "SG"
            Const CommandFlag As String = "W"
            ' Hex turns the value into its hexadecimal digits. For example 12 becomes "C", so a
            ' one-character echo is expected for values 0 to 15.
            Dim Data As String = Hex(DemandZero)
            Dim ReturnData As String = ""
            Dim j, Ret As Integer
            j = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
                If Ret <> 0 Then Return Ret
                If Data = ReturnData.Substring(10, Data.Length) Then Exit Do
                If j > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
                j += 1
            Loop
            ' The echo is read back through the same "&H" conversion as in
            ' DemandZeroSpanFCDispRead.
            m_DemandZeroSpanFCDisp.Data1 = "&H" & ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' The reply carries the on/off flag at offset 10 and a 4-character password at offsets 12 to
    ''' 15. Offset 11 is skipped, which matches the comma that PasswordSetWrite puts between the two
    ''' values.
    ''' </summary>
    Public Function PasswordSetRead() As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "MP"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            ' A reply shorter than 16 characters makes Substring throw, and the call returns
            ' ERR_EXECPTION.
            m_PasswordOnOff.Read = ReturnData.Substring(10, 1)
            m_Password.Read = ReturnData.Substring(12, 4)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "MP"
            Const CommandFlag As String = "W"
            ' The payload is the flag, a comma, then the password text, as in "1," followed by the
            ' characters passed in dat.
            Dim Data As String = isOn & "," & dat
            Dim ReturnData As String = ""
            Dim Ret As Integer
            ' This write is sent only once, with no echo retry. The stored values come from
            ' whatever the reply holds.
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            m_PasswordOnOff.Read = ReturnData.Substring(10, 1)
            m_Password.Read = ReturnData.Substring(12, 4)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public ReadOnly Property PasswordProtection() As StructureCommandResponse20
        Get
            Return m_PasswordProtection
        End Get
    End Property

    ''' <summary>
    ''' Only the one-character flag at offset 10 is read and stored in
    ''' m_PasswordProtection.Read.Used.
    ''' </summary>
    Public Function PasswordProtectionRead() As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "PG"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            m_PasswordProtection.Read.Used = ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public Function PasswordProtectionWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "PG"
            Const CommandFlag As String = "W"
            ' The payload has the same flag-comma-text form as PasswordSetWrite, but only the flag
            ' at offset 10 is read back.
            Dim Data As String = isOn & "," & dat
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            m_PasswordProtection.Read.Used = ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' The language is reset to 0 first. A failed exchange or a non-numeric character at offset 10
    ''' leaves 0.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer
        Try
            m_language.Read = 0
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "UJ"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            'Language Read 
            If IsNumeric(ReturnData.Substring(10, 1)) Then
                m_language.Read = ReturnData.Substring(10, 1)
            End If
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Writes the language value and repeats it until the device echoes it, at most MaxRetry + 1
    ''' times. The echoed character becomes m_language.Read.
    ''' </summary>
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "UJ"
            Const CommandFlag As String = "W"
            Dim Data As String = language
            Dim ReturnData As String = ""
            Dim j, Ret As Integer
            j = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
                If Ret <> 0 Then Return Ret
                If Data = ReturnData.Substring(10, Data.Length) Then Exit Do
                If j > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
                j += 1
            Loop
            m_language.Read = ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public ReadOnly Property BumpReminder() As StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property

    Public Function BumpReminderRead() As Integer
        Try
            ' The value is reset to 0 first. A failed exchange or an ACK at offset 10 leaves 0.
            m_BumpReminder.Read = 0
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Dim CommandHeader As String = "BJ"
            Const CommandFlag As String = "R"
            Const Data As String = ""
            Dim ReturnData As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
            If Ret <> 0 Then Return Ret
            'Bump Reminder Read
            If Not ReturnData.Substring(10, 1) = CommCommand.ACK Then
                m_BumpReminder.Read = ReturnData.Substring(10, 1)
            End If
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Writes the reminder flag with the same echo-and-retry loop as the other writers. The stored
    ''' value is the device's echo, not the isOn argument.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Try
            'Set command time out for programming
            m_CommTimeOut = g_Setting.TimeOutA
            'Prepare command header and data field
            Const CommandHeader As String = "BJ"
            Const CommandFlag As String = "W"
            Dim Data As String = isOn
            Dim ReturnData As String = ""
            Dim j, Ret As Integer
            j = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CommandHeader, CommandFlag, Data, Chr(CHAR_EOT), ReturnData, 10, "02")
                If Ret <> 0 Then Return Ret
                If Data = ReturnData.Substring(10, Data.Length) Then Exit Do
                If j > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
                j += 1
            Loop
            m_BumpReminder.Read = ReturnData.Substring(10, 1)
            Return 0
        Catch Ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#End Region

End Class
