' Reads and writes device settings and live values over a text command exchange, and copies device
' memory blocks into a local binary file. The setting commands go through MakeCmdStrAndSendCmdStr
' with a two-letter flag, R or W, a parameter and CTRL_EOT. Each method parses the reply from
' character offset 10 onward, stores the result in a matching m_ field and returns a
' Cls_DockingE2.Ret code. Write methods resend until the device echoes the sent parameter. The
' dump path sets mBinDumpPath first, because inRecord reopens that file to inspect blocks
' GetBinDump2 has just written and decide how much of each log sector to fetch next.
Imports DockingE2.BaseCommunication

Partial Public Class GX2012
    Inherits BaseDevice

    '已篩選

    ' 以下為非設定可變資料項
    '類比值

#Region "設定可變資料項"

#Region "間隔測試週期"
    '寫入間隔測試週期參數
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' Cleared before sending, so any early return or exception leaves 0 rather than a
            ' value from an earlier call.
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "XP"
            sCmdKind = "W"
            ' The value goes out as at least four upper-case hex digits: 30 becomes "1E", then
            ' "001E". Values above &HFFFF give more digits, and the echo check below compares that
            ' full length.
            sSendParameter = Hex(intervalTrendCycle).PadLeft(4, "0")
            sReceiveParameter = ""
            Dim index As Integer = 1

            Dim nResult As Integer
            ' Retry count: with MaxRetry = 3, index takes the values 1, 2, 3 and 4 before 4 > 3
            ' returns SettingError, so the command is sent up to MaxRetry + 1 times.
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                ' The reply echoes the written parameter starting at character 10, and a match
                ' ends the loop. A reply shorter than 10 plus the parameter length makes Substring
                ' throw, which the Catch turns into Ret.Others.
                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            ' Taken from the echo rather than from the argument, so Read holds what the device
            ' reported: "001E" gives 30. Only the first four hex characters are parsed.
            m_IntervalTrendCycle.Read = CInt("&H" & sReceiveParameter.Substring(10, 4))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                  '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "校正提示"
    ' 讀取校正提示
    Public Overrides Function CalibrationReminderRead() As Integer
        Try
            m_CalibrationReminder.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SD"
            sCmdKind = "R"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            ' If the first payload character is CTRL_ACK, the device returned no value. Read keeps
            ' the 0 set above and the method still returns Success.
            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then                              '讀未加密直有回應
                m_CalibrationReminder.Read = sReceiveParameter.Substring(10, 1)
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function

    '寫入校正提示
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SD"
            sCmdKind = "W"
            ' The integer is converted to its decimal text, so 1 goes out as "1" and only one
            ' character of the echo is compared. A multi-digit or negative value widens the
            ' comparison to its full text length.
            sSendParameter = isOn
            sReceiveParameter = ""
            Dim index As Integer = 1
            Dim nResult As Integer
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            ' Only the single echoed character at offset 10 is stored, even if the sent text was
            ' longer.
            m_CalibrationReminder.Read = sReceiveParameter.Substring(10, 1)
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "校正週期檢查方式"
    ' 讀取校正週期檢查方式
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            m_CalibrationPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SM"
            sCmdKind = "R"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then                              '讀未加密直有回應
                ' Trim turns a space in that position into an empty string before it is stored.
                m_CalibrationPeriodCheckMethod.Read = sReceiveParameter.Substring(10, 1).Trim
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function

    '寫入校正週期檢查方式
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SM"
            sCmdKind = "W"
            ' Sent as decimal text, so the echo comparison covers as many characters as the number
            ' has, including a minus sign.
            sSendParameter = checkMethod
            sReceiveParameter = ""
            Dim index As Integer = 1

            Dim nResult As Integer
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            m_CalibrationPeriodCheckMethod.Read = sReceiveParameter.Substring(10, 1).Trim
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "校正週期日數"
    ' 讀取校正週期日數
    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SC"
            sCmdKind = "R"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then                              '讀未加密直有回應
                ' The interval arrives as four hex digits at offset 10, so "00B4" becomes 180.
                m_CalibrationInterval.Read = CInt("&H" & sReceiveParameter.Substring(10, 4))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function

    '寫入校正週期日數
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "SC"
            sCmdKind = "W"
            ' Encoded like the trend cycle: at least four hex digits, left-padded with zeros.
            sSendParameter = Hex(calibrationPeriod).PadLeft(4, "0")
            sReceiveParameter = ""
            Dim index As Integer = 1

            Dim nResult As Integer
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            ' Read back from the echoed hex, so the stored value is what the device confirmed.
            m_CalibrationInterval.Read = CInt("&H" & sReceiveParameter.Substring(10, 4))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "數據紀錄載入區塊最舊數據時是否覆蓋資料數據"
    ' 讀取數據紀錄載入區塊最舊數據時是否覆蓋資料數據
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            m_DataLogOverwriteOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "XW"
            sCmdKind = "R"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then                              '讀未加密直有回應
                ' Stored as the single character at offset 10, like the reminder flag.
                m_DataLogOverwriteOnOff.Read = sReceiveParameter.Substring(10, 1)
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function

    '寫入數據紀錄載入區塊最舊數據時是否覆蓋資料數據
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "XW"
            sCmdKind = "W"
            sSendParameter = isOn
            sReceiveParameter = ""
            Dim index As Integer = 1
            Dim nResult As Integer
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            ' The confirmed flag comes from the echo, not from isOn.
            m_DataLogOverwriteOnOff.Read = sReceiveParameter.Substring(10, 1)
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "LCD背光時間"
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            ' Reset first so a failed exchange leaves 0.
            m_LCDBacklightTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "XT"
            Dim sCmdKind As String = "R"
            Dim sSendParameter As String = ""
            Dim sReceiveParameter As String = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            ' This read has no CTRL_ACK check. An ACK reply makes the hex parse throw, and the
            ' method then returns Ret.Others.
            m_LCDBacklightTime.Read = CInt("&H" & sReceiveParameter.Substring(10, 4))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                  '通迅系統本身有問題
        End Try
    End Function

    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "XT"
            Dim sCmdKind As String = "W"
            ' Four or more hex digits, as in the other numeric writes; the echo must match all of
            ' them.
            Dim sSendParameter As String = Hex(time).PadLeft(4, "0")
            Dim sReceiveParameter As String = ""
            Dim index As Integer = 1

            Dim nResult As Integer
            Do
                nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                                      CTRL_EOT, sReceiveParameter, 10)
                If nResult <> 0 Then Return nResult

                If sSendParameter = sReceiveParameter.Substring(10, sSendParameter.Length) Then
                    Exit Do
                End If

                If index > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                index += 1
            Loop

            ' Trim strips padding inside the four echoed characters before the hex parse.
            m_LCDBacklightTime.Read = CInt("&H" & sReceiveParameter.Substring(10, 4).Trim)
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                  '通迅系統本身有問題
        End Try
    End Function
