' Reads and writes device settings by sending two-letter commands with option R or W through
' MakeCmdStrAndSendCmdStr, then parsing fixed-position fields of the reply, starting at offset 10,
' into the Read members of m_ fields exposed by properties. Every command first sets m_CommTimeOut
' from g_Setting.TimeOutA, passes back any nonzero sender code unchanged, returns Ret.Success
' after parsing and Ret.Others on any exception. The BU, BJ, BK and BL writes resend until the
' reply echoes the sent data and give up with Ret.SettingError after g_Setting.MaxRetry+1 sends;
' the other writes trust a single exchange. LastBumpRead needs m_Point to already hold per-sensor
' values, and HcTableRead needs m_HcTable.Read to have room for the requested number.
Option Explicit On
Partial Public Class GX2012
    Inherits BaseDevice

#Region "Area Command Member"

    ' A М[̂
    ' A pX^b`̂
    ' A STELTWA̔Psւ[Bpj
    ' A Rs[mFւ[Bpj
    ' A ݂̂

#End Region
#Region "Area Command Function"

    ' A xv [p ܂Ł`
    Public Overrides Function BalvePompRead() As Integer
        ' Sends BP with option R and no data and takes the single character at reply offset 10 as
        ' the value; a non-digit there makes CInt throw, which the Catch turns into Ret.Others.
        Try
            ' Zeroed before the exchange so a send failure or a parse error leaves 0 rather than
            ' the previous value.
            m_BalvePomp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "BP"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            ' The sender fills strRes with the reply, which is then read by position; the
            ' characters before offset 10 are never parsed by this method.
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            ' A nonzero code from the sender goes straight back to the caller, and
            ' m_BalvePomp.Read stays 0.
            If intRes <> 0 Then Return intRes
            m_BalvePomp.Read = CInt(strRes.Substring(10, 1).Trim())
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends value as decimal text with option W; unlike the BU, BJ, BK and BL writes, the echo is
    ''' not compared with what was sent and there is no retry.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "BP"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "W"
            strCmdData = CStr(value)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' The stored value comes from the device's reply, not from the argument: writing 1 and
            ' getting "1" at offset 10 sets Read to 1.
            m_BalvePomp.Read = CInt(strRes.Substring(10, 1).Trim())
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Read flow value threshold
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes As Integer
        Dim strCmdData, strRes, strTemp As String
        Try
            ' Both members are zeroed up front, but only Read is filled from the reply below.
            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "CP"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' The CP value is four hex characters at offsets 10 to 13; trimming first means a
            ' blank field leaves Read at 0 instead of making the hex parse throw.
            strTemp = strRes.Substring(10, 4).Trim()
            If strTemp <> "" Then
                ' The "&H" prefix makes CInt parse the text as hexadecimal, so "01F4" gives 500.
                m_FlowValueThreshold.Read = CInt("&H" & strTemp)
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv A R[hiBUj
    ''' </summary>
    Public Function BumpCondRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes As Integer
        Dim strCmdData, strRes As String
        Try
            m_BumpCond = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BU"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' The BU reply holds four one-digit codes at offsets 10, 12, 14 and 16, with a
            ' separator between them; an unknown code falls back to the first value of its list
            ' (30, 10, 90) instead of failing. A reply reading "1,2,1,1" from offset 10 gives
            ' BumpTime 45, threshold 30 and BumpFailCalTime 120.
            Select Case CInt(strRes.Substring(10, 1).Trim())
                Case 0 : m_BumpCond.BumpTime = 30
                Case 1 : m_BumpCond.BumpTime = 45
                Case 2 : m_BumpCond.BumpTime = 60
                Case 3 : m_BumpCond.BumpTime = 90
                Case Else : m_BumpCond.BumpTime = 30
            End Select
            Select Case CInt(strRes.Substring(12, 1).Trim())
                Case 0 : m_BumpCond.threshold = 10
                Case 1 : m_BumpCond.threshold = 20
                Case 2 : m_BumpCond.threshold = 30
                Case 3 : m_BumpCond.threshold = 40
                Case 4 : m_BumpCond.threshold = 50
                Case Else : m_BumpCond.threshold = 10
            End Select
            Select Case CInt(strRes.Substring(14, 1).Trim())
                Case 0 : m_BumpCond.BumpFailCalTime = 90
                Case 1 : m_BumpCond.BumpFailCalTime = 120
                Case Else : m_BumpCond.BumpFailCalTime = 90
            End Select
            ' BumpFailCal is kept as the raw digit with no mapping, so "1" stores 1.
            m_BumpCond.BumpFailCal = CInt(strRes.Substring(16, 1).Trim())
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Aݒ
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer
        ' A short or non-numeric reply returns -9 instead of throwing to the caller.
        Try
        ' The four arguments are encoded into the same comma-separated codes that BumpCondRead
        ' decodes, so (45, 30, 120, 1) becomes "1,2,1,1".
        m_CommTimeOut = g_Setting.TimeOutA
        Dim strCmd As String = "BU"
        Dim strOpt, strCmdData, strRes As String
        Dim intRes, intRetry As Integer
        strOpt = "W"
        strCmdData = "" : strRes = ""
        ' Only the listed values produce a code; any other BumpTime adds nothing, so the data
        ' would then begin with the comma of the next field, and an unlisted threshold or
        ' BumpFailCalTime likewise leaves its field out.
        Select Case BumpTime
            Case 30 : strCmdData = "0"
            Case 45 : strCmdData = "1"
            Case 60 : strCmdData = "2"
            Case 90 : strCmdData = "3"
        End Select
        Select Case threshold
            Case 10 : strCmdData += ",0"
            Case 20 : strCmdData += ",1"
            Case 30 : strCmdData += ",2"
            Case 40 : strCmdData += ",3"
            Case 50 : strCmdData += ",4"
        End Select
        Select Case BumpFailCalTime
            Case 90 : strCmdData += ",0"
            Case 120 : strCmdData += ",1"
        End Select
        strCmdData += "," & CStr(BumpFailCal)
        ' intRetry starts at 1 and is checked only after a mismatch, so with MaxRetry 2 the
        ' command is sent three times before Ret.SettingError is returned.
        intRetry = 1
        Do
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' A reply shorter than 10 plus the data length makes Substring throw, which ends in
            ' Ret.Others rather than another retry.
            If strCmdData = strRes.Substring(10, strCmdData.Length) Then Exit Do
            If intRetry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
            intRetry = intRetry + 1
        Loop
        ' Decoding repeats BumpCondRead so m_BumpCond reflects the echoed reply rather than the
        ' arguments.
        Select Case CInt(strRes.Substring(10, 1).Trim())
            Case 0 : m_BumpCond.BumpTime = 30
            Case 1 : m_BumpCond.BumpTime = 45
            Case 2 : m_BumpCond.BumpTime = 60
            Case 3 : m_BumpCond.BumpTime = 90
            Case Else : m_BumpCond.BumpTime = 30
        End Select
        Select Case CInt(strRes.Substring(12, 1).Trim())
            Case 0 : m_BumpCond.threshold = 10
            Case 1 : m_BumpCond.threshold = 20
            Case 2 : m_BumpCond.threshold = 30
            Case 3 : m_BumpCond.threshold = 40
            Case 4 : m_BumpCond.threshold = 50
            Case Else : m_BumpCond.threshold = 10
        End Select
        Select Case CInt(strRes.Substring(14, 1).Trim())
            Case 0 : m_BumpCond.BumpFailCalTime = 90
            Case 1 : m_BumpCond.BumpFailCalTime = 120
            Case Else : m_BumpCond.BumpFailCalTime = 90
        End Select
        m_BumpCond.BumpFailCal = CInt(strRes.Substring(16, 1).Trim())
        Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Aۂ̏Ǎ
    ''' </summary>
    Public ReadOnly Property BumpReminder() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property

    ''' <summary>
    ''' Aۂ̓ǂݍ
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes As Integer
        Dim strCmdData, strRes As String
        Try
            m_BumpReminder.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BJ"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' When the first data character is CTRL_ACK the reply carries no value and Read stays
            ' at the 0 set above; any other character must be a decimal digit or CInt throws.
            If strRes.Substring(10, 1) <> CTRL_ACK Then
                m_BumpReminder.Read = CInt(strRes.Substring(10, 1))
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends isOn as decimal text with BJ and option W and retries like BumpCondWrite until the
    ''' reply echoes it; Read then takes the single echoed character, so isOn 1 with a matching
    ''' reply stores 1.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Dim strCmd, strOpt As String
        Dim intRes, i As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BJ"
            strOpt = "W"
            strCmdData = CStr(isOn)
            strRes = ""
            i = 1
            Do
                intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
                If intRes <> 0 Then Return intRes
                If strCmdData = strRes.Substring(10, strCmdData.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i = i + 1
            Loop
            m_BumpReminder.Read = CInt(strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv A Ԋu
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes As Integer
        Dim strCmdData, strRes As String
        Try
            m_BumpInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BK"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' Same CTRL_ACK check as BumpReminderRead; otherwise the four characters at offset 10
            ' are parsed as hex, so "005A" gives 90.
            If strRes.Substring(10, 1) <> CTRL_ACK Then
                m_BumpInterval.Read = CInt("&H" & strRes.Substring(10, 4))
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' ݒ A Ԋu Write
    ''' </summary>
    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Dim strCmd, strOpt As String
        Dim intRes, i As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BK"
            strOpt = "W"
            ' Hex plus PadLeft yields at least four digits so the field lines up with the four
            ' characters read back: 90 becomes "005A" and 300 becomes "012C".
            strCmdData = Hex(calibrationPeriod).PadLeft(4, "0"c)
            strRes = ""
            i = 1
            Do
                intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
                If intRes <> 0 Then Return intRes
                ' The comparison uses the padded text, so the device has to return the same
                ' leading zeros for the write to count as accepted.
                If strCmdData = strRes.Substring(10, strCmdData.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i = i + 1
            Loop
            ' Read is rebuilt from the echoed hex field, so a matching echo of "012C" stores 300.
            m_BumpInterval.Read = CInt("&H" & strRes.Substring(10, 4))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv A ۂ̊m̎
    ''' </summary>
    Public ReadOnly Property BumpPeriodCheckMethod() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property

    ''' <summary>
    ''' xv A ۂ̊m̎ ǂݍ
    ''' </summary>
    Public Function BumpPeriodCheckMethodRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes As Integer
        Dim strCmdData, strRes As String
        Try
            m_BumpPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BL"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' A CTRL_ACK in the first data position means no value and Read stays 0; otherwise one
            ' trimmed decimal digit is stored.
            If strRes.Substring(10, 1) <> CTRL_ACK Then
                m_BumpPeriodCheckMethod.Read = CInt(strRes.Substring(10, 1).Trim())
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv A ۂ̊m̎ Write
    ''' </summary>
    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        ' Sends checkMethod as decimal text with BL and option W, retrying until echoed, the same
        ' way as BumpReminderWrite, and stores the first echoed digit.
        Dim strCmd, strOpt As String
        Dim intRes, i As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BL"
            strOpt = "W"
            strCmdData = CStr(checkMethod)
            strRes = ""
            i = 1
            Do
                intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
                If intRes <> 0 Then Return intRes
                If strCmdData = strRes.Substring(10, strCmdData.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i = i + 1
            Loop
            m_BumpPeriodCheckMethod.Read = CInt(strRes.Substring(10, 1).Trim())
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' SvZTxl [lǂݍ
    ''' </summary>
    Public Overrides Function LastBumpRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes, i As Integer
        Dim strCmdData, strRes, strField As String
        Try
            ' m_LastBump is not cleared first, so a failure partway through leaves earlier sensors
            ' updated and later ones holding their previous values.
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BO"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' Each sensor has a 23-character record starting at offset 10: a 12-character
            ' timestamp, then a 5-character before value and a 5-character after value, with one
            ' character left over; for sensor 2 these start at 33, 45 and 50.
            For i = 1 To Me.SensorCmdCount
                strField = strRes.Substring(10 + (i - 1) * 23, 12)
                ' The 12-character field is converted by yyMMddHHmmss2DateTime; a field it cannot
                ' convert ends the loop through the Catch with Ret.Others.
                m_LastBump.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(strField)
                strField = strRes.Substring(10 + (i - 1) * 23 + 12, 5)
                ' Both values go through CheckToGasValuePoint with that sensor's entry in
                ' m_Point.Read.Point, so m_Point must already hold current per-sensor values when
                ' this runs.
                m_LastBump.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strField, m_Point.Read.Point(i - 1))
                strField = strRes.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastBump.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strField, m_Point.Read.Point(i - 1))
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv fBNmFݒ[hɈڍs
    ''' </summary>
    Public Overrides Function BumpFuncRead() As Integer
        Try
            m_BumpFunc.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "BV"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' One hex digit at offset 10, so the stored value ranges from 0 to 15, and "C" gives
            ' 12.
            m_BumpFunc.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' xv fBNmFݒ[hֈڍs
    ''' </summary>
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "BV"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "W"
            ' Hex without padding sends a single digit for 0 to 15, so 10 goes out as "A"; there
            ' is no echo check, and Read takes the first hex digit of the reply.
            strCmdData = Hex(dat)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            m_BumpFunc.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "Operation Command Function"

    ''' <summary>
    ''' xv Ɏs
    ''' </summary>
    Public Overrides Function BumpExec() As Integer
        Dim strCmd, strOpt As String
        Dim intRes, i As Integer
        Dim strCmdData, strRes As String

        Try
            '|ԂݒɕύX
            m_CommTimeOut = g_Setting.TimeOutA
            ' D1 goes out with option W and empty data, and the reply carries the per-sensor
            ' results decoded below.
            strCmd = "D1"
            strOpt = "W"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            ' For sensor i the judge digit is at 10+(i-1), and result and test are 5-character
            ' fields at 16+(i-1)*12 and 22+(i-1)*12; for sensor 2 that gives offsets 11, 28 and
            ' 34.
            For i = 1 To Me.SensorCmdCount
                m_BumpResult.Read.judge(i - 1) = CInt(strRes.Substring(10 + (i - 1), 1))
                m_BumpResult.Read.result(i - 1) = CSngComma(strRes.Substring(16 + (i - 1) * 12, 5))
                m_BumpResult.Read.test(i - 1) = CSngComma(strRes.Substring(22 + (i - 1) * 12, 5))
                ' Each sensor gets the same execution time, parsed from the 12 characters at
                ' offset 76.
                m_BumpResult.Read.execDate(i - 1) = yyMMddHHmmss2DateTime(strRes.Substring(76, 12))
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            ' Unlike most methods here, the exception message and stack trace are written to
            ' g_AppLog before Ret.Others is returned.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Cls_DockingE2.Ret.Others
        End Try

    End Function


#End Region
#Region "Area Command Member"

    Public ReadOnly Property STEL_TWAFunction() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_STEL_TWAFunction
        End Get
    End Property

    ''' <summary>
    ''' Sends AM with option R and stores the one hex digit at offset 10; Read is zeroed first so an
    ''' error leaves 0.
    ''' </summary>
    Public Function STEL_TWAFunctionRead() As Integer
        Try
            m_STEL_TWAFunction.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "AM"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            m_STEL_TWAFunction.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends Hex(dat) unpadded with no echo check or retry, and stores the first hex digit of the
    ''' reply, so dat 11 sends "B" and reads back 11.
    ''' </summary>
    Public Function STEL_TWAFunctionWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "AM"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "W"
            strCmdData = Hex(dat)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            m_STEL_TWAFunction.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public ReadOnly Property AlarmFunction() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AlarmFunction
        End Get
    End Property

    ''' <summary>
    ''' Sends AF with option R and stores the one hex digit at offset 10, zeroing Read first so an
    ''' error leaves 0.
    ''' </summary>
    Public Function AlarmFunctionRead() As Integer
        Try
            m_AlarmFunction.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "AF"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            m_AlarmFunction.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Same single-exchange pattern as STEL_TWAFunctionWrite, using AF; the stored value comes from
    ''' the reply's first hex digit.
    ''' </summary>
    Public Function AlarmFunctionWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmd As String = "AF"
            Dim strOpt As String
            Dim intRes As Integer
            Dim strCmdData As String
            Dim strRes As String
            strOpt = "W"
            strCmdData = Hex(dat)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            m_AlarmFunction.Read = CInt("&H" & strRes.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region
#Region "Area Operation Command"

    ''' <summary>
    ''' A|Ԃ̓Z^[̒l``
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer

    End Function

    ''' <summary>
    ''' A|Ԃ̏݁```
    ''' </summary>
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    End Function

#End Region
#Region "Operation Command Member"

    ' A ݂̐ݒǂݍ
    Public Property HcTableNo() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_HcTableNo
        End Get
        Set(ByVal Value As BaseCommunication.StructureCommandResponse4)
            m_HcTableNo = Value
        End Set
    End Property

#End Region
#Region "Operation Command Function"
    ''' <summary>
    ''' Sends LS with option R; the table number is read from two hex characters, and the eight hex
    ''' characters at offset 41 are converted by Hex2Single into m_Ratio.Read.Data(0).
    ''' </summary>
    Public Function HcTableNoRead() As Integer
        Dim strCmd, strOpt As String
        Dim intRes, intPos As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "LS"
            strOpt = "R"
            strCmdData = ""
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            intPos = g_ClsOther.CheckPointPos(strRes.Substring(30, 5))
            ' "00" at offset 10 means the number is taken from the two hex characters at offset 50
            ' instead, so "00" there with "0A" at 50 gives 10.
            If strRes.Substring(10, 2) <> "00" Then
                m_HcTableNo.Read = CInt("&H" & strRes.Substring(10, 2))
            Else
                m_HcTableNo.Read = CInt("&H" & strRes.Substring(50, 2))
            End If
            m_Ratio.Read.Data(0) = Hex2Single(strRes.Substring(41, 8))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Dat is sent as at least two hex digits (5 becomes "05"), and the reply is parsed exactly as
    ''' in HcTableNoRead, with no echo comparison or retry.
    ''' </summary>
    Public Function HcTableNoWrite(ByVal Dat As Integer) As Integer
        Dim strCmd, strOpt As String
        Dim intRes, intPos As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "LS"
            strOpt = "W"
            strCmdData = Hex(Dat).PadLeft(2, "0"c)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            intPos = g_ClsOther.CheckPointPos(strRes.Substring(30, 5))
            If strRes.Substring(10, 2) <> "00" Then
                m_HcTableNo.Read = CInt("&H" & strRes.Substring(10, 2))
            Else
                m_HcTableNo.Read = CInt("&H" & strRes.Substring(50, 2))
            End If
            m_Ratio.Read.Data(0) = Hex2Single(strRes.Substring(41, 8))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public ReadOnly Property HcTable() As BaseCommunication.StructureCommandResponse39
        Get
            Return m_HcTable
        End Get
    End Property

    ''' <summary>
    ''' Requests entry No with LI, sent as two hex digits (12 becomes "0C"), and stores it at index
    ''' No-1, so No is 1-based; No 0 or a number beyond the array's size throws and returns
    ''' Ret.Others.
    ''' </summary>
    Public Function HcTableRead(ByVal No As Short) As Integer
        Dim strCmd, strOpt As String
        Dim intRes, intPos As Integer
        Dim strCmdData, strRes As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "LI"
            strOpt = "R"
            strCmdData = Hex(No).PadLeft(2, "0"c)
            strRes = ""
            intRes = MakeCmdStrAndSendCmdStr(strCmd, strOpt, strCmdData, CTRL_EOT, strRes, 10)
            If intRes <> 0 Then Return intRes
            intPos = g_ClsOther.CheckPointPos(strRes.Substring(30, 5))
            ' The reply holds two blocks starting at offsets 13 and 50, each with a 10-character
            ' name, 5-character full scale, 5-character digit value, 4-character unit and 8 hex
            ' characters for Hex2Single; each offset in the second block is the matching
            ' first-block offset plus 37, so 24 becomes 61.
            m_HcTable.Read(No - 1).Name(0) = strRes.Substring(13, 10)
            m_HcTable.Read(No - 1).FullScale(0) = CSngComma(strRes.Substring(24, 5))
            m_HcTable.Read(No - 1).Digit(0) = CSngComma(strRes.Substring(30, 5))
            m_HcTable.Read(No - 1).Unit(0) = strRes.Substring(36, 4)
            m_HcTable.Read(No - 1).Ratio(0) = Hex2Single(strRes.Substring(41, 8))

            m_HcTable.Read(No - 1).Name(1) = strRes.Substring(50, 10)
            m_HcTable.Read(No - 1).FullScale(1) = CSngComma(strRes.Substring(61, 5))
            m_HcTable.Read(No - 1).Digit(1) = CSngComma(strRes.Substring(67, 5))
            m_HcTable.Read(No - 1).Unit(1) = strRes.Substring(73, 4)
            m_HcTable.Read(No - 1).Ratio(1) = Hex2Single(strRes.Substring(78, 8))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            ' Logs the exception message and stack trace to g_AppLog before returning Ret.Others,
            ' as BumpExec does.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

#End Region

End Class
