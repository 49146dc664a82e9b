' Drives the CX-2's calibration, gas-setup, A/D, language, ROM, battery and serial-number commands
' by overriding BaseDevice members. Each method sets m_CommTimeOut and passes a two-letter control
' code, an option letter and any payload to MakeCmdStrAndSendCmdStr. It then slices fixed
' character positions of the filled Receive string into the matching m_ Read or Write field.
' Status is 0 on success, the sender's nonzero code passed through, cERR_INVALID_DATA when a write
' echo never matches, or -9 for any exception, including replies too short to slice.
' AllGasDataRead and AllGasDataWrite set m_Point.Read.Point, which the Auto CAL density methods
' use for scaling, so one of them should run first.
Option Explicit On
Imports System.Threading.Thread

Partial Public Class CX2
    Inherits BaseDevice

#Region "CX-2 Zero Calibration"

#Region "Read"
    ''' <summary>
    ''' Reads three zero-calibration values from the SZ/R reply into
    ''' m_ZeroCalibration.Read.SensorValue; the count is fixed at three rather than taken from
    ''' SensorCmdCount.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "SZ"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            ' Receive is filled by the send, and any nonzero status is returned unchanged before
            ' the reply is touched.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then
                Return ret
            End If

            Dim i As Integer
            Dim daValue As String
            For i = 1 To 3
                ' Fields are 4 characters at zero-based index 10, 19 and 28 (10 + (i-1)*9). Four
                ' asterisks become -1; any other field is parsed as hexadecimal, so "01F4" gives
                ' 500. A non-hex field makes CInt throw and the method return -9.
                daValue = Receive.Substring(9 + 1 + (i - 1) * 9, 4).Trim()
                If daValue = "****" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -1
                Else
                    m_ZeroCalibration.Read.SensorValue(i - 1) = CInt("&H" & daValue)
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Write"
    ''' <summary>
    ''' Sends SZ/E with no payload; only the sender's status matters, and no reply content is parsed
    ''' or stored.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "SZ"
            Dim OPT As String = "E"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "ZeroCalibrationCheck"
    ''' <summary>
    ''' Reads one status character per sensor, at index 10 + (i-1), into
    ''' m_ZeroCalibration.Write.SensorIsOK.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "SZ"
            Dim OPT As String = "C"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            Dim i As Integer
            Dim flag As String
            For i = 1 To SensorCmdCount
                flag = Receive.Substring(9 + 1 + (i - 1), 1)
                ' The mapping is inverted: "1" stores 0 and "0" stores 1. Any other character
                ' leaves that entry as it was.
                If flag = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf flag = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 Gas Calibration"