#End Region

#End Region

#Region "現在顯示濃度"
    Public Overrides Function NowDensityValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "DN"
            Dim sCmdKind As String = "R"
            Dim sSendParameter As String = ""
            Dim sReceiveParameter As String = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            ' A CTRL_ACK in place of data returns -5 instead of a Ret code. The stored sensor
            ' values are left as they were, since nothing here clears them.
            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then
                ' Each sensor uses a six-character slot: five characters of value plus one
                ' separator. Sensor 1 reads characters 10 to 14, and sensor 3 reads 22 to 26, so
                ' the reply must hold SensorCmdCount slots.
                For i As Integer = 1 To SensorCmdCount
                    Dim temp As String = sReceiveParameter.Substring(10 + (i - 1) * 6, 5).Trim
                    If temp <> "*****" Then   '過測定值上限或不可顯例外值請參照附錄A, GX-4000測定異常訊息測定異常訊息.(不含其他後告型的預熱中等後送型的數字, *必須為5個)
                        ' Conversion uses the decimal-point setting at the same index in
                        ' m_Point.Read.Point, so that array needs an entry for every sensor up to
                        ' SensorCmdCount.
                        m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, temp, m_Point.Read.Point(i - 1))  '參考其他指令 
                    Else
                        ' Five asterisks are not parsed; the slot is stored as the fixed value
                        ' 56797.0 instead.
                        m_NowDensityValue.Read.SensorValue(i - 1) = 56797.0F
                    End If
                Next
            Else
                Return -5
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "ROM版本號碼"
    Public Overrides Function RomNumberRead() As Integer
        Try
            ' Cleared to Nothing so a failure leaves no old version text behind.
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "VP"
            Dim sCmdKind As String = "R"
            Dim sSendParameter As String = ""
            Dim sReceiveParameter As String = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult
            ' Five characters from offset 10, trimmed, with no CTRL_ACK check. A shorter reply
            ' throws and yields Ret.Others.
            m_RomNumber.Read = sReceiveParameter.Substring(10, 5).Trim

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "SUM值"
    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "VS"
            Dim sCmdKind As String = "R"
            Dim sSendParameter As String = ""
            Dim sReceiveParameter As String = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult
            ' Four raw characters are kept as text, not parsed as a number.
            If sReceiveParameter.Substring(10, 1) <> CTRL_ACK Then
                m_SUMValue.Read = sReceiveParameter.Substring(10, 4)
            Else
                ' An ACK reply still returns Success, with "----" stored as the value.
                m_SUMValue.Read = "----"
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "類比值"
    Public Overrides Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim sCmdFlag As String = "HA"
            Dim sCmdKind As String = "R"
            Dim sSendParameter As String = ""
            Dim sReceiveParameter As String = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            Dim index As Integer
            Dim temp As String
            ' Seven channels, each four hex characters in a five-character slot: channel 0 reads
            ' 10 to 13 and channel 6 reads 40 to 43.
            For index = 0 To 6
                temp = sReceiveParameter.Substring(10 + index * 5, 4).Trim
                m_ADValue.Read.Ch(index) = CInt("&H" & temp)
            Next

            ' After the channels comes an eight-character field at 45, converted by Hex2Single.
            ' Two four-hex-digit fields follow at 54 and 59, each again one character apart, so
            ' the reply must be at least 63 characters long.
            m_ADValueAdd.externalAd = Hex2Single(sReceiveParameter.Substring(45, 8))
            m_ADValueAdd.data1 = CInt("&H" & sReceiveParameter.Substring(54, 4))
            m_ADValueAdd.data2 = CInt("&H" & sReceiveParameter.Substring(59, 4))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region
