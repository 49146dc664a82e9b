' Drives one instrument over a command-and-reply exchange to read and set display digits, gas
' units, zero and span calibration, the clock, and the first, second and C.A.T alarm levels. Each
' method chooses a two-letter header and a type letter that matches its Read, Write or Check role,
' builds a comma-separated data string, and passes it to MakeCmdStrAndSendCmdStr; the reply
' payload is always parsed from character 10 onward. Parsed values go into shared Read or Write
' members such as m_FirstAlarm or m_GasCalibration. Four of the writes resend until the device
' echoes the data back. Calibration is a write followed by a separate check call that fetches
' per-sensor status.
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Comm"


#Region "Main Display"
    ''' <summary>
    ''' Sends only channels 0, 4, 5 and 6, each cut to the last two characters of its formatted
    ''' value, then reads the echo back into those four slots of m_digit.Read and leaves the other
    ''' slots alone. Any exception is logged and returned as CmdUnknowError, and that includes a
    ''' reply too short for the Substring calls.
    ''' </summary>
    Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
        Try
            ' Every method here sets m_CommTimeOut to TimeOutA before it sends, so none of them
            ' relies on a timeout left behind by an earlier call.
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "GD"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim count As Integer

            CmdData = ""
            ' Right(..., 2) keeps only the last two characters, so a formatted value of 0040 goes
            ' out as 40. Each field is two characters plus a comma, which gives four channels an
            ' 11-character data string.
            CmdData = CmdData & Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)), 2) & ","
            CmdData = CmdData & Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(4), m_Point.Read.Point(4)), 2) & ","
            CmdData = CmdData & Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(5), m_Point.Read.Point(5)), 2) & ","
            CmdData = CmdData & Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(6), m_Point.Read.Point(6)), 2)

            ' The device must echo CmdData exactly, starting at offset 10. count starts at 1 and
            ' the error is raised only after a mismatch once count exceeds MaxRetry. So MaxRetry 3
            ' allows four sends in total, and MaxRetry 0 allows a single send.
            count = 1
            Do
                result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
                If result <> Rs232Result.NoError Then
                    Return result
                End If
                ' If the reply is shorter than 10 plus the data length, Substring throws. That
                ' goes to the Catch and returns CmdUnknowError without retrying.
                If CmdData = RcvCmdData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If count > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                count = count + 1
            Loop


            ' The echoed fields sit at offsets 10, 13, 16 and 19 because each is two characters
            ' plus a comma. Each is prefixed with &H so the two characters are passed as a hex
            ' literal, together with that channel's decimal point.
            m_digit.Read.Data(0) = g_ClsOther.CheckToGasValuePoint("&H" & RcvCmdData.Substring(10, 2), m_Point.Read.Point(0))
            m_digit.Read.Data(4) = g_ClsOther.CheckToGasValuePoint("&H" & RcvCmdData.Substring(13, 2), m_Point.Read.Point(4))
            m_digit.Read.Data(5) = g_ClsOther.CheckToGasValuePoint("&H" & RcvCmdData.Substring(16, 2), m_Point.Read.Point(5))
            m_digit.Read.Data(6) = g_ClsOther.CheckToGasValuePoint("&H" & RcvCmdData.Substring(19, 2), m_Point.Read.Point(6))
            GasDigitWrite = Rs232Result.NoError
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "Unit Calibration"
    ''' <summary>
    ''' Fills m_unit.Read with one code per sensor from the GU reply. On a transport error
    ''' m_unit.Read is left untouched and the error code is returned.
    ''' </summary>
    Overrides Function GasUnitRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "GU"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result = Rs232Result.NoError Then
                Dim Unit As String
                For i As Integer = 1 To SensorCmdCount
                    ' Each unit is one character plus a separator, so sensor i sits at 10 + (i -
                    ' 1) * 2; for four sensors that gives offsets 10, 12, 14 and 16. The character
                    ' is parsed as hex, so A becomes 10, and a non-hex character throws and ends
                    ' in CmdUnknowError.
                    Unit = RcvCmdData.Substring(10 + (i - 1) * 2, 1)
                    m_unit.Read.Data(i - 1) = CInt("&H" & Unit)
                Next i
                GasUnitRead = Rs232Result.NoError
            Else
                GasUnitRead = result
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends unit codes for the sensors that are not skipped below and checks the device's echo.
    ''' m_unit is not updated here, so the stored units are only seen after GasUnitRead.
    ''' </summary>
    Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "GU"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim count As Integer
            Dim sSep As String = ""

            CmdData = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Indices 1, 2 and 3 are left out, so with SensorCmdCount 7 only sensors 0, 4, 5
                ' and 6 are sent. sSep stays empty until the first included value, so the string
                ' never starts with a comma, and the values are written as plain decimal text.
                If (i <> 1) And (i <> 2) And (i <> 3) Then
                    CmdData = CmdData & sSep & sensorValue(i)
                    sSep = ","
                End If
            Next i

            ' Uses the same echo-and-retry rule as GasDigitWrite, with at most MaxRetry plus one
            ' sends. Nothing is parsed back from the echo on success.
            count = 1
            Do
                result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
                If result <> Rs232Result.NoError Then
                    Return result
                End If
                If CmdData = RcvCmdData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If count > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                count = count + 1
            Loop


            GasUnitWrite = Rs232Result.NoError
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "ZeroCalibration"
    ''' <summary>
    ''' Fills m_ZeroCalibration.Read.SensorValue from the SZ R reply. On a transport error the array
    ''' is left as it was.
    ''' </summary>
    Overrides Function ZeroCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "SZ"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result = Rs232Result.NoError Then
                ' Always parses nine fields, whatever SensorCmdCount is. Each field is four
                ' characters plus a separator, so field i starts at 10 + (i - 1) * 5, giving
                ' offsets 10, 15 and so on up to 50. Trimmed text DDDD is stored as -1; anything
                ' else is read as hex, so 00FF becomes 255.
                For i As Integer = 1 To 9
                    TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                    If TempStr = "DDDD" Then
                        m_ZeroCalibration.Read.SensorValue(i - 1) = -1
                    Else
                        m_ZeroCalibration.Read.SensorValue(i - 1) = CInt("&H" & TempStr)
                    End If

                Next i
            Else
                Return result
            End If


            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends SZ W with an empty data string and ignores the reply payload, returning only the
    ''' transport result. Per-sensor outcomes come only from ZeroCalibrationCheck.
    ''' </summary>
    Overrides Function ZeroCalibrationWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "SZ"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                Return Rs232Result.NoError
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Reads the per-sensor result codes for zero calibration into
    ''' m_ZeroCalibration.Write.SensorIsOK, not into the Read side.
    ''' </summary>
    Overrides Function ZeroCalibrationCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "SZ"
            Dim CmdType As String = "C"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result <> Rs232Result.NoError Then
                Return result
            End If

            For i As Integer = 1 To SensorCmdCount
                ' Reads one status character per sensor at offset 10 + (i - 1) * 2 and maps 0 to
                ' 0, 1 to 1 and 2 to -1. Any other character leaves that entry holding whatever an
                ' earlier call stored.
                TempStr = RcvCmdData.Substring(10 + (i - 1) * 2, 1)
                If TempStr = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf TempStr = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf TempStr = "2" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "GasCalibration"
    ''' <summary>
    ''' Unlike most methods here, its Catch returns CmdUnknowError without writing to the log.
    ''' </summary>
    Overrides Function GasCalibrationRead() As Integer
        Try
            '*******************Read CalRead info.********************************
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "S1"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                ' When the first payload character is ACK, no values are parsed and
                ' m_GasCalibration.Read keeps its earlier contents, yet the method still returns
                ' 0. Otherwise it reads SensorCmdCount four-character fields at a stride of 5,
                ' storing DDDD as -1 and parsing other text as hex.
                If RcvCmdData.Substring(10, 1) <> ASCII.ACK Then

                    For i As Integer = 1 To SensorCmdCount
                        TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                        If TempStr = "DDDD" Then
                            m_GasCalibration.Read.SensorValue(i - 1) = -1
                        Else
                            m_GasCalibration.Read.SensorValue(i - 1) = CInt("&H" & TempStr)
                        End If
                    Next i
                End If

            End If

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends S1 W with an empty data string and returns only the transport result. Per-sensor
    ''' outcomes are fetched afterwards by GasCalibrationCheck.
    ''' </summary>
    Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "S1"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                Return Rs232Result.NoError
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Decodes status the same way as ZeroCalibrationCheck but stores it in
    ''' m_GasCalibration.Write.SensorIsOK. GasCalibrationCheck2 fills the same array, so whichever
    ''' check ran last decides its contents.
    ''' </summary>
    Overrides Function GasCalibrationCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "S1"
            Dim CmdType As String = "C"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result <> Rs232Result.NoError Then
                Return result
            End If

            For i As Integer = 1 To SensorCmdCount
                TempStr = RcvCmdData.Substring(10 + (i - 1) * 2, 1)
                If TempStr = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf TempStr = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf TempStr = "2" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "ChooseGasANDSetGasValue"
    ' ********************** Set Gas Calibration ***********************
    'Step1.Write Gas Value : S2, W, 1[Switch],0000(Span Value)
    'Step2.Check Command    : S2, C, None
    ' *******************************************************************
    Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "S2"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim sGasData As String = ""
            Dim sClientSep As String = ""
            Dim sGasValue As String
            ' Builds two parts in one pass. CmdData collects one switch digit per sensor with no
            ' separators, and sGasData collects one comma-separated value per sensor. A value of
            ' exactly -1 means skip, giving switch 0 and value 0000. For three sensors with values
            ' -1, v, -1 the data becomes 010,0000,<v>,0000, where <v> is v formatted to that
            ' sensor's decimal point.
            For i As Integer = 0 To SensorCmdCount - 1
                If sensorValue(i) = -1 Then
                    CmdData = CmdData & "0"                             '00,01: switch, 0040: gas value   , 01,1234 Mark1: 1; Mark2: 0
                    sGasData = sGasData & sClientSep & "0000"           '00,01: switch, 0040: gas value   , 01,1234 Mark1: 0040; Mark2: 0000
                Else
                    CmdData = CmdData & "1"                             '00,01: switch, 0040: gas value   , 01,1234 Mark1: 1; Mark2: 0
                    If m_SensorType.Read.Type(i) = EnumSensorType.Ratio Then
                        ' For Ratio sensors the value is divided by full scale over the ratio
                        ' entry, and that entry is always index 0. For example, 50 with full scale
                        ' 100 and ratio 2 sends 50 / (100 / 2) = 1. Because VB's / is
                        ' floating-point division, a zero ratio or full scale gives zero, infinity
                        ' or NaN instead of throwing.
                        sGasValue = g_ClsOther.GasValueAtFormatSendPoint((sensorValue(i) / (m_FullScale.Read.Data(i) / m_Ratio.Read.Data(0))), m_Point.Read.Point(i))
                    Else
                        sGasValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                    End If
                    sGasData = sGasData & sClientSep & sGasValue        '00,01: switch, 0040: gas value   , 01,1234 Mark1: 0040; Mark2: 0000
                End If
                ' sClientSep becomes a comma after the first sensor. After the loop it is reused
                ' to join the switch digits to the values. With SensorCmdCount 0 it stays empty
                ' and CmdData stays empty.
                sClientSep = ","

            Next i
            CmdData = CmdData & sClientSep & sGasData

            RcvCmdData = ""
            ' Unlike the alarm writes, there is no echo check or retry here. Only the transport
            ' result is returned, and the per-sensor outcome is fetched by GasCalibrationCheck2.
            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                Return Rs232Result.NoError
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Decodes the S2 C status codes exactly like GasCalibrationCheck, turning 0, 1 and 2 into 0, 1
    ''' and -1 in the shared m_GasCalibration.Write.SensorIsOK array.
    ''' </summary>
    Overrides Function GasCalibrationCheck2() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "S2"
            Dim CmdType As String = "C"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result <> Rs232Result.NoError Then
                Return result
            End If

            For i As Integer = 1 To SensorCmdCount
                TempStr = RcvCmdData.Substring(10 + (i - 1) * 2, 1)
                If TempStr = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf TempStr = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf TempStr = "2" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "Date Setting"
    Overrides Function DateTimeRead() As Integer
        Try
            ' m_DateTime.Read is preset to a fixed tick value before any I/O. A transport error or
            ' exception therefore leaves that value, not the previous reading.
            m_DateTime.Read = New DateTime(630901440000000000)
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "HC"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                ' The reply carries twelve digits in yyMMddHHmmss order at offset 10, which
                ' yyMMddHHmmss2DateTime converts into the stored DateTime.
                TempStr = RcvCmdData.Substring(10, 12)
                m_DateTime.Read = yyMMddHHmmss2DateTime(TempStr)
            End If


            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
        Try


            ' m_DateTime.Write is reset to the default DateTime rather than set to the value being
            ' sent. On success the device's echo is stored in m_DateTime.Read, so Read reflects
            ' the clock as the device reported it.
            m_DateTime.Write = New DateTime

            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "HC"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            ' Format produces twelve digits with a two-digit year, the same layout DateTimeRead
            ' parses. The echoed time is stored without being compared to what was sent.
            CmdData = Format(dateTimeData, "yyMMddHHmmss")
            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else
                TempStr = RcvCmdData.Substring(10, 12)
                m_DateTime.Read = yyMMddHHmmss2DateTime(TempStr)
            End If


            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "FirstAlarm"

    ''' <summary>
    ''' Fills m_FirstAlarm.Read.SensorValue from the A1 reply, one value per sensor in
    ''' SensorCmdCount order.
    ''' </summary>
    Overrides Function FirstAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "A1"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else

                For i As Integer = 1 To SensorCmdCount
                    ' Each alarm level is four hex characters plus a separator at 10 + (i - 1) *
                    ' 5. It is passed as an &H literal together with that sensor's decimal point,
                    ' so this relies on m_Point.Read already holding the points.
                    TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                    m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & TempStr, m_Point.Read.Point(i - 1))
                Next i
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Writes one alarm level for every sensor index, unlike GasUnitWrite, and confirms it by echo
    ''' before refreshing m_FirstAlarm.Read.
    ''' </summary>
    Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "A1"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim Sep As String = ""
            Dim Str As String
            Dim result As Integer
            Dim count As Integer
            Dim TempStr As String

            CmdData = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Str = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                ' PadLeft makes every field at least four characters, so 40 becomes 0040.
                ' Four-wide fields are what let the echo be sliced at a fixed stride of 5 below.
                CmdData = CmdData + Sep + Str.PadLeft(4, "0"c)
                Sep = ","
            Next i

            RcvCmdData = ""
            count = 1
            ' The echo must match CmdData exactly, and mismatches trigger resends. Once count
            ' exceeds MaxRetry, SetCommandWriteError is returned and m_FirstAlarm.Read is left
            ' unchanged.
            Do
                result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
                If result <> Rs232Result.NoError Then
                    Return result
                End If
                If CmdData = RcvCmdData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If
                If count > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                count = count + 1
            Loop

            ' The Read values are refreshed from the verified echo, not from sensorValue. They
            ' therefore hold what the device confirmed, after the decimal-point conversion.
            For i As Integer = 1 To SensorCmdCount
                TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & TempStr, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "SecondAlarm"
    ''' <summary>
    ''' Uses the same layout and parsing as FirstAlarmRead with header A2 and fills
    ''' m_SecondAlarm.Read. Its Catch returns CmdUnknowError without logging.
    ''' </summary>
    Overrides Function SecondAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "A2"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)

            If result <> Rs232Result.NoError Then
                Return result
            Else

                For i As Integer = 1 To SensorCmdCount
                    TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                    m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & TempStr, m_Point.Read.Point(i - 1))
                Next i

            End If

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Mirrors FirstAlarmWrite for header A2. It sends zero-padded four-character fields, checks
    ''' the echo with at most MaxRetry plus one sends, then refreshes m_SecondAlarm.Read from the
    ''' echo.
    ''' </summary>
    Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "A2"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim Sep As String = ""
            Dim Str As String
            Dim result As Integer
            Dim count As Integer
            Dim TempStr As String

            CmdData = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Str = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                CmdData = CmdData + Sep + Str.PadLeft(4, "0"c)
                Sep = ","
            Next i

            RcvCmdData = ""
            count = 1
            Do
                result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
                If result <> Rs232Result.NoError Then
                    Return result
                End If
                If CmdData = RcvCmdData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If
                If count > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                count = count + 1
            Loop

            For i As Integer = 1 To SensorCmdCount
                TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & TempStr, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "C.A.T"
    ''' <summary>
    ''' Fills the four entries of m_CATAlarm.Read.SensorValue from the AC reply. On a transport
    ''' error the array is left as it was.
    ''' </summary>
    Overrides Function CATAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA  'Fast

            Dim CmdHeader As String = "AC"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RcvCmdData As String = ""
            Dim result As Integer
            Dim TempStr As String
            Dim Point As Integer

            result = MakeCmdStrAndSendCmdStr(CmdHeader, CmdType, CmdData, MES_EOT, RcvCmdData, 10)
            If result <> Rs232Result.NoError Then
                Return result

            Else
                ' Always reads four fields at the usual stride of 5, whatever SensorCmdCount is.
                ' The first two use decimal point 0 and the last two use point 2; these points are
                ' fixed here rather than taken from m_Point.
                For i As Integer = 1 To 4
                    TempStr = RcvCmdData.Substring(10 + (i - 1) * 5, 4).Trim
                    If i < 3 Then
                        Point = 0
                    Else
                        Point = 2
                    End If
                    m_CATAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & TempStr, Point)
                Next i

            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function


#End Region

#End Region

End Class
