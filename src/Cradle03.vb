''' <summary>
''' Drives one SDM-03 cradle over a serial port using a framed ASCII protocol, and tracks the
''' detector docked in it. Every command goes through MakeCmdStrAndSendCmdStr, which frames,
''' checksums, retries and validates each exchange. The public Read and Write methods take payload
''' characters from offset 10 of the reply and store them in shared fields such as m_SerialNumber,
''' m_CradleLED and m_ChargeState. The constructor starts a background thread running Polling. While
''' m_Polling is set, Polling calls ConfirmCommPort and then CradleCheck at each InquiryInterval,
''' and CradleCheck handles insertion, removal, duplicate serials and finished downloads, escalating
''' repeated failures to STS_ERROR. When m_Polling is cleared, Polling instead does the download,
''' power-off or log-clear work that Device.Status asks for, then sets m_Polling again.
''' </summary>
Public Class Cradle03
	Inherits DockingE2.BaseCradle

	''' <summary>
	''' Connects to port pt, reads the cradle's identity through ReadCradle, then starts polling.
	''' The thread is started last, so every field set above, including m_Address used in the
	''' thread's name, is in place before Polling runs.
	''' </summary>
	Public Sub New(ByVal pt As String)
		MyBase.New(pt)
        ' SDM-03 is the default model until DeviceConnectionConfirmRead finds GP, EC or OX in the
        ' slot's connection string; the GoOff path in Polling resets it here again.
        m_Model = "SDM-03"
        g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        ReadCradle()
        m_Cnt += 1
        m_SolenoidCount = 1
        ' With m_Polling True, Polling takes the periodic-check path. Clearing it switches Polling
        ' to the work selected by Device.Status.
        m_Polling = True
        m_PollingThread = New System.Threading.Thread(AddressOf Me.Polling)
        ' A background thread does not keep the process alive once the application's foreground
        ' threads have ended.
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & m_Address
        m_PollingThread.Start()
    End Sub
	''' <summary>
	''' Frames one command, sends it and validates the reply, making up to g_Setting.MaxRetry
	''' attempts. It returns 0 for a good reply and returns -5 at once when the payload starts with
	''' Chr(26). After the last failed attempt it returns that attempt's code: -1 timeout, -2
	''' checksum, -3 NAK reply, -4 bad header, or any other SendCommand code. retStr holds the raw
	''' reply of the last attempt, which the callers parse from index 10.
	''' </summary>
	Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        Dim cnt As Integer
        Dim cmdStr As String
        Dim ret As Integer
        Dim errStr As String
        Dim CM As String = "00"
        Dim RID As String = "01"
        ' Frame layout by index: 0 STX, 1-2 CM, 3-4 RID, 5-6 cmd, 7 comma, 8 subcmd, 9 comma, data
        ' from 10, then ETX. Example: cmd "RC", subcmd "R" and empty data give STX "0001RC,R,"
        ' ETX, which is why every reply parser in this class reads its payload from index 10.
        cmdStr = Chr(2) & CM & RID & cmd & "," & subcmd & "," & data & Chr(3)
        ' The two checksum characters that CalculateSum computes over everything up to and
        ' including ETX are appended, followed by endStr. ChechSum expects the same trailer of
        ' ETX, two sum characters and one terminator character.
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        For cnt = 1 To g_Setting.MaxRetry
            If cnt > 1 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") ]")
            End If
            ' Cleared on every attempt, so a reply left over from an earlier failed attempt is
            ' never validated.
            retStr = ""
            ' The port signal is raised only while SendCommand runs, and it is lowered again
            ' before the reply is checked.
            g_MainForm.SetPortSignal = True
            ret = SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False
            If ret = -1 Then
                errStr = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errStr)
            End If
            If ret = 0 Then
                ' Header checks: the reply must have at least 10 characters, must start with STX,
                ' and its first 8 characters (STX, CM, RID, command, first comma) must equal the
                ' request's. A reply to a different command therefore fails with -4. The
                ' subcommand at index 8 is not compared.
                If retStr.Length < 10 Then
                    ret = -4
                ElseIf Not retStr.Substring(0, 1) = Chr(2) Then
                    ret = -4
                ElseIf Not retStr.Substring(0, 8) = cmdStr.Substring(0, 8) Then
                    ret = -4
                End If
            End If
            If ret = 0 Then
                ' This runs only once the header checks have passed, so the checksum is computed
                ' only on a reply that is framed like the request.
                If ChechSum(retStr) = False Then
                    ret = -2
                End If
            End If
            If ret = 0 Then
                ' Index 10 is the first payload character. NAK (Chr(21)) gives -3, and Chr(26)
                ' gives -5, which the check below returns at once without another attempt.
                If retStr.Substring(10, 1) = Chr(21) Then ret = -3
                If retStr.Substring(10, 1) = Chr(26) Then ret = -5
            End If
            ' A first attempt that succeeds is not logged. Any retry, and any failure, is written
            ' both to the on-screen list and to the application log.
            If cnt > 1 Or Not ret = 0 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") -> " & ret & " ]")
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") -> " & ret & " ]")
            End If
            If ret = 0 Or ret = -5 Then
                Return ret
            End If
            ' After a checksum error (-2), or any other negative SendCommand code except -1, the
            ' next attempt sends NAK in place of the data. After a timeout, a NAK reply, a header
            ' error or a non-negative code, it resends the original data. cmdStr is rebuilt on
            ' both paths, so a NAK frame is used for one attempt only and never carries over to an
            ' attempt after a different error.
            If (ret < 0 AndAlso ret <> -1) And ret <> -3 And ret <> -4 Then
                cmdStr = Chr(2) & CM & RID & cmd & "," & subcmd & "," & Chr(21) & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = Chr(2) & CM & RID & cmd & "," & subcmd & "," & data & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If
        Next
        ' Reached only after every attempt has failed. The text matches the last code, and any
        ' code not listed is reported as a COM error.
        errStr = "Command " & cmd & " "
        Select Case ret
            Case -1
                errStr &= "Timeout error"
            Case -2
                errStr &= "Check sum error"
            Case -3
                errStr &= "Response error"
            Case -4
                errStr &= "Header error"
            Case Else
                errStr &= "COM error"
        End Select
        g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errStr)
        Return ret
    End Function
	''' <summary>
	''' Recomputes the checksum over the reply up to and including its first ETX. InStr is 1-based,
	''' so Substring(0, InStr) includes the ETX. The result is compared with the two characters just
	''' before the final terminator. Example: a 20-character reply with ETX at index 16 sums indices
	''' 0-16 and compares the result with indices 17-18.
	''' </summary>
	Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim triStr As String
        Dim sum As String
        triStr = cmdStr.Substring(0, InStr(cmdStr, Chr(3)))
        sum = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(triStr) = sum Then
            Return True
        Else
            Return False
        End If
    End Function
	''' <summary>
	''' Reads the instrument display contents with EX,R into m_InstrumentDisplayData, which
	''' CradleCheck passes to the device's RefreshDisplay. Like the other command methods here, it
	''' sets m_CommTimeOut before sending and turns any exception into -9.
	''' </summary>
	Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "EX"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            ' Drops the 10-character header and the 4-character trailer (ETX, two sum characters,
            ' EOT). A 30-character reply yields the 16 payload characters at indices 10-25.
            m_InstrumentDisplayData = retstr.Substring(10, Len(retstr) - 14)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Writes dat with EX,W and repeats the whole exchange until the first payload character is ACK
	''' (Chr(6)). Each exchange also has its own inner retries in MakeCmdStrAndSendCmdStr, and any
	''' error code from an exchange is returned at once.
	''' </summary>
	Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "EX"
            subcmd = "W"
            data = dat
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If Chr(6) = retstr.Substring(10, 1) Then Exit Do
                ' Example: with MaxRetry 3 the loop makes at most 4 exchanges. When the fourth
                ' reply lacks ACK, cnt is 4, and 4 > 3 returns -5.
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            ' Read is cleared first, so after a failure or exception it holds Nothing rather than
            ' the previous value.
            m_ElectromagneticValveControl.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "BC"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            ' The whole raw reply is stored here, header and trailer included, not only the
            ' payload.
            m_ElectromagneticValveControl.Read = retstr
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Sends valveOpenFlag with BC,W and repeats the exchange until the reply payload echoes the
	''' flag exactly. It returns -5 after MaxRetry + 1 mismatched echoes, and the raw reply of the
	''' matching exchange is stored in Write.
	''' </summary>
	Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_ElectromagneticValveControl.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "BC"
            subcmd = "W"
            data = valveOpenFlag
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If data = retstr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop
            m_ElectromagneticValveControl.Write = retstr
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Reads the slot's connection string with RC,R and sets m_Model from it. CradleCheck and
	''' Polling compare the stored Read with "NOTUSED" and "BUSY" to tell an empty or busy slot from
	''' a docked detector.
	''' </summary>
	Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "RC"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            ' A reply longer than 21 characters carries a 12-character field at indices 10-21.
            ' That field is searched for GP, EC and OX in that order, and m_Model is left
            ' unchanged if none is found. A shorter reply carries a 7-character field and resets
            ' the model to SDM-03.
            If retstr.Length > 21 Then
                m_DeviceConnectionConfirm.Read = retstr.Substring(10, 12).Trim
                If InStr(m_DeviceConnectionConfirm.Read, "GP") <> 0 Then
                    m_Model = "GP-03"
                ElseIf InStr(m_DeviceConnectionConfirm.Read, "EC") <> 0 Then
                    m_Model = "EC-03"
                ElseIf InStr(m_DeviceConnectionConfirm.Read, "OX") <> 0 Then
                    m_Model = "OX-03"
                End If
            Else
                m_DeviceConnectionConfirm.Read = retstr.Substring(10, 7).Trim
                m_Model = "SDM-03"

            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
	''' <summary>
	''' Reads the LED state at one position with RK,R. The state is the first payload character,
	''' which CradleCheck compares with 2.
	''' </summary>
	Public Overrides Function CradleLEDRead(ByVal position As DockingE2.BaseCradle.EnumLEDPosition) As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_CradleLED.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "RK"
            subcmd = "R"
            data = position
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            m_CradleLED.Read = retstr.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Sets one LED with RK,W. The data is the position and LED enum values joined by a comma, and
	''' the reply must echo it exactly. Example: values 1 and 3 give data "1,3"; the echoed "1,3" is
	''' split at the comma, so m_CradleLED.Read becomes "3".
	''' </summary>
	Public Overrides Function CradleLEDWrite(ByVal Led As DockingE2.BaseCradle.EnumLED, ByVal position As DockingE2.BaseCradle.EnumLEDPosition) As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_CradleLED.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "RK"
            subcmd = "W"
            data = position & "," & Led
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If data = retstr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop
            ' Only the LED value after the comma is kept, so Read has the same one-value shape
            ' that CradleLEDRead stores.
            m_CradleLED.Read = retstr.Substring(10, data.Length).Split(","c)(1)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the BP state as the trimmed first payload character, after clearing the previous
    ''' value.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_BalvePompCradle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "BP"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            m_BalvePompCradle.Read = retstr.Substring(10, 1).Trim()
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes value with BP,W in a single exchange. Unlike the other writes it has no echo loop,
    ''' and it stores the reply's first payload character in m_BalvePompCradle.Read.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_BalvePompCradle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "BP"
            subcmd = "W"
            ' The Integer is converted implicitly to its decimal text, so 0 is sent as "0".
            data = value
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            m_BalvePompCradle.Read = retstr.Substring(10, 1).Trim()
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the 20-character serial field with IN,R. Polling calls ReadCradle again while Read is
    ''' Nothing, and an all-blank field is stored as twenty dashes, so a successful read always
    ''' leaves a value.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "IN"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            If Not retstr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = retstr.Substring(10, 20)
            Else
                m_SerialNumber.Read = "--------------------"
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "IN"
            subcmd = "W"
            ' Padding to 20 characters fills the fixed field, so the echo check below compares all
            ' 20 characters.
            data = sno.PadRight(20)
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If data = retstr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop
            ' The stored value comes from the echo and keeps the padding spaces. CradleCheck and
            ' Polling apply Trim where they show it.
            m_SerialNumber.Read = retstr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Reads the ROM number as the first five payload characters, trimmed.
	''' </summary>
	Public Overrides Function RomNumberRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "VP"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            m_RomNumber.Read = retstr.Substring(10, 5).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' ACK as the first payload character means the cradle returned no sum value. It is stored as
	''' four dashes; otherwise the first four payload characters are kept.
	''' </summary>
	Public Overrides Function SUMValueRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "VS"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            If Not retstr.Substring(10, 1) = Chr(6) Then
                m_SUMValue.Read = retstr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Reads the charge state with JB,R. CradleCheck moves the device to Charge when State reads as
	''' 2.
	''' </summary>
	Public Overrides Function ChargeStateRead() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "JB"
            subcmd = "R"
            data = ""
            retstr = ""
            ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
            If Not ret = 0 Then Return ret
            ' LastState receives the previous State before it is overwritten, so the two can be
            ' compared after each read.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = retstr.Substring(10, 1)
            ' Sec takes indices 12-15, skipping the separator at 11, with an &H prefix, which is
            ' Visual Basic's hexadecimal notation.
            m_ChargeState.Sec = "&H" & retstr.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Sends JB,S. Because data is empty, the echo check compares two empty strings and passes, so
	''' the loop ends after the first successful exchange, and any error code is returned unchanged.
	''' </summary>
	Public Overrides Function ChargeStart() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "JB"
            subcmd = "S"
            data = ""
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If data = retstr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Sends JB,E and works like ChargeStart: one successful exchange ends the loop.
	''' </summary>
	Public Overrides Function ChargeStop() As Integer
        Dim cm, subcmd, data, retstr As String
        Dim ret As Integer
        Dim cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cm = "JB"
            subcmd = "E"
            data = ""
            retstr = ""
            cnt = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cm, subcmd, data, Chr(4), retstr)
                If Not ret = 0 Then Return ret
                If data = retstr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt += 1
            Loop
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
	''' <summary>
	''' Loop run by the polling thread, with a 100 ms sleep on each pass. An exception that escapes
	''' the inner handlers leaves the loop, is logged and ends the thread, so no further polling
	''' happens for this cradle.
	''' </summary>
	Friend Sub Polling()
        Threading.Thread.Sleep(3000)
        Try
            Dim currentTime As Date = Now
            Dim strTmp As String
            Dim ret As Integer
            Do
                If m_Polling Then
                    ' currentTime is the next due time. After each check it is set InquiryInterval
                    ' seconds ahead of the time the check finished, so a slow CradleCheck delays
                    ' the next check instead of causing several to run back to back.
                    If Now >= currentTime Then
                        ' CradleCheck runs only when ConfirmCommPort finds this port. The due time
                        ' advances either way.
                        If ConfirmCommPort() Then
                            ' The cradle's identity is read again whenever any of the serial, ROM
                            ' or sum values is still missing.
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then
                                ReadCradle()
                            End If
                            CradleCheck()
                        End If
                        currentTime = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else
                    ' With m_Polling cleared, the branch chosen by Device.Status does the
                    ' requested work. Each branch sets m_Polling back to True in its Finally, so
                    ' the next pass returns to periodic checks even after an exception.
                    If Not Device Is Nothing Then
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try
                                g_MainForm.RefreshDeviceList()
                                ' Both LEDs blink orange before DownloadLogs. A failed LED write
                                ' is logged with message 573 and the download goes ahead.
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If Not ret = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If Not ret = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If
                                ' Exceptions in this branch are written to the application log.
                                Device.DownloadLogs()
                            Catch ex As Exception
                                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            Try
                                ' Only a successful power-off removes the device, resets the
                                ' model, refreshes the list and switches both LEDs off. On
                                ' failure, message 061 is logged and the device stays listed.
                                ret = Device.PowerOffWrite
                                If Not ret = 0 Then
                                    strTmp = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, strTmp)
                                Else
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    m_Model = "SDM-03"
                                    Debug.Print("Device = " & (Device Is Nothing))
                                    g_MainForm.RefreshDeviceList()
                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                    If Not ret = 0 Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                    End If
                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                    If Not ret = 0 Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                    End If
                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try
                                ' Both LEDs blink orange while the clear runs, and a failed LED
                                ' write is only logged.
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If Not ret = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If Not ret = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If
                                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, strTmp)
                                ' If starting the clear fails, Status becomes Standby. The wait
                                ' loop then ends after its first pass, although CheckComplete is
                                ' still called once.
                                ret = Device.DataLogClearExec()
                                If Not ret = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                                ' This loop checks once a second and ends only when Device.Status
                                ' is no longer ClearLogs. A detector taken out (RC reads NOTUSED),
                                ' or no completion within one minute, ends it as a failed clear.
                                Dim clearWaitTo As Date = Now.AddMinutes(1)
                                Do
                                    ' On completion, the auto power-off deadline is restarted from
                                    ' now, the device goes to Standby and both LEDs turn solid
                                    ' orange.
                                    If Device.CheckComplete("XC") Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                        If Not ret = 0 Then
                                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strTmp)
                                        End If
                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                        If Not ret = 0 Then
                                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strTmp)
                                        End If
                                    End If
                                    ' Status is checked again because a completion in this pass
                                    ' has already left ClearLogs. When the deadline has passed,
                                    ' OrElse skips the RC read.
                                    If Device.Status = BaseDevice.EnumStatus.ClearLogs AndAlso (Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = 0 AndAlso DeviceConnectionConfirm.Read = "NOTUSED")) Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                    End If
                                    If Not Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                                        Exit Do
                                    End If
                                    Threading.Thread.Sleep(1000)
                                Loop
                            Catch ex As Exception
                                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                ' On any exception the clear is reported as failed with message
                                ' 578, and the device is returned to Standby.
                                If Not Device Is Nothing Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                            Finally
                                m_Polling = True
                            End Try
                        End If
                        ' When no command has been sent for 58 seconds or more, the idle time and
                        ' characters 1-9 of LastCommand are logged and an RC read is issued.
                        If LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                            ret = DeviceConnectionConfirmRead()
                        End If
                    End If
                End If
                System.Threading.Thread.Sleep(100) ' added for slow down Polling and allow cradle answer between real command and polling command.
            Loop
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
	''' <summary>
	''' One periodic check of the slot. It reads the connection state and probes the docked
	''' detector's serial with a temporary Series03 whose ID is -1. It then adopts a new detector,
	''' drops a replaced or removed one, finishes a completed download, or runs battery and auto
	''' power-off checks on a known one. Failures are raised with Err.Raise to leave the inner Try;
	''' the handler counts them, and the Finally switches the cradle to STS_ERROR once the count
	''' exceeds g_Setting.TimeOutB.
	''' </summary>
	Friend Sub CradleCheck()
        Dim errStr, strTmp As String
        Dim ret As Integer
        Dim dev3 As BaseDevice
        Dim currentdev As BaseDevice
        Dim cradle3 As BaseCradle
        Dim SnoSub, currentdevSno As String
        Dim DeviceConnectionConfirmTmp As String
        Dim errcount As Short
        Dim cradleErrStringTmp As BaseCradle.EnumErrString
        Try
            currentdev = Nothing
            dev3 = Nothing
            cradle3 = Nothing
            currentdevSno = ""
            SnoSub = ""
            DeviceConnectionConfirmTmp = ""
            errcount = 0
            Try
                ' The current device and its serial are captured once, and every comparison below
                ' uses this snapshot rather than the live Device property.
                If Not Device Is Nothing Then
                    currentdev = Device
                    currentdevSno = currentdev.SerialNo
                    ' During a download the RC read is skipped and the device's Model is used as
                    ' the connection value. Unless Model is NOTUSED or BUSY, the check goes
                    ' straight to the serial probe.
                    If currentdev.Status = BaseDevice.EnumStatus.Download Then DeviceConnectionConfirmTmp = currentdev.Model Else DeviceConnectionConfirmTmp = ""
                Else
                    currentdev = Nothing
                    currentdevSno = ""
                    DeviceConnectionConfirmTmp = ""
                End If
                cradleErrStringTmp = CradleErrString
                ' CradleErrString is reset to Standby at the start of each check. Within this
                ' method, only the duplicate-serial path sets it to anything else.
                CradleErrString = BaseCradle.EnumErrString.Standby
                ' EnablePolling is checked between the longer steps. Exit Try skips the remaining
                ' work but still runs the Finally below.
                If Not EnablePolling Then
                    Exit Try
                End If
                If DeviceConnectionConfirmTmp = "" Then
                    ret = DeviceConnectionConfirmRead()
                    If Not ret = 0 Then
                        'Raise error to exit try block
                        errStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        Err.Raise(vbObjectError + 513, , errStr)
                    End If
                    DeviceConnectionConfirmTmp = DeviceConnectionConfirm.Read
                End If
                If Not DeviceConnectionConfirmTmp = "NOTUSED" And Not DeviceConnectionConfirmTmp = "BUSY" Then
                    If Not EnablePolling Then
                        Exit Try
                    End If
                    ' The probe reads the serial of whatever detector is docked. ID -1 is what the
                    ' exception handlers use to remove it again.
                    dev3 = New Series03
                    dev3.Cradle = Me
                    dev3.ID = -1
                    dev3.datetimeTmp = Now
                    ret = dev3.SerialNumberRead()
                    If Not ret = 0 Then
                        'Raise error to exit try block
                        errStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                        Err.Raise(vbObjectError + 513, , errStr)
                    End If
                    ' The serial is accepted when no cradle reports it, or when the cradle that
                    ' does is this port. A match on another port clears Device, flags
                    ' DuplicateSerialNo and raises, which the handler below treats like any other
                    ' raised error.
                    cradle3 = g_Cradles.cradleByDeviceSerialNo(dev3.SerialNumber.Read)
                    If Not (cradle3 Is Nothing OrElse cradle3.PortName = PortName) Then
                        errStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(dev3.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(1, errStr)
                        dev3 = Nothing
                        Device = dev3
                        cradle3 = Nothing
                        CradleErrString = BaseCradle.EnumErrString.DuplicateSerialNo
                        g_MainForm.RefreshDeviceList()
                        Err.Raise(vbObjectError + 513, , errStr)
                    Else
                        dev3.SerialNo = dev3.SerialNumber.Read
                        SnoSub = dev3.SerialNumber.Read
                    End If
                    If Not EnablePolling Then
                        Exit Try
                    End If
                    ' Three cases by serial. If no device is known yet, the probe becomes Device
                    ' and its display is loaded. If the serial differs, the old object is deleted.
                    ' If the serial is the same, the existing object is kept and the probe is
                    ' dropped.
                    If currentdevSno = "" And Not SnoSub = "" Then
                        Device = dev3
                        dev3.Prepare_read()
                        ret = InstrumentDisplayRead()
                        If ret = 0 Then
                            dev3.RefreshDisplay(m_InstrumentDisplayData)
                        End If
                    ElseIf Not currentdevSno = "" And Not SnoSub = "" And Not SnoSub = currentdevSno Then
                        Delete_object(currentdevSno)
                    ElseIf Not currentdevSno = "" And Not SnoSub = "" And SnoSub = currentdevSno Then
                        dev3 = Nothing
                        ' A finished download shows up as the same detector read again while
                        ' Status is still Download. BP is set to 0, the display and all parameters
                        ' are read, logs are cleared if configured, AutoCheck runs and the charge
                        ' state is read.
                        If m_Polling And currentdev.Status = BaseDevice.EnumStatus.Download Then
                            Dim durationTmp = Now.Subtract(currentdev.datetimeTmp)
                            ' Minutes are the whole number of total minutes, so a download of 75
                            ' seconds is logged as 01:15.
                            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & currentdev.SerialNo & ") " & Format(Int(durationTmp.TotalMinutes), "00") & ":" & Format(durationTmp.Seconds, "00"))
                            ret = currentdev.BalvePompWrite(0)
                            If Not ret = 0 Then
                                errStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                                Err.Raise(vbObjectError + 513, , errStr)
                            End If
                            ret = InstrumentDisplayRead()
                            If ret = 0 Then
                                currentdev.RefreshDisplay(m_InstrumentDisplayData)
                            End If
                            ret = currentdev.getAllParameter()
                            If Not ret = 0 Then
                                errStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), currentdevSno, "", "")
                                Err.Raise(vbObjectError + 513, , errStr)
                            Else
                                ' Logs are cleared only when the device reports Downloaded and
                                ' ClearLogAfterStored is set. Status is ClearLogs for the duration
                                ' of the clear.
                                If currentdev.Downloaded And g_Setting.ClearLogAfterStored Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), SnoSub, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    currentdev.Status = BaseDevice.EnumStatus.ClearLogs
                                    ret = currentdev.DataLogClearExec
                                    If Not ret = 0 Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), currentdev.SerialNo, "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                    Else
                                        ' This loop waits, checking once a second, until
                                        ' CheckComplete("XC") is true, or RC reads NOTUSED because
                                        ' the detector was taken out, or one minute has passed.
                                        Dim clearWaitTo As Date = Now.AddMinutes(1)
                                        Do
                                            If currentdev.CheckComplete("XC") Then
                                                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), currentdev.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, strTmp)
                                                Exit Do
                                            End If
                                            If Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = 0 AndAlso DeviceConnectionConfirm.Read = "NOTUSED") Then
                                                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), currentdev.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, strTmp)
                                                Exit Do
                                            End If
                                            System.Threading.Thread.Sleep(1000)
                                        Loop
                                        ' Standby is set after the wait loop, whether it ended by
                                        ' completion, by the one-minute deadline or by the
                                        ' detector reading NOTUSED.
                                        currentdev.Status = BaseDevice.EnumStatus.Standby
                                    End If

                                End If
                                AutoCheck(currentdev)
                            End If
                            ret = ChargeStateRead()
                            ' A charge state of 2 read just now moves the device to Charge.
                            If ret = 0 AndAlso ChargeState.State = 2 Then
                                currentdev.Status = BaseDevice.EnumStatus.Charge
                                currentdev.intTmp = 0
                            End If
                            ' STS_FAILURE is kept. Any other status becomes normal, and the error
                            ' count starts again from 0.
                            If Not CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                            CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()
                        Else
                            If Not EnablePolling Then
                                Exit Try
                            End If
                            ' A known detector that is not finishing a download gets a battery
                            ' check and then an auto power-off check, each preceded by an
                            ' EnablePolling check.
                            BatteryCheck(currentdev)
                            If Not EnablePolling Then
                                Exit Try
                            End If
                            AutoPowerOff(currentdev)
                            If Not EnablePolling Then
                                Exit Try
                            End If
                        End If
                    End If

                Else 'cradle not in use

                    ' An empty or busy slot that still has a device object means the detector was
                    ' taken out: the object is deleted and the cradle is marked normal.
                    If Not currentdevSno = "" Then
                        Delete_object(currentdevSno)
                        CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                    Else
                        g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
                    End If

                    ' When both BUMP and CAL read back as 2, both LEDs are switched off. The
                    ' return codes of these LED calls are not checked.
                    CradleLEDRead(BaseCradle.EnumLEDPosition.BUMP)
                    If CradleLED.Read = 2 Then
                        CradleLEDRead(BaseCradle.EnumLEDPosition.CAL)
                        If CradleLED.Read = 2 Then
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        End If
                    End If

                End If

                ' A pass that reaches this point clears an earlier STS_ERROR and resets the error
                ' count.
                If CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                    CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2012")
                End If
            Catch ex As Threading.ThreadAbortException
                ' A thread abort during the check removes the probe, if one was created, and
                ' counts no error.
                If Not dev3 Is Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    dev3 = Nothing
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                ' Removes any device with ID -1, which is the probe's ID.
                If Not dev3 Is Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    dev3 = Nothing
                End If
                If Not EnablePolling Then
                    Exit Sub
                End If
                ' LastCommand is saved before this RC read and restored after it, so it again
                ' holds its value from before the read.
                Dim lastCmdtemp As String = LastCommand
                ret = DeviceConnectionConfirmRead()
                DeviceConnectionConfirmTmp = DeviceConnectionConfirm.Read
                LastCommand = lastCmdtemp
                ' Only a failure while a detector is still reported present counts toward the
                ' error limit. An empty or busy slot instead returns the device to Standby.
                If Not DeviceConnectionConfirmTmp = "NOTUSED" And Not DeviceConnectionConfirmTmp = "BUSY" Then
                    CradleErrorCount += 1
                Else
                    If Not currentdev Is Nothing Then currentdev.Status = BaseDevice.EnumStatus.Standby
                    If Not dev3 Is Nothing Then dev3.Status = BaseDevice.EnumStatus.Standby
                End If
            Finally
                ' Example: with TimeOutB 3, the fourth counted failure makes the count 4, which
                ' sets STS_ERROR and logs message 573. Later failures are clamped back to 4, so
                ' each further failing pass logs and refreshes again, until a successful pass
                ' resets the count.
                If CradleErrorCount > g_Setting.TimeOutB Then
                    CradleErrorCount = g_Setting.TimeOutB + 1
                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                    g_MainForm.WriteLogList(1, strTmp)
                    CradleStatus = BaseCradle.EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2012")
                End If
            End Try
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errStr = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errStr)
        End Try
    End Sub
	''' <summary>
	''' Returns True only when a PortName value under the registry entry of a USB device, found
	''' through WMI, equals m_CommPort. WMI, access and other failures are logged and give False.
	''' Polling skips CradleCheck whenever this returns False.
	''' </summary>
	Friend Function ConfirmCommPort() As Boolean
        Dim retval As Boolean = False
        Dim tmpstring As String = ""
        Try

            Dim deviceName As String
            Dim deviceLoc2 As Integer

            Try
                Using searcher As New System.Management.ManagementObjectSearcher("root\CIMV2", _
                    "SELECT * FROM Win32_USBControllerDevice")
                ' Enumerate devices.
                Dim ob As Management.ManagementObject
                Using results As Management.ManagementObjectCollection = searcher.Get
                For Each ob In results
                    ' The WMI Dependent reference is uppercased before the marker is searched for.
                    deviceName = CStr(ob("Dependent")).ToUpper

                    deviceLoc2 = InStr(deviceName, "\dummy03\")
                    If deviceLoc2 Then
                        ' The instance name is the text after the marker, without its first
                        ' character, and without the final character, which is the closing quote
                        ' of the WMI object path.
                        deviceName = Mid(deviceName, deviceLoc2 + Len("\dummy03\") + 1)
                        deviceName = Mid(deviceName, 1, Len(deviceName) - 1)
                        tmpstring = "SYSTEM\CurrentControlSet\Enum\USB\\dummy03\\" & deviceName & "\Device Parameters"
                        Dim regkeyparam As Microsoft.Win32.RegistryKey
                        regkeyparam = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(tmpstring)

                        If Not regkeyparam Is Nothing Then
                            Dim propertyNamesParam() As String = regkeyparam.GetValueNames
                            Dim property1 As Integer
                            ' Every value name is scanned. A match on any instance sets retval,
                            ' and later instances never clear it.
                            For property1 = 0 To propertyNamesParam.GetUpperBound(0)
                                If propertyNamesParam(property1) = "PortName" Then
                                    Dim pname As String = CStr(regkeyparam.GetValue(propertyNamesParam(property1)))
                                    If m_CommPort = pname Then
                                        retval = True
                                    End If
                                End If
                            Next
                            regkeyparam.Close()
                        End If
                    End If

                Next
                End Using
                End Using
            Catch UnauthorizedAccess As UnauthorizedAccessException
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")

            Catch exc As Management.ManagementException
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, exc.Message & vbCrLf & exc.StackTrace)
                Dim errorstr As String = g_ClsAppMessage.GetMessage("Message000")
                g_MainForm.WriteLogList(1, errorstr)


            Catch ex As Exception
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End Try

            ' A port that is not found is logged only in DEBUG mode, because Polling calls this on
            ' every due check.
            If Not retval Then g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.DEBUG, "★Cradle " & m_Address & " Not found ???")

            Return retval

        Finally

        End Try
    End Function
End Class