#Region "數據紀錄初始化"
    Public Overrides Function DataLogClearExec() As Integer
        Try
            m_DataLogClear.Complete = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "XC"
            sCmdKind = "W"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            ' Success is returned whether or not ACK arrives. Whether the clear happened is
            ' reported only through m_DataLogClear.Complete, which was set False above.
            If sReceiveParameter.Substring(10, 1) = CTRL_ACK Then
                m_DataLogClear.Complete = True
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "電源OFF"
    Public Overrides Function PowerOffWrite() As Integer
        Try
            m_PowerOff.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdFlag As String
            Dim sCmdKind As String
            Dim sSendParameter As String
            Dim sReceiveParameter As String

            sCmdFlag = "RO"
            sCmdKind = "W"
            sSendParameter = ""
            sReceiveParameter = ""

            Dim nResult As Integer
            nResult = MakeCmdStrAndSendCmdStr(sCmdFlag, sCmdKind, sSendParameter, _
                                              CTRL_EOT, sReceiveParameter, 10)
            If nResult <> 0 Then Return nResult

            ' Like the clear command, the outcome is carried by m_PowerOff.Write, while the return
            ' value reports only the exchange.
            If sReceiveParameter.Substring(10, 1) = CTRL_ACK Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others                          '通迅系統本身有問題
        End Try
    End Function
#End Region

