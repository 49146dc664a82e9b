' Drives one serial-connected cradle and the detector docked in it by exchanging framed text
' commands, keeping each parsed reply in base-class fields that other code reads. Every command
' goes through MakeCmdStrAndSendCmdStr, which frames it with a checksum, sends it with
' SendCommand, checks the header, checksum and status character of the reply, and retries. The
' Read and Write wrappers then cut fixed-width fields out of the reply, starting at index 10. The
' constructor reads the cradle first and only then starts a background thread running Polling.
' While m_Polling is set, that thread calls ConfirmCommPort and CradleCheck at each inquiry
' interval; while it is cleared, the thread handles the Download, GoOff and ClearLogs statuses of
' the docked device.
Imports System.Threading
Imports Microsoft.Win32.Registry
Imports System.Management
Imports DockingE2.General

Public Class CradleGX2009
    Inherits BaseCradle

    Protected m_ADValueAdd As StructureCommandResponse38
    ''' <summary>
    ''' Holds the digit read by SolenoidTypeRead, and 1 until a numeric digit arrives;
    ''' m_SolenoidCount is derived from it as one more than this value.
    ''' </summary>
    Protected m_SolenoidTypeValue As Integer

    ''' <summary>
    ''' pt is passed unchanged to BaseCradle and appears in the connect log line. ReadCradle and
    ''' SolenoidTypeRead run on the caller's thread before the polling thread exists, so these first
    ''' exchanges never overlap with polling on the same port.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_Model = "SDM-2009"
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")

        ReadCradle()

        m_Cnt += 1
        ' The count starts at 2 and is replaced only when SolenoidTypeRead gets a numeric digit
        ' from the cradle.
        m_SolenoidCount = 2
        SolenoidTypeRead()

        ' m_Polling is set before Start so the thread's first pass takes the inquiry branch rather
        ' than the paused-device branch.
        m_Polling = True
        m_PollingThread = New Thread(AddressOf Me.Polling)
        ' A background thread does not keep the process alive at exit; the thread name carries
        ' m_Address so the polling threads of several cradles can be told apart.
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & CStr(m_Address)
        m_PollingThread.Start()
    End Sub

    ''' <summary>
    ''' Builds the frame STX, "00", "01", cmd, comma, subcmd, comma, data, ETX, appends CalculateSum
    ''' of that text and then endStr, and sends it. The result is ERR_NONE, ERR_FATAL, or the error
    ''' of the last attempt once the retries run out. retStr holds the raw reply of the latest
    ''' attempt, and callers read their fields from it.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, _
                                             ByVal data As String, ByVal endStr As String, _
                                             ByRef retStr As String) As Integer
        Dim CmdStrAdd As String = "00"
        Dim DeviceT As String = "01"
        Dim RetryCnt As Integer, errRet As Integer
        Dim CmdStr As String
        Dim errMsg As String
        Dim retErr As Integer
        Dim i(8) As String
        i(0) = STX
        i(1) = CmdStrAdd
        i(2) = DeviceT
        i(3) = cmd
        i(4) = ","
        i(5) = subcmd
        i(6) = ","
        i(7) = data
        i(8) = ETX
        ' For cmd "EX" and data "01", the text is STX "0001EX," subcmd ",01" ETX, followed by the
        ' CalculateSum result and endStr.
        CmdStr = String.Concat(i)
        CmdStr &= CalculateSum(CmdStr) & endStr
        ' The limit is tested before each send, so at most MaxRetry frames go out. With MaxRetry
        ' 3, sends happen on passes 1, 2 and 3, and pass 4 returns the error left by pass 3.
        RetryCnt = 1
        Do
            If RetryCnt > g_Setting.MaxRetry Then
                errMsg = "Command " & cmd & " "
                ' The summary log text is chosen from the error of the last attempt; codes without
                ' a case of their own are reported as a COM error.
                Select Case retErr
                    Case ERR_TIMEOUT
                        errMsg &= "Timeout error"
                    Case ERR_CHECKSUM
                        errMsg &= "Check sum error"
                    Case ERR_RESPONSE
                        errMsg &= "Response error"
                    Case ERR_HEARDER
                        errMsg &= "Header error"
                    Case Else
                        errMsg &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
                Return retErr
            End If
            If RetryCnt > 1 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & RetryCnt & ") ]")
            End If
            ' retStr is cleared so that a failed send cannot leave the previous reply in place for
            ' the checks below.
            retStr = ""
            ' The port signal flag is raised for the exchange and lowered as soon as SendCommand
            ' returns, whatever it returns.
            g_MainForm.SetPortSignal = True

            retErr = SendCommand(CmdStr, retStr)
            g_MainForm.SetPortSignal = False

            ' A timeout is logged right away on every pass, in addition to the per-attempt log
            ' further down.
            If retErr = ERR_TIMEOUT Then
                errMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
            End If
            If retErr = ERR_NONE Then
                ' The length test comes first so that the Substring calls cannot run past a short
                ' reply. A reply is then accepted only if it starts with STX and its first eight
                ' characters equal those of the frame sent: STX, "00", "01" and the start of the
                ' command.
                If retStr.Length < 10 Then
                    retErr = ERR_HEARDER
                ElseIf retStr.Substring(0, 1) <> STX Then
                    retErr = ERR_HEARDER
                ElseIf retStr.Substring(0, 8) <> CmdStr.Substring(0, 8) Then
                    retErr = ERR_HEARDER
                End If
            End If
            If retErr = ERR_NONE Then
                ' The checksum is tested only on a reply whose header has already passed, so each
                ' reply gets at most one error code.
                If ChechSum(retStr) = False Then
                    retErr = ERR_CHECKSUM
                End If
            End If
            If retErr = ERR_NONE Then
                ' Position 10 holds the reply status character. NAK is retried as ERR_RESPONSE.
                ' SUB (SUBS) becomes ERR_FATAL and is returned without retry.
                If retStr.Substring(10, 1) = NAK Then
                    retErr = ERR_RESPONSE
                End If
                If retStr.Substring(10, 1) = SUBS Then
                    retErr = ERR_FATAL
                End If
            End If

            ' Both logs are written only for a retry or an error, so an exchange that succeeds on
            ' its first try leaves no trace.
            If RetryCnt > 1 Or retErr <> ERR_NONE Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & RetryCnt & ") -> " & retErr & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & RetryCnt & ") -> " & retErr & " ]")
            End If
            ' Success and SUB end the loop at once. Errors below ERR_NONE, other than timeout,
            ' response and header, switch the next attempt to the NAK frame built below. All other
            ' errors resend the original frame.
            If retErr = ERR_NONE Or retErr = ERR_FATAL Then
                Return retErr
            ElseIf (retErr < ERR_NONE AndAlso retErr <> ERR_TIMEOUT) And retErr <> ERR_RESPONSE And retErr <> ERR_HEARDER Then
                'INITIALIZE COMMAND
                Dim j(6) As String
                j(0) = STX
                j(1) = CmdStrAdd
                j(2) = DeviceT
                j(3) = cmd
                j(4) = ","
                j(5) = subcmd
                j(6) = "," & NAK & ETX
                CmdStr = String.Concat(j)
                CmdStr &= CalculateSum(CmdStr) & endStr
            Else
                ' Rebuilds the original request exactly as it was first built. Timeouts, NAK
                ' responses, header errors and codes not below ERR_NONE therefore resend the
                ' request itself, even after a NAK frame has been used.
                Dim k(8) As String
                k(0) = STX
                k(1) = CmdStrAdd
                k(2) = DeviceT
                k(3) = cmd
                k(4) = ","
                k(5) = subcmd
                k(6) = ","
                k(7) = data
                k(8) = ETX
                CmdStr = String.Concat(k)
                CmdStr &= CalculateSum(CmdStr) & endStr
            End If

            RetryCnt += 1
        Loop
    End Function

    ''' <summary>
    ''' st runs up to and including the first ETX, because InStr is 1-based and returns the length
    ''' up to that ETX. The stored sum is the two characters before the last one, so the reply must
    ''' end with the checksum plus a single terminator. Example: in a 20-character reply with ETX at
    ''' index 16, st is 17 characters long and its sum is compared with indexes 17 and 18.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim st As String = cmdStr.Substring(0, InStr(cmdStr, ETX))
        Dim sum As String = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(st) = sum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends an EX read and stores the reply without its first ten characters and its last four
    ''' (ETX, the two checksum characters and the terminator). Example: a 30-character reply yields
    ''' the 16 characters at indexes 10 to 25. On failure m_InstrumentDisplayData keeps its old
    ''' value. CradleCheck passes this text to the device's RefreshDisplay.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim functionReturnValue As Integer

        Try
            ' m_CommTimeOut is reset to TimeOutA before the exchange, as every command method here
            ' does.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "EX", subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                functionReturnValue = errret
                Return functionReturnValue
            End If
            m_InstrumentDisplayData = retStr.Substring(10, Len(retStr) - 14)

            functionReturnValue = ERR_NONE
        Catch ex As Exception
            functionReturnValue = ERR_UNEXPECTED
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Writes dat with EX and repeats until the status character at index 10 is ACK. Each pass runs
    ''' a full MakeCmdStrAndSendCmdStr with its own retries. An error code from an exchange is
    ''' returned at once. After MaxRetry plus one non-ACK replies the result is ERR_FATAL; with
    ''' MaxRetry 3, that happens after the fourth.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = "EX"
            Dim subcmd As String = CMD_W, data As String = dat
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                If ACK = getData.Substring(10, 1) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop
            retErr = ERR_NONE
        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' Stores the whole raw reply, framing included, unlike the other reads. Read is set to Nothing
    ''' first, so a failed exchange or an exception leaves Nothing.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlRead() As Integer

        Try
            m_ElectromagneticValveControl.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_BC, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_ElectromagneticValveControl.Read = retStr

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' The cradle must echo the written data starting at index 10. The exchange repeats until it
    ''' does, within the same bound of MaxRetry plus one passes as RefreshDisplay. On success the
    ''' raw echoing reply goes to Write; any failure leaves Write as Nothing.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_ElectromagneticValveControl.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ENQ_BC
            Dim subcmd As String = CMD_W, data As String = valveOpenFlag
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                ' The comparison covers exactly as many reply characters as data has; for a
                ' three-character flag, reply indexes 10 to 12 must equal it.
                If data = getData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop
            m_ElectromagneticValveControl.Write = getData
            retErr = ERR_NONE
        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' Reads the seven-character field at index 10 and trims it. A padded "BUSY" therefore compares
    ''' equal to "BUSY", and "NOTUSED" fills the field exactly; CradleCheck and the clear-log waits
    ''' test for these two values. Read stays Nothing after a failed exchange.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer

        Try
            m_DeviceConnectionConfirm.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_RC, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_DeviceConnectionConfirm.Read = retStr.Substring(10, 7).Trim

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' The position enum is sent as its numeric text. The single reply character at index 10 is
    ''' converted into the numeric Read, which CradleCheck compares with 2. Read is reset to 0
    ''' first, so a failure never leaves an older value.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer

        Try
            m_CradleLED.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_RK, subcmd As String = CMD_R
            Dim data As String = position
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_CradleLED.Read = retStr.Substring(10, 1)

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' Sends "position,Led" as numbers and repeats until the reply echoes that text at index 10, as
    ''' the valve write does. Afterwards the second comma-separated piece of the echo goes into
    ''' Read, so that for data "1,3" Read becomes 3. Polling logs a message for any nonzero result.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ENQ_RK
            Dim subcmd As String = CMD_W, data As String = position & "," & Led
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                If data = getData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop

            m_CradleLED.Read = getData.Substring(10, data.Length).Split(","c)(1)
            retErr = ERR_NONE

        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' Reads the single character at index 10, trimmed. Read is reset to 0 first, so a failure
    ''' leaves 0.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer

        Try
            m_BalvePompCradle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_BP, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_BalvePompCradle.Read = retStr.Substring(10, 1).Trim

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' Sends value as decimal text in one exchange without an echo check, then stores reply
    ''' character 10 exactly as the read does.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer

        Try
            m_BalvePompCradle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_BP, subcmd As String = CMD_W
            Dim data As String = value
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_BalvePompCradle.Read = retStr.Substring(10, 1).Trim

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' The serial number is the 20-character field at index 10, stored untrimmed. An all-blank
    ''' field becomes twenty dashes, so Read is not Nothing. Only a failed exchange or an exception
    ''' leaves Nothing, and Polling tests for Nothing to decide whether to run ReadCradle again.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_IN, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            If retStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(10, 20)
            End If

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try
    End Function

    ''' <summary>
    ''' sno is padded on the right to the 20-character field width so that the echo comparison
    ''' covers the whole field. For example, "AB12" goes out followed by 16 spaces. The echo loop is
    ''' bounded as in the other writes, and the echoed 20 characters become SerialNumber.Read.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ENQ_IN
            Dim subcmd As String = CMD_W, data As String = sno.PadRight(20)
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                If data = getData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop
            m_SerialNumber.Read = getData.Substring(10, 20)
            retErr = ERR_NONE
        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' Stores the five characters at index 10, trimmed; Read is Nothing after a failure.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer

        Try
            m_RomNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_VP, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_RomNumber.Read = retStr.Substring(10, 5).Trim

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' ACK at index 10 means the reply carries no value. The "----" placeholder then keeps Read
    ''' from being Nothing, so Polling does not treat the value as missing. Otherwise the four
    ''' characters at index 10 are stored.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_VS, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If

            If retStr.Substring(10, 1) <> ACK Then
                m_SUMValue.Read = retStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try
    End Function

    ''' <summary>
    ''' The previous State is moved to LastState before it is overwritten, so both the last two
    ''' readings are available. State is the character at index 10. Sec is the four hex characters
    ''' at indexes 12 to 15, so "003C" gives 60 and "0100" gives 256. A failed exchange leaves all
    ''' three unchanged.
    ''' </summary>
    Public Overrides Function ChargeStateRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_JB, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If errret Then
                Return errret
            End If
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = retStr.Substring(10, 1)
            m_ChargeState.Sec = CInt("&H" & retStr.Substring(12, 4))

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try

    End Function

    ''' <summary>
    ''' data is empty, so the echo test compares two empty strings and always passes. The loop
    ''' therefore ends after the first exchange that returns no error, and the result is ERR_NONE or
    ''' that exchange's error code.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ENQ_JB
            Dim subcmd As String = CMD_S, data As String = ""
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                If data = getData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop
            retErr = ERR_NONE
        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' Same flow as ChargeStart with CMD_E; the empty data likewise makes the first error-free
    ''' exchange end the loop.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Dim i As Integer
        Dim CmdStr As String
        Dim retErr As Integer, geterrnum As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ENQ_JB
            Dim subcmd As String = CMD_E, data As String = ""
            Dim getData As String = ""
            i = 1
            Do
                geterrnum = MakeCmdStrAndSendCmdStr(CmdStr, subcmd, data, EOT, getData)
                If geterrnum Then
                    Return geterrnum
                End If
                If data = getData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return ERR_FATAL
                End If
                i = i + 1
            Loop
            retErr = ERR_NONE
        Catch ex As Exception
            retErr = ERR_UNEXPECTED
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' m_SolenoidTypeValue is reset to 1 before the exchange. If reply character 10 is a digit, the
    ''' value becomes that digit and m_SolenoidCount becomes one more, so "1" gives 2 and "2" gives
    ''' 3. Otherwise m_SolenoidCount keeps whatever it held before.
    ''' </summary>
    Public Function SolenoidTypeRead() As Integer
        Try
            m_SolenoidTypeValue = 1
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = ENQ_UV, subcmd As String = CMD_R
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errret As Integer
            errret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If IsNumeric(retStr.Substring(10, 1)) Then
                m_SolenoidTypeValue = CShort(retStr.Substring(10, 1))
                m_SolenoidCount = 1 + m_SolenoidTypeValue
            End If

            Return ERR_NONE
        Catch ex As Exception
            Return ERR_UNEXPECTED
        End Try
    End Function

    ''' <summary>
    ''' Loops for the life of the thread in one of two modes chosen by m_Polling: a timed inquiry
    ''' while it is set, a handler for the docked device's status while it is cleared. Each status
    ''' branch sets m_Polling back to True in its Finally, so polling resumes after one handling
    ''' pass even if that pass fails. An exception escaping the inner handlers is logged and ends
    ''' the loop and the thread.
    ''' </summary>
    Friend Sub Polling()
        Dim msg As String
        Dim ret As Integer
        Dim tt1 As DateTime

        ' Waits three seconds before the first pass.
        Thread.Sleep(3000)

        Try
            tt1 = Now
            Do
                'CHECK SERIALNO
                If m_Polling Then
                    ' tt1 starts at Now, so the first inquiry runs right after the delay. The next
                    ' time is set after CradleCheck finishes, so with InquiryInterval 5 and a
                    ' 2-second pass, inquiries start 7 seconds apart.
                    If Now >= tt1 Then
                        If ConfirmCommPort() Then
                            ' If any of the three identity reads is Nothing, the cradle and
                            ' solenoid type are read again; the dash placeholders count as
                            ' present.
                            If SerialNumber.Read Is Nothing OrElse _
                               RomNumber.Read Is Nothing OrElse _
                               SUMValue.Read Is Nothing Then
                                ReadCradle()
                                SolenoidTypeRead()
                            End If
                            CradleCheck()
                        End If
                        ' The next time is set whether or not the port was confirmed, so a missing
                        ' port is rechecked at the normal interval rather than on every 100 ms
                        ' tick.
                        tt1 = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                ElseIf Device IsNot Nothing Then
                    'USB is not connected
                    If Device.Status = BaseDevice.EnumStatus.Download Then
                        ' Both LEDs are set to blink orange before DownloadLogs. A failed LED
                        ' write is only logged and does not stop the download.
                        Try
                            g_MainForm.RefreshDeviceList()
                            ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                            If ret Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                g_MainForm.WriteLogList(1, msg)
                            End If
                            ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                            If ret Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                g_MainForm.WriteLogList(1, msg)
                            End If
                            Device.DownloadLogs()
                        Catch ex As Exception
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(Device.SerialNo), "", "")
                            g_MainForm.WriteLogList(1, msg)
                        Finally
                            m_Polling = True
                        End Try
                    ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                        Try
                            ' Only a zero result from PowerOffWrite leads to removing the device
                            ' and switching the LEDs off; a nonzero result logs a message and
                            ' keeps Device.
                            ret = Device.PowerOffWrite()
                            If ret Then
                                msg = g_ClsAppMessage.GetMessage("Message061")
                                g_MainForm.WriteLogList(1, msg)
                            Else
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, msg)
                                ' The device is removed from g_Cradles and Device is cleared
                                ' before the list refresh, so the refreshed list no longer shows
                                ' it.
                                g_Cradles.RemoveDeviceByID(Device.ID)
                                Device = Nothing
                                g_MainForm.RefreshDeviceList()
                                ret = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                If ret Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                                ret = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                If ret Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                End If
                            End If
                        Catch ex As Exception
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                        Finally
                            m_Polling = True
                        End Try
                    ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                        Try
                            ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                            If ret Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                g_MainForm.WriteLogList(1, msg)
                            End If
                            ret = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                            If ret Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                g_MainForm.WriteLogList(1, msg)
                            End If

                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                            g_MainForm.WriteLogList(1, msg)

                            ret = Device.DataLogClearExec()
                            ' A failed clear sets Standby here, so the wait loop below exits at
                            ' the end of its first pass.
                            If ret Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, msg)
                                Device.Status = BaseDevice.EnumStatus.Standby
                            End If

                            ' Checks once a second while the status stays ClearLogs. A detector
                            ' taken out (RC reads NOTUSED), or no completion within one minute,
                            ' ends it as a failed clear.
                            Dim clearWaitTo As Date = Now.AddMinutes(1)
                            Do
                                ' On completion an auto power-off deadline is set
                                ' WaitingTimeForAutoPowerOff seconds ahead, the status returns to
                                ' Standby and both LEDs turn solid orange.
                                If Device.CheckComplete("XC") Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                    Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

                                    Device.Status = BaseDevice.EnumStatus.Standby
                                    g_MainForm.RefreshDeviceListStatus()
                                    ret = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
                                    If ret Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                    End If
                                    ret = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
                                    If ret Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                    End If
                                End If
                                If Device.Status = BaseDevice.EnumStatus.ClearLogs AndAlso (Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = ERR_NONE AndAlso DeviceConnectionConfirm.Read = "NOTUSED")) Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                    g_MainForm.RefreshDeviceListStatus()
                                End If
                                If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then
                                    Exit Do
                                End If
                                Thread.Sleep(1000)
                            Loop
                        Catch ex As Exception
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            ' Device is checked first because the exception may have come from
                            ' code that runs after Device changed.
                            If Device IsNot Nothing Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, msg)
                                Device.Status = BaseDevice.EnumStatus.Standby
                            End If
                        Finally
                            m_Polling = True
                        End Try
                    End If
                    ' Once 58 seconds have passed since LastSendTime, an RC read is sent. This
                    ' check runs on every 100 ms tick, but only while polling is paused and a
                    ' device object exists. The log line shows the idle span and characters 1 to 9
                    ' of LastCommand.
                    If LastSendTime.AddSeconds(58) <= Now Then
                        g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                        ret = DeviceConnectionConfirmRead()
                    End If
                End If
                ' The 100 ms sleep sets how often both the mode check and the time check run.
                Threading.Thread.Sleep(100)
            Loop
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs one inquiry pass. It works out whether something is docked, reads its serial number
    ''' through a temporary GX2009 with ID -1, and compares it with the known serial to adopt,
    ''' replace or service the device. Failures are raised as errors to the inner Catch, which
    ''' counts them in CradleErrorCount; the Finally turns a count above TimeOutB into STS_ERROR.
    ''' EnablePolling is tested between steps so a pass can stop early.
    ''' </summary>
    Friend Sub CradleCheck()

        Dim errMsg As String
        Dim errRet As Integer
        Dim SerialNo, ConnectedSerialNo As String
        Dim DataDevice, CheckDevice As BaseDevice
        Dim CheckCradle As BaseCradle
        Dim CheckSerialNo As String, DeviceConnected As String
        Dim lastCommandTmp As String
        Dim spanT As TimeSpan

        Try
            DataDevice = Nothing
            CheckDevice = Nothing
            CheckCradle = Nothing
            SerialNo = ""
            ConnectedSerialNo = ""
            DeviceConnected = ""

            Try
                'FIND SERIAL NO
                If Device IsNot Nothing Then
                    ' DataDevice is a snapshot, so the rest of the pass works on the object
                    ' present at its start even after Device is reassigned below.
                    DataDevice = Device
                    SerialNo = DataDevice.SerialNo
                    ' While downloading, the device model serves as the connection value. That
                    ' skips the RC read and sends the pass straight to the serial check, because
                    ' any value other than NOTUSED or BUSY counts as connected.
                    If DataDevice.Status = BaseDevice.EnumStatus.Download Then
                        DeviceConnected = DataDevice.Model
                    Else
                        DeviceConnected = ""
                    End If
                Else
                    DataDevice = Nothing
                    SerialNo = ""
                    DeviceConnected = ""
                End If

                Dim lastErrString As EnumErrString = CradleErrString
                ' CradleErrString returns to Standby at the start of every pass; within this
                ' method only the duplicate-serial path sets it to anything else.
                CradleErrString = EnumErrString.Standby

                'FIND CONNECTION STATUS
                If EnablePolling = False Then Return
                If DeviceConnected = "" Then

                    errRet = DeviceConnectionConfirmRead()
                    If errRet Then
                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        ' Err.Raise jumps to the inner Catch, which logs the message and counts
                        ' the error against this cradle.
                        Err.Raise(vbObjectError + 513, , errMsg)
                    End If
                    DeviceConnected = DeviceConnectionConfirm.Read

                End If

                If DeviceConnected <> "NOTUSED" And DeviceConnected <> "BUSY" Then

                    If EnablePolling = False Then Return

                    'INSTANTIATE NEW DEVICE OBJECT TO TEST SERIAL NO
                    CheckDevice = New GX2009
                    ' The ID of -1 marks the temporary object; both Catch handlers remove any
                    ' device with ID -1 from g_Cradles while CheckDevice is still set.
                    CheckDevice.Cradle = Me
                    CheckDevice.ID = -1
                    CheckDevice.datetimeTmp = Now

                    errRet = CheckDevice.SerialNumberRead
                    If errRet Then

                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                        Err.Raise(vbObjectError + 513, , errMsg)

                    End If

                    CheckCradle = g_Cradles.cradleByDeviceSerialNo(CheckDevice.SerialNumber.Read)
                    'SERIAL NO ALREADY CONNECTED ON ANOTHER CRADLE
                    If CheckCradle IsNot Nothing AndAlso CheckCradle.PortName <> PortName Then

                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(CheckDevice.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(1, errMsg)

                        ' Device is cleared here too, so this cradle holds no device while the
                        ' duplicate stays docked, and the raised error is counted like any other
                        ' failure.
                        CheckDevice = Nothing
                        Device = CheckDevice
                        CheckCradle = Nothing

                        CradleErrString = EnumErrString.DuplicateSerialNo

                        g_MainForm.RefreshDeviceList()
                        Err.Raise(vbObjectError + 513, , errMsg)

                    Else

                        CheckDevice.SerialNo = CheckDevice.SerialNumber.Read
                        CheckSerialNo = CheckDevice.SerialNumber.Read

                    End If

                    If EnablePolling = False Then Return
                    ' Three outcomes. If no serial was known, CheckDevice is adopted. If a
                    ' different serial now answers, the old object is deleted. If the same serial
                    ' answers, the temporary object is dropped and the existing device is
                    ' serviced.
                    If SerialNo = "" And CheckSerialNo <> "" Then

                        Device = CheckDevice

                        ' The cradle's display text is pushed to the new device before
                        ' Prepare_read, and only if the read succeeded.
                        errRet = InstrumentDisplayRead()
                        If errRet = ERR_NONE Then
                            CheckDevice.RefreshDisplay(m_InstrumentDisplayData)
                        End If

                        'ADD PROCESSING WHEN GX IS CONNECTED
                        CheckDevice.Prepare_read()

                    ElseIf SerialNo <> "" And CheckSerialNo <> "" And CheckSerialNo <> SerialNo Then

                        'REMOVE DATALOGGER DEVICE OBJECT
                        Delete_object(SerialNo)

                    ElseIf SerialNo <> "" And CheckSerialNo <> "" And CheckSerialNo = SerialNo Then

                        CheckDevice = Nothing

                        ' Download servicing runs only while m_Polling is set and the device is in
                        ' Download; in every other status the pass runs the battery and auto
                        ' power-off checks instead.
                        If m_Polling And DataDevice.Status = BaseDevice.EnumStatus.Download Then

                            spanT = Now.Subtract(DataDevice.datetimeTmp)
                            ' The elapsed time since datetimeTmp is logged as minutes:seconds; 125
                            ' seconds gives "02:05".
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & DataDevice.SerialNo & ") " & Format(Int(spanT.TotalMinutes), "00") & ":" & Format(spanT.Seconds, "00"))

                            ' BalvePompWrite(0) comes first; if it fails, the pass raises and no
                            ' parameters are downloaded.
                            errRet = DataDevice.BalvePompWrite(0)
                            If errRet Then
                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                                Err.Raise(vbObjectError + 513, , errMsg)
                            End If

                            errRet = InstrumentDisplayRead()
                            If errRet = ERR_NONE Then
                                DataDevice.RefreshDisplay(m_InstrumentDisplayData)
                            End If

                            'DOWNLOAD CALIBRATION DATA
                            errRet = DataDevice.getAllParameter
                            If errRet Then
                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), SerialNo, "", "")
                                Err.Raise(vbObjectError + 513, , errMsg)
                            Else
                                If DataDevice.Downloaded And g_Setting.ClearLogAfterStored Then

                                    errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), CheckSerialNo, "", "")
                                    g_MainForm.WriteLogList(1, errMsg)

                                    DataDevice.Status = BaseDevice.EnumStatus.ClearLogs
                                    ' The status stays ClearLogs if the clear fails. It returns to
                                    ' Standby after XC completes, the detector is taken out or one
                                    ' minute has passed.
                                    errRet = DataDevice.DataLogClearExec()
                                    If errRet Then
                                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), DataDevice.SerialNo, "", "")
                                        g_MainForm.WriteLogList(1, errMsg)
                                    Else

                                        'WAIT UNTIL XC COMPLETE
                                        Dim clearWaitTo As Date = Now.AddMinutes(1)
                                        Do
                                            ' Waits once a second until XC completes, RC reads
                                            ' NOTUSED or one minute has passed.
                                            If DataDevice.CheckComplete("XC") Then
                                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), DataDevice.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, errMsg)
                                                Exit Do
                                            End If
                                            If Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = ERR_NONE AndAlso DeviceConnectionConfirm.Read = "NOTUSED") Then
                                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), DataDevice.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, errMsg)
                                                Exit Do
                                            End If
                                            Thread.Sleep(1000)
                                        Loop
                                        ' Standby is set after the wait whatever ended it:
                                        ' completion, removal or the one-minute limit.
                                        DataDevice.Status = BaseDevice.EnumStatus.Standby

                                    End If

                                End If
                                AutoCheck(DataDevice)
                            End If

                            'CHECK CHARGE or DISCHARGE
                            errRet = ChargeStateRead()
                            ' Only a successful read is compared, so a failed read cannot leave
                            ' an old State of 2 in effect.
                            If errRet = ERR_NONE AndAlso ChargeState.State = 2 Then
                                DataDevice.Status = BaseDevice.EnumStatus.Charge
                                DataDevice.intTmp = 0
                            End If

                            ' An STS_FAILURE status is kept; any other status becomes normal, and
                            ' the error count restarts at zero.
                            If CradleStatus <> EnumStatus.STS_FAILURE Then
                                CradleStatus = EnumStatus.STS_NORMAL
                            End If
                            CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()

                        Else

                            If EnablePolling = False Then Return
                            BatteryCheck(DataDevice)

                            If EnablePolling = False Then Return
                            AutoPowerOff(DataDevice)

                            If EnablePolling = False Then Return

                        End If
                    End If

                Else

                    'IF (USED -> NOTUSED) THEN REMOVE DEVICE
                    If SerialNo <> "" Then
                        'DELETE EXISTING DEVICE
                        Delete_object(SerialNo)
                        CradleStatus = EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                    Else
                        g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
                    End If
                    ' Both LEDs are switched off only when BUMP and then CAL both read 2. A failed
                    ' read leaves 0, so it can never trigger the switch-off.
                    CradleLEDRead(EnumLEDPosition.BUMP)
                    If CradleLED.Read = 2 Then
                        CradleLEDRead(EnumLEDPosition.CAL)
                        If CradleLED.Read = 2 Then
                            CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                            CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                        End If
                    End If

                End If

                ' A pass that ends without an exception clears STS_ERROR and resets the count.
                If CradleStatus = EnumStatus.STS_ERROR Then
                    CradleStatus = EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2009")
                End If

            Catch exT As Threading.ThreadAbortException            'THREAD ABORTED
                ' On a thread abort, only the temporary device is cleaned up; nothing is logged or
                ' counted.
                If CheckDevice IsNot Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    CheckDevice = Nothing
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                If Not CheckDevice Is Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    CheckDevice = Nothing
                End If
                If EnablePolling = False Then
                    Exit Sub
                End If

                ' LastCommand is saved before the RC probe and restored after it, so the value
                ' seen afterwards is the one from before the probe.
                lastCommandTmp = LastCommand

                'REPERO ACCES PORT USB V2
                errRet = DeviceConnectionConfirmRead()

                DeviceConnected = DeviceConnectionConfirm.Read

                LastCommand = lastCommandTmp

                ' An error is counted only while something is still docked. If the detector is
                ' gone or busy, the device objects return to Standby instead.
                If DeviceConnected <> "NOTUSED" And DeviceConnected <> "BUSY" Then
                    CradleErrorCount += 1
                Else

                    If DataDevice IsNot Nothing Then
                        DataDevice.Status = BaseDevice.EnumStatus.Standby
                    End If
                    If CheckDevice IsNot Nothing Then
                        CheckDevice.Status = BaseDevice.EnumStatus.Standby
                    End If

                End If
            Finally
                ' The Finally runs after every pass, including early returns on EnablePolling.
                ' With TimeOutB 3, counts 1 to 3 do nothing; the fourth failure sets STS_ERROR and
                ' clamps the count to 4. Each later failure raises it to 5, is clamped back, and
                ' repeats the message.
                If CradleErrorCount > g_Setting.TimeOutB Then

                    'Indicate error to user
                    CradleErrorCount = g_Setting.TimeOutB + 1
                    errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                    g_MainForm.WriteLogList(1, errMsg)
                    CradleStatus = EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2009")
                End If
            End Try
        Catch exT As ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            errMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates USB controller device associations through WMI. For each Dependent path
    ''' containing the marker, it derives the device instance, opens that instance's Device
    ''' Parameters registry key and compares its PortName value with m_CommPort. The result is True
    ''' when any match is found. Exceptions are logged and leave False; a ManagementException is
    ''' also shown to the user.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim ret1 As Boolean = False
        Dim keyPath As String = ""

        Try
            'CHECK EXISTANCE OF PORT (COMMPORTNUMBER)
            'IF EXIST RETURN TRUE ELSE FALSE
            Using searcherport As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice")
            Using results As ManagementObjectCollection = searcherport.Get()
            Dim i, n As Integer
            For Each mng As ManagementObject In results
                ' Dependent is upper-cased before the marker search and before the instance text
                ' is cut out.
                Dim dependent As String = CStr(mng("Dependent")).ToUpper()

                i = InStr(dependent, "\dummy2009\")
                If i Then
                    ' WMI object paths double each backslash and end with a quote, so one more
                    ' character is skipped after the marker and the last character is dropped,
                    ' leaving only the instance text.
                    Dim mainserial As String = Mid(dependent, i + Len("\dummy2009\") + 1)
                    mainserial = Mid(mainserial, 1, Len(mainserial) - 1)
                    keyPath = System.String.Concat("SYSTEM\CurrentControlSet\Enum\USB\\dummy2009\\", mainserial, "\Device Parameters")

                    ' OpenSubKey returns Nothing when the key is missing, and that instance is
                    ' then skipped.
                    Dim key As Microsoft.Win32.RegistryKey = LocalMachine.OpenSubKey(keyPath)
                    If key IsNot Nothing Then

                        Dim names As String() = key.GetValueNames()
                        ' Every value name is scanned for PortName, and the key is closed once the
                        ' scan is done.
                        For n = 0 To names.GetUpperBound(0)
                            If names(n) = "PortName" Then
                                Dim portTmp As String = CStr(key.GetValue(names(n)))
                                If m_CommPort = portTmp Then ret1 = True
                            End If
                        Next
                        key.Close()

                    End If

                End If

            Next


            End Using
            End Using
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
        Catch ex1 As ManagementException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex1.Message & vbNewLine & ex1.StackTrace)

            Dim errMsg As String = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errMsg)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        ' A port that is not found is logged only at DEBUG level; Polling then waits for the next
        ' inquiry interval before trying again.
        If ret1 = False Then
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & CStr(m_Address) & " Not found ???")
        End If

        Return ret1
    End Function


End Class
