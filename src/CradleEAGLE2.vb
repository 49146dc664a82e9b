' Drives one docking cradle over a serial port with a framed text protocol and watches it from a
' background thread. Every command method sends its request through MakeCmdStrAndSendCmdStr, which
' adds the addresses, checksum and terminator, validates the reply and retries. Each method then
' reads its result from index 10 of the reply into the m_ fields it shares with BaseCradle. The
' Polling thread started by the constructor runs ConfirmCommPort and CradleCheck every
' InquiryInterval seconds. While m_Polling is False, the thread instead carries out the download,
' power-off or log-clear action named by the attached device's status. CradleCheck uses the
' cradle's RC reply and the instrument's serial number to attach, replace or remove an EAGLE2
' object, finish downloads and count failures toward an error state.
Imports DockingE2.General
Imports DockingE2.General.StringHandler
Imports DockingE2.General.AppLog
Imports System.Threading
Imports System.IO.Ports

Imports System.Management
Imports Microsoft.Win32

''' <summary>
''' Each instance owns its own Polling thread. Commands can therefore reach the cradle both from
''' that thread and from any caller of the public command methods.
''' </summary>
Public Class CradleEAGLE2
    Inherits BaseCradle

#Region " Procedures "

    ''' <summary>
    ''' The steps run in a set order. The model string and the first ReadCradle happen on the
    ''' creating thread before the polling thread exists, so the first poll already sees whatever
    ''' ReadCradle stored. pt goes straight to the base constructor and into the connect log line.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_Model = "SDM-E2"
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")

        ReadCradle()

        ' m_Cnt is reached through the BaseCradle type, so this counts every cradle constructed,
        ' not only this one.
        BaseCradle.m_Cnt += 1

        m_SolenoidCount = 2

        ' m_Polling must be True before the thread starts. Polling reads True as "run the periodic
        ' cradle check" and False as "carry out the action named by Device.Status".
        m_Polling = True
        m_PollingThread = New Thread(AddressOf Polling)
        ' A background thread does not keep the process alive, so the endless loop in Polling
        ' stops when the application ends. m_Address in the name tells the cradles' threads apart.
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & CStr(m_Address)
        m_PollingThread.Start()
    End Sub

    ''' <summary>
    ''' Returns 0 for a valid reply, or -5 at once when the first payload character is &amp;H1A.
    ''' Otherwise it returns the last error code after g_Setting.MaxRetry attempts. The codes are -1
    ''' for a SendCommand timeout, -2 for a checksum mismatch, -3 when the payload starts with
    ''' &amp;H15, and -4 for a short reply or a wrong header. Any other nonzero code comes from
    ''' SendCommand unchanged. retStr holds the raw reply with its framing.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        Dim strDockingAddress As String = "00"
        Dim strDeviceAddress As String = "01"
        Dim sCmd As String
        Dim i As Integer
        Dim iResult As Integer
        Dim strMsg As String

        ' The frame is &H2, docking address "00", device address "01", command, comma, subcommand,
        ' comma, data, then &H3. For cmd "RK", subcmd "R" and data "1" this gives &H2 "0001RK,R,1"
        ' &H3. With the two-character commands used here, data always starts at index 10, where
        ' replies are parsed.
        sCmd = CHR(&H2) & strDockingAddress & strDeviceAddress & cmd & "," & subcmd & "," & data & CHR(&H3)
        ' The checksum covers everything from &H2 through &H3. ChechSum checks replies the same
        ' way.
        sCmd = sCmd & CalculateSum(sCmd) & endStr
        i = 1
        Do While True
            ' The limit is tested at the top of the loop, so at most MaxRetry sends happen. Once
            ' they are used up, iResult still holds the last attempt's code, which picks the log
            ' text and is the return value.
            If i > g_Setting.MaxRetry Then
                strMsg = "Command " & cmd & " "
                Select Case iResult
                    Case -1
                        strMsg = strMsg & "Timeout error"
                    Case -2
                        strMsg = strMsg & "Check sum error"
                    Case -3
                        strMsg = strMsg & "Response error"
                    Case -4
                        strMsg = strMsg & "Header error"
                    Case Else
                        strMsg = strMsg & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, strMsg)
                MakeCmdStrAndSendCmdStr = iResult
                Exit Do
            End If

            If i > 1 Then
                ' Retries are announced in the on-screen list before they are sent, with the
                ' attempt number in parentheses.
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") ]")
            End If

            ' retStr is cleared on each attempt so a failed attempt cannot leave an old reply for
            ' the checks below.
            retStr = ""
            ' SetPortSignal is True only while SendCommand runs.
            g_MainForm.SetPortSignal = True
            iResult = SendCommand(sCmd, retStr)
            g_MainForm.SetPortSignal = False
            If iResult = -1 Then
                strMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, strMsg)
            End If

            If iResult = 0 Then
                ' Each check runs only while iResult is still 0, so the first failing check sets
                ' the code. A reply shorter than 10 characters cannot hold a payload and is
                ' rejected before any Substring at index 10.
                If retStr.Length < 10 Then
                    iResult = -4
                ElseIf retStr.Substring(0, 1) <> CHR(&H2) Then
                    iResult = -4
                ElseIf retStr.Substring(0, 8) <> sCmd.Substring(0, 8) Then
                    iResult = -4
                End If
            End If

            If iResult = 0 Then
                ' This runs only on replies whose header passed, since ChechSum expects a &H3 and
                ' a trailing checksum.
                If ChechSum(retStr) = False Then iResult = -2
            End If

            If iResult = 0 Then
                ' The first payload character decides. &H15 becomes -3 and is retried; &H1A
                ' becomes -5 and is never retried.
                If retStr.Substring(10, 1) = CHR(&H15) Then iResult = -3
                If retStr.Substring(10, 1) = CHR(&H1A) Then iResult = -5
            End If

            ' A first-try success is silent. Every retry and every failure is written both to the
            ' on-screen list and to the release log with its code.
            If i > 1 Or iResult <> 0 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(iResult) & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(iResult) & " ]")
            End If

            ' -5 ends the loop the same way as success, so the caller gets -5 after a single
            ' exchange.
            If iResult = 0 Or iResult = -5 Then
                MakeCmdStrAndSendCmdStr = iResult
                Exit Do
            End If
            ' After -2, or any negative code from SendCommand other than -1, the next attempt
            ' keeps the command and subcommand but sends the single character &H15 as data. After
            ' -1, -3, -4 or a positive code, the original frame is rebuilt.
            If (iResult < 0 AndAlso iResult <> -1) And iResult <> -3 And iResult <> -4 Then
                sCmd = CHR(&H2) & strDockingAddress & strDeviceAddress & cmd & "," & subcmd & "," & CHR(&H15) & CHR(&H3)
                sCmd = sCmd & CalculateSum(sCmd) & endStr
            Else
                sCmd = CHR(&H2) & strDockingAddress & strDeviceAddress & cmd & "," & subcmd & "," & data & CHR(&H3)
                sCmd = sCmd & CalculateSum(sCmd) & endStr
            End If
            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Recomputes the checksum over the reply up to and including the first &amp;H3. It compares
    ''' the result with the two characters before the reply's last character, so the reply is
    ''' expected to end with exactly one terminator. For &amp;H2 "0001BC,R,x" &amp;H3 "ss" &amp;H4,
    ''' resTmp is "ss".
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim calValue As String
        Dim calTmp As String
        Dim resTmp As String

        ' InStr is 1-based, so using its result as a length keeps the &H3 inside the summed text.
        calTmp = cmdStr.Substring(0, InStr(cmdStr, CHR(&H3)))
        resTmp = cmdStr.Substring(cmdStr.Length - 3, 2)
        calValue = CalculateSum(calTmp)
        If calValue = resTmp Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Reads the valve state with BC,R and stores the whole raw reply, framing and checksum
    ''' included. Returns 0, the code from MakeCmdStrAndSendCmdStr, or -9 if anything throws.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim strCmd As String

        Try
            ' Cleared first so that a failed read leaves Nothing, not the previous reply.
            m_ElectromagneticValveControl.Read = Nothing

            ' Every command method sets m_CommTimeOut to TimeOutA before sending.
            m_CommTimeOut = g_Setting.TimeOutA

            'Send command
            strCmd = "BC"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            m_ElectromagneticValveControl.Read = strResponse

            ElectromagneticValveControlRead = 0

        Catch excpt As Exception
            ElectromagneticValveControlRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes valveOpenFlag with BC,W and accepts it only when the reply echoes the same text at
    ''' index 10. A mismatch resends the whole command, and each send can itself retry MaxRetry
    ''' times. With MaxRetry 3 there are up to 4 echo checks before -5.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(valveOpenFlag As String) As Integer
        Dim strCmd As String

        Try
            m_ElectromagneticValveControl.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "BC"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "W"
            strData = valveOpenFlag
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                ' A reply shorter than 10 plus the data length makes Substring throw, which
                ' returns -9 instead of resending.
                If strData = strResponse.Substring(10, strData.Length) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    ElectromagneticValveControlWrite = -5
                    Exit Function
                End If
                iCnt += 1
            Loop
            ' Stores the full raw reply, not only the echoed flag.
            m_ElectromagneticValveControl.Write = strResponse
            ElectromagneticValveControlWrite = 0

        Catch excpt As Exception
            ElectromagneticValveControlWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Asks the cradle what is attached with RC,R and keeps the seven characters at index 10,
    ''' trimmed. CradleCheck compares this text with "NOTUSED" and "BUSY" to decide whether an
    ''' instrument is present.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Dim strCmd As String

        Try
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "RC"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            ' Needs a reply of at least 17 characters. A shorter one throws, giving -9 with Read
            ' left Nothing.
            m_DeviceConnectionConfirm.Read = strResponse.Substring(10, 7).Trim
            DeviceConnectionConfirmRead = 0
        Catch excpt As Exception
            DeviceConnectionConfirmRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads one LED with RK,R, sending the numeric value of position as data. The digit at index
    ''' 10 is stored as a Short.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Dim strCmd As String

        Try
            ' Reset to 0 so that a failed read never leaves an old state. CradleCheck tests this
            ' field for 2 right after calling.
            m_CradleLED.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            'Send command
            strCmd = "RK"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = CStr(position)
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            ' CShort throws on a non-digit, which ends in -9.
            m_CradleLED.Read = CShort(strResponse.Substring(10, 1))
            CradleLEDRead = 0

        Catch excpt As Exception
            CradleLEDRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Sets an LED with RK,W, sending "position,Led" as numeric enum text, and repeats until the
    ''' reply echoes that data. The stored state is then taken from the end of the echo. With data
    ''' "1,3", the Led text "3" has length 1, so it is read at index 10 + 3 - 1 = 12.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As BaseCradle.EnumLED, ByVal position As EnumLEDPosition) As Integer
        Dim strCmd As String

        Try
            ' Reset even for a write, so CradleLED.Read holds 0 after any failure.
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "RK"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "W"
            strData = CStr(position) & "," & CStr(Led)
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                If strData = strResponse.Substring(10, strData.Length) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    CradleLEDWrite = -5
                    Exit Function
                End If
                iCnt += 1
            Loop
            ' Parsed from the reply rather than copied from Led, so it holds what the cradle
            ' echoed.
            m_CradleLED.Read = CShort(strResponse.Substring(10 + strData.Length - CStr(Led).Length, CStr(Led).Length))
            CradleLEDWrite = 0

        Catch excpt As Exception
            CradleLEDWrite = -9
        End Try

    End Function


    ''' <summary>
    ''' Reads BP,R. The single character at index 10, trimmed and converted by CInt, becomes
    ''' m_BalvePompCradle.Read.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim strCmd As String
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            'コマンド送受信
            strCmd = "BP"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            ' A space there trims to an empty string, which CInt cannot convert, so the method
            ' returns -9 with Read left at 0.
            m_BalvePompCradle.Read = CInt(strResponse.Substring(10, 1).Trim)
            BalvePompCradleRead = 0

        Catch excpt As Exception
            BalvePompCradleRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes value with BP,W in one exchange, with no echo loop. Whatever digit the reply carries
    ''' at index 10 is stored as the read value.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Dim strCmd As String
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "BP"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "W"
            strData = CStr(value)
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            m_BalvePompCradle.Read = CInt(strResponse.Substring(10, 1).Trim)
            BalvePompCradleWrite = 0

        Catch excpt As Exception
            BalvePompCradleWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the cradle serial number with IN,R from the 11 characters at index 10. An all-blank
    ''' field is stored as twenty dashes, so after a successful read the value is never blank or
    ''' Nothing.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim strCmd As String
        Try
            ' Left as Nothing if the read fails.
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "IN"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            ' Needs a reply of at least 21 characters, or the method returns -9.
            If strResponse.Substring(10, 11).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = strResponse.Substring(10, 11)
            End If

            SerialNumberRead = 0

        Catch excpt As Exception
            SerialNumberRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes sno with IN,W after padding it with spaces to 20 characters, and repeats until the
    ''' reply echoes the padded text.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim strCmd As String
        Dim data As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "IN"
            ' PadRight never truncates, so a longer sno is sent whole. A Nothing sno throws here
            ' and gives -9.
            data = sno.PadRight(20)
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "W"
            strData = data
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                If strData = strResponse.Substring(10, strData.Length) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    SerialNumberWrite = -5
                    Exit Function
                End If
                iCnt += 1
            Loop
            ' The cached serial becomes the 20 echoed characters with their padding, whereas
            ' SerialNumberRead takes 11 characters.
            m_SerialNumber.Read = strResponse.Substring(10, 20)
            SerialNumberWrite = 0

        Catch excpt As Exception
            SerialNumberWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads VP,R and keeps the 5 characters at index 10, trimmed. Read stays Nothing on failure.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Dim strCmd As String
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "VP"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            m_RomNumber.Read = strResponse.Substring(10, 5).Trim
            RomNumberRead = 0

        Catch excpt As Exception
            RomNumberRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads VS,R. If the first payload character is &amp;H6, "----" is stored; otherwise the 4
    ''' characters at index 10 are kept as text.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Dim strCmd As String
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "VS"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            If strResponse.Substring(10, 1) <> CHR(&H6) Then
                m_SUMValue.Read = strResponse.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            SUMValueRead = 0

        Catch excpt As Exception
            SUMValueRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads JB,R. The digit at index 10 becomes State and the four hex digits at indexes 12 to 15
    ''' become Sec; index 11 is skipped. For the payload "1,003C", State is 1 and Sec is 60.
    ''' </summary>
    Public Overrides Function ChargeStateRead() As Integer
        Dim strCmd As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "JB"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            ' LastState is copied before parsing. If the parse throws, LastState already equals
            ' State while State is unchanged.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(strResponse.Substring(10, 1))
            ' The "&H" prefix makes CInt read the text as hexadecimal.
            m_ChargeState.Sec = CInt("&H" & strResponse.Substring(12, 4))
            ChargeStateRead = 0

        Catch excpt As Exception
            ChargeStateRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Sends JB,S. The data is empty, so the echo test compares two empty strings and always
    ''' passes. The loop ends after the first successful exchange, and -5 cannot occur.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Dim strCmd As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "JB"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "S"
            strData = ""
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                If strData = strResponse.Substring(10, strData.Length) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    ChargeStart = -5
                    Exit Function
                End If
                iCnt += 1
            Loop
            ChargeStart = 0

        Catch excpt As Exception
            ChargeStart = -9
        End Try

    End Function

    ''' <summary>
    ''' Sends JB,E. Its data is also empty, so it has the same single-exchange behaviour as
    ''' ChargeStart.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Dim strCmd As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "JB"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "E"
            strData = ""
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                If strData = strResponse.Substring(10, strData.Length) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    ChargeStop = -5
                    Exit Function
                End If
                iCnt += 1
            Loop

            ChargeStop = 0

        Catch excpt As Exception
            ChargeStop = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads EX,R and keeps everything from index 10 up to the last four characters, which are
    ''' &amp;H3, the two checksum characters and the terminator. A 30-character reply yields the 16
    ''' characters at indexes 10 to 25. CradleCheck hands this text to the instrument's
    ''' RefreshDisplay.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim strCmd As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "EX"
            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            strSubCmd = "R"
            strData = ""
            strResponse = ""
            iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
            If iResult <> 0 Then Return iResult

            m_InstrumentDisplayData = strResponse.Substring(10, Len(strResponse) - 14)
            InstrumentDisplayRead = 0

        Catch excpt As Exception
            InstrumentDisplayRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Sends EX,W with dat, which is "01" unless given. It accepts only a reply whose first payload
    ''' character is &amp;H6 and resends up to MaxRetry + 1 times before returning -5.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional dat As String = "01") As Integer
        Dim strCmd As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "EX"

            Dim strSubCmd As String
            Dim strData As String
            Dim strResponse As String
            Dim iResult As Integer
            Dim iCnt As Integer
            strSubCmd = "W"
            strData = dat
            strResponse = ""
            iCnt = 1
            Do While True
                iResult = MakeCmdStrAndSendCmdStr(strCmd, strSubCmd, strData, CHR(&H4), strResponse)
                If iResult <> 0 Then Return iResult

                If CHR(&H6) = strResponse.Substring(10, 1) Then Exit Do

                If iCnt > g_Setting.MaxRetry Then
                    RefreshDisplay = -5
                    Exit Function
                End If
                iCnt += 1
            Loop
            RefreshDisplay = 0

        Catch excpt As Exception
            RefreshDisplay = -9
        End Try

    End Function

    ''' <summary>
    ''' Body of the per-cradle thread, looping every 100 ms. While m_Polling is True, it checks the
    ''' port and runs CradleCheck every InquiryInterval seconds. While it is False and a device is
    ''' attached, it carries out the Download, GoOff or ClearLogs action named by Device.Status.
    ''' Each action sets m_Polling back to True in its Finally.
    ''' </summary>
    Friend Sub Polling()
        ' The first check waits 3 seconds after the thread starts.
        Thread.Sleep(3000)

        Dim strMsg As String
        Dim iResult As Integer
        Dim nextCradleCheckTime As Date
        Try
            ' Starting at Now makes the first check run right after the initial sleep.
            nextCradleCheckTime = Now
            Do While True
                If m_Polling Then
                    If Now < nextCradleCheckTime Then

                    Else
                        If ConfirmCommPort() Then
                            ' If any of the three identity values is still Nothing, for example
                            ' after a failed read in the constructor, ReadCradle runs again before
                            ' the device check.
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then
                                ReadCradle()
                            End If
                            CradleCheck()
                        End If
                        ' The next check is scheduled even when the port was not found, so a
                        ' missing port is looked for again every InquiryInterval seconds.
                        nextCradleCheckTime = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else
                    ' For any other status, m_Polling stays False and only the idle check below
                    ' runs on each pass.
                    If Not Device Is Nothing Then
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try
                                g_MainForm.RefreshDeviceList()
                                ' Both LEDs blink orange during the download. LED failures are
                                ' only reported and do not stop the download.
                                iResult = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If iResult <> 0 Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                End If

                                iResult = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If iResult <> 0 Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                End If
                                Device.DownloadLogs()

                            Catch excpt As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
                            Finally
                                ' Set in Finally so polling resumes even if DownloadLogs throws.
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            Try
                                ' On a successful power-off the device is removed from g_Cradles
                                ' by ID before Device is cleared, because the ID is read from
                                ' Device; both LEDs then go off. On failure the device stays
                                ' attached.
                                iResult = Device.PowerOffWrite()
                                If iResult <> 0 Then
                                    strMsg = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, strMsg)
                                Else
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    Device = Nothing
                                    g_MainForm.RefreshDeviceList()
                                    iResult = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                    If iResult <> 0 Then
                                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strMsg)
                                    End If
                                    iResult = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                    If iResult <> 0 Then
                                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strMsg)
                                    End If
                                End If
                            Catch excpt As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try

                                iResult = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If iResult <> 0 Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                End If

                                iResult = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If iResult <> 0 Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                End If

                                strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, strMsg)
                                ' If the clear command fails, Status becomes Standby. The loop
                                ' below still makes one pass, calling BalvePompRead once, before
                                ' it exits.
                                iResult = Device.DataLogClearExec()
                                If iResult <> 0 Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                                ' This polls once a second until Status leaves ClearLogs. That
                                ' happens on a read error, on completion, after one minute
                                ' without completion, or when other code changes the status.
                                Dim clearWaitTo As Date = Now.AddMinutes(1)
                                Do While True
                                    iResult = Device.BalvePompRead()
                                    If iResult <> 0 OrElse (Not Device.DataLogClear.Complete AndAlso Now > clearWaitTo) Then
                                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, strMsg)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                    End If

                                    'Delete
                                    If Device.DataLogClear.Complete Then
                                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, strMsg)
                                        ' Auto power-off is scheduled WaitingTimeForAutoPowerOff
                                        ' seconds after the clear finishes, and the LEDs change
                                        ' from blinking to steady orange.
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()

                                        iResult = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                        If iResult <> 0 Then
                                            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strMsg)
                                        End If

                                        iResult = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                        If iResult <> 0 Then
                                            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strMsg)
                                        End If
                                    End If
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then Exit Do
                                    Thread.Sleep(1000)
                                Loop
                            Catch excpt As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
                                ' Sets Standby on the exception path so the device does not stay
                                ' in ClearLogs.
                                If Not Device Is Nothing Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strMsg)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                            Finally
                                m_Polling = True
                            End Try
                        End If

                        ' Idle keep-alive. Unless the last command contains "EP,R", a
                        ' DeviceConnectionConfirmRead is sent once 58 seconds have passed since
                        ' LastSendTime. The log shows the idle time and nine characters of
                        ' LastCommand after its first character.
                        If InStr(LastCommand, "EP,R") = 0 AndAlso LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                            iResult = DeviceConnectionConfirmRead()
                        End If
                    End If
                End If
                ' 100 ms between passes in both modes.
                System.Threading.Thread.Sleep(100)
            Loop
        Catch excpt As Exception
            ' An exception that escapes the inner handlers ends the loop, so this thread stops
            ' polling for good after logging it.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' One check of the cradle slot, run from Polling. The RC reply and the serial read from the
    ''' instrument show whether an instrument arrived, left, was swapped or is still there. The
    ''' method then attaches a new EAGLE2, deletes the old record, finishes a pending download, or
    ''' runs the battery and auto power-off checks. Failures raise errors that the handlers below
    ''' count, and the Finally sets STS_ERROR once the count passes TimeOutB.
    ''' </summary>
    Friend Sub CradleCheck()
        Dim msg As String = Nothing
        Try
            Dim tmpDevice As BaseDevice = Nothing
            Dim newDevice As BaseDevice = Nothing
            Dim newCradle As BaseCradle = Nothing
            Dim oldSerialNo As String = ""
            Dim newSerialNo As String = ""
            Dim deviceConnectResponse As String = ""
            Dim iResult As Integer
            Try
                ' Device is copied once, so the rest of the pass works on that object even if
                ' Device is reassigned.
                If Not Device Is Nothing Then
                    tmpDevice = Device
                    oldSerialNo = tmpDevice.SerialNo
                    ' During Download the RC query is skipped and the model text is used as the
                    ' reply. It only has to differ from "NOTUSED" and "BUSY" for the instrument to
                    ' count as present.
                    If tmpDevice.Status = BaseDevice.EnumStatus.Download Then
                        deviceConnectResponse = tmpDevice.Model
                    Else
                        deviceConnectResponse = ""
                    End If
                Else
                    tmpDevice = Nothing
                    oldSerialNo = ""
                    deviceConnectResponse = ""
                End If

                Dim errsave As BaseCradle.EnumErrString
                errsave = CradleErrString
                ' Reset on every pass before any early exit, so an earlier DuplicateSerialNo lasts
                ' only until the next pass.
                CradleErrString = BaseCradle.EnumErrString.Standby
                ' EnablePolling is checked between steps so a pass stops early once it turns
                ' False. The Finally below still runs on these exits.
                If Not EnablePolling Then Exit Sub

                If deviceConnectResponse = "" Then
                    iResult = Me.DeviceConnectionConfirmRead()
                    If iResult <> 0 Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        ' Err.Raise throws, so control goes to the generic Catch below, which
                        ' counts the failure.
                        Err.Raise(vbObjectError + 513, , msg)
                    End If
                    deviceConnectResponse = Me.DeviceConnectionConfirm.Read
                End If

                ' Any RC reply other than "NOTUSED" or "BUSY" means there is an instrument to talk
                ' to.
                If deviceConnectResponse <> "NOTUSED" And deviceConnectResponse <> "BUSY" Then
                    If Not EnablePolling Then Exit Sub
                    'デバイス通信
                    newDevice = New EAGLE2
                    newDevice.Cradle = Me
                    ' The exception handlers below pass this same ID to RemoveDeviceByID when they
                    ' discard newDevice. datetimeTmp later gives the download duration.
                    newDevice.ID = &HFFFFFFFF
                    newDevice.datetimeTmp = Now

                    iResult = newDevice.SerialNumberRead()
                    If iResult <> 0 Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                        Err.Raise(vbObjectError + 513, , msg)
                    End If

                    ' If g_Cradles returns a cradle on a different port for this serial, the new
                    ' object is dropped and this cradle's Device is cleared and marked
                    ' DuplicateSerialNo. The raised error is then counted like any other failure.
                    newCradle = g_Cradles.cradleByDeviceSerialNo(newDevice.SerialNumber.Read)
                    If Not newCradle Is Nothing AndAlso newCradle.PortName <> PortName Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(newDevice.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(1, msg)
                        newDevice = Nothing
                        Me.Device = newDevice
                        newCradle = Nothing
                        Me.CradleErrString = BaseCradle.EnumErrString.DuplicateSerialNo
                        g_MainForm.RefreshDeviceList()
                        Err.Raise(vbObjectError + 513, , msg)
                    Else
                        newDevice.SerialNo = newDevice.SerialNumber.Read
                        newSerialNo = newDevice.SerialNumber.Read
                    End If

                    If EnablePolling = False Then Exit Sub
                    ' First sighting. The new object becomes Device. newDevice then gets
                    ' DeviceConnectionConfirmRead with "SM-EG2", the cradle's EX data for its
                    ' display, a second DeviceConnectionConfirmRead with empty text, and
                    ' Prepare_read. The connect calls' return codes are not acted on.
                    If oldSerialNo = "" And newSerialNo <> "" Then

                        'デバイス通信
                        Device = newDevice
                        '繰り返し接続
                        iResult = newDevice.DeviceConnectionConfirmRead("SM-EG2")
                        If iResult <> 0 Then
                        End If

                        ' RefreshDisplay runs only when the cradle's EX read succeeded, so
                        ' m_InstrumentDisplayData is current.
                        iResult = InstrumentDisplayRead()
                        If iResult = 0 Then
                            newDevice.RefreshDisplay(m_InstrumentDisplayData)
                        End If
                        'Flush the display
                        iResult = newDevice.DeviceConnectionConfirmRead("")
                        If iResult <> 0 Then
                        End If

                        newDevice.Prepare_read()

                    ElseIf oldSerialNo <> "" And newSerialNo <> "" And newSerialNo <> oldSerialNo Then
                        ' A different serial appeared in the same slot. The old record is deleted
                        ' on this pass, and the newly read object is not attached here.
                        Delete_object(oldSerialNo)
                    ElseIf oldSerialNo <> "" And newSerialNo <> "" And newSerialNo = oldSerialNo Then
                        ' The same instrument is still present, so the newly read object is
                        ' discarded and tmpDevice is used.
                        newDevice = Nothing
                        ' The download steps run only while m_Polling is True and the status is
                        ' Download. Otherwise the battery and auto power-off checks run.
                        If m_Polling And tmpDevice.Status = BaseDevice.EnumStatus.Download Then
                            Dim dt As Date
                            dt = Now
                            Dim dur As TimeSpan
                            ' Time since the object was created on first sighting, logged as
                            ' minutes:seconds; 125 seconds prints "02:05".
                            dur = dt.Subtract(tmpDevice.datetimeTmp)
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & tmpDevice.SerialNo & ") " & Format(Int(dur.TotalMinutes), "00") & ":" & Format(dur.Seconds, "00"))

                            '繰り返し接続
                            iResult = tmpDevice.DeviceConnectionConfirmRead("SM-EG2")
                            If iResult <> 0 Then
                            End If

                            iResult = InstrumentDisplayRead()
                            If iResult = 0 Then
                                tmpDevice.RefreshDisplay(m_InstrumentDisplayData)
                            End If
                            'Flush the display
                            iResult = tmpDevice.DeviceConnectionConfirmRead("")
                            If iResult <> 0 Then
                            End If

                            ' A failed getAllParameter raises Message570 and skips the log clear,
                            ' AutoCheck and charge-state steps.
                            iResult = tmpDevice.getAllParameter()
                            If iResult <> 0 Then
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), oldSerialNo, "", "")
                                Err.Raise(vbObjectError + 513, , msg)
                            Else
                                ' Logs are cleared only when the instrument reports Downloaded and
                                ' ClearLogAfterStored is set. The wait loop ends on a read error,
                                ' on completion or after one minute, and then sets Standby.
                                If tmpDevice.Downloaded And g_Setting.ClearLogAfterStored Then
                                    'Clear log
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), newSerialNo, "", "")
                                    g_MainForm.WriteLogList(1, msg)
                                    tmpDevice.Status = BaseDevice.EnumStatus.ClearLogs
                                    iResult = tmpDevice.DataLogClearExec()
                                    If iResult <> 0 Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), tmpDevice.SerialNo, "", "")
                                        g_MainForm.WriteLogList(1, msg)
                                    Else
                                        Dim clearWaitTo As Date = Now.AddMinutes(1)
                                        ' Checks once a second. The timeout test fires only while
                                        ' Complete is still False, so a completion seen after the
                                        ' minute still counts as success.
                                        Do While True
                                            iResult = tmpDevice.BalvePompRead()
                                            If iResult <> 0 OrElse (Not tmpDevice.DataLogClear.Complete AndAlso Now > clearWaitTo) Then
                                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), tmpDevice.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, msg)
                                                Exit Do
                                            End If

                                            'Delete
                                            If tmpDevice.DataLogClear.Complete Then
                                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), tmpDevice.SerialNo, "", "")
                                                g_MainForm.WriteLogList(1, msg)
                                                Exit Do
                                            End If
                                            Thread.Sleep(1000)
                                        Loop
                                        tmpDevice.Status = BaseDevice.EnumStatus.Standby
                                    End If
                                End If

                                ' AutoCheck runs after any log clear, and only when
                                ' getAllParameter succeeded.
                                AutoCheck(tmpDevice)
                            End If

                            iResult = ChargeStateRead()
                            ' State 2 sets Charge status, only after a successful read, so a
                            ' failed read cannot act on the previous State.
                            If iResult = 0 AndAlso ChargeState.State = 2 Then
                                tmpDevice.Status = BaseDevice.EnumStatus.Charge
                                tmpDevice.intTmp = 0
                            End If

                            ' STS_FAILURE is kept; any other status becomes STS_NORMAL. The error
                            ' count restarts after a completed download pass.
                            If CradleStatus <> BaseCradle.EnumStatus.STS_FAILURE Then
                                CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                            End If
                            CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()
                        Else
                            If Not EnablePolling Then Exit Sub
                            ' Each helper call sits between EnablePolling checks, so a stop
                            ' request takes effect between them.
                            BatteryCheck(tmpDevice)
                            If Not EnablePolling Then Exit Sub
                            AutoPowerOff(tmpDevice)
                            If Not EnablePolling Then Exit Sub
                        End If
                    End If
                Else
                    ' The slot reports nothing in use, so a previously attached instrument is
                    ' deleted and the cradle status reset.
                    If oldSerialNo <> "" Then
                        Delete_object(oldSerialNo)
                        CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                    End If
                    ' Both LEDs are switched off only when BUMP and then CAL read 2, and CAL is
                    ' read only if BUMP was 2. Return codes are not checked, because a failed read
                    ' leaves 0.
                    CradleLEDRead(BaseCradle.EnumLEDPosition.BUMP)
                    If CradleLED.Read = 2 Then
                        CradleLEDRead(BaseCradle.EnumLEDPosition.CAL)
                        If CradleLED.Read = 2 Then
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        End If
                    End If
                End If

                ' A pass that gets here without an exception clears an earlier STS_ERROR.
                If CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                    CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL " & "CradleEAGLE2")
                End If

            Catch excpt As Threading.ThreadAbortException
                ' On thread abort, a half-built newDevice is removed from g_Cradles under the ID
                ' it was given.
                If Not newDevice Is Nothing Then
                    g_Cradles.RemoveDeviceByID(&HFFFFFFFF)
                    newDevice = Nothing
                End If

            Catch excpt As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
                If Not newDevice Is Nothing Then
                    g_Cradles.RemoveDeviceByID(&HFFFFFFFF)
                    newDevice = Nothing
                End If
                If Not EnablePolling Then Exit Sub

                ' The recovery RC query would overwrite LastCommand, so the old value is saved and
                ' restored. The idle check in Polling therefore still sees the value from before
                ' this query.
                Dim wkLastCommand As String
                wkLastCommand = LastCommand
                iResult = DeviceConnectionConfirmRead()
                deviceConnectResponse = Me.DeviceConnectionConfirm.Read
                LastCommand = wkLastCommand

                ' The failure counts toward STS_ERROR only if the slot still reports an
                ' instrument. If it reports "NOTUSED" or "BUSY", the device goes to Standby
                ' instead.
                If deviceConnectResponse <> "NOTUSED" And deviceConnectResponse <> "BUSY" Then
                    CradleErrorCount += 1
                Else
                    If Not tmpDevice Is Nothing Then tmpDevice.Status = BaseDevice.EnumStatus.Standby
                    If Not newDevice Is Nothing Then newDevice.Status = BaseDevice.EnumStatus.Standby
                End If

            Finally
                ' Runs on every exit, Exit Sub included. Once the count passes TimeOutB it is
                ' pinned at TimeOutB + 1. With TimeOutB 5, the sixth consecutive failure sets
                ' STS_ERROR and later failures keep the count at 6. The message repeats on each
                ' such pass.
                If CradleErrorCount > g_Setting.TimeOutB Then
                    CradleErrorCount = g_Setting.TimeOutB + 1
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                    g_MainForm.WriteLogList(1, msg)
                    CradleStatus = BaseCradle.EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR " & "CradleEAGLE2")
                End If
            End Try


        Catch UnauthorizedAccessException As UnauthorizedAccessException
            'Access Denied
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch excpt As Threading.ThreadAbortException
        Catch excpt As Exception
            ' Errors outside the inner Try, such as from its Finally, are logged and reported as
            ' Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only if some USB device whose WMI reference contains the fixed
    ''' VID_23B1&amp;PID_0002 pattern has a PortName registry value equal to m_CommPort. Otherwise
    ''' the cradle calls Dispose(True) and False is returned, so Polling skips CradleCheck.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim Searcher As ManagementObjectSearcher = Nothing
        Dim Results As ManagementObjectCollection = Nothing
        Dim Queryobj As ManagementObject
        Dim Dvc As String
        Dim msg As String
        Dim pos As Integer
        Dim found As Boolean = False
        Dim regStr As String = ""
        Dim BaseKey As RegistryKey
        Dim vNames() As String
        Dim portNum As String
        Dim i As Integer

        Try
            Searcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice")
            Results = Searcher.Get()
            For Each Queryobj In Results
                Dvc = CStr(Queryobj("Dependent"))
                Dvc = Dvc.ToUpper      'Convert to Upper
                ' Dependent is upper-cased first so the pattern match ignores case.
                pos = InStr(Dvc, "\VID_23B1&PID_0002\")
                If pos <> 0 Then
                    ' In the Dependent reference path the backslashes are doubled and the key
                    ' value ends with a quote. Adding 1 skips the second backslash, and the next
                    ' line drops the quote, leaving the device instance ID.
                    regStr = Mid(Dvc, pos + Len("\VID_23B1&PID_0002\") + 1)
                    regStr = Mid(regStr, 1, Len(regStr) - 1)
                    ' The PortName value under this instance's Device Parameters key names the
                    ' serial port bound to the device.
                    regStr = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0002\\" & regStr & "\Device Parameters"
                    BaseKey = Registry.LocalMachine.OpenSubKey(regStr)
                    If Not BaseKey Is Nothing Then
                        vNames = BaseKey.GetValueNames()
                        For i = 0 To vNames.GetUpperBound(0)
                            If vNames(i) = "PortName" Then
                                portNum = CStr(BaseKey.GetValue(vNames(i)))
                                ' All matching devices are checked and found is never reset, so
                                ' one match is enough.
                                If m_CommPort = portNum Then found = True
                            End If
                        Next i
                        BaseKey.Close()
                    End If
                End If
                Queryobj.Dispose()
            Next
        Catch UnauthorizedAccessException As UnauthorizedAccessException
            'Access Denied
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
        Catch excpt As System.Management.ManagementException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
        Catch excpt As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
        Finally
            ' Releases the WMI collection and searcher on every path.
            If Not Results Is Nothing Then Results.Dispose()
            If Not Searcher Is Nothing Then Searcher.Dispose()
        End Try
        ' found stays False when an access-denied or WMI error happens before a match, which also
        ' leads to the dispose branch.
        If found Then
        Else
            Try
                ' Errors from Dispose are swallowed so the caller still gets False.
                Dispose(True)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & CStr(m_Address) & " Not found ???")
            Catch UnauthorizedAccessException As UnauthorizedAccessException
                'Access Denied
            Catch excpt As Exception
            End Try
        End If
        Return found
    End Function
#End Region
End Class
