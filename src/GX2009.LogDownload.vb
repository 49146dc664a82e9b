' Implements the GX2009 bump-test commands and turns a flash-memory dump into log database rows.
' The command methods set m_CommTimeOut to TimeOutA, send one command kind with R, W or C through
' MakeCmdStrAndSendCmdStr, read the reply data from character offset 10 of RspStr, and cache the
' parsed value in an m_ field. Most return 0 on success, the helper's nonzero code unchanged, -5
' once echo retries run out, or -9 on an exception. DownloadLogs dumps the flash to a .DAT file
' and runs each section parser against it inside one locked database transaction. It then returns
' the device to Standby and sets the cradle LEDs.
Option Strict Off
Option Explicit On
Imports DockingE2.General
Partial Public Class GX2009
    Inherits DockingE2.BaseDevice
    '*********************************************************
    'データ受信結果構造体
    '*********************************************************

    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer

        Dim CmdKind As String
        Dim RspStr As String
        Dim i As Integer
        Dim toBeWrite As String
        Dim ret As Integer
        Dim toBeCompared As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BK"
            toBeWrite = "W"

            ' The period is sent as four uppercase hex digits, e.g. 30 becomes "1E" and is padded
            ' to "001E"; the device's echo at offset 10 must match that text exactly.
            toBeCompared = Hex$(calibrationPeriod).PadLeft(4, "0"c)

            RspStr = ""
            i = 1
            ' i starts at 1 and is tested only after a failed compare, so with MaxRetry 3 the
            ' command is sent four times before -5 is returned. A reply too short for the
            ' Substring throws and ends in -9.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeWrite, toBeCompared, EOT, RspStr, 10, "02")
                If ret <> 0 Then
                    BumpIntervalWrite = ret
                    Exit Function
                End If

                If toBeCompared = RspStr.Substring(10, toBeCompared.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    BumpIntervalWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop

            ' Caches the confirmed value as an integer, so an echoed "001E" leaves 30 in
            ' m_BumpInterval.Read.
            m_BumpInterval.Read = CInt("&H" & RspStr.Substring(10, 4))

            BumpIntervalWrite = 0

        Catch ex As Exception
            BumpIntervalWrite = -9
        End Try

    End Function

    'Bump period check method
    Public ReadOnly Property BumpPeriodCheckMethod() As DockingE2.BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property

    Public Function BumpPeriodCheckMethodRead() As Integer

        Dim CmdKind As String
        Dim toBeCompared As String
        Dim ret As Integer
        Dim toBeRead As String
        Dim RspStr As String

        Try
            ' Cleared before sending, so an error return from the helper also leaves 0 in the
            ' cached value.
            m_BumpPeriodCheckMethod.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BL"
            toBeRead = "R"

            toBeCompared = ""
            RspStr = ""

            ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeRead, toBeCompared, EOT, RspStr, 10, "02")
            If ret <> 0 Then
                BumpPeriodCheckMethodRead = ret
                Exit Function
            End If

            ' If the data character is ACK, the value stays at the 0 set above.
            If RspStr.Substring(10, 1) = ACK Then
                ' ひとまずスルー
            Else
                ' Only the single character at offset 10 is parsed; a non-digit there makes CInt
                ' throw and the method return -9.
                m_BumpPeriodCheckMethod.Read = CInt(RspStr.Substring(10, 1).Trim)
            End If

            BumpPeriodCheckMethodRead = 0

        Catch ex As Exception
            BumpPeriodCheckMethodRead = -9
        End Try

    End Function

    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer

        Dim CmdKind As String
        Dim RspStr As String
        Dim i As Integer
        Dim toBeWrite As String
        Dim ret As Integer
        Dim toBeCompared As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BL"
            toBeWrite = "W"

            ' With Option Strict Off the Integer converts implicitly to its decimal text, so 2 is
            ' sent and compared as "2".
            toBeCompared = checkMethod

            RspStr = ""
            i = 1
            ' Same retry rule as BumpIntervalWrite: at most MaxRetry + 1 sends, then -5.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeWrite, toBeCompared, EOT, RspStr, 10, "02")
                If ret <> 0 Then
                    BumpPeriodCheckMethodWrite = ret
                    Exit Function
                End If

                If toBeCompared = RspStr.Substring(10, toBeCompared.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    BumpPeriodCheckMethodWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop

            ' Caches the confirmed method from the first echoed character only.
            m_BumpPeriodCheckMethod.Read = CInt(RspStr.Substring(10, 1).Trim)

            BumpPeriodCheckMethodWrite = 0

        Catch ex As Exception
            BumpPeriodCheckMethodWrite = -9
        End Try

    End Function

    Public Overrides Function LastBumpRead() As Integer

        Dim CmdKind As String
        Dim ret As Integer
        Dim toBeRead As String
        Dim toBeCompared As String
        Dim RspStr As String, i As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BO"
            toBeRead = "R"

            toBeCompared = ""

            RspStr = ""
            ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeRead, toBeCompared, EOT, RspStr, 10, "02")
            ' When the read fails, each sensor's last calibration date and before and after
            ' readings are copied in as the last bump values, and the method still returns 0, so
            ' callers see no error.
            If ret <> 0 Then

                For i = 1 To SensorCmdCount
                    m_LastBump.Read.CalDate(i - 1) = m_LastCalibration.Read.CalDate(i - 1)
                    m_LastBump.Read.Before(i - 1) = m_LastCalibration.Read.Before(i - 1)
                    m_LastBump.Read.After(i - 1) = m_LastCalibration.Read.After(i - 1)
                Next

            Else
                For i = 1 To SensorCmdCount
                    Dim str As String
                    ' Each sensor occupies a 23-character block from offset 10: a 12-character
                    ' yyMMddHHmmss date, a 5-character before value, then a 5-character after
                    ' value. For sensor 2 the date starts at 33, before at 45 and after at 50.
                    str = RspStr.Substring(10 + (i - 1) * 23, 12)
                    m_LastBump.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(str)

                    'Before Adjust　Read
                    str = RspStr.Substring(10 + (i - 1) * 23 + 12, 5)
                    ' Before and after strings are converted using m_Point.Read.Point for the same
                    ' sensor index, so they depend on that point setting already being loaded.
                    m_LastBump.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))

                    'After Adjust　Read
                    str = RspStr.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                    m_LastBump.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
                Next
            End If

            LastBumpRead = 0

        Catch ex As Exception
            LastBumpRead = -9
        End Try

    End Function

    Public Overrides Function BumpFuncRead() As Integer

        Dim CmdKind As String
        Dim RspStr As String
        Dim ret As Integer
        Dim toBeRead As String
        Dim toBeCompared As String

        Try
            ' Reset first, so any failure leaves 0 in m_BumpFunc.Read.
            m_BumpFunc.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BV"
            toBeRead = "R"

            toBeCompared = ""
            RspStr = ""
            ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeRead, toBeCompared, EOT, RspStr, 10, "02")
            If ret <> 0 Then
                BumpFuncRead = ret
                Exit Function
            End If

            ' The function value is a single hex digit, so a reply of "A" gives 10.
            m_BumpFunc.Read = CInt("&H" & RspStr.Substring(10, 1))

            ' BumpVer is set only on this success path.
            BumpVer = True

            BumpFuncRead = 0

        Catch ex As Exception
            BumpFuncRead = -9
        End Try

    End Function

    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer

        Dim CmdKind As String
        Dim RspStr As String
        Dim ret As Integer
        Dim toBeCompared As String
        Dim toBeWrite As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "BV"
            toBeWrite = "W"

            ' Written as unpadded hex, e.g. 10 as "A". Unlike the other writes there is no retry
            ' or echo compare, and the cached value is simply the first reply character.
            toBeCompared = Hex(dat)
            RspStr = ""
            ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeWrite, toBeCompared, EOT, RspStr, 10, "02")
            If ret <> 0 Then
                BumpFuncWrite = ret
                Exit Function
            End If

            m_BumpFunc.Read = CInt("&H" & RspStr.Substring(10, 1))

            BumpFuncWrite = 0

        Catch ex As Exception
            BumpFuncWrite = -9
        End Try

    End Function

    Public Overrides Function BumpExec() As Integer

        Dim CmdKind As String
        Dim ret As Integer
        Dim toBeWrite As String
        Dim toBeCompared As String
        Dim RspStr As String, i As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' D1 is sent with W and no data; the reply carries each sensor's judgment, result and
            ' test value.
            CmdKind = "D1"
            toBeWrite = "W"

            toBeCompared = ""

            RspStr = ""
            ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeWrite, toBeCompared, EOT, RspStr, 10, "02")
            If ret <> 0 Then
                BumpExec = ret
                Exit Function
            End If

            For i = 1 To SensorCmdCount
                ' For sensor i, judge is one digit at 10 + (i - 1), result is 5 characters at 15 +
                ' (i - 1) * 12 and test is 5 characters at 21 + (i - 1) * 12. Sensor 2 therefore
                ' reads judge at 11, result at 27 and test at 33.
                m_BumpResult.Read.judge(i - 1) = CInt(RspStr.Substring(10 + (i - 1), 1))
                m_BumpResult.Read.result(i - 1) = CSngComma(RspStr.Substring(15 + (i - 1) * 12, 5))
                m_BumpResult.Read.test(i - 1) = CSngComma(RspStr.Substring(21 + (i - 1) * 12, 5))
                ' The execution date comes from the fixed offset 63, so every sensor receives the
                ' same date.
                m_BumpResult.Read.execDate(i - 1) = yyMMddHHmmss2DateTime(RspStr.Substring(63, 12))
            Next

            BumpExec = 0

        Catch ex As Exception
            ' Unlike the other bump commands, the exception is written to the application log
            ' before -9 is returned.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            BumpExec = -9
        End Try

    End Function

    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer

        Dim CmdKind As String
        Dim RspStr As String
        Dim i As Integer
        Dim toBeWrite As String
        Dim ret As Integer
        Dim toBeCompared As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdKind = "EX"
            toBeWrite = "W"

            ' dat is sent unchanged and success is judged only by an ACK at offset 10, with at
            ' most MaxRetry + 1 sends before -5.
            toBeCompared = dat

            RspStr = ""
            i = 1
            Do While True
                ret = MakeCmdStrAndSendCmdStr(CmdKind, toBeWrite, toBeCompared, EOT, RspStr, 10, "02")
                If ret <> 0 Then
                    RefreshDisplay = ret
                    Exit Function
                End If

                If ACK = RspStr.Substring(10, 1) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    RefreshDisplay = -5
                    Exit Function
                End If
                i = i + 1
            Loop

            RefreshDisplay = 0

        Catch ex As Exception
            RefreshDisplay = -9
        End Try

    End Function

    ''' <summary>
    ''' Has no body, so it returns the Integer default 0 without contacting the device.
    ''' </summary>
    Public Overrides Function catOnOffRead() As Integer

    End Function

    ''' <summary>
    ''' Also bodiless, returning 0 and ignoring data1.
    ''' </summary>
    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
    End Function

    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim ret As Integer
            Dim toBeCompared, toBeChecked As String
            Dim RspStr As String

            ' The caller's command kind is sent with C. Only the helper's return code decides
            ' completion, and both the code and the flag are kept in m_Complete.
            toBeChecked = "C"
            toBeCompared = ""

            RspStr = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, toBeChecked, toBeCompared, EOT, RspStr, 10, "02")
            m_Complete.Ret = ret
            If ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If

            CheckComplete = m_Complete.Complete

        Catch ex As Exception
            ' m_Complete is not updated on this path, so it may still hold an earlier result.
            CheckComplete = False
        End Try

    End Function

    Friend Overrides Function DownloadLogs() As Integer

        Dim file As String = ""
        Dim cls As OleDbCon = Nothing
        Dim ret As Integer
        Dim log1 As String

        Try
            log1 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, log1)

            ' The dump is written to the log folder under the application startup directory, named
            ' from the serial number passed through ValideName, an underscore, the model and .DAT.
            file = Application.StartupPath & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"

            ' Downloaded starts True and each failing step below clears it.
            Downloaded = True

            ret = FlashMemoryDumpRead(file)
            ' Exit Function here returns the dump error. The outer Finally still runs with cls
            ' Nothing, but the Standby status, LED writes and auto power-off time below are not
            ' reached.
            If ret <> 0 Then
                Downloaded = False
                log1 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")

                g_MainForm.WriteLogList(1, log1)

                DownloadLogs = ret
                Exit Function
            End If

            ' The device shows Busy and cradle polling stays enabled from here until the Standby
            ' step below.
            Status = EnumStatus.Busy
            Cradle.EnablePolling = True

            cls = New OleDbCon(g_Setting.DataLocation, "<LOG_DB_PASSWORD>", 1000, 10)
            Dim deviceId As Integer = ID

            ' The lock object is a string literal, which .NET interns, so every SyncLock on the
            ' same literal in the process shares this lock and concurrent downloads parse one
            ' after another.
            SyncLock "<LOG_DB_PASSWORD>"
                Try
                    ' If the thread is aborted, the first handler swallows it without rollback.
                    ' The runtime re-raises ThreadAbortException at the end of that handler, so
                    ' the outer Finally disconnects and the Standby steps are skipped.
                    cls.BeginTrans()

                    ' Every parser reads the same dump file through the same connection. The
                    ' interval result sets Downloaded outright, so a success here restores True,
                    ' and the later parsers can only clear it.
                    ret = IntervalTrendFileRead(deviceId, cls, file)
                    If ret <> 0 Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If

                    ret = AlarmTrendFileRead(deviceId, cls, file)
                    If ret <> 0 Then
                        Downloaded = False
                    End If

                    ret = AlarmEventFileRead(deviceId, cls, file)
                    If ret <> 0 Then
                        Downloaded = False
                    End If

                    ret = TroubleEventFileRead(deviceId, cls, file)
                    If ret <> 0 Then
                        Downloaded = False
                    End If

                    ' Calibration history is read with an empty cradle, a fixed early date and
                    ' overwrite True, whereas FlashMemoryPartRead passes False.
                    ret = CalibrationHistoryFileRead("", #1/1/1900#, cls, file, True)
                    If ret <> 0 Then
                        Downloaded = False
                    End If

                    ret = PowerOnOffEventFileRead(deviceId, cls, file)
                    If ret <> 0 Then
                        Downloaded = False
                    End If

                    ' The transaction is committed even when some parsers failed;
                    ' IntervalTrendFileRead rolls back its own sub-transaction on error, so only
                    ' its successful work remains.
                    cls.CommitTrans()

                    If Downloaded = True Then
                        log1 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, log1)
                    End If
                Catch ex As Threading.ThreadAbortException

                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    ' Rolls back the whole download transaction, clears Downloaded and logs a
                    ' generic failure message.
                    cls.RollbackTrans()
                    Downloaded = False
                    log1 = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, log1)
                    ' The -9 is kept while the Standby status, LED writes and auto power-off step
                    ' below still run after a database failure.
                    DownloadLogs = -9
                End Try
            End SyncLock

        Finally
            If cls IsNot Nothing Then
                cls.Disconnect()
                cls = Nothing
            End If
        End Try
        Try
            ' Runs after parsing whether it succeeded or not: the device returns to Standby and
            ' the device list is redrawn.
            Status = EnumStatus.Standby

            g_MainForm.RefreshDeviceList()

            ' Both the CAL and BUMP LEDs are set orange. A failure only logs a message naming the
            ' cradle's port and does not change the return value.
            ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If ret <> 0 Then
                log1 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, log1)
            End If

            ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If ret <> 0 Then
                log1 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, log1)
            End If

            ' Schedules auto power-off WaitingTimeForAutoPowerOff seconds from now; a setting of
            ' 60 means one minute after the download ends.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

        Catch ex As Exception
            ' Errors in these final steps are only logged. The result is never assigned on the
            ' success path, so it is the Integer default 0, or -9 after a database error.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

        End Try

    End Function

    ''' <summary>
    ''' Returns what CalibrationHistoryFileRead returned, or -9 when an exception is raised.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As DateTime) As Integer

        Dim cls As OleDbCon = Nothing

        ' Records the dump path and calls InitializeBinary with FLASH_SIZE before any lines are
        ' fetched.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)

        Try
            Dim startBinaryLineNo As Integer = CalibrationSectorSp / IRDA_GETN
            Dim endBinaryLineNo As Integer = CalibrationSectorEp / IRDA_GETN
            Dim startRomLineNo As Integer = startBinaryLineNo + CalibrationSectorSz / IRDA_GETN - 1
            Dim endRomLineNo As Integer = endBinaryLineNo + CalibrationSectorSz / IRDA_GETN - 1

            ' Only the start line is fetched first, at offset 0, so inRecord can inspect the
            ' record at CalibrationSectorSp.
            GetBinDump2(FilePath, startBinaryLineNo, startBinaryLineNo, 0)
            ' Result 1 fetches the end sector's lines and result 2 the rest of the start sector,
            ' both placed after LG_CALIBRATION_SZ. Result 3 or any other value fetches nothing
            ' more.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    GetBinDump2(FilePath, endBinaryLineNo, endRomLineNo, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, startBinaryLineNo + 1, startRomLineNo, LG_CALIBRATION_SZ)
                Case 3

            End Select

            cls = New OleDbCon(g_Setting.DataLocation, "<LOG_DB_PASSWORD>", 1000, 10)

            Dim overwrite As Boolean = False
            ' The parser's result becomes the return value, with overwrite False, unlike the True
            ' passed by DownloadLogs.
            FlashMemoryPartRead = CalibrationHistoryFileRead(cradle, calDatePc, cls, FilePath, overwrite)

        Catch ex As Exception
            FlashMemoryPartRead = -9

        Finally
            If cls IsNot Nothing Then
                cls.Disconnect()
                cls = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Works inside a sub-transaction of logOleDB. Each start record fills a header that is
    ''' inserted when the next start record or the end of the scan arrives; trailers close the
    ''' current record; other record types stream samples into a trend file. Returns 0 also when
    ''' getAdderss finds nothing to read.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        'ファイル名を所得し、ヘッダの位置をセット
        Dim sp As Long
        Dim ep As Long

        Dim fNo As Integer
        Dim sz As Integer
        Dim sectorSize As Integer
        Dim st As Long

        Dim buf() As Byte

        Dim sep As Long

        Dim outPath As String
        Dim outFile As Integer
        Dim commit As Boolean
        Dim file() As Integer

        Try
            logOleDB.Begin()
            ' getAdderss fills sp, ep and sz for this dump; sp = -1 or sz = 0 ends the method
            ' early after a sub-transaction rollback.
            getAdderss(fpath, sp, ep, sz)

            '該当するシリアルNoがない場合は終了。
            If sp = -1 Or sz = 0 Then
                commit = False
                logOleDB.RollbackSubTrans()
                Exit Function
            End If

            'バイナリアクセス
            fNo = FreeFile()
            FileOpen(fNo, fpath, OpenMode.Binary, OpenAccess.Read)

            ' The dump is read one IntervalSectorSz block at a time starting at sector sp. st
            ' holds the current sector, and NextOne, given sz, ep and st, loads the following
            ' block and returns False when scanning must stop.
            sectorSize = IntervalSectorSz
            'データフィールド読み込み始めのセクタ
            st = sp
            'データフィールド読み込み終了のセクタ
            sep = ep + IntervalSectorSz - 1

            Dim ofs As Integer = 0
            Dim write As Boolean = False
            buf = getFlashDump(fNo, st, sectorSize)
            ' recordheader True means no header is pending; False means SetHeader has run and
            ' InsertInterval is still owed. write is True only between a start record and its
            ' trailer.
            Dim recordheader As Boolean = True
            Dim recordType As Byte

            While True
                ' A record begins with the marker bytes EE EE, and its type byte sits at ofs + 4.
                If buf(ofs) = &HEE And buf(ofs + 1) = &HEE Then
                    recordType = buf(ofs + 4)

                    Select Case recordType
                        Case 0, 64
                            'Start Record
                            If recordheader = False Then
                                ' A new start record flushes the previous pending header first, so
                                ' each header is inserted exactly once.
                                InsertInterval(logOleDB)
                                recordheader = True
                            End If
                            ClearIntervalBuffer()
                            SetHeader(buf, ofs, logOleDB, 0)
                            recordheader = False
                            write = True

                        Case 32, 33, 34, 35, 36, 37
                            ' A trailer is applied only while a record is open; a stray trailer
                            ' just moves on through NextOne. Either way write ends, so data after
                            ' a trailer is skipped until the next start record.
                            If write Then
                                SetTrailer(buf, ofs, logOleDB)
                            Else
                                If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                                    Exit While
                                End If
                            End If
                            write = False

                        Case 96, 97, 98, 99, 100, 101
                            If write Then
                                'trendファイルが順調に読み込める時刻は、トレイラーの中のシーケンスを確認する。
                                SetTrailer(buf, ofs, logOleDB)
                            Else
                                If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                                    Exit While
                                End If
                            End If
                            write = False

                        Case Else
                            If write Then
                                ' The trend path is built from the data location's main file name
                                ' plus _Trend, then the serial, the folder ID passed through
                                ' SwitchRL, and GasBase.Names with .Dat.
                                outPath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                outFile = FreeFile()
                                FileOpen(outFile, outPath, OpenMode.Binary, OpenAccess.Write)
                                ' Steps past the two marker bytes. SetData then consumes samples
                                ' and advances ofs until the next EE EE marker.
                                ofs = ofs + 2

                                While buf(ofs) <> &HEE Or buf(ofs + 1) <> &HEE

                                    SetData(buf, ofs, logOleDB, outFile)
                                    'A/D値をDB登録している
                                    If ofs > UBound(buf) Then
                                        If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                                            Exit While
                                        End If
                                    Else
                                        If buf(ofs) = &HFF Then
                                            If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End While

                                ' The file is closed and outFile reset to 0, so the Finally does
                                ' not close it a second time.
                                ReDim file(0)
                                file(0) = outFile
                                FileClose(file)
                                outFile = 0
                            Else
                                If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                                    Exit While
                                End If
                            End If
                    End Select
                Else
                    If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                        Exit While
                    End If
                End If

                ' The same end-of-buffer and FF check follows every record, so each pass of the
                ' outer loop starts on a loaded byte or stops.
                If ofs > UBound(buf) Then
                    If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                        Exit While
                    End If
                Else
                    If buf(ofs) = &HFF Then
                        If Not NextOne(sz, fNo, ep, st, ofs, sectorSize, buf) Then
                            Exit While
                        End If
                    End If
                End If
            End While

            ' Flushes the header of the final record, which no later start record inserted.
            If recordheader = False Then
                InsertInterval(logOleDB)
                recordheader = True
            End If
            logOleDB.CommitSubTrans()

            IntervalTrendFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' An exception rolls back only this parser's sub-transaction and returns -9;
            ' DownloadLogs still runs the other parsers.
            logOleDB.RollbackSubTrans()
            IntervalTrendFileRead = -9

        Finally
            ' Closes any trend file an exception left open, then the dump file.
            If outFile <> 0 Then
                FileClose(outFile)
            End If
            ReDim file(0)
            file(0) = fNo
            FileClose(file)
        End Try
    End Function

End Class
