' Reads and writes device settings over a command/response exchange. Every method sets the shared
' m_CommTimeOut and sends a two-character command with option R or W through
' MakeCmdStrAndSendCmdStr. It then reads fixed offsets of the reply that follow a 10-character
' header into m_ fields, which the read-only properties expose. Most writes resend until the reply
' echoes the sent text, up to g_Setting.MaxRetry retries, and then store the echoed value rather
' than the argument. Every method returns 0 on success, passes a nonzero send result through, and
' turns any exception into ERR_EXECPTION or, when the echo never matches, ERR_RETRYOVER.
' LastBumpRead scales its values with m_Point.Read, which this class uses as it stands and never
' reads itself.
Partial Public Class Series03
    Inherits BaseDevice

    'Bump Test Condition
    ''' <summary>
    ''' Every response has a 10-character header, so the value always starts at offset 10. Return
    ''' codes are 0 for success, a nonzero code from the send passed through unchanged, and -9 for
    ''' any exception. That includes a response too short for Substring and a value that does not
    ''' parse.
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer
        Try
            ' Cleared before the exchange, so Read is left at 0 after a failed send, an exception
            ' or an ACK reply; only a reply carrying a value replaces it.
            m_BumpInterval.Read = 0
            ' m_CommTimeOut is shared class state, and every method here assigns it before its own
            ' send, so no method relies on the value left by another.
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BK"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            ' The reply arrives in strRecvData; a nonzero result returns before any parsing, so
            ' Read keeps the 0 set above.
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' An ACK character where the value would start means the device sent no value, and the
            ' cleared 0 stands.
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                ' Four hex digits are read through the &H prefix, e.g. "001E" gives 30; a non-hex
                ' character makes CInt throw, which ends in ERR_EXECPTION.
                m_BumpInterval.Read = CInt("&H" + strRecvData.Substring(10, 4))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BK"
            Dim strOption As String = "W"
            ' PadLeft only pads: 30 becomes "1E" and then "001E", while a value above FFFF keeps
            ' all its hex digits because nothing trims it to four.
            Dim strSendData As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            ' Attempt counter: with MaxRetry = 2 the loop sends at i = 1, 2 and 3 and gives up
            ' after the third mismatch, so MaxRetry + 1 sends in all; with MaxRetry of 0 or less
            ' only one send is made.
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                ' The reply is accepted only when the characters after the header repeat the sent
                ' text exactly; a reply shorter than header plus sent length throws inside
                ' Substring, which returns ERR_EXECPTION at once rather than trying again.
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' Read is taken from the confirmed echo, not from the argument, so it holds what the
            ' device sent back.
            m_BumpInterval.Read = CInt("&H" + strRecvData.Substring(10, 4))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Holds the last value fetched or confirmed by the two methods below; reading the property
    ''' sends nothing to the device.
    ''' </summary>
    Public ReadOnly Property BumpPeriodCheckMethod() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property
    Public Function BumpPeriodCheckMethodRead() As Integer
        Try
            ' Same reset and ACK rule as BumpIntervalRead: a failure or an ACK reply leaves 0.
            m_BumpPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BL"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                ' A single decimal digit; Trim turns a blank into an empty string, which CInt
                ' rejects, so a space at that position also ends in ERR_EXECPTION.
                m_BumpPeriodCheckMethod.Read = CInt(strRecvData.Substring(10, 1).Trim)
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BL"
            Dim strOption As String = "W"
            ' CStr gives decimal text, so for a one-digit value the echo check compares a single
            ' character.
            Dim strSendData As String = CStr(checkMethod)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' Parsed as in the read method, but from the echoed reply, so only its first digit is
            ' kept.
            m_BumpPeriodCheckMethod.Read = CInt(strRecvData.Substring(10, 1).Trim)
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Bump Test
    Public Overrides Function LastBumpRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BO"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            Dim sbuf As String
            ' m_LastBump is not cleared beforehand, so after a failed send its entries keep
            ' whatever they held before.
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            Dim i As Integer
            ' Record i starts at 10 + (i - 1) * 23 and holds a 12-character stamp followed by two
            ' 5-character values, which fill 22 characters; the 23rd is skipped. For i = 2 the
            ' three fields start at 33, 45 and 50.
            For i = 1 To SensorCmdCount
                sbuf = strRecvData.Substring(10 + (i - 1) * 23, 12)
                ' The arrays are zero-based, hence i - 1. CalDate, Before, After and
                ' m_Point.Read.Point each need at least SensorCmdCount entries, or the index
                ' throws and the method returns ERR_EXECPTION.
                m_LastBump.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(sbuf)
                sbuf = strRecvData.Substring(10 + (i - 1) * 23 + 12, 5)
                ' Each value is converted together with the same sensor's entry in
                ' m_Point.Read.Point. An exception partway through leaves earlier sensors updated
                ' and later ones unchanged.
                m_LastBump.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, sbuf, m_Point.Read.Point(i - 1))
                sbuf = strRecvData.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastBump.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, sbuf, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Bump Condition
    Public Function BumpCondRead() As Integer
        Try
            ' A new structure replaces the old one before anything is sent, so any failure leaves
            ' default field values rather than stale ones.
            m_BumpCond = New BaseCommunication.StructureCommandResponse40
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BU"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' The fields sit at fixed offsets with one separator between them: two hex digits at
            ' 10, 13 and 16, then one decimal digit at 19, the same layout BumpCondWrite builds. A
            ' reply shorter than 20 characters throws.
            m_BumpCond.BumpTime = CInt("&H" + strRecvData.Substring(10, 2).Trim)
            m_BumpCond.threshold = CInt("&H" + strRecvData.Substring(13, 2).Trim)
            m_BumpCond.BumpFailCalTime = CInt("&H" + strRecvData.Substring(16, 2).Trim)
            m_BumpCond.BumpFailCal = CInt(strRecvData.Substring(19, 1).Trim)
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' As in the others here, a short or unparsable response returns -9 instead of raising an
    ''' exception to the caller.
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer
        Try
        Dim i As Integer
        m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
        Dim strCmd As String = "BU"
        Dim strOption As String = "W"
        Dim strSendData As String = ""
        Dim strRecvData As String = ""
        Dim intRet As Integer
        ' Each of the first three values goes out as two hex digits, because Right keeps the last
        ' two characters of "00" plus the hex text: 5 gives "05", 26 gives "1A", and 300 (12C)
        ' gives "2C".
        strSendData = Right("00" + Hex(BumpTime), 2)
        strSendData = strSendData + "," + Right("00" + Hex(threshold), 2)
        strSendData = strSendData + "," + Right("00" + Hex(BumpFailCalTime), 2)
        ' The last field is plain decimal text, so one-digit input yields a ten-character string
        ' such as "05,1A,3C,1".
        strSendData = strSendData + "," + CStr(BumpFailCal)
        i = 1
        Do
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' The echo check and attempt count work as in BumpIntervalWrite, here comparing the
            ' whole comma-separated string.
            If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                Exit Do
            End If
            If i > g_Setting.MaxRetry Then
                Return CommErr.ERR_RETRYOVER
            End If
            i = i + 1
        Loop
        ' Parsed from the confirmed echo with the offsets BumpCondRead uses, and only in this
        ' order after the loop has exited on a match.
        m_BumpCond.BumpTime = CInt("&H" + strRecvData.Substring(10, 2).Trim)
        m_BumpCond.threshold = CInt("&H" + strRecvData.Substring(13, 2).Trim)
        m_BumpCond.BumpFailCalTime = CInt("&H" + strRecvData.Substring(16, 2).Trim)
        m_BumpCond.BumpFailCal = CInt(strRecvData.Substring(19, 1).Trim)
        Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public Overrides Function BumpFuncRead() As Integer
        Try
            ' Reset so that any failure leaves 0; this read has no ACK check, so whatever
            ' character sits at offset 10 is parsed.
            m_BumpFunc.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BV"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' One hex digit, which covers 0 through 15 ("0" to "F"); any non-hex character throws
            ' and returns ERR_EXECPTION.
            m_BumpFunc.Read = CInt("&H" + strRecvData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' A single send with no echo comparison or retry; the stored value is the digit the reply
    ''' carries at offset 10, whatever dat was.
    ''' </summary>
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BV"
            Dim strOption As String = "W"
            ' Hex without padding: 10 becomes "A" and 16 becomes "10", while only one digit is
            ' read back from the reply.
            Dim strSendData As String = Hex(dat)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            m_BumpFunc.Read = CInt("&H" + strRecvData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'execute bump test manually
    Public Overrides Function BumpExec() As Integer
        Try
            ' Sends a write command with no data; the reply carries the outcome of the test that
            ' it starts.
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "D1"
            Dim strOption As String = "W"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            ' Reply layout after the header: a judgement digit at 10, two 5-character numbers at
            ' 12 and 18 for result and test, and a 12-character stamp at 24, with one skipped
            ' character before each of the last three. A reply under 36 characters throws.
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' Only slot 0 of each array is written, so every run overwrites the previous result.
            m_BumpResult.Read.judge(0) = CInt(strRecvData.Substring(10, 1))
            m_BumpResult.Read.result(0) = CSngComma(strRecvData.Substring(12, 5))
            m_BumpResult.Read.test(0) = CSngComma(strRecvData.Substring(18, 5))
            m_BumpResult.Read.execDate(0) = yyMMddHHmmss2DateTime(strRecvData.Substring(24, 12))
            Return 0
        Catch Exp As Exception
            ' Unlike the other methods here, this one logs the message and stack trace before
            ' returning ERR_EXECPTION.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, Exp.Message + ControlChars.CrLf + Exp.StackTrace)
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'config and select
    'Buzzer Selection
    Public ReadOnly Property BuzzerSelection() As BaseCommunication.StructureCommandResponse4
        Get
            ' Reflects only the last call to BuzzerSelectionRead or BuzzerSelectionWrite; no
            ' device traffic happens here.
            Return m_BuzzerSelection
        End Get
    End Property
    Public Function BuzzerSelectionRead() As Integer
        Try
            ' Reset, then ACK check: a failed send, an ACK reply or an exception leaves 0, and
            ' otherwise one decimal digit is parsed.
            m_BuzzerSelection.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "AB"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_BuzzerSelection.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function BuzzerSelectionWrite(ByVal typ As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "AB"
            Dim strOption As String = "W"
            ' The decimal text of typ is both sent and compared with the echo, with retries
            ' counted as in BumpIntervalWrite.
            Dim strSendData As String = CStr(typ)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' Only the first digit of the echo is stored, so a value of 10 or more would be kept
            ' as its leading digit.
            m_BuzzerSelection.Read = CInt(strRecvData.Substring(10, 1))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Confirmation Beep
    Public Overrides Function ConfirmationBeepRead() As Integer
        Try
            ' Same reset and ACK rule as the other single-digit reads, so 0 can mean a stored 0,
            ' an ACK reply or a failure.
            m_ConfirmationBeep.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "XB"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_ConfirmationBeep.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "XB"
            Dim strOption As String = "W"
            ' The echo comparison and retry limit match BuzzerSelectionWrite; only the command
            ' differs.
            Dim strSendData As String = CStr(typ)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' Stored from the echo once it has matched, so Read reflects what the device
            ' confirmed.
            m_ConfirmationBeep.Read = CInt(strRecvData.Substring(10, 1))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Sensor No
    Public ReadOnly Property SPENo() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_SPENo
        End Get
    End Property
    Public Function SPENoRead() As Integer
        Try
            ' Nothing is reset here, so on any failure m_SPENo.Read keeps its previous text.
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "BS"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' Ten characters after the header, trimmed and kept as text; a reply shorter than 20
            ' characters throws and returns ERR_EXECPTION.
            m_SPENo.Read = strRecvData.Substring(10, 10).Trim
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'When invalid concentration was displayed
    Public ReadOnly Property DispMaxSpan() As BaseCommunication.StructureCommandResponse4
        Get
            ' Returns m_spanAllowDisp, the field that SpanAllowDispRead and SpanAllowDispWrite
            ' fill, under a different property name.
            Return m_spanAllowDisp
        End Get
    End Property
    Public Function SpanAllowDispRead() As Integer
        Try
            ' Same reset and ACK rule as the other single-digit reads.
            m_spanAllowDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PN"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_spanAllowDisp.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function SpanAllowDispWrite(ByVal typ As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PN"
            Dim strOption As String = "W"
            Dim strSendData As String = CStr(typ)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                ' The echo must repeat the decimal text of typ exactly; otherwise the loop resends
                ' until MaxRetry is exceeded.
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' The first digit of the confirmed echo becomes the stored value.
            m_spanAllowDisp.Read = CInt(strRecvData.Substring(10, 1))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Post Calibration Failure Treatment
    Public ReadOnly Property FailAct() As BaseCommunication.StructureCommandResponse4
        Get
            ' Returns m_AfterFail, the field filled by AfterFailRead and AfterFailWrite, under a
            ' different property name.
            Return m_AfterFail
        End Get
    End Property
    Public Function AfterFailRead() As Integer
        Try
            ' Same reset and ACK rule as the other single-digit reads.
            m_AfterFail.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PM"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_AfterFail.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function AfterFailWrite(ByVal typ As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PM"
            Dim strOption As String = "W"
            Dim strSendData As String = CStr(typ)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                ' Echo check and retry limit as in the other single-digit writes.
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            m_AfterFail.Read = CInt(strRecvData.Substring(10, 1))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Start Date
    Public ReadOnly Property SensorStartDate() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_StartDate
        End Get
    End Property
    Public Function StartDateRead() As Integer
        Try
            ' No reset first, so a failure leaves the earlier date text in place.
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PS"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            ' Six characters after the header are kept as trimmed text and not converted to a
            ' date; a shorter reply throws.
            m_StartDate.Read = strRecvData.Substring(10, 6).Trim
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' dat is sent exactly as given, with no formatting, echo check or retry; the stored value is
    ''' what the device replies, not dat.
    ''' </summary>
    Public Function StartDateWrite(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "PS"
            Dim strOption As String = "W"
            Dim strSendData As String = dat
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            m_StartDate.Read = strRecvData.Substring(10, 6).Trim
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public ReadOnly Property TWAtype() As BaseCommunication.StructureCommandResponse4
        Get
            ' Returns m_TWAisAmount, filled by TWAisAmountRead and TWAisAmountWrite.
            Return m_TWAisAmount
        End Get
    End Property
    Public Function TWAisAmountRead() As Integer
        Try
            ' Same reset and ACK rule as the other single-digit reads.
            m_TWAisAmount.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "AK"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_TWAisAmount.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    Public Function TWAisAmountWrite(ByVal typ As Integer) As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "AK"
            Dim strOption As String = "W"
            Dim strSendData As String = CStr(typ)
            Dim strRecvData As String = ""
            Dim intRet As Integer
            i = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
                If intRet <> 0 Then
                    Return intRet
                End If
                ' Echo check and retry limit as in the other single-digit writes.
                If strSendData = strRecvData.Substring(10, strSendData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                i = i + 1
            Loop
            ' Stored from the confirmed echo, first digit only.
            m_TWAisAmount.Read = CInt(strRecvData.Substring(10, 1))
            Return 0
        Catch Exp As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    Public ReadOnly Property AutoWakeUP() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AutoWakeUP
        End Get
    End Property
    Public Function AutoWakeUPRead() As Integer
        Try
            ' Same reset and ACK rule, so a 0 here can mean a stored 0, an ACK reply or a failed
            ' exchange; only the return code tells these apart.
            m_AutoWakeUP.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA        'Change for Compatibility
            Dim strCmd As String = "JW"
            Dim strOption As String = "R"
            Dim strSendData As String = ""
            Dim strRecvData As String = ""
            Dim intRet As Integer
            intRet = MakeCmdStrAndSendCmdStr(strCmd, strOption, strSendData, Chr(CHAR_EOT), strRecvData, 10, "02")
            If intRet <> 0 Then
                Return intRet
            End If
            If strRecvData.Substring(10, 1) <> CommCommand.ACK Then
                m_AutoWakeUP.Read = CInt(strRecvData.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

End Class
