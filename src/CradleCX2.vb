' Drives one SDM-CX2 cradle over a serial port. Every cradle command is built, sent and checked by
' MakeCmdStrAndSendCmdStr, and each Read or Write method sends one two-letter command and copies
' fixed-position fields of the reply into a result object such as m_SerialNumber or m_CradleLED.
' The constructor starts a background thread running Polling, which every InquiryInterval seconds
' confirms the port with ConfirmCommPort and then calls CradleCheck to detect, attach, remove or
' service the docked detector. When m_Polling has been set false, Polling instead carries out the
' one job named by the device's status and then sets m_Polling back to true. Most reads reset
' their result to Nothing or 0 before sending, so a failed read leaves a value that Polling and
' CradleCheck can test.
Option Strict Off

''' <summary>
''' Subclass of BaseCradle. Apart from m_ADValueAdd, the m_ fields and properties such as Device,
''' CradleStatus and LastCommand are declared outside this class; this class supplies the command
''' framing and the polling logic.
''' </summary>
Public Class CradleCX2
    Inherits BaseCradle
    Protected m_ADValueAdd As StructureCommandResponse38

    ''' <summary>
    ''' pt goes to the base constructor and into the log. ReadCradle runs synchronously here, before
    ''' the polling thread is created, so the first identity read finishes before Polling starts.
    ''' </summary>
    Sub New(ByVal pt As String)
        MyBase.new(pt)
        m_Model = "SDM-CX2"
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        ReadCradle()
        m_Cnt += 1
        m_SolenoidCount = 2
        m_Polling = True
        ' IsBackground means this thread does not keep the process alive. Including m_Address in
        ' the name tells one cradle's thread apart from another's.
        m_PollingThread = New System.Threading.Thread(AddressOf Polling)
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & m_Address
        ' Polling sleeps 3 seconds before its first pass, so the first check comes a few seconds
        ' after construction.
        m_PollingThread.Start()
    End Sub
    ''' <summary>
    ''' Sends one request frame through SendCommand and validates the reply, attempting up to
    ''' g_Setting.MaxRetry times; retStr holds the last raw reply. A good reply returns 0, and
    ''' Chr(26) in the first data position returns -5 at once. Otherwise the code of the last
    ''' attempt is returned: -1 timeout, -2 checksum, -3 Chr(21) in the data position, -4 bad
    ''' header, or any other code SendCommand gave.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        Dim adr As String = "00"
        Dim chn As String = "01"
        Dim cmdStr As String
        Dim i As Integer
        Dim Ret As Integer
        Dim ErrStr As String

        ' The frame is STX, address "00", channel "01", the two-letter cmd, a comma, subcmd, a
        ' comma, data and ETX. For cmd "EX", subcmd "R" and empty data this is eleven characters,
        ' with ETX at index 10. In a reply laid out the same way, index 10 is the first data
        ' character.
        cmdStr = Chr(2) & adr & chn & cmd & "," & subcmd & "," & data & Chr(3)
        ' The CalculateSum result covers STX through ETX and is placed before endStr. ChechSum
        ' expects it in the reply as the two characters just before the last one, which fits the
        ' one-character Chr(4) terminator that every caller passes.
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        ' With MaxRetry 3, at most three frames go out. The loop ends early only on 0 or -5.
        For i = 1 To g_Setting.MaxRetry
            ' The attempt number is logged before every retry, not before the first attempt.
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]")
            End If
            retStr = ""
            ' SetPortSignal is true only while SendCommand is running.
            g_MainForm.SetPortSignal = True
            Ret = Me.SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False
            ' -1 is treated as SendCommand's timeout code. It is logged here on each attempt and
            ' again after the final one.
            If Ret = -1 Then
                ErrStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
            End If

            If Ret = 0 Then
                ' Header check: a reply under 10 characters cannot reach the data position. Its
                ' first 8 characters must also equal the request's STX, address, channel, cmd and
                ' first comma, so a reply to a different command becomes -4. Comparing 8
                ' characters assumes a two-letter cmd, as every caller uses.
                If retStr.Length < 10 Then
                    Ret = -4
                ElseIf retStr.Substring(0, 1) <> Chr(2) Then
                    Ret = -4
                ElseIf retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then
                    Ret = -4
                End If
            End If

            If Ret = 0 Then
                ' The checksum is checked only after the header has passed, so a short reply never
                ' reaches ChechSum.
                If Me.ChechSum(retStr) = False Then
                    Ret = -2
                End If
            End If

            If Ret = 0 Then
                ' Index 10 is the first character after "cmd,subcmd,", which assumes a
                ' one-character subcmd. Chr(21) there becomes -3 and Chr(26) becomes -5. Any other
                ' character, Chr(6) included, leaves 0 and is left to the caller to judge.
                If retStr.Substring(10, 1) = Chr(21) Then
                    Ret = -3
                End If
                If retStr.Substring(10, 1) = Chr(26) Then
                    Ret = -5
                End If
            End If
            ' Each retry and each failed attempt is written to both the form list and the debug
            ' log. A first-try success is not logged.
            If i > 1 Or Ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & Ret & " ]")
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & Ret & " ]")
            End If

            ' 0 and -5 leave the loop at once, so a Chr(26) reply is never retried.
            If Ret = 0 Or Ret = -5 Then
                Return Ret
            ElseIf (Ret < 0 AndAlso Ret <> -1) And Ret <> -3 And Ret <> -4 Then
                cmdStr = Chr(2) & adr & chn & cmd & "," & subcmd & "," & Chr(21) & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = Chr(2) & adr & chn & cmd & "," & subcmd & "," & data & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If
        Next
        ' Reached when the loop runs out without a 0 or -5 result. The message names the last
        ' attempt's code, and any code not listed is reported as "COM error".
        ErrStr = "Command " & cmd & " "
        Select Case Ret
            Case -1
                ErrStr &= "Timeout error"
            Case -2
                ErrStr &= "Check sum error"
            Case -3
                ErrStr &= "Response error"
            Case -4
                ErrStr &= "Header error"
            Case Else
                ErrStr &= "COM error"
        End Select
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
        Return Ret
    End Function
    ''' <summary>
    ''' Recomputes the sum over the reply from its first character through its first ETX. InStr is
    ''' 1-based, so its result is the length up to and including ETX. The sum is compared with the
    ''' two characters before the last one. For a 20-character reply with ETX at index 16, indices 0
    ''' to 16 are summed and compared with indices 17 and 18.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim cmdSumOrigin As String
        Dim cmdSumConfirm As String

        cmdSumOrigin = cmdStr.Substring(0, InStr(cmdStr, Chr(3)))
        cmdSumConfirm = cmdStr.Substring(cmdStr.Length - 3, 2)
        If Me.CalculateSum(cmdSumOrigin) = cmdSumConfirm Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends EX R and keeps the data field in m_InstrumentDisplayData, which CradleCheck passes to
    ''' a device's RefreshDisplay. Len - 14 removes the 10 header characters and the final four
    ''' (ETX, two checksum characters and the terminator), so a 20-character reply yields 6
    ''' characters starting at index 10. Nothing resets the field here, so a failure keeps the
    ''' previous value. Exceptions, such as those from a reply too short for Substring, return -9.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            ' Every command method sets m_CommTimeOut to TimeOutA before it sends.
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "EX"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_InstrumentDisplayData = retData.Substring(10, Len(retData) - 14)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes dat (default "01") with EX W and accepts only a reply whose first data character is
    ''' Chr(6). A valid reply without Chr(6) causes a resend, so with MaxRetry 3 up to four frames
    ''' are sent, each with its own inner retries, before -5 is returned. A non-zero frame-layer
    ''' code is returned at once.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "EX"
            subcmd = "W"
            data = dat
            retData = ""

            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                If Chr(6) = retData.Substring(10, 1) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Read gets the whole raw reply, header and checksum included, not just a data field. Because
    ''' Read is cleared first, a failed query leaves it Nothing.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_ElectromagneticValveControl.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BC"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_ElectromagneticValveControl.Read = retData
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends valveOpenFlag with BC W. A reply whose data field starts with the same characters
    ''' counts as confirmation; otherwise the frame is resent as in RefreshDisplay, and -5 is
    ''' returned after MaxRetry + 1 mismatching replies. Write receives the full confirming frame
    ''' and stays Nothing on any failure.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_ElectromagneticValveControl.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BC"
            subcmd = "W"
            data = valveOpenFlag
            retData = ""

            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                ' A reply too short to hold the echoed data makes Substring throw, which ends in
                ' -9.
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop

            m_ElectromagneticValveControl.Write = retData
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '    Calibration.DeviceConnectionConfirm.Read = <readString>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer

        ' RC R returns a 7-character field, trimmed. Polling and CradleCheck compare it with
        ' "NOTUSED" and "BUSY"; any other value is taken as the docked model. Read is reset to
        ' Nothing first, and a failed query leaves Nothing, which compares unequal to both words.
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer

        Try
            m_DeviceConnectionConfirm.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "RC"
            subcmd = "R"
            data = ""

            retData = ""

            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_DeviceConnectionConfirm.Read = retData.Substring(10, 7).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Sends RK R for one LED position. With Option Strict Off, the enum becomes its numeric string
    ''' for data, and the first data character of the reply is converted implicitly into Read. Read
    ''' is set to 0 before sending, so it is 0 after a failed read.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "RK"
            subcmd = "R"
            data = position
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_CradleLED.Read = retData.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' data is the position and the LED state joined by a comma: if position converted to 1 and Led
    ''' to 3, data would be "1,3". Resends and -5 follow the RefreshDisplay pattern, except that
    ''' confirmation is an exact echo of data.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "RK"
            subcmd = "W"
            data = position & "," & Led
            retData = ""
            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop
            ' The part after the comma in the confirmed echo, 3 in that example, becomes Read, so
            ' after a successful write Read holds the state just set.
            m_CradleLED.Read = retData.Substring(10, data.Length).Split(","c)(1)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' BP R: the first data character, trimmed, is converted implicitly into Read. Read is 0 after
    ''' a failure.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BP"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_BalvePompCradle.Read = retData.Substring(10, 1).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other write methods, this one has no echo loop. It makes one call to the frame
    ''' layer and sets Read from the reply's first data character. value becomes its decimal string
    ''' through implicit conversion.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer

        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BP"
            subcmd = "W"
            data = value
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_BalvePompCradle.Read = retData.Substring(10, 1).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The serial number is a fixed 20-character field at index 10. Read is reset to Nothing first,
    ''' so a failed query leaves Nothing, one of the conditions Polling tests before calling
    ''' ReadCradle.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            ' An all-blank field is stored as 20 dashes, so a successful query never leaves Read
            ' Nothing. A non-blank field is stored untrimmed, padding included.
            If retData.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retData.Substring(10, 20)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The reply must echo all of data before the write counts, and Read is then updated from that
    ''' echo. Read is not reset here, so a failed write keeps the old value.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            subcmd = "W"
            ' PadRight only lengthens the value: "AB12" is sent as AB12 followed by 16 spaces,
            ' while a value over 20 characters is sent unchanged.
            data = sno.PadRight(20)
            retData = ""

            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop

            m_SerialNumber.Read = retData.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' VP R: five characters from index 10, trimmed. Read is Nothing after a failure.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "VP"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            m_RomNumber.Read = retData.Substring(10, 5).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Read is reset to Nothing first, so a failed query leaves Nothing, which Polling tests.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "VS"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            ' A reply whose first data character is Chr(6) carries no value and is stored as
            ' "----". Otherwise the four characters at index 10 are stored as they are.
            If retData.Substring(10, 1) <> Chr(6) Then
                m_SUMValue.Read = retData.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' JB R: reads the charge state from index 10 and a four-character field from index 12; index
    ''' 11 is skipped. Neither field is reset before the query.
    ''' </summary>
    Public Overrides Function ChargeStateRead() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "JB"
            subcmd = "R"
            data = ""
            retData = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
            If Ret <> 0 Then
                Return Ret
            End If
            ' The old State is moved to LastState before the new one is stored, so after each
            ' successful read the two can be compared to detect a change.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = retData.Substring(10, 1)
            ' The prefix "&H" is Visual Basic's hexadecimal notation: a field "003C" becomes
            ' "&H003C", which is 60 when converted to a number.
            m_ChargeState.Sec = "&H" & retData.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' JB S with empty data. The echo check compares two empty strings, so the first reply that
    ''' passes the frame checks ends the loop, and the echo loop itself never returns -5.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "JB"
            subcmd = "S"
            data = ""
            retData = ""
            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as ChargeStart with subcmd E, so again the first valid reply ends the loop.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retData As String
        Dim Ret As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "JB"
            subcmd = "E"
            data = ""
            retData = ""
            i = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retData)
                If Ret <> 0 Then
                    Return Ret
                End If
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                ElseIf i > g_Setting.MaxRetry Then
                    Return -5
                Else
                    i += 1
                End If
            Loop
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Runs for the life of the background thread and wakes every 100 ms. While m_Polling is true,
    ''' a check runs whenever tmp has passed. While m_Polling is false and a device is attached, the
    ''' job named by the device's status runs once, and m_Polling is set true again in Finally. An
    ''' exception that escapes the inner handlers ends the loop and with it the thread.
    ''' </summary>
    Friend Sub Polling()
        Dim Ret As Integer
        Dim msg As String
        System.Threading.Thread.Sleep(3000)
        Try
            ' tmp starts at Now, so the first check runs on the first pass after the initial
            ' sleep.
            Dim tmp As DateTime = Now
            Do
                If m_Polling Then
                    If Now >= tmp Then
                        If ConfirmCommPort() Then
                            'scan cradles port
                            If (SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing) OrElse SUMValue.Read Is Nothing Then
                                ' The read methods reset these results to Nothing before they
                                ' query, so if any of the three is still Nothing, ReadCradle runs
                                ' again before the check.
                                ReadCradle()
                            End If
                            CradleCheck()
                        End If
                        ' The next check is scheduled InquiryInterval seconds ahead whether or not
                        ' ConfirmCommPort found the port.
                        tmp = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else
                    If Not Device Is Nothing Then
                        ' Download: both LEDs blink orange while DownloadLogs runs. An LED failure
                        ' is only logged and does not stop the download. An exception puts the
                        ' device back to Standby if it is still attached.
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try
                                g_MainForm.RefreshDeviceList()
                                Ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                                Ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                                Device.DownloadLogs()
                            Catch ex As Exception
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                                If Not Device Is Nothing Then
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            Try
                                ' Only a successful PowerOffWrite removes the device from
                                ' g_Cradles, clears Device and turns both LEDs off. On failure
                                ' only a message is logged, and the device stays attached.
                                Ret = Device.PowerOffWrite()
                                If Ret <> 0 Then
                                    msg = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, msg)
                                Else
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    Device = Nothing
                                    g_MainForm.RefreshDeviceList()

                                    Ret = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                    If Ret <> 0 Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                    End If
                                    Ret = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                    If Ret <> 0 Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                    End If
                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try
                                ' ClearLogs: the LEDs blink orange and the start of the clear is
                                ' logged before DataLogClearExec is sent.
                                Ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                                Ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, msg)
                                ' If the clear command fails, the status becomes Standby, so the
                                ' wait loop below makes only one pass.
                                Ret = Device.DataLogClearExec()
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                                ' Checks once a second until CheckComplete("XC") is True or the
                                ' status is no longer ClearLogs. A detector taken out (RC reads
                                ' NOTUSED), or no completion within one minute, ends it as a
                                ' failed clear.
                                Dim clearWaitTo As Date = Now.AddMinutes(1)
                                Do
                                    ' Once completion is seen, the status becomes Standby, the
                                    ' auto power-off time is set WaitingTimeForAutoPowerOff
                                    ' seconds ahead and the LEDs turn steady orange. The status
                                    ' change is what ends the loop.
                                    If Device.CheckComplete("XC") Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()

                                        Ret = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
                                        If Ret <> 0 Then
                                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, msg)
                                        End If
                                        Ret = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
                                        If Ret <> 0 Then
                                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, msg)
                                        End If
                                    End If
                                    ' This test applies only while the status is still ClearLogs,
                                    ' so it never overrides a completion found in the same pass.
                                    ' Because of OrElse, no RC query is sent once the minute has
                                    ' passed.
                                    If Device.Status = BaseDevice.EnumStatus.ClearLogs AndAlso (Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = 0 AndAlso DeviceConnectionConfirm.Read = "NOTUSED")) Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                    End If
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then
                                        Exit Do
                                    End If
                                    System.Threading.Thread.Sleep(1000)
                                Loop

                            Catch ex As Exception
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                                If Not Device Is Nothing Then
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                            Finally
                                m_Polling = True
                            End Try
                        End If

                        'LastSendTime check
                        If LastSendTime.AddSeconds(58) <= Now Then
                            ' Runs on each 100 ms pass while polling is off and a device was
                            ' attached at the start of the pass. Once LastSendTime is 58 seconds
                            ' old, the idle time and characters 1 to 9 of LastCommand are logged
                            ' and an RC query is sent.
                            g_MainForm.WriteLogList(2, "Idole " & (Now.Subtract(LastSendTime)).ToString & " " & LastCommand.Substring(1, 9))
                            Ret = DeviceConnectionConfirmRead()
                        End If
                    End If
                End If
                ' The 100 ms sleep sets how often m_Polling and the device status are checked. The
                ' check interval itself comes from InquiryInterval.
                System.Threading.Thread.Sleep(100)
            Loop
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' One detection pass, run under SyncLock Me. From the RC reply it decides whether a detector
    ''' is docked, compares the serial read from that detector with the serial of the attached
    ''' device, and then attaches, removes or services the device. Failures are raised as
    ''' vbObjectError + 513 so that they reach the inner Catch. Any EnablePolling check that is
    ''' false ends the pass early, and the Finally still runs.
    ''' </summary>
    Friend Sub CradleCheck()
        Dim currentDevice As BaseDevice = Nothing
        Dim newDevice As BaseDevice = Nothing
        Dim cradle As BaseCradle = Nothing
        Dim beforeSNo As String
        Dim newSNo As String
        Dim newModel As String
        Dim Ret As Integer
        Dim lastStatus As BaseCradle.EnumErrString
        Dim msg As String
        Try
            beforeSNo = ""
            newSNo = ""
            newModel = ""

            ' The lock is held for the whole pass, including the log-clear wait of up to one
            ' minute, so any other code locking this instance waits that long.
            SyncLock Me
                Try
                    If Not Me.Device Is Nothing Then
                        currentDevice = Me.Device
                        beforeSNo = currentDevice.SerialNo
                        ' During a download the detector is not queried with RC. The device's own
                        ' model is used, so the pass goes straight to reading the serial number.
                        If currentDevice.Status = BaseDevice.EnumStatus.Download Then
                            newModel = currentDevice.Model

                        Else
                            newModel = ""
                        End If
                    Else
                        currentDevice = Nothing
                        beforeSNo = ""
                        newModel = ""
                    End If

                    lastStatus = Me.CradleErrString
                    ' The error text is reset at the start of every pass, so a DuplicateSerialNo
                    ' from an earlier pass is cleared unless this pass sets it again.
                    Me.CradleErrString = BaseCradle.EnumErrString.Standby

                    If Me.EnablePolling = False Then
                        Exit Sub
                    End If
                    If newModel = "" Then
                        Ret = Me.DeviceConnectionConfirmRead
                        If Ret <> 0 Then
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                            ' Err.Raise jumps to the inner Catch, which logs the error and may
                            ' count it toward STS_ERROR.
                            Err.Raise(vbObjectError + 513, , msg)
                        End If
                        newModel = Me.DeviceConnectionConfirm.Read
                    End If

                    ' "NOTUSED" and "BUSY" both take the Else branch below, which treats the
                    ' cradle as holding no detector.
                    If newModel <> "NOTUSED" And newModel <> "BUSY" Then
                        If Me.EnablePolling = False Then
                            Exit Sub
                        End If
                        ' A new CX2 is built on every pass to read the detector's serial through
                        ' this cradle. ID -1 marks it as not yet registered, and both catch blocks
                        ' call RemoveDeviceByID(-1) if it is still held.
                        newDevice = New CX2
                        newDevice.Cradle = Me
                        newDevice.ID = -1
                        newDevice.datetimeTmp = Now
                        Ret = newDevice.SerialNumberRead
                        If Ret <> 0 Then
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                            Err.Raise(vbObjectError + 513, , msg)
                        End If


                        ' Only another cradle on a different port that already holds this serial
                        ' counts as a duplicate; a match on this same port is accepted. A
                        ' duplicate clears Device and ends the pass through Err.Raise.
                        cradle = g_Cradles.cradleByDeviceSerialNo(newDevice.SerialNumber.Read)
                        If (cradle Is Nothing) OrElse cradle.PortName = Me.PortName Then
                            newDevice.SerialNo = newDevice.SerialNumber.Read
                            newSNo = newDevice.SerialNumber.Read
                        Else
                            'duplicate serial no error
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(newDevice.SerialNumber.Read), "", "")
                            g_MainForm.WriteLogList(1, msg)
                            newDevice = Nothing
                            Me.Device = newDevice
                            cradle = Nothing

                            Me.CradleErrString = BaseCradle.EnumErrString.DuplicateSerialNo

                            g_MainForm.RefreshDeviceList()
                            Err.Raise(vbObjectError + 513, , msg)
                        End If
                        If Me.EnablePolling = False Then
                            Exit Sub
                        End If

                        ' Three cases by serial. On first appearance, newDevice is attached, given
                        ' the display data and prepared. If the serial differs, only Delete_object
                        ' is called for the old one, and nothing is attached in this pass. If the
                        ' serial is the same, newDevice is dropped and the existing device is
                        ' serviced.
                        If beforeSNo = "" And newSNo <> "" Then
                            'add new device
                            Me.Device = newDevice
                            Ret = Me.InstrumentDisplayRead
                            If Ret = 0 Then
                                newDevice.RefreshDisplay(Me.m_InstrumentDisplayData)
                            End If
                            newDevice.Prepare_read()

                        ElseIf beforeSNo <> "" And newSNo <> "" And newSNo <> beforeSNo Then
                            'remove and add device
                            Me.Delete_object(beforeSNo)

                        ElseIf beforeSNo <> "" And newSNo <> "" And newSNo = beforeSNo Then
                            'auto check
                            newDevice = Nothing
                            ' The download work runs only while m_Polling is true and the attached
                            ' device is in Download status. Any other status gets the battery and
                            ' power-off checks instead.
                            If m_Polling = True And currentDevice.Status = BaseDevice.EnumStatus.Download Then
                                Dim yz As TimeSpan

                                yz = Now.Subtract(currentDevice.datetimeTmp)
                                ' The elapsed time since datetimeTmp is logged as minutes:seconds,
                                ' so 125 seconds gives "02:05".
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & currentDevice.SerialNo & ") " & Format(Int(yz.TotalMinutes), "00") & ":" & Format(yz.Seconds, "00"))

                                Ret = currentDevice.BalvePompWrite(0)
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                                    Err.Raise(vbObjectError + 513, , msg)
                                End If

                                Ret = Me.InstrumentDisplayRead
                                If Ret = 0 Then
                                    currentDevice.RefreshDisplay(Me.m_InstrumentDisplayData)
                                End If

                                'upload log data and delete 
                                Ret = currentDevice.getAllParameter()
                                If Ret <> 0 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), beforeSNo, "", "")
                                    Err.Raise(vbObjectError + 513, , msg)
                                Else
                                    ' Logs are cleared only when the device reports Downloaded and
                                    ' ClearLogAfterStored is set. The status is ClearLogs while
                                    ' the clear runs.
                                    If currentDevice.Downloaded = True And g_Setting.ClearLogAfterStored = True Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), newSNo, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                        currentDevice.Status = BaseDevice.EnumStatus.ClearLogs
                                        Ret = currentDevice.DataLogClearExec()
                                        If Ret <> 0 Then
                                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), currentDevice.SerialNo, "", "")
                                            g_MainForm.WriteLogList(1, msg)
                                        Else
                                            ' Checks once a second, for at most one minute, until
                                            ' CheckComplete("XC") reports completion or RC reads
                                            ' NOTUSED because the detector was taken out.
                                            Dim clearWaitTo As Date = Now.AddMinutes(1)
                                            Do
                                                If currentDevice.CheckComplete("XC") Then
                                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), currentDevice.SerialNo, "", "")
                                                    g_MainForm.WriteLogList(1, msg)
                                                    Exit Do
                                                End If
                                                If Now > clearWaitTo OrElse (Me.DeviceConnectionConfirmRead() = 0 AndAlso Me.DeviceConnectionConfirm.Read = "NOTUSED") Then
                                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), currentDevice.SerialNo, "", "")
                                                    g_MainForm.WriteLogList(1, msg)
                                                    Exit Do
                                                End If
                                                System.Threading.Thread.Sleep(1000)
                                            Loop
                                            ' Whether completion, the one-minute limit or the
                                            ' removal of the detector ended the wait, the status
                                            ' returns to Standby.
                                            currentDevice.Status = BaseDevice.EnumStatus.Standby
                                        End If
                                    End If
                                    ' AutoCheck runs after every successful getAllParameter,
                                    ' whether or not logs were cleared.
                                    Me.AutoCheck(currentDevice)
                                End If
                                ' STS_FAILURE is kept; any other status becomes STS_NORMAL after a
                                ' serviced download, and the error count is reset.
                                If Me.CradleStatus <> BaseCradle.EnumStatus.STS_FAILURE Then
                                    Me.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                                End If
                                Me.CradleErrorCount = 0
                                g_MainForm.RefreshDeviceList()

                            Else
                                ' Outside a download, the attached device gets a battery check and
                                ' then an auto power-off check, with EnablePolling tested before
                                ' and after each.
                                If Me.EnablePolling = False Then
                                    Exit Sub
                                End If
                                'check battery status
                                Me.BatteryCheck(currentDevice)
                                If Me.EnablePolling = False Then
                                    Exit Sub
                                End If
                                Me.AutoPowerOff(currentDevice)
                                If Me.EnablePolling = False Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        ' With no usable detector, an attached device is deleted, and the cradle
                        ' is reset to STS_NORMAL with a zero error count.
                        If beforeSNo <> "" Then
                            'remove device
                            Me.Delete_object(beforeSNo)
                            Me.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                            Me.CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()
                        Else
                            g_MainForm.WriteLogList(2, "Cradle " & Me.m_CommPort & " Not Used")
                        End If

                        ' Both LEDs are switched off only when both positions read 2. A failed
                        ' read leaves Read at 0, so it never triggers the writes, and the write
                        ' results are not checked.
                        Ret = Me.CradleLEDRead(EnumLEDPosition.BUMP)
                        If Me.CradleLED.Read = 2 Then
                            Ret = Me.CradleLEDRead(EnumLEDPosition.CAL)
                            If Me.CradleLED.Read = 2 Then
                                Ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                Ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                            End If
                        End If
                    End If
                    ' A cradle in STS_ERROR that completes a pass without an exception goes back
                    ' to STS_NORMAL. A pass ended by Exit Sub does not reach this step.
                    If Me.CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                        Me.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                        Me.CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleCX2")
                    End If

                Catch ex As System.Threading.ThreadAbortException
                    ' On a thread abort, only the unregistered ID -1 device is dropped; the error
                    ' count is unchanged. The runtime raises the abort again at the end of this
                    ' Catch.
                    If Not newDevice Is Nothing Then
                        g_Cradles.RemoveDeviceByID(-1)
                        newDevice = Nothing
                    End If

                Catch ex As Exception
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                    If Not newDevice Is Nothing Then
                        g_Cradles.RemoveDeviceByID(-1)
                        newDevice = Nothing
                    End If
                    If Me.EnablePolling = False Then Exit Sub
                    ' LastCommand is saved and restored around the RC query, so it still names the
                    ' command that failed.
                    Dim lastCmd As String = LastCommand
                    Ret = Me.DeviceConnectionConfirmRead
                    newModel = Me.DeviceConnectionConfirm.Read
                    LastCommand = lastCmd
                    ' A detector that still answers with a model counts as an error. "NOTUSED" or
                    ' "BUSY" means no detector is there, so the failure is not counted and the
                    ' device returns to Standby. A failed RC query leaves Read Nothing, which
                    ' compares unequal to both words and is therefore counted.
                    If newModel <> "NOTUSED" And newModel <> "BUSY" Then
                        Me.CradleErrorCount += 1
                    Else
                        If Not currentDevice Is Nothing Then
                            currentDevice.Status = BaseDevice.EnumStatus.Standby
                        End If
                        If Not newDevice Is Nothing Then
                            newDevice.Status = BaseDevice.EnumStatus.Standby
                        End If
                    End If
                Finally
                    ' Finally runs on every exit, Exit Sub included. The count is capped at
                    ' TimeOutB + 1: with TimeOutB 3, the fourth counted failure sets STS_ERROR,
                    ' the count stays at 4, and the message repeats on each later pass while it
                    ' stays there.
                    If Me.CradleErrorCount > g_Setting.TimeOutB Then
                        Me.CradleErrorCount = g_Setting.TimeOutB + 1
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                        g_MainForm.WriteLogList(1, msg)
                        Me.CradleStatus = BaseCradle.EnumStatus.STS_ERROR
                        g_MainForm.RefreshDeviceList()
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleCX2")
                    End If
                End Try
            End SyncLock
        Catch ex As System.Threading.ThreadAbortException

        Catch ex As Exception
            ' Exceptions thrown outside the inner Try, including any from its Catch or Finally
            ' blocks, are logged here with a general message. Polling calls this method again on
            ' its next check.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a USB device found through WMI's Win32_USBControllerDevice
    ''' associations matches the marker and has a PortName value in its registry Device Parameters
    ''' key equal to m_CommPort. Errors are logged and give False, and Polling then skips
    ''' CradleCheck until the next interval.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim searchPort As System.Management.ManagementObjectSearcher
        Dim deviceID As String
        Dim dependent As String
        Dim msg As String
        Dim confirmed As Boolean = False
        Dim searchKey As String = ""

        Try
            Dim m As System.Management.ManagementObject
            Dim CX2 As Integer
            Dim key As Microsoft.Win32.RegistryKey
            Dim valueNames() As String
            Dim idx As Integer
            Dim regPortName As String
            Try
                searchPort = New System.Management.ManagementObjectSearcher("root\CIMV2", _
                "SELECT * FROM Win32_USBControllerDevice")
                Using searchPort
                Using results As System.Management.ManagementObjectCollection = searchPort.Get()
                For Each m In results
                    ' Dependent holds a WMI object path. The device ID is taken from the text
                    ' after the marker.
                    dependent = CStr(m.Item("Dependent")).ToUpper
                    CX2 = InStr(dependent, "\dummyCX2\", CompareMethod.Binary)
                    If CX2 <> 0 Then
                        ' Mid is 1-based, so the ID starts one character past the end of the
                        ' marker: with the marker at position 40 and 10 characters long, the ID
                        ' starts at position 51. The next line drops the final character.
                        deviceID = Mid(dependent, CX2 + Len("\dummyCX2\") + 1)
                        deviceID = Mid(deviceID, 1, Len(deviceID) - 1)
                        searchKey = "SYSTEM\CurrentControlSet\Enum\USB" _
                             & "\\dummyCX2" & "\\" & deviceID & "\Device Parameters"
                        ' OpenSubKey opens the key read-only and returns Nothing when the key is
                        ' absent, so that device is skipped.
                        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(searchKey)
                        If Not key Is Nothing Then
                            valueNames = key.GetValueNames()
                            ' Every value name is checked, and the scan goes on after a match;
                            ' confirmed stays True once set.
                            For idx = 0 To valueNames.GetUpperBound(0)
                                If valueNames(idx) = "PortName" Then
                                    regPortName = CStr(key.GetValue(valueNames(idx)))
                                    If m_CommPort = regPortName Then
                                        confirmed = True
                                    End If
                                End If
                            Next
                            key.Close()
                        End If
                    End If

                Next
                End Using
                End Using
            Catch ex As UnauthorizedAccessException
                ' Access errors while reading the registry or WMI are only logged. confirmed keeps
                ' whatever value it had reached.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")

            Catch ex As System.Management.ManagementException
                ' A WMI failure is also shown to the user through the general message, unlike the
                ' other errors, which are only logged.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                msg = g_ClsAppMessage.GetMessage("Message000")
                g_MainForm.WriteLogList(1, msg)

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)

            End Try
            ' A port that was not found is logged only in debug mode.
            If Not confirmed Then
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "★Cradle " & m_Address & " Not found ???")
            End If
            Return confirmed
        Finally

        End Try

    End Function
End Class