#Region "Read"
    Public Overrides Function GasCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "S1"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")
            If ret <> 0 Then Return ret

            ' A reply whose character at index 10 is vbAck carries no values. In that case the
            ' array keeps its previous contents and 0 is still returned.
            If Receive.Substring(9 + 1, 1) <> vbAck Then
                Dim i As Integer
                Dim daValue As String
                For i = 1 To SensorCmdCount
                    ' Each sensor's 4-character field starts at 15 + (i-1)*9, so sensor 1 is read
                    ' from 15 and sensor 2 from 24. Four asterisks store -1; any other field is
                    ' hexadecimal.
                    daValue = Receive.Substring(9 + 6 + (i - 1) * (4 + 1 + 1 + 3), 4).Trim()
                    If daValue = "****" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -1
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = CInt("&H" & daValue)
                    End If
                Next
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Write"
    ''' <summary>
    ''' isExec needs at least SensorCmdCount entries. Bool2OneZero turns each into a one-character
    ''' flag, and the flags are joined in sensor order without separators, so the payload is
    ''' SensorCmdCount characters long.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "S1"
            Dim OPT As String = "E"
            Dim Data As String = ""
            Dim Receive As String = ""

            For i As Integer = 0 To SensorCmdCount - 1
                Data &= g_ClsStringHandler.Bool2OneZero(isExec(i))
            Next


            ' The reply is not inspected; only the send status decides the result.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")
            If ret <> 0 Then Return ret

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "GasCalibrationCheck"
    ''' <summary>
    ''' Uses the same layout and inverted "1"/"0" mapping as ZeroCalibrationCheck, but fills
    ''' m_GasCalibration.Write.SensorIsOK from the S1/C reply.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "S1"
            Dim OPT As String = "C"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            Dim i As Integer
            Dim flag As String
            For i = 1 To SensorCmdCount
                flag = Receive.Substring(9 + 1 + (i - 1), 1)
                If flag = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf flag = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 Auto CAL Density"

#Region "Read "
    ''' <summary>
    ''' Sends the same S1/R command as GasCalibrationRead but parses the reply with its own layout
    ''' and converts each value through that sensor's decimal point.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "S1"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")
            If ret <> 0 Then Return ret

            Dim i As Integer
            Dim daValue As String
            For i = 1 To SensorCmdCount
                ' Fields are 4 characters at 10 + (i-1)*10 (10, 20, ...) and are not trimmed, so
                ' "****" matches only when exactly four asterisks fill the field.
                daValue = Receive.Substring(9 + 1 + (i - 1) * (4 + 1 + 1 + 3 + 1), 4)

                If daValue = "****" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = -1
                Else
                    ' The hex text keeps its "&H" prefix and goes to CheckToGasValuePoint together
                    ' with m_Point.Read.Point(i - 1), which AllGasDataRead or AllGasDataWrite
                    ' stores.
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & daValue, m_Point.Read.Point(i - 1))
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Write"
    ''' <summary>
    ''' sensorValue holds one value per sensor, with -1 meaning no value. After a matching echo,
    ''' m_AutoCALDensity.Read is refilled from the echoed text.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "S1"
            Dim OPT As String = "W"
            Dim Data As String = ""
            Dim Receive As String = ""
            Dim flag As String = ""
            For j As Integer = 0 To SensorCmdCount - 1
                ' -1 is sent as five asterisks, and other values are formatted with the sensor's
                ' decimal point. flag is empty for the first field and a comma afterwards, so two
                ' sensors with the first at -1 give "*****," followed by the second's formatted
                ' text.
                If sensorValue(j) = -1 Then
                    Data &= flag & "*****"
                Else
                    Data &= flag & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(j), m_Point.Read.Point(j))
                End If
                flag = ","
            Next

            Dim ret As Integer
            Receive = ""
            Dim count As Integer = 1
re:
            ' The label re and the GoTo below form the retry loop; every pass resends the
            ' unchanged Data and refills Receive.
            ret = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' The echo from index 10 must equal Data character for character. count starts at 1,
            ' and the error is returned only once count exceeds MaxRetry, so MaxRetry = 3 allows
            ' four sends in all and MaxRetry = 0 allows one.
            If Data <> Receive.Substring(9 + 1, Data.Length) Then
                If count > g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                count += 1
                GoTo re
            End If

            ' The readback is parsed from the echo, so m_AutoCALDensity.Read holds what the device
            ' returned.
            ' Each field is 4 hex digits or "*****", so the echo is split at its commas.
            Dim i As Integer
            Dim daValue As String
            ' Because the echo equals Data at this point, the split yields exactly the fields that
            ' were sent, in sensor order.
            Dim fields() As String = Receive.Substring(9 + 1, Data.Length).Split(","c)
            For i = 1 To SensorCmdCount
                daValue = fields(i - 1).Trim()

                If daValue = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = -1
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & daValue, m_Point.Read.Point(i - 1))
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 Default Set"

#Region "Write"
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            ' The flag is cleared first so that a send failure or exception leaves it False. The
            ' method returns 0 whether or not the device acknowledged, so callers read
            ' m_DefaultSet.Write for the outcome.
            m_DefaultSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "UX"
            Dim OPT As String = "W"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Only vbAck at index 10 counts as acceptance; any other character keeps the flag
            ' False.
            If Receive.Substring(9 + 1, 1) = vbAck Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 All Gas Data"

#Region "Read"
    ''' <summary>
    ''' Parses one 18-character record per sensor from the GJ/R reply. Each record is stored in
    ''' m_AllGasData.Read and again in the m_name, m_FullScale, m_digit and m_unit arrays, and the
    ''' decimal point, gas combination and sensor type are set too.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "GJ"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")
            If ret <> 0 Then Return ret
            Dim i As Integer
            Dim recv As String
            For i = 1 To SensorCmdCount
                ' Records start at 10 + (i-1)*19, that is 18 data characters plus one separator,
                ' so sensor 1 spans 10–27 and sensor 2 starts at 29.
                recv = Receive.Substring(10 + (i - 1) * (4 + 5 + 4 + 5 + 1), 4 + 5 + 4 + 5)
                ' A record of 18 asterisks marks an absent sensor. It gets the placeholders "---",
                ' -101, "0" and NoDefine, and its m_GasCombination entry is 0.
                If recv = "".PadRight(18, "*"c) Then

                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"          'm_name
                    m_AllGasData.Read.Unit(i - 1) = ""                'm_unit
                    m_AllGasData.Read.FullScale(i - 1) = -101         'm_FullScale
                    m_AllGasData.Read.Digit(i - 1) = -101             'm_digit
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = CStr(0)
                    m_SensorType.Read.Type(i - 1) = EnumSensorType.NoDefine
                Else
                    ' Mid is 1-based: characters 1–3 are the name (the fourth of its slot is
                    ' dropped), 5–9 the full scale, 10–14 the digit field and 15–18 the unit. The
                    ' point taken from the digit field must be stored before the following lines
                    ' pass it to CheckToGasValuePoint.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(recv, 1 + 4 + 5, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(recv, 1, 3).Trim()             'm_name
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4, 5), m_Point.Read.Point(i - 1))              'm_FullScale
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4 + 5, 5), m_Point.Read.Point(i - 1))           'm_digit
                    m_AllGasData.Read.Unit(i - 1) = Mid(recv, 1 + 4 + 5 + 5, 4).Trim()               'm_unit
                    ' A present sensor stores its 1-based index, so the second sensor records 2.
                    m_GasCombination.Read.Sensor(i - 1) = i

                    m_name.Read.Data(i - 1) = Mid(recv, 1, 3).Trim()
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4 + 5, 5), m_Point.Read.Point(i - 1))
                    ' m_AllGasData keeps the unit text, while m_unit stores the code that
                    ' StrUnitCode returns for it.
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(recv, 1 + 4 + 5 + 5, 4).Trim())

                    '-------------------------------------------------------------------
                    Select Case (i - 1)
                        Case 0
                            ' Index 0 is typed AssistSensor and index 1 Sensor. A present sensor
                            ' at any higher index keeps its previous type.
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.AssistSensor
                        Case 1
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.Sensor
                    End Select
                    '-------------------------------------------------------------------

                End If
            Next

            Return 0
        Catch ex As Exception
            ' This is the only method in the class that logs the exception message and stack trace
            ' before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
#End Region

#Region "Write"
    ''' <summary>
    ''' Sends the four parallel arrays as one GJ/W payload and parses the echoed records just as
    ''' AllGasDataRead does. The record offset is shifted by the payload's leading flags.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        Try
            ' The m_AllGasData.Read arrays are reallocated to SensorCmdCount entries and cleared
            ' before sending, so a failed send leaves them empty rather than holding the last
            ' read.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "GJ"
            Dim OPT As String = "W"
            ' The payload opens with one presence character each for gas(0) and gas(1): "0" when
            ' the name is four asterisks, otherwise "1". Only these two entries are checked, so
            ' gas needs at least two elements.
            Dim Data As String = IIf(gas(0) = "****", "0", "1") & IIf(gas(1) = "****", "0", "1")
            Dim flag As String = ","
            ' Each record is a comma, then the name left-aligned in 4, full scale and digit
            ' right-aligned in 5, and the unit left-aligned in 4. Gas "CO" with full scale "500"
            ' starts "CO    500". Padding never shortens a value, so each must fit its width, and
            ' unit, fullscale and digit need as many entries as gas.
            For k As Integer = 0 To gas.GetUpperBound(0)
                Data &= flag & gas(k).PadRight(4)
                Data &= fullscale(k).PadLeft(5)
                Data &= digit(k).PadLeft(5)
                Data &= unit(k).PadRight(4)
                flag = ","
            Next

            Dim Receive As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")
            If ret <> 0 Then Return ret
            Dim i As Integer
            Dim recv As String
            For i = 1 To SensorCmdCount
                ' Echoed records start at 13 + (i-1)*19: indices 10 and 11 hold the presence flags
                ' and 12 the first comma. Sensor 1 therefore spans 13–30 and sensor 2 starts at
                ' 32.
                recv = Receive.Substring(11 + 2 + (i - 1) * (4 + 5 + 4 + 5 + 1), 4 + 5 + 4 + 5)
                If recv = "".PadRight(18, "*"c) Then

                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"          'm_name
                    m_AllGasData.Read.Unit(i - 1) = ""                'm_unit
                    m_AllGasData.Read.FullScale(i - 1) = -101         'm_FullScale
                    m_AllGasData.Read.Digit(i - 1) = -101             'm_digit
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = CStr(0)
                    m_SensorType.Read.Type(i - 1) = EnumSensorType.NoDefine
                Else
                    ' As in AllGasDataRead, the decimal point is stored before it is used to
                    ' convert full scale and digit.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(recv, 1 + 4 + 5, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(recv, 1, 3).Trim()             'm_name
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4, 5), m_Point.Read.Point(i - 1))              'm_FullScale
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4 + 5, 5), m_Point.Read.Point(i - 1))           'm_digit
                    m_AllGasData.Read.Unit(i - 1) = Mid(recv, 1 + 4 + 5 + 5, 4).Trim()               'm_unit
                    m_GasCombination.Read.Sensor(i - 1) = i

                    m_name.Read.Data(i - 1) = Mid(recv, 1, 3).Trim()
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(recv, 1 + 4 + 5, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(recv, 1 + 4 + 5 + 5, 4).Trim())

                    '-------------------------------------------------------------------
                    Select Case (i - 1)
                        Case 0
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.AssistSensor
                        Case 1
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.Sensor
                    End Select
                    '-------------------------------------------------------------------

                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 A/D Value "

