' Reads and writes a set of the instrument's settings and downloads its log memory into the
' database. Each setting method first sets m_CommTimeOut from g_Setting.TimeOutA. It then sends a
' two-letter command, a control letter (R or W) and a data string through MakeCmdStrAndSendCmdStr,
' and parses the reply from index 10 into an m_ field that a read-only property or base member
' exposes. Most write methods resend until the reply echoes the data sent, bounded by
' g_Setting.MaxRetry. DownloadLogs dumps the whole flash memory to a file and runs a series of
' file readers inside one database transaction, while FlashMemoryPartRead fetches only the
' calibration sectors.
Imports System.Threading
Imports DockingE2.DBConstant
Imports DockingE2.General
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseCradle

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Variables"
#End Region
#Region "Methods"
    ''' <summary>
    ''' Sends isDry as decimal text, for example 1 becomes "1", and succeeds once the reply echoes
    ''' it. Only the first echoed character is parsed into m_ShDry.Read, so only a one-digit value
    ''' is read back in full.
    ''' </summary>
    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try

            ' The timeout is a shared field, so it is set anew before each exchange rather than
            ' assumed.
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "SQ"
            sCTL = "W"
            sDAT = CStr(isDry)
            sRcvData = ""

            ' The counter starts at 1 and is tested only after a mismatch, so there are MaxRetry +
            ' 1 sends in all. With MaxRetry 2, the third mismatch sees 3 > 2 and returns
            ' SettingError.
            intRetryCount = 1
            While True
                ' The reply is read back from sRcvData from index 10 onward. A reply too short for
                ' the Substring throws, and the method returns -9.
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                ' A non-zero send result ends the method at once with that code; only a mismatched
                ' echo is retried.
                If intRet <> 0 Then Return intRet
                If sDAT = sRcvData.Substring(10, sDAT.Length) Then Exit While
                ' SettingError here means the device kept answering with different data, not that
                ' the send failed.
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While
            m_ShDry.Read = CInt(sRcvData.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Holds the value last parsed by ShDryAirRead, with -1 when the reply field was all D
    ''' characters.
    ''' </summary>
    Public ReadOnly Property ShDryAir() As StructureCommandResponse4
        Get
            Return m_ShDryAir
        End Get
    End Property

    ''' <summary>
    ''' Sends an SP read with no data and decodes an eight-character hexadecimal field from the
    ''' reply into m_ShDryAir.Read.
    ''' </summary>
    Public Function ShDryAirRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Dim sAdj As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "SP"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""

            intRetryCount = 1
            While True
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                If intRet <> 0 Then Return intRet
                ' With sDAT empty, this compares zero characters and always matches once the reply
                ' reaches index 10, so the loop ends after the first successful send.
                If sDAT = sRcvData.Substring(10, sDAT.Length) Then Exit While
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While

            ' Takes characters 10 to 17 and trims them; a reply shorter than 18 characters throws
            ' and gives Ret.Others.
            sAdj = sRcvData.Substring(10, 8).Trim
            ' The literal all-D field is kept apart as -1 and is never passed to Hex2Single.
            If sAdj = "DDDDDDDD" Then
                m_ShDryAir.Read = -1
            Else
                ' CInt rounds the Single to the nearest integer with halves going to the even
                ' neighbour, so 2.5 becomes 2 and 3.5 becomes 4.
                m_ShDryAir.Read = CInt(Hex2Single(sAdj))
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try

    End Function
    ''' <summary>
    ''' Makes a single MP read with no retry loop. It splits the reply into a one-digit on/off flag
    ''' at index 10 and a four-character password at index 12, skipping the character at index 11.
    ''' </summary>
    Public Function PasswordSetRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "MP"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""
            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)

            If intRet <> 0 Then Return intRet

            ' CInt of a non-numeric flag character throws, which ends in Ret.Others with
            ' m_Password left unchanged because it is assigned afterwards.
            m_PasswordOnOff.Read = CInt(sRcvData.Substring(10, 1))
            m_Password.Read = sRcvData.Substring(12, 4)

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Sends the flag and password joined by a comma, for example isOn 1 and dat "1234" give
    ''' "1,1234". Unlike the other write methods here, there is no echo loop; the reply is parsed
    ''' once with the same offsets as PasswordSetRead.
    ''' </summary>
    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "MP"
            sCTL = "W"
            sDAT = CStr(isOn) & "," & dat
            sRcvData = ""
            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)

            If intRet <> 0 Then Return intRet

            ' The stored values come from the reply, so m_PasswordOnOff and m_Password reflect
            ' what the device returned rather than the arguments.
            m_PasswordOnOff.Read = CInt(sRcvData.Substring(10, 1))
            m_Password.Read = sRcvData.Substring(12, 4)

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Last on/off value from CalLimitChekALLRead or CalLimitChekALLWrite; -1 after a NAK reply.
    ''' </summary>
    Public ReadOnly Property CalLimitChekALL() As Short
        Get
            Return m_CalLimitChekALL
        End Get
    End Property
    ''' <summary>
    ''' Clears m_CalLimitChekALL to 0 first, so a reply that throws while parsing leaves 0 rather
    ''' than an older value.
    ''' </summary>
    Public Function CalLimitChekALLRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_CalLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "SW"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
            ' A NAK in the first data position is stored as -1. Any other character must be a
            ' digit, or CShort throws and the method returns Ret.Others.
            If sRcvData.Substring(10, 1) <> NAK Then
                m_CalLimitChekALL = CShort(sRcvData.Substring(10, 1))
            Else
                m_CalLimitChekALL = -1
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Uses the same echo-and-retry scheme as ShDryWrite on the SW command; the echoed first
    ''' character becomes the new m_CalLimitChekALL.
    ''' </summary>
    Public Function CalLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "SW"
            sCTL = "W"
            sDAT = CStr(isOn)
            sRcvData = ""

            intRetryCount = 1
            While True
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                If intRet <> 0 Then Return intRet
                If sDAT = sRcvData.Substring(10, sDAT.Length) Then Exit While
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While

            m_CalLimitChekALL = CShort(sRcvData.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Mirrors CalLimitChekALL for the BW command, with -1 after a NAK and 0 after a read that
    ''' threw.
    ''' </summary>
    Public ReadOnly Property BumpLimitChekALL() As Short
        Get
            Return m_BumpLimitChekALL
        End Get
    End Property
    ''' <summary>
    ''' Follows CalLimitChekALLRead step for step on BW: reset to 0, a single send, NAK gives -1,
    ''' and a digit is stored.
    ''' </summary>
    Public Function BumpLimitChekALLRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_BumpLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "BW"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
            If sRcvData.Substring(10, 1) <> NAK Then
                m_BumpLimitChekALL = CShort(sRcvData.Substring(10, 1))
            Else
                m_BumpLimitChekALL = -1
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Echo-and-retry write of BW. After MaxRetry + 1 mismatched echoes it returns SettingError,
    ''' and m_BumpLimitChekALL keeps its old value.
    ''' </summary>
    Public Function BumpLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "BW"
            sCTL = "W"
            sDAT = CStr(isOn)
            sRcvData = ""

            intRetryCount = 1
            While True
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                If intRet <> 0 Then Return intRet
                If sDAT = sRcvData.Substring(10, sDAT.Length) Then Exit While
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While

            m_BumpLimitChekALL = CShort(sRcvData.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Value from PumpOffDisplayRead or PumpOffDisplayWrite: 0 if the last read threw, -1 after a
    ''' NAK.
    ''' </summary>
    Public ReadOnly Property PumpOffDisplay() As Short
        Get
            Return m_PumpOffDisplay
        End Get
    End Property
    Public Function PumpOffDisplayRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_PumpOffDisplay = 0
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "X8"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
            ' Return code -3 is let through together with 0, so the reply is still parsed and a
            ' NAK there yields -1 and Success; any other non-zero code is returned as is.
            If intRet <> 0 AndAlso intRet <> -3 Then Return intRet
            If sRcvData.Substring(10, 1) <> NAK Then
                m_PumpOffDisplay = CShort(sRcvData.Substring(10, 1))
            Else
                m_PumpOffDisplay = -1
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Echo-and-retry write of X8. Here a non-zero send result, -3 included, is returned at once,
    ''' unlike in the read.
    ''' </summary>
    Public Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "X8"
            sCTL = "W"
            sDAT = CStr(isOn)
            sRcvData = ""

            intRetryCount = 1
            While True
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                If intRet <> 0 Then Return intRet
                If sDAT = sRcvData.Substring(10, sDAT.Length) Then Exit While
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While

            ' Parses the echoed digit rather than storing isOn, so the field reflects the device's
            ' reply.
            m_PumpOffDisplay = CShort(sRcvData.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Clears m_battery.Read, then reads one hexadecimal digit at index 10 by prefixing &amp;H, so
    ''' "A" gives 10 and "F" gives 15. A non-hex character throws and gives Ret.Others with the
    ''' value left at 0.
    ''' </summary>
    Public Overrides Function BatteryRead() As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_battery.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "HB"
            sCTL = "R"
            sDAT = ""
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
            If intRet <> 0 Then Return intRet

            m_battery.Read = CInt("&H" & sRcvData.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends dat as uppercase hexadecimal text from Hex, for example 12 becomes "C". Only the first
    ''' reply character is parsed back, the same way as in BatteryRead, so at most 15 can be stored.
    ''' </summary>
    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "HB"
            sCTL = "W"
            sDAT = Hex(dat)
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
            If intRet <> 0 Then Return intRet

            m_battery.Read = CInt("&H" & sRcvData.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    Public Overrides Function CATAlarmRead() As Integer

    End Function
    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer

    End Function
    Public Overrides Function LCDContrastRead() As Integer

    End Function
    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer

    End Function
    Public Overrides Function SubADValueRead() As Integer

    End Function
    Public Overrides Function Station_UserRead() As Integer

    End Function
    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer

    End Function

    Public Overrides Function GasCombinationRead() As Integer

    End Function
    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer

    End Function
    Public Overrides Function GasFullScaleRead() As Integer

    End Function
    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer

    End Function
    Public Overrides Function GasDigitRead() As Integer

    End Function
    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer

    End Function
    Public Overrides Function GasUnitRead() As Integer

    End Function
    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    Public Overrides Function ConversionOnOffRead() As Integer

    End Function
    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function PasswordOnOffRead() As Integer

    End Function
    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function PasswordRead() As Integer

    End Function
    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer

    End Function
    Public Overrides Function IRAutoRangeRead() As Integer

    End Function
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer

    End Function
    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer

    End Function
    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer

    End Function
    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

    End Function
    Public Overrides Function GasRatioRead() As Integer

    End Function
    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    Public Overrides Function ConvCntRead() As Integer

    End Function
    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer

    End Function
    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

    End Function
    Public Overrides Function GasNameRead() As Integer

    End Function
    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer

    End Function
    Public Overrides Function GasSensorTypeRead() As Integer

    End Function
    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    Public Overrides Function GasPointRead() As Integer

    End Function
    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    Public Overrides Function ZeroSuppressRead() As Integer

    End Function
    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    Public Overrides Function CatMeEVRead() As Integer

    End Function
    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer

    End Function
    Public Overrides Function CatMeH2DARead() As Integer

    End Function
    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer

    End Function
    Public Overrides Function CatMeZeroDARead() As Integer

    End Function
    Public Overrides Function MEZeroSpanRead() As Integer

    End Function
    Public Overrides Function FactorySaveSetWrite() As Integer

    End Function
    Public Overrides Function FactoryRestoreWrite() As Integer

    End Function
    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

    End Function
    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

    End Function
    Public Overrides Function MEDispAliveDispRead() As Integer

    End Function
    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer

    End Function
    Public Overrides Function LogaRemainDispRead() As Integer

    End Function
    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function LoggerPointerRead() As Integer

    End Function
    Public Overrides Function SubBoardWrite() As Integer

    End Function

    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer

    End Function
    Public Overrides Function OtherEVRead() As Integer

    End Function
    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function LogoDispRead() As Integer

    End Function
    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function GasNameDispRead() As Integer

    End Function
    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function DateTimeDispRead() As Integer

    End Function
    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function UserLogoRead() As Integer

    End Function
    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer

    End Function
    Public Overrides Function FlowVolumeRead() As Integer

    End Function
    ''' <summary>
    ''' Sends an RC read whose data is dat padded with spaces to seven characters; PadRight never
    ''' shortens, so a longer dat is sent whole. Success rests only on the send result, and nothing
    ''' from the reply is stored.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer

        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "RC"
            sCTL = "R"
            sDAT = dat.PadRight(7, " "c)
            sRcvData = ""

            intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)

            If intRet <> 0 Then Return intRet

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function


    ''' <summary>
    ''' Sends dat under EX with the write control. Instead of an echo, it waits for CTRL_ACK in the
    ''' first data position, retrying until MaxRetry + 1 sends have failed.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Dim sCMN As String
        Dim sCTL As String
        Dim intRetryCount As Integer
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "EX"
            sCTL = "W"
            sDAT = dat
            sRcvData = ""

            intRetryCount = 1
            While True
                intRet = MakeCmdStrAndSendCmdStr(sCMN, sCTL, sDAT, CTRL_EOT, sRcvData, 10)
                If intRet <> 0 Then Return intRet
                If CTRL_ACK = sRcvData.Substring(10, 1) Then Exit While
                If intRetryCount > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                intRetryCount = intRetryCount + 1
            End While

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    Public Overrides Function catOnOffRead() As Integer

    End Function
    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer

    End Function

    ''' <summary>
    ''' Arguments are passed in a different order from the other calls: cmd takes the command
    ''' position, "C" the control position and the empty string the data position.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Dim sCMN As String
        Dim sCTL As String
        Dim sDAT As String
        Dim intRet As Integer
        Dim sRcvData As String
        Dim i As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            sCMN = "C"
            sCTL = ""
            sDAT = ""
            sRcvData = ""
            intRet = MakeCmdStrAndSendCmdStr(cmd, sCMN, sCTL, CTRL_EOT, sRcvData, 10)
            ' Both the raw send code and a Boolean derived from it are kept in m_Complete; any
            ' non-zero code counts as not complete.
            m_Complete.Ret = intRet
            If intRet = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As System.Exception
            ' An exception returns False and leaves m_Complete as set by any earlier call.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Dumps the whole flash memory to a .DAT file, parses its sections into the database in one
    ''' transaction, and then returns the device to standby. Downloaded reports whether every step
    ''' succeeded. The return value stays at its default 0 unless the dump fails (its code is
    ''' returned) or the database work throws (-9).
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer
        Dim sTempFilePath As String = ""
        Dim tmpCon As OleDbCon = Nothing 'center systemdatabase connection
        Dim strLog As String
        Dim intCradleSN As Integer
        Dim intRet As Integer
        Dim strlock As String
        Dim tmdt As ThreadAbortException
        Dim ex As Exception, tmp As Exception
        Try

            strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, strLog)

            ' The file name is built only from ValideName(SerialNo) and Model, so each download of
            ' the same instrument and model reuses the same file in the startup folder's log
            ' subfolder.
            sTempFilePath = Application.StartupPath & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"

            ' Downloaded starts true. The dump-failure branch clears it and returns, skipping the
            ' status reset below, while the outer Finally still runs with no connection to close.
            Downloaded = True
            intRet = FlashMemoryDumpRead(sTempFilePath)
            If intRet <> 0 Then Downloaded = False : strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "") : g_MainForm.WriteLogList(1, strLog) : Return intRet
            ' Status goes Busy and cradle polling is turned on only after the dump has succeeded.
            Status = EnumStatus.Busy
            Cradle.EnablePolling = True
            tmpCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            intCradleSN = ID
            strlock = "<DB_PASSWORD>"
            ' The lock object is a string literal, and literals are interned, so every run of this
            ' method in the process locks the same object and the database imports of different
            ' devices run one at a time.
            Monitor.Enter(strlock)
            Try
                tmpCon.BeginTrans()
                ' The interval trend reader assigns Downloaded from its own result, resetting it
                ' to True on success. Each later reader can only clear it, and every reader runs
                ' even after an earlier one fails.
                intRet = IntervalTrendFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False Else Downloaded = True
                intRet = SnapShotFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False
                intRet = AlarmTrendFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False
                intRet = AlarmEventFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False
                intRet = TroubleEventFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False
                ' Unlike the other readers, this one gets an empty string, a fixed early date and
                ' True, where FlashMemoryPartRead passes a cradle, a PC date and False.
                intRet = CalibrationHistoryFileRead("", #1/1/1900#, tmpCon, sTempFilePath, True)
                If intRet <> 0 Then Downloaded = False
                intRet = PowerOnOffEventFileRead(intCradleSN, tmpCon, sTempFilePath)
                If intRet <> 0 Then Downloaded = False

                ' Reader failures come back as return codes, not exceptions, so the transaction is
                ' committed even when Downloaded has been cleared; only an exception reaches the
                ' rollback.
                tmpCon.CommitTrans()
                ' The completion message is written only when all seven readers returned 0.
                If Downloaded = True Then strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "") : g_MainForm.WriteLogList(1, strLog)
            Catch thex As System.Threading.ThreadAbortException
                tmdt = thex
            Catch ex1 As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex1.Message & vbNewLine & ex1.StackTrace)
                tmpCon.RollbackTrans()  'rollback
                Downloaded = False
                strLog = g_ClsAppMessage.GetMessage("Message568")
                g_MainForm.WriteLogList(1, strLog)
                ' Assigning the function name sets the result to -9 without leaving, so the
                ' Finally blocks and the status reset still run.
                DownloadLogs = -9
            Finally
                ' Monitor.Enter sits outside this Try, so Exit is reached only after the lock was
                ' taken.
                Monitor.Exit(strlock)
            End Try
        Finally
            ' Closes the database connection on every exit path, including the early return after
            ' a failed dump, where tmpCon is still Nothing.
            If Not tmpCon Is Nothing Then tmpCon.Disconnect() : tmpCon = Nothing
        End Try
        'reset status
        Try

            ' This block runs unless the dump-failure return was taken.
            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()

            ' Both cradle LEDs, CAL and BUMP, are set to orange. A failure of either is only
            ' logged with the cradle's port and does not change the result.
            intRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If intRet <> 0 Then strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "") : g_MainForm.WriteLogList(1, strLog)
            intRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If intRet <> 0 Then strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "") : g_MainForm.WriteLogList(1, strLog)
            ' The auto power-off deadline restarts from now, g_Setting.WaitingTimeForAutoPowerOff
            ' seconds ahead.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch tem As Exception
            ' Errors during the reset are logged and swallowed, so they never alter the result
            ' already set.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tem.Message & vbNewLine & tem.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' This reads the calibration sectors from the instrument into the file and loads the
    ''' calibration history from it. Any exception gives -9 after the connection is closed.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        Dim intRet As Integer
        Dim intSP, intEP, intSPLast As Integer
        Dim tmpCon As OleDbCon = Nothing
        ' mBinDumpPath is recorded and the file is initialised to FLASH_SIZE before the Try, so an
        ' exception from InitializeBinary reaches the caller instead of becoming -9.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            ' Sector offsets are divided by IRDA_GETN to give block indices. Because / is floating
            ' division and the assignment rounds to Integer, an offset that is not a whole number
            ' of blocks lands on the nearest block.
            intSP = CalibrationSectorSp / IRDA_GETN
            intEP = CalibrationSectorEp / IRDA_GETN

            ' The last block of a sector is its first block plus the sector size in blocks, minus
            ' one. For example, a sector at 4096 with size 4096 and 128-byte blocks runs from
            ' block 32 to 63.
            intSPLast = intSP + CalibrationSectorSz / IRDA_GETN - 1
            Dim intEPLast As Integer = intEP + CalibrationSectorSz / IRDA_GETN - 1
            ' Only the first block of the start sector is fetched before inRecord is called on
            ' that sector, so the choice below costs a single block read.
            GetBinDump2(FilePath, intSP, intSP, 0)
            ' The result of inRecord picks what else to fetch: 1 reads the whole other sector, 2
            ' reads the rest of the start sector, and 3 or any other value reads nothing more.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    GetBinDump2(FilePath, intEP, intEPLast, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, intSP + 1, intSPLast, LG_CALIBRATION_SZ)
                Case 3
            End Select
            tmpCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            ' The database connection is opened only after the dump. The calibration history is
            ' loaded for the given cradle and PC date with the flag False, unlike in the full
            ' download.
            intRet = CalibrationHistoryFileRead(cradle, calDatePc, tmpCon, FilePath, False)

        Catch ex As Exception
            intRet = -9
        Finally
            ' The connection is closed whether the load returned normally or threw.
            If tmpCon IsNot Nothing Then tmpCon.Disconnect() : tmpCon = Nothing
        End Try
        Return intRet
    End Function

#End Region

End Class
