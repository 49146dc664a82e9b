' Reads and writes a detector's option settings (gas table, oxygen alarm type, auto zero, demand
' zero/span, password, language, pump, flow, bump settings) over the device command link. Every
' method sets m_CommTimeOut, sends a two-letter command in mode "R" or "W" through
' MakeCmdStrAndSendCmdStr, and decodes fixed character positions of the reply, starting at offset
' 10, into member structures that callers read afterwards. Several write methods resend until the
' reply echoes the sent text, giving up with -5 after MaxRetry. Each method returns 0 on success,
' passes on a nonzero send result unchanged, and returns -9 on any exception.
Imports DockingE2.General
Partial Public Class GX2009
    Inherits BaseDevice

#Region "Member Data"

#End Region
#Region "Method"
    ''' <summary>
    ''' Each record sent is 18 characters: name padded right to 4, fullscale and digit padded left
    ''' to 5, unit padded right to 4, with records joined by commas. For example gas "CO", fullscale
    ''' "500", digit "1", unit "ppm" gives "CO  " &amp; "  500" &amp; "    1" &amp; "ppm ". PadLeft
    ''' and PadRight never truncate, so a longer value shifts the later fields. unit, fullscale and
    ''' digit must have at least as many entries as gas, or indexing throws and the method returns
    ''' -9.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        Try
            ' ReDim without Preserve clears the read-back arrays to SensorCmdCount slots before
            ' anything is sent, so a failed exchange leaves them empty rather than holding the
            ' previous read.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "GJ"
            Dim CommMode As String = "W"
            Dim SendDat As String = ""
            Dim SepCh As String = ""
            For i As Integer = 0 To gas.GetUpperBound(0)
                ' Sensor, Maximum Value, Point, Unit
                SendDat = SendDat & SepCh & gas(i).PadRight(4)
                SendDat = SendDat & fullscale(i).PadLeft(5)
                SendDat = SendDat & digit(i).PadLeft(5)
                SendDat = SendDat & unit(i).PadRight(4)
                SepCh = ","
            Next

            Dim RecvDat As String = ""
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, SendDat, EOT, RecvDat, 10, "02")
            If Ret <> 0 Then Return Ret

            ' Reply record i starts at offset 10 + (i - 1) * 19, which is 18 data characters plus
            ' one separator; for i = 3 that is offset 48. A reply shorter than the last record
            ' throws in Substring and ends in -9.
            For i As Integer = 1 To SensorCmdCount
                Dim gasRecord As String = RecvDat.Substring(10 + ((i - 1) * 19), 18)
                ' A record of 18 asterisks marks an empty sensor slot: name "---", fullscale and
                ' digit set to the -101 marker, Sensor and SensorType set to 0.
                If gasRecord = "".PadRight(18, "*"c) Then
                    ' 센서 없음
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101

                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101.0F
                    m_digit.Read.Data(i - 1) = -101.0F
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = 0
                Else
                    ' Sensor, Pont, Max value, Unit
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(gasRecord.Substring(9, 5))
                    ' Only the first 3 of the 4 name characters are taken.
                    m_AllGasData.Read.GasName(i - 1) = gasRecord.Substring(0, 3).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, gasRecord.Substring(4, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, gasRecord.Substring(9, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = gasRecord.Substring(14, 4).Trim

                    ' Sensor holds the 1-based slot number for a present sensor and 0 for an empty
                    ' one.
                    m_GasCombination.Read.Sensor(i - 1) = i
                    m_name.Read.Data(i - 1) = gasRecord.Substring(0, 3).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, gasRecord.Substring(4, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, gasRecord.Substring(9, 5), m_Point.Read.Point(i - 1))
                    ' The unit is kept twice: as trimmed text in m_AllGasData and as the code from
                    ' StrUnitCode in m_unit.
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(gasRecord.Substring(14, 4).Trim)

                    ' The sensor type depends only on slot position, not on the gas name: slot 0
                    ' catalytic combustible, slot 1 oxygen, slots 2 and 3 electrochemical toxic.
                    ' For any slot above 3 no case matches and the type is left unchanged.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.CatalystCombustible
                        Case 1
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.OxygenConcentration
                        Case 2
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.ElectrochemicalToxic
                        Case 3
                            m_SensorType.Read.Type(i - 1) = EnumSensorType.ElectrochemicalToxic
                    End Select
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends "DW" in write mode with empty data. The reply is not examined, so the result is the
    ''' send result alone.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer
        Try
            Dim Ret As Integer
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "DW"
            Dim CommMode As String = "W"
            Dim SendDat As String = ""
            Dim RecvDat As String = ""
            Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, SendDat, EOT, RecvDat, 10, "02")

            If Ret <> 0 Then Return Ret

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#Region "Oxygen Alarm Type"
    ''' <summary>
    ''' Read is cleared first, so any failure below leaves it at 0.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Try
            m_OxyAlarmType.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "AT"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' An ACK character in the value position means there is no value, so Read
            ' stays 0.
            If ReadData.Substring(10, 1) <> ACK Then
                ' CInt of a single character throws on a non-digit, which ends the call with -9
                ' and Read still 0.
                m_OxyAlarmType.Read = CInt(ReadData.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' A short or non-numeric reply returns -9 instead of throwing to the caller.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        Try
        m_CommTimeOut = g_Setting.TimeOutA

        Dim CommandName As String = "AT"
        Dim CommMode As String = "W"
        ' Implicit Integer to String conversion gives decimal text, so 2 becomes "2". Its length
        ' sets how many echoed characters are compared.
        Dim SendData As String = OxyAlarmType
        Dim ReadData As String = ""
        Dim Ret As Integer
        Dim idx As Integer
        idx = 1
        ' idx starts at 1 and is tested only after a mismatch, so the command is sent at most
        ' MaxRetry + 1 times. With MaxRetry 2: sends 1 and 2 mismatch and raise idx to 3, send 3
        ' mismatches, 3 > 2 returns -5. With MaxRetry 0 only one send is made.
        Do
            Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")
            If Ret <> 0 Then Return Ret

            If ReadData.Substring(10, SendData.Length) = SendData Then Exit Do

            If idx > g_Setting.MaxRetry Then Return -5
            idx += 1
        Loop

        ' Read is taken from the device's echo, not from the argument, and only its first
        ' character is parsed.
        m_OxyAlarmType.Read = CInt(ReadData.Substring(10, 1))

        Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "Auto Zero"
    Public Overrides Function AutoZeroRead() As Integer
        Try
            ' Cleared first, so a failure or a non-numeric value leaves 0.
            m_AutoZero.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "SJ"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' Here an IsNumeric check is used rather than the ACK comparison, so a non-digit
            ' leaves Read at 0 and the method still returns 0 instead of -9.
            If IsNumeric(ReadData.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(ReadData.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "SJ"
            Dim CommMode As String = "W"
            Dim SendData As String = AutoZero
            Dim ReadData As String = ""
            Dim Ret As Integer
            Dim i As Integer
            i = 1
            Do
                ' Same resend-until-echo loop as OxyAlarmTypeWrite, at most MaxRetry + 1 sends
                ' before -5.
                Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                            SendData, EOT, ReadData, 10, "02")
                If Ret <> 0 Then Return Ret

                If ReadData.Substring(10, SendData.Length) = SendData Then Exit Do

                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_AutoZero.Read = CInt(ReadData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Demand Zero & Span, Fault Contact Display"
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            m_DemandZeroSpanFCDisp.Data1 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "SG"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' The "&H" prefix makes CInt parse the single reply character as hexadecimal, so "A"
            ' gives 10 and the range is 0 to 15. A non-hex character throws and returns -9.
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & ReadData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "SG"
            Dim CommMode As String = "W"
            ' Hex gives uppercase hexadecimal text, for example 12 becomes "C". The echo
            ' comparison below is on that text.
            Dim SendData As String = Hex(DemandZero)
            Dim ReadData As String = ""
            Dim Ret As Integer
            Dim i As Integer
            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                            SendData, EOT, ReadData, 10, "02")
                If Ret <> 0 Then Return Ret

                If ReadData.Substring(10, SendData.Length) = SendData Then Exit Do

                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            ' Stored from the echoed hex character, as in the read method.
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & ReadData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

    Public Function PasswordSetRead() As Integer
        Try
            ' Unlike most read methods here, neither password field is cleared first, so a failed
            ' call leaves the previous values.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "MP"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' The reply holds a one-digit on/off flag at offset 10 and a 4-character password at
            ' offsets 12 to 15.
            m_PasswordOnOff.Read = CInt(ReadData.Substring(10, 1))
            m_Password.Read = ReadData.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "MP"
            Dim CommMode As String = "W"
            ' The data sent is the flag and dat joined by a comma. No echo check or retry is made.
            ' The stored values come from the reply, parsed as in PasswordSetRead.
            Dim SendData As String = CStr(isOn) & "," & dat
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            m_PasswordOnOff.Read = CInt(ReadData.Substring(10, 1))
            m_Password.Read = ReadData.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#Region "Language"
    Public Overrides Function LanguageRead() As Integer
        Try
            m_language.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "UJ"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' IsNumeric guard: a non-digit leaves language 0 and still returns 0.
            If IsNumeric(ReadData.Substring(10, 1)) Then
                m_language.Read = CInt(ReadData.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "UJ"
            Dim CommMode As String = "W"
            Dim SendData As String = language
            Dim ReadData As String = ""
            Dim Ret As Integer
            Dim i As Integer
            i = 1
            Do
                ' Same resend-until-echo loop as the other write methods, at most MaxRetry + 1
                ' sends before -5.
                Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                            SendData, EOT, ReadData, 10, "02")
                If Ret <> 0 Then Return Ret

                If ReadData.Substring(10, SendData.Length) = SendData Then Exit Do

                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_language.Read = CInt(ReadData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

    Public Overrides Function BalvePompRead() As Integer
        Try
            m_BalvePomp.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BP"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            ' This command and the other "BP", "CP" and "DD" exchanges pass "01" as the last
            ' argument, where the other commands in this class pass "02".
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "01")

            If Ret <> 0 Then Return Ret

            ' Trim turns a blank character into "", which CInt rejects, so a blank value ends in
            ' -9 with Read left 0.
            m_BalvePomp.Read = CInt(ReadData.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BP"
            Dim CommMode As String = "W"
            Dim SendData As String = CStr(value)
            Dim ReadData As String = ""

            ' No echo comparison or retry is made. Read is set from the reply's first value
            ' character, not from value.
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "01")

            If Ret <> 0 Then Return Ret

            m_BalvePomp.Read = CInt(ReadData.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function FlowValueThresholdRead() As Integer
        Try
            m_FlowValueThreshold.Read = 0
            ' OptRead is cleared but nothing below assigns it, so after this call it is always 0.
            m_FlowValueThreshold.OptRead = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "CP"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "01")

            If Ret <> 0 Then Return Ret

            ' A 4-character field is trimmed, so "  12" gives 12. An all-blank field leaves Read
            ' at 0, and other non-numeric text throws, giving -9.
            Dim dat As String = ReadData.Substring(10, 4).Trim
            If dat <> "" Then
                m_FlowValueThreshold.Read = CInt(dat)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function FlowVolumeRead() As Integer
        Try
            m_FlowVolume.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "DD"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "01")

            If Ret <> 0 Then Return Ret

            Dim dat As String = ReadData.Substring(10, 4).Trim
            If dat <> "" Then
                m_FlowVolume.Read = CInt(dat)
            End If

            Return 0
        Catch ex As Exception
            ' This is the only method in this class that logs the exception message and stack
            ' trace before returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    Public Function BumpCondRead() As Integer
        Try
            ' A new structure replaces the old one, so any field not assigned below starts at its
            ' default.
            m_BumpCond = New BaseCommunication.StructureCommandResponse40

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BU"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            ' The reply carries four single-character codes at offsets 10, 12, 14 and 16. For
            ' example '2', '3', '1', '0' decode to BumpTime 60, threshold 40, BumpFailCalTime 120
            ' and BumpFailCal 0. Unknown codes fall back to 30, 10 and 90.
            Select Case CInt(ReadData.Substring(10, 1).Trim)
                Case 0
                    m_BumpCond.BumpTime = 30
                Case 1
                    m_BumpCond.BumpTime = 45
                Case 2
                    m_BumpCond.BumpTime = 60
                Case 3
                    m_BumpCond.BumpTime = 90
                Case Else
                    m_BumpCond.BumpTime = 30
            End Select

            Select Case CInt(ReadData.Substring(12, 1).Trim)
                Case 0
                    m_BumpCond.threshold = 10
                Case 1
                    m_BumpCond.threshold = 20
                Case 2
                    m_BumpCond.threshold = 30
                Case 3
                    m_BumpCond.threshold = 40
                Case 4
                    m_BumpCond.threshold = 50
                Case Else
                    m_BumpCond.threshold = 10
            End Select

            Select Case CInt(ReadData.Substring(14, 1).Trim)
                Case 0
                    m_BumpCond.BumpFailCalTime = 90
                Case 1
                    m_BumpCond.BumpFailCalTime = 120
                Case Else
                    m_BumpCond.BumpFailCalTime = 90
            End Select
            ' BumpFailCal is stored as its raw digit, with no mapping.
            m_BumpCond.BumpFailCal = CInt(ReadData.Substring(16, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Only the listed values are encoded: BumpTime 30/45/60/90, threshold 10 to 50 in steps of 10,
    ''' and BumpFailCalTime 90/120. Any other value adds no code for that field and shifts the later
    ''' ones. A short or non-numeric reply returns -9 instead of throwing to the caller.
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, _
                                    ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer

        Try
        ' The settings are encoded as comma-separated codes in a fixed order (time, threshold,
        ' fail-cal time, fail-cal), the reverse of the mapping used when decoding.
        m_CommTimeOut = g_Setting.TimeOutA

        Dim CommandName As String = "BU"
        Dim CommMode As String = "W"
        Dim SendData As String = ""
        Dim RecvData As String = ""

        ' 0. Bump Time 
        Const BumpTime_30 As Integer = 30
        Const BumpTime_45 As Integer = 45
        Const BumpTime_60 As Integer = 60
        Const BumpTime_90 As Integer = 90
        Select Case BumpTime
            Case BumpTime_30
                SendData = "0"
            Case BumpTime_45
                SendData = "1"
            Case BumpTime_60
                SendData = "2"
            Case BumpTime_90
                SendData = "3"
        End Select

        ' 1. Bump threshold 
        Const tre_10 As Integer = 10
        Const tre_20 As Integer = 20
        Const tre_30 As Integer = 30
        Const tre_40 As Integer = 40
        Const tre_50 As Integer = 50
        Select Case threshold
            Case tre_10
                SendData = SendData & ",0"
            Case tre_20
                SendData = SendData & ",1"
            Case tre_30
                SendData = SendData & ",2"
            Case tre_40
                SendData = SendData & ",3"
            Case tre_50
                SendData = SendData & ",4"
        End Select

        ' 2. Bump Fail Cal Time
        Const BumpCal_90 As Integer = 90
        Const BumpCal_120 As Integer = 120
        Select Case BumpFailCalTime
            Case BumpCal_90
                SendData = SendData & ",0"
            Case BumpCal_120
                SendData = SendData & ",1"
        End Select
        ' 3. Bump Fail Cal
        SendData = SendData & "," & BumpFailCal

        ' For arguments (60, 30, 120, 1) SendData is "2,2,1,1". The whole string must be echoed at
        ' offset 10 before the loop exits.
        Dim i As Integer
        i = 1
        Do
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                            SendData, EOT, RecvData, 10, "02")
            If Ret <> 0 Then Return Ret

            If RecvData.Substring(10, SendData.Length) = SendData Then Exit Do

            If i > g_Setting.MaxRetry Then Return -5
            i += 1
        Loop

        ' The settings are decoded from the echo with the same mapping and fallbacks as
        ' BumpCondRead. m_BumpCond is not renewed here, so its other fields keep their earlier
        ' values.
        Select Case CInt(RecvData.Substring(10, 1).Trim)
            Case 0
                m_BumpCond.BumpTime = 30
            Case 1
                m_BumpCond.BumpTime = 45
            Case 2
                m_BumpCond.BumpTime = 60
            Case 3
                m_BumpCond.BumpTime = 90
            Case Else
                m_BumpCond.BumpTime = 30
        End Select

        Select Case CInt(RecvData.Substring(12, 1).Trim)
            Case 0
                m_BumpCond.threshold = 10
            Case 1
                m_BumpCond.threshold = 20
            Case 2
                m_BumpCond.threshold = 30
            Case 3
                m_BumpCond.threshold = 40
            Case 4
                m_BumpCond.threshold = 50
            Case Else
                m_BumpCond.threshold = 10
        End Select

        Select Case CInt(RecvData.Substring(14, 1).Trim)
            Case 0
                m_BumpCond.BumpFailCalTime = 90
            Case 1
                m_BumpCond.BumpFailCalTime = 120
            Case Else
                m_BumpCond.BumpFailCalTime = 90
        End Select

        m_BumpCond.BumpFailCal = CInt(RecvData.Substring(16, 1).Trim)

        Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Gives callers the value stored by BumpReminderRead and BumpReminderWrite.
    ''' </summary>
    Public ReadOnly Property BumpReminder() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property
    ''' <summary>
    ''' An ACK character at offset 10 means there is no value, so Read stays 0, as in
    ''' OxyAlarmTypeRead.
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        Try
            m_BumpReminder.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BJ"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            If ReadData.Substring(10, 1) <> ACK Then
                m_BumpReminder.Read = CInt(ReadData.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same resend-until-echo loop as the other write methods, at most MaxRetry + 1 sends before
    ''' -5. Read is taken from the echo.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BJ"
            Dim CommMode As String = "W"
            Dim SendData As String = isOn
            Dim ReadData As String = ""
            Dim Ret As Integer
            Dim i As Integer
            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                            SendData, EOT, ReadData, 10, "02")
                If Ret <> 0 Then Return Ret

                If ReadData.Substring(10, SendData.Length) = SendData Then Exit Do

                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_BumpReminder.Read = CInt(ReadData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function BumpIntervalRead() As Integer
        Try
            m_BumpInterval.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CommandName As String = "BK"
            Dim CommMode As String = "R"
            Dim SendData As String = ""
            Dim ReadData As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CommandName, CommMode, _
                                                        SendData, EOT, ReadData, 10, "02")

            If Ret <> 0 Then Return Ret

            If ReadData.Substring(10, 1) <> ACK Then
                ' Only the first character is compared with ACK. The value is then four
                ' hexadecimal characters, so "001E" gives 30. A reply shorter than offset 14
                ' throws and returns -9.
                m_BumpInterval.Read = CInt("&H" & ReadData.Substring(10, 4))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region
End Class