#Region "Read"
    ''' <summary>
    ''' Reads five A/D channels into m_ADValue.Read.Ch, regardless of SensorCmdCount.
    ''' </summary>
    Public Overrides Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "HA"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            Dim daValue As String
            For i As Integer = 0 To 4
                ' Channel i is 4 hex characters at 10 + i*5 (10, 15, ..., 30). There is no
                ' asterisk check, so a non-hex field throws and the method returns -9.
                daValue = Receive.Substring(9 + 1 + i * (4 + 1), 4).Trim()
                m_ADValue.Read.Ch(i) = CInt("&H" & daValue)
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 Language "

#Region "Read"
    Public Overrides Function LanguageRead() As Integer
        Try
            ' Reset first so that a failed or non-numeric reply leaves 0.
            m_language.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "UJ"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Two characters (10–11) are parsed as a decimal only when the first is numeric, so
            ' "03" gives 3. A non-numeric second character makes CInt throw, which yields -9.
            If IsNumeric(Receive.Substring(9 + 1, 1)) Then
                m_language.Read = CInt(Receive.Substring(9 + 1, 2))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Write"
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "UJ"
            Dim OPT As String = "W"
            ' The language is prefixed with "0", so 3 becomes "03", the two-character field that
            ' LanguageRead parses.
            Dim Data As String = "0" & language
            Dim Receive As String = ""
            Dim count As Integer = 1
re:
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Uses the same echo comparison and MaxRetry count as AutoCALDensityWrite; each retry
            ' re-enters at re and resends Data.
            If Data <> Receive.Substring(9 + 1, Data.Length) Then
                If count > g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                count += 1
                GoTo re
            End If

            ' The stored language comes from the device echo, not from the argument.
            m_language.Read = CInt(Receive.Substring(9 + 1, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "CX-2 ROM Number "
    Public Overrides Function RomNumberRead() As Integer
        Try
            ' Both fields are reset to Nothing so that a failed read leaves them empty.
            m_RomNumber.Read = Nothing
            m_SUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "VP"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' The ROM number is the 5 characters from index 10 and the sum value the 4 from index
            ' 16; index 15 is skipped. Both are trimmed.
            m_RomNumber.Read = Receive.Substring(9 + 1, 5).Trim()
            m_SUMValue.Read = Receive.Substring(9 + 1 + 6, 4).Trim()

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "CX-2 Battery "
#Region "Read"
    Public Overrides Function BatteryRead() As Integer
        Try
            m_battery.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "HB"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Four hex characters from index 10 are stored unscaled, so "0100" gives 256.
            m_battery.Read = CInt("&H" & Receive.Substring(9 + 1, 4))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#Region "Manufacture Number"
#Region "Read"
    Public Overrides Function ManufactureNumberRead() As Integer
        Try
            ' Reset so that a failed read leaves Nothing.
            m_ManufactureNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "HN"
            Dim OPT As String = "R"
            Dim Data As String = ""
            Dim Receive As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Exactly 12 characters are kept without trimming, so spaces padded by
            ' ManufactureNumberWrite stay part of the value.
            m_ManufactureNumber.Read = Receive.Substring(9 + 1, 12)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region
#Region "Write"
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Ctrl As String = "HN"
            Dim OPT As String = "W"
            ' A short serial number is padded with spaces to 12 characters. A longer one is sent
            ' unchanged and compared over its full length.
            Dim Data As String = sno.PadRight(12)
            Dim Receive As String = ""
            Dim count As Integer = 1
re:
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(Ctrl, OPT, Data, vbEot, Receive, 10, "02")

            If ret <> 0 Then Return ret

            ' Follows the same echo check and MaxRetry limit as the other echo-checked writes.
            If Data <> Receive.Substring(9 + 1, Data.Length) Then
                If count > g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                count += 1
                GoTo re
            End If

            ' Only the first 12 echoed characters are stored, whatever length was sent.
            m_ManufactureNumber.Read = Receive.Substring(9 + 1, 12)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region
#End Region
End Class