#Region "FlashMemoryDumpRead"
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' This must be set before any inRecord call, since inRecord opens mBinDumpPath, not
        ' FilePath.
        mBinDumpPath = FilePath

        ' This call is outside the Try, so an exception here reaches the caller instead of
        ' becoming -9.
        InitializeBinary(FilePath, FLASH_SIZE)

        Try
            '=== Read Content ===

            Dim i As Long
            Dim x, y As Integer
            Dim sb, eb As Integer

            ' Sector addresses are byte addresses, and dividing by IRDA_GETN turns them into block
            ' numbers. x and y are the last blocks of PowerSectorSz-byte areas that start at
            ' blocks sb and eb.
            sb = PowerSectorSp / IRDA_GETN
            eb = PowerSectorEp / IRDA_GETN
            x = sb + PowerSectorSz / IRDA_GETN - 1
            y = eb + PowerSectorSz / IRDA_GETN - 1
            ' The first block is copied before inRecord examines it, because inRecord reads from
            ' the dump file, not from the device.
            GetBinDump2(FilePath, sb, sb)

            ' inRecord returns 1 when every record in the first block is all 0xFF, 2 when every
            ' record holds data, and 3 for a mix. With 3 or 0, only the first block of the power
            ' log is copied.
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ)
                Case 1
                    ' First block empty: blocks eb to y are copied instead. Copying stops after
                    ' the first of them that is not full of records.
                    GetBinDump2(FilePath, eb, y, LG_POWER_SZ)
                Case 2
                    ' First block full: the rest of the sector is copied, stopping after the first
                    ' block that contains an empty record.
                    GetBinDump2(FilePath, sb + 1, x, LG_POWER_SZ)
                Case 3
            End Select

            ' Ten consecutive alarm trend sectors of AlarmTrendSectorSz bytes each are visited. i
            ' is tested after the increment, so the body runs for i = 1 to 10.
            i = 1
            sb = AlarmTrendSectorSp / IRDA_GETN
            Do
                x = sb + AlarmTrendSectorSz / IRDA_GETN - 1
                ' y is the middle block of the sector. Blocks sb + 1 to y are copied whole, and y
                ' + 1 to x are copied only while they stay full of LG_ALARM_DATA_SZ records.
                y = sb + AlarmTrendSectorSz / IRDA_GETN / 2
                GetBinDump2(FilePath, sb, sb)

                ' With break set, the result is 2 or more only when the first header record holds
                ' data. Otherwise only the header block of this sector is kept.
                If inRecord(sb * IRDA_GETN, LG_ALARM_HEAD_SZ, True) >= 2 Then
                    GetBinDump2(FilePath, sb + 1, y)
                    GetBinDump2(FilePath, y + 1, x, LG_ALARM_DATA_SZ)
                End If

                i += 1
                If i > 10 Then
                    Exit Do
                End If

                ' The next sector starts right after this one's last block.
                sb = x + 1
            Loop

            sb = SnapSectorSp / IRDA_GETN
            ' When the addresses are multiples of IRDA_GETN, x is the block holding the last byte
            ' of the record that starts at SnapSectorEp. It is fetched first as a probe.
            x = sb + (SnapSectorEp + LG_SNAP_REC_SZ - SnapSectorSp) / IRDA_GETN - 1
            GetBinDump2(FilePath, x, x)

            ' With recsize equal to IRDA_GETN, the whole block is one record, so the result is 1
            ' if every byte is 0xFF and 2 otherwise. Data in the probe block means everything
            ' before it is copied in full. Otherwise copying stops at the first block with an
            ' empty snapshot record.
            If inRecord(x * IRDA_GETN, IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, sb, x - 1)
            Else
                GetBinDump2(FilePath, sb, x - 1, LG_SNAP_REC_SZ)
            End If

            sb = IntervalSectorSp / IRDA_GETN
            ' Same probe layout as the snapshot area, with IntervalSectorSz as the record length.
            x = sb + (IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN - 1
            GetBinDump2(FilePath, x, x)

            If inRecord(x * IRDA_GETN, IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, sb, x - 1)
            Else
                GetBinDump2(FilePath, sb, x - 1, IntervalSectorSz)
            End If

            ' Event alarm, trouble and calibration logs use the same first-block test as the power
            ' log, each with its own record size.
            sb = EventAlarmSectorSp / IRDA_GETN
            eb = EventAlarmSectorEp / IRDA_GETN
            x = sb + EventAlarmSectorSz / IRDA_GETN - 1
            y = eb + EventAlarmSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, eb, y, LG_ALARM_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, x, LG_ALARM_EVENT_SZ)
                Case 3
            End Select

            sb = EventTroubleSectorSp / IRDA_GETN
            eb = EventTroubleSectorEp / IRDA_GETN
            x = sb + EventTroubleSectorSz / IRDA_GETN - 1
            y = eb + EventTroubleSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, eb, y, LG_TROUBLE_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, x, LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            sb = CalibrationSectorSp / IRDA_GETN
            eb = CalibrationSectorEp / IRDA_GETN
            x = sb + CalibrationSectorSz / IRDA_GETN - 1
            y = eb + CalibrationSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ)
                Case 1
                    GetBinDump2(FilePath, eb, y, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, x, LG_CALIBRATION_SZ)
                Case 3
            End Select

            Return 0
        Catch ex As Exception
            ' Any exception in the steps above yields -9.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Copies device blocks sb through eb, inclusive, into the dump file, each at byte offset block
    ''' number times IRDA_GETN so the file mirrors the device's address layout. With a nonzero
    ''' recsize, it also stops after the first block that inRecord does not report as full of
    ''' records. Returns False as soon as a transfer fails; blocks written before that stay in the
    ''' file.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean
        m_CommTimeOut = g_Setting.TimeOutA
        Dim i As Long
        Dim blockNo, startINHex, cmd As String
        Dim readFlash(IRDA_GETN - 1) As Byte

        cmd = "EP"

        Dim nResult As Integer
        Dim code As String = "R"
        blockNo = sb
        Do
            ' blockNo is held as text, and CDbl turns it back into a number for the byte offset.
            ' If IRDA_GETN were 256, block 3 would start at byte 768.
            i = IRDA_GETN * CDbl(blockNo)
            ' Only the low four hex digits are sent: block 300 becomes "012C". Block numbers
            ' therefore have to stay within &HFFFF to be addressed as given.
            startINHex = Right("0000" & Hex(blockNo), 4)
            nResult = SendStrReceiveBin(cmd, code, startINHex, CTRL_EOT, readFlash, IRDA_GETN)
            If nResult <> 0 Then
                Return False
            End If

            ' The file is reopened for each block with FileMode.Open, so it must already exist.
            ' Closing the writer after every block flushes the data before inRecord reads the same
            ' file.
            Dim fs As New System.IO.FileStream(FilePath, System.IO.FileMode.Open)
            Dim w As New System.IO.BinaryWriter(fs, System.Text.Encoding.ASCII)
            w.Seek(i, IO.SeekOrigin.Begin)
            w.Write(readFlash)
            w.Close()

            If recsize Then         '<>0 = true
                ' With break set, a block whose first record is empty gives 1, and one with an
                ' empty record after used ones gives 3. Either ends the copy after this block,
                ' which is already written.
                If inRecord(i, recsize, True) <> 2 Then
                    Exit Do
                End If
            End If

            ' The text is added to numerically and stored back as text. The range is inclusive of
            ' eb.
            blockNo = blockNo + 1
            If blockNo > eb Then
                Exit Do
            End If
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Reads one IRDA_GETN-byte block at address from the dump file and classifies its fixed-size
    ''' records; a record is empty only when every byte is 0xFF. The result is 2 if any record is
    ''' used plus 1 if any is empty: 1 means all empty, 2 all used, 3 mixed, and 0 when recsize
    ''' exceeds the block so nothing is checked. For example, records used, used, empty give 3.
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer
        Dim i As Integer
        Dim FileNo As Integer
        Dim Result As Integer
        Dim lFlag As Integer
        Dim pos As Integer

        FileNo = FreeFile()

        FileNo = FreeFile()
        FileOpen(FileNo, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)

        Dim sFlash As Byte()
        ' The block has to be written by GetBinDump2 before this runs, because the bytes come from
        ' the file, not from the device.
        sFlash = getFlashDump(FileNo, address, IRDA_GETN)

        FileClose(FileNo)

        Result = 0
        lFlag = 0
        ' pos steps by whole records. Bytes left over when IRDA_GETN is not a multiple of recsize
        ' are never examined.
        For pos = 0 To IRDA_GETN - recsize Step recsize
            Dim Flag As Boolean = False
            For i = 0 To recsize - 1
                If sFlash(pos + i) <> &HFF Then
                    Flag = True
                    Exit For
                End If
            Next

            If Flag = False Then
                Result = 1
                ' With break, scanning ends at the first empty record, so an empty first record
                ' returns 1 whatever follows.
                If break Then
                    Exit For
                End If
            Else
                lFlag = 1
            End If

            ' Once both an empty and a used record are seen, the answer is 3 and cannot change, so
            ' scanning stops.
            If (Result = 1 And lFlag = 1) Then
                Exit For
            End If
        Next pos

        inRecord = (lFlag * 2) + Result
    End Function
#End Region

End Class
