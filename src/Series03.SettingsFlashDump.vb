' Reads and writes single device settings over a command and response link, and copies device
' flash blocks into a binary file. Each setting method builds a two-letter command with an R or W
' action and passes it to MakeCmdStrAndSendCmdStr. It then parses the reply payload, which starts
' at character 10 of the received string and is mostly hexadecimal, into the matching member
' field. Write methods resend until the device echoes the sent digits at that position, bounded by
' g_Setting.MaxRetry, and then store the echoed value. Setting methods return a CommErr code and
' turn any exception into ERR_EXECPTION. The dump helpers fetch fixed-size blocks with
' SendStrReceiveBin and write each one at its block offset in the file; inRecord reads that file
' back through mBinDumpPath so GetBinDump2 can stop at a block that holds a blank record.
Partial Public Class Series03 : Inherits BaseDevice

#Region "Variables"

#End Region

#Region "Commands"

#Region "E2"

    '自動停止時間書込み
    Public Function AutoStopTimeWrite(ByVal dat As Integer) As Integer
        ' Sends dat as hex and resends until the device echoes it back. For example, dat = 30
        ' gives DataStr "1E"; values of 256 or more produce more than two digits, because PadLeft
        ' only pads and never cuts. On success, Read holds the first two echoed digits parsed
        ' back, here 30. A communication error returns its own code at once, and a short or
        ' non-hex reply throws and is reported as ERR_EXECPTION.
        Try
            ' Cleared first so that an early return or a thrown exception leaves no value from an
            ' earlier call in the field.
            m_AutoStopTime.Read = Nothing '値をNothingに 
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定

            Dim Command As String = "AI"
            Dim Action As String = "W"
            Dim DataStr As String = Hex(dat).PadLeft(2, "0"c)
            Dim RecvStr As String = ""

            ' RetryCount starts at 1 and is tested only after a mismatched echo, so the command is
            ' sent at most MaxRetry + 1 times. With MaxRetry = 2 the sends happen at counts 1, 2
            ' and 3, and the third mismatch returns ERR_RETRYOVER; with MaxRetry = 0 the first
            ' mismatch ends the call.
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                ' Only as many payload characters as were sent are compared. A reply shorter than
                ' 10 + DataStr.Length characters throws here and ends in ERR_EXECPTION rather than
                ' a retry.
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_AutoStopTime.Read = CInt("&H" & RecvStr.Substring(10, 2))
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    '自動リセット開始時間読込み
    Public Function AutoResetRead() As Integer
        ' Sends the query with an empty data field and parses the two hex digits at position 10,
        ' so a payload starting "3C" sets m_AutoResetTime.Read to 60.
        Try
            m_AutoResetTime.Read = Nothing '値をNothingに 
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定

            Dim Command As String = "AJ"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""

            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
            '応答データの値をセット
            m_AutoResetTime.Read = CInt("&H" & RecvStr.Substring(10, 2))
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    '自動リセット開始時間書込み
    Public Function AutoResetWrite(ByVal dat As Integer) As Integer
        ' Uses the same echo-and-retry exchange as AutoStopTimeWrite, under the AJ command that
        ' AutoResetRead queries, so both methods fill m_AutoResetTime.Read from the same two-digit
        ' position.
        Try
            m_AutoResetTime.Read = Nothing '値をNothingに 
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定

            Dim Command As String = "AJ"
            Dim Action As String = "W"
            Dim DataStr As String = Hex(dat).PadLeft(2, "0"c)
            Dim RecvStr As String = ""

            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_AutoResetTime.Read = CInt("&H" & RecvStr.Substring(10, 2))
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    '校正周期読込
    Public Overrides Function CalibrationIntervalRead() As Integer
        ' Reads a four-digit hex value, so payload "016D" gives 365. When the first payload
        ' character equals CommCommand.ACK, Read stays cleared and the method still returns
        ' NORMAL, so the Read field, not the return code, shows whether a value arrived.
        Try
            m_CalibrationInterval.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SC"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット 
            If RecvStr.Substring(10, 1) <> CommCommand.ACK Then m_CalibrationInterval.Read = CInt("&H" & RecvStr.Substring(10, 4))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '校正周期書込
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            ' Read is not cleared before this exchange, so an error or a retry overrun leaves the
            ' value from the previous read or write in place.
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SC"
            Dim Action As String = "W"
            ' PadLeft(4) turns 90 into "005A". Values above 65535 give five or more digits; the
            ' echo check compares all of them, but Read is parsed from the first four only.
            Dim DataStr As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            m_CalibrationInterval.Read = CInt("&H" & RecvStr.Substring(10, 4))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '傾向管理周期
    Public Overrides Function IntervalTrendCycleRead() As Integer
        ' There is no ACK check here: the four characters at position 10 are parsed as hex, so a
        ' reply without a numeric payload throws and returns ERR_EXECPTION instead of NORMAL with
        ' an empty Read.
        Try
            m_IntervalTrendCycle.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "XP"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            m_IntervalTrendCycle.Read = CInt("&H" & RecvStr.Substring(10, 4))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' Writes the value as four hex digits with the shared echo-and-retry loop, and clears Read
    ''' first so that only a confirmed echo fills it again.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite( _
            ByVal intervalTrendCycle As Integer) As Integer
        Try
            m_IntervalTrendCycle.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "XP"
            Dim Action As String = "W"
            Dim DataStr As String = Hex(intervalTrendCycle).PadLeft(4, "0"c)
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_IntervalTrendCycle.Read = CInt("&H" & RecvStr.Substring(10, 4))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#End Region

#Region "E3"

    '校正リマインダー読込
    Public Overrides Function CalibrationReminderRead() As Integer
        ' The reminder is one character parsed with plain CInt rather than as hex, so "1" gives 1.
        ' A character that is neither ACK nor a digit throws and returns ERR_EXECPTION.
        Try
            m_CalibrationReminder.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SD"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""

            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            If RecvStr.Substring(10, 1) <> CommCommand.ACK Then m_CalibrationReminder.Read = CInt(RecvStr.Substring(10, 1))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '校正リマインダー書込
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SD"
            Dim Action As String = "W"
            ' The Integer converts implicitly to its decimal text, so isOn = 1 sends "1". A
            ' multi-digit value is echo-checked in full, but only its first character is read back
            ' into Read.
            Dim DataStr As String = isOn
            Dim RecvStr As String = ""

            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_CalibrationReminder.Read = CInt(RecvStr.Substring(10, 1))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '校正周期確認方法読込
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        ' The one-character code is trimmed before CInt, so a space at position 10 becomes an
        ' empty string; the conversion then throws, and the method returns ERR_EXECPTION instead
        ' of a value.
        Try
            m_CalibrationPeriodCheckMethod.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SM"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            If RecvStr.Substring(10, 1) <> CommCommand.ACK Then m_CalibrationPeriodCheckMethod.Read = CInt(RecvStr.Substring(10, 1).Trim)
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '校正周期確認方法書込
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "SM"
            Dim Action As String = "W"
            ' Sent as decimal text, as in CalibrationReminderWrite: checkMethod = 2 sends "2" and
            ' expects "2" echoed at position 10.
            Dim DataStr As String = checkMethod
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_CalibrationPeriodCheckMethod.Read = CInt(RecvStr.Substring(10, 1).Trim)
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'ログデータ上書き機能読込
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        ' Follows the same single-digit, ACK-guarded pattern as CalibrationReminderRead, under the
        ' XW command.
        Try
            m_DataLogOverwriteOnOff.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンド作成 
            Dim Command As String = "XW"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            If RecvStr.Substring(10, 1) <> CommCommand.ACK Then
                m_DataLogOverwriteOnOff.Read = CInt(RecvStr.Substring(10, 1))
            End If

            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'ログデータ上書き機能書込
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "XW"
            Dim Action As String = "W"
            ' The loop below accepts the write only when this exact decimal text comes back at
            ' position 10.
            Dim DataStr As String = isOn
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_DataLogOverwriteOnOff.Read = CInt(RecvStr.Substring(10, 1))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'バックライト消灯時間読込
    Public Overrides Function LCDBacklightTimeRead() As Integer
        ' Parses four hex digits, so payload "001E" sets Read to 30. There is no ACK guard, so a
        ' reply without a payload ends in ERR_EXECPTION.
        Try
            m_LCDBacklightTime.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "XT"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            m_LCDBacklightTime.Read = CInt("&H" & RecvStr.Substring(10, 4))
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'バックライト消灯時間書込
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "XT"
            Dim Action As String = "W"
            ' For example, time = 300 becomes "012C". The read-back after the loop trims the four
            ' echoed characters before parsing, which leaves the digits Hex produces unchanged.
            Dim DataStr As String = Hex(time).PadLeft(4, "0"c)
            Dim RecvStr As String = ""

            '送信コマンドの作成および送信
            Dim RetryCount As Integer = 1 'カウンタリセット
            Dim rc As Integer
            Do
                rc = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
                If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
                If DataStr = RecvStr.Substring(10, DataStr.Length) Then Exit Do '通信OK抜け
                If RetryCount > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
                RetryCount += 1
            Loop
            '応答データの値をセット
            m_LCDBacklightTime.Read = CInt("&H" & RecvStr.Substring(10, 4).Trim)
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '濃度値読み込み
    '      [返値　 ] エラーコード
    Public Overrides Function NowDensityValueRead() As Integer
        ' Reads one five-character field per sensor, the fields six characters apart from position
        ' 10, into m_NowDensityValue.Read.SensorValue. An ACK in place of data is reported as
        ' ERR_RETRYOVER, not NORMAL, and the sensor values are left as they were.
        Try
            m_CommTimeOut = g_Setting.TimeOutA   '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "DN"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""

            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
            'コマンドの送信に失敗した場合中止
            If RecvStr.Substring(10, 1) = CommCommand.ACK Then Return CommErr.ERR_RETRYOVER  'リトライオーバー
            '応答データの値をセット
            For i As Integer = 1 To SensorCmdCount
                ' Field i starts at 10 + (i - 1) * 6, so for i = 3 the characters at positions 22
                ' to 26 are taken. Only a field whose five characters are all asterisks matches
                ' after trimming; it is stored as the fixed value 56797.0F and is not converted. A
                ' reply too short for SensorCmdCount fields throws partway, with the earlier
                ' sensors already updated.
                Dim strBuff As String = RecvStr.Substring(10 + ((i - 1) * 6), 5).Trim
                'バッファがアスタリスクでなければデータとみなす
                If strBuff <> "*****" Then
                    ' The conversion also takes m_Point.Read.Point for the same sensor index, so
                    ' the result depends on what m_Point.Read holds when this runs.
                    m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strBuff, m_Point.Read.Point(i - 1))
                Else
                    '該当ガスがフローしていない場合は*****が返される 
                    m_NowDensityValue.Read.SensorValue(i - 1) = 56797.0F
                End If
            Next
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

#End Region

#Region "E4"

    'ROMナンバー読込
    Public Overrides Function RomNumberRead() As Integer
        ' Stores the five characters at position 10 as trimmed text, not as a number.
        Try
            m_RomNumber.Read = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "VP"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            m_RomNumber.Read = RecvStr.Substring(10, 5).Trim
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'SUM値読込
    Public Overrides Function SUMValueRead() As Integer
        ' Stores four characters as text, unchanged. When the device answers with ACK, Read
        ' becomes "----" instead, so after a NORMAL return Read always holds four characters.
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "VS"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            'チェックに失敗した場合「----」が送られるのに対応 
            If RecvStr.Substring(10, 1) <> CommCommand.ACK Then
                m_SUMValue.Read = RecvStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'ＡＤ値
    Public Overrides Function ADValueRead() As Integer
        ' Reads four channels of four hex digits, each five characters apart from position 10.
        ' Channel 2 uses positions 20 to 23, and "01F4" there gives Ch(2) = 500. Ch is not cleared
        ' first, so a parse error partway returns ERR_EXECPTION with the earlier channels already
        ' updated.
        Try
            m_CommTimeOut = g_Setting.TimeOutA   '応答待ち時間設定
            'コマンドの作成
            Dim Command As String = "HA"
            Dim Action As String = "R"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""

            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
            '応答データの値をセット
            For i As Integer = 0 To 3
                Dim strBuff As String = RecvStr.Substring(10 + (i * 5), 4).Trim
                m_ADValue.Read.Ch(i) = CInt("&H" & strBuff)
            Next
            '戻る 
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    'ログデータ消去実行
    Public Overrides Function DataLogClearExec() As Integer
        ' Sends XC with no data, and Complete becomes True only when the first payload character
        ' is ACK. Any other reply still returns NORMAL with Complete left cleared, so whether the
        ' erase succeeded is read from Complete, not from the return code.
        Try
            m_DataLogClear.Complete = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成 
            Dim Command As String = "XC"
            Dim Action As String = "W"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc
            '応答データの値をセット
            If RecvStr.Substring(10, 1) = CommCommand.ACK Then
                m_DataLogClear.Complete = True
            End If
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    '電源オフ書込
    Public Overrides Function PowerOffWrite() As Integer
        ' Unlike DataLogClearExec, Write always gets a definite value after a NORMAL exchange:
        ' True for ACK and False for anything else.
        Try
            m_PowerOff.Write = Nothing '値をNothingに
            m_CommTimeOut = g_Setting.TimeOutA '応答待ち時間設定
            'コマンドの作成 
            Dim Command As String = "RO"
            Dim Action As String = "W"
            Dim DataStr As String = ""
            Dim RecvStr As String = ""
            '送信コマンドの作成および送信
            Dim rc As Integer = MakeCmdStrAndSendCmdStr(Command, Action, DataStr, Chr(CHAR_EOT), RecvStr, 10, "02")
            If rc <> CommErr.NORMAL Then Return rc '通信エラーならリターン
            '応答データの値をセット
            If RecvStr.Substring(10, 1) = CommCommand.ACK Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If
            Return CommErr.NORMAL
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    'Flash memoryダンプ
    Private Function GetBinDump(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer) As Integer

        '   FileName   :   ダンプするファイル名
        '   sb         :   開始ブロック
        '   eb         :   終了ブロック
        mBinDumpPath = FilePath
        '   ファイル領域を確保
        InitializeBinary(FilePath, FLASH_SIZE)

        ' Fetches flash blocks sb through eb inclusive with the EP command, and writes each
        ' IRDA_GETN-byte block at offset block * IRDA_GETN in FilePath, after
        ' InitializeBinary(FilePath, FLASH_SIZE). mBinDumpPath is set first so that inRecord later
        ' reads this same file. The end test comes after the fetch, so sb greater than eb still
        ' fetches block sb.
        Dim lngAdr As Long
        Dim strCmd As String
        Dim strAdr As String
        Dim strAddress As String
        Dim bytRES As Integer

        ' This one buffer is passed with IRDA_GETN to SendStrReceiveBin on every call and then
        ' written out whole, so each block puts exactly IRDA_GETN bytes into the file.
        Dim bytData(0 To IRDA_GETN - 1) As Byte
        '   ダンプコマンド：読込み
        strCmd = "EP"
        Dim sAction As String = "R"

        '   デバイスタイムアウト＆リトライ
        m_CommTimeOut = g_Setting.TimeOutA

        ' strAdr carries the block number as text. The arithmetic below converts it back to a
        ' number each time, and strAdr + 1 adds numerically, so "9" becomes 10.
        strAdr = sb   'コマンドパラメータセット（s-Block）
        Do
            '   ファイル内アドレスを計算
            lngAdr = (IRDA_GETN * strAdr)
            ' Only the low four hex digits are sent: block 26 gives "001A", and its file offset is
            ' 26 * IRDA_GETN.
            strAddress = Right("0000" & Hex(strAdr), 4)   'コマンドパラメータセット（Address）
            '   コマンド発行
            bytRES = SendStrReceiveBin(strCmd, sAction, strAddress, Chr(CHAR_EOT), bytData, IRDA_GETN)
            ' A nonzero result stops the dump and is returned unchanged; blocks already written
            ' stay in the file.
            If bytRES <> 0 Then Return bytRES

            '   ファイルを開き、ファイルポインタを移動

            Dim bw As New System.IO.BinaryWriter(New System.IO.FileStream(FilePath, System.IO.FileMode.Open), System.Text.Encoding.ASCII) 'ASCIIで書き込む（１バイト１バイト）
            ' The file is reopened with FileMode.Open for every block, so it must already exist.
            ' The ASCII encoding has no effect on Write(Byte()), which writes the raw bytes at the
            ' seek position.
            bw.Seek(lngAdr, System.IO.SeekOrigin.Begin)
            bw.Write(bytData)
            bw.Close()

            strAdr = strAdr + 1
            '   終端ブロックなら終了
            If strAdr > eb Then Exit Do

        Loop
        ' Zero means every block from sb to eb was fetched and written.
        Return 0
    End Function

    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer

        Return 0

    End Function


    ''' <summary>
    ''' Uses the same block fetch and file write as GetBinDump, but returns True or False and can
    ''' stop early. It neither sets mBinDumpPath nor prepares the file, so FilePath must already
    ''' exist. When recsize is nonzero, inRecord checks the block in the file named by mBinDumpPath,
    ''' which has to be FilePath for the check to see the block just written.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean
        '   FileName   :   ダンプするファイル名
        '   sb         :   開始ブロック
        '   eb         :   終了ブロック

        Dim lngAdr As Long
        Dim strCmd As String
        Dim strAdr As String
        Dim strAddress As String
        Dim bytRES As Integer

        Dim bytData(0 To IRDA_GETN - 1) As Byte
        '   ダンプコマンド：読込み
        strCmd = "EP"
        Dim sAction As String = "R"

        '   デバイスタイムアウト＆リトライ
        m_CommTimeOut = g_Setting.TimeOutA

        strAdr = sb   'コマンドパラメータセット（s-Block）

        Do
            '   ファイル内アドレスを計算
            lngAdr = (IRDA_GETN * strAdr)
            strAddress = Right("0000" & Hex(strAdr), 4)   'コマンドパラメータセット（Address）
            '   コマンド発行
            bytRES = SendStrReceiveBin(strCmd, sAction, strAddress, Chr(CHAR_EOT), bytData, IRDA_GETN)
            ' The device error code is dropped here; callers only learn that the dump failed.
            If bytRES <> 0 Then Return False

            'ファイルを開き、ファイルポインタを移動
            Dim bw As New System.IO.BinaryWriter(New System.IO.FileStream(FilePath, System.IO.FileMode.Open), System.Text.Encoding.ASCII) 'ASCIIで書き込む（１バイト１バイト）
            bw.Seek(lngAdr, System.IO.SeekOrigin.Begin)
            bw.Write(bytData)
            bw.Close()

            ' With recsize = 0 the whole range is read. Otherwise the dump continues only while
            ' inRecord reports 2, meaning every record in the block holds data. The block with the
            ' first blank record is still written before the loop ends, and True is returned in
            ' both cases.
            If recsize <> 0 Then
                If inRecord(lngAdr, recsize, True) <> 2 Then Exit Do
            End If

            strAdr = strAdr + 1
            '   終端ブロックなら終了
            If strAdr > eb Then Exit Do

        Loop

        Return True

    End Function

    ''' <summary>
    ''' Splits one block of the file into records of recsize bytes and treats a record as blank when
    ''' all its bytes are 255. The result packs two flags: 2 if any record holds data, plus 1 if any
    ''' record is blank. So 1 means all blank, 2 means all data, and 3 means mixed.
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer

        Dim fileNo As Integer = FreeFile()
        Dim bytDat() As Byte
        Dim bRecord As Boolean

        fileNo = FreeFile()
        FileOpen(fileNo, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)


        ' getFlashDump receives the open file, the block byte offset and IRDA_GETN. Its array is
        ' indexed up to IRDA_GETN - 1 below, so it must hold at least that many bytes.
        bytDat = getFlashDump(fileNo, address, IRDA_GETN)

        FileClose(fileNo)

        Dim result As Integer = 0

        Dim blankcheck As Integer = 0
        ' The last record is cut short when recsize does not divide IRDA_GETN. With 64 bytes and
        ' recsize 24, the records cover bytes 0 to 23, 24 to 47 and 48 to 63.
        For nLoop As Integer = 0 To IRDA_GETN - 1 Step recsize
            bRecord = False
            For nReloop As Integer = nLoop To Math.Min(nLoop + recsize, IRDA_GETN) - 1
                ' One byte other than 255 is enough to mark the record as holding data.
                If bytDat(nReloop) <> 255 Then
                    bRecord = True
                    Exit For
                End If
            Next
            If Not bRecord Then
                result = 1
                ' With break set, scanning stops at the first blank record. A block whose first
                ' record is blank returns 1, and one with data before its first blank record
                ' returns 3.
                If break = True Then Exit For
            Else
                blankcheck = 1
            End If
            ' Once both a blank record and a data record have been seen the answer is fixed at 3,
            ' so the rest of the block is skipped.
            If result = 1 And blankcheck = 1 Then Exit For

        Next

        Return blankcheck * 2 + result

    End Function

#End Region

#End Region

End Class
