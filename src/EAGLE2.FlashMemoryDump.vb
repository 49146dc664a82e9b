' Reads and writes the settings of an EAGLE2 device through short text commands, and downloads its
' flash memory into a binary file. Each operation sets the reply timeout and sends a two-letter
' command with R (read) or W (write), plus hex data for writes, through MakeCmdStrAndSendCmdStr.
' It then takes the fields it needs from fixed character positions of the reply, starting at index
' 10, and stores them in member structures. When a read gets the return code &HFFFFFFFD, it sets a
' NAK_ flag, and the matching write then returns 0 without sending anything. FlashMemoryDumpRead
' works from the m_LoggerPointer fields that LoggerPointerRead fills, so LoggerPointerRead must
' run first. Errors are caught and turned into error codes; they are not rethrown.
Option Strict Off
Option Explicit On

Imports System.IO
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Service"

#Region "DemandZeroSpanFCDisp"
    ''' <summary>
    ''' Sends both values as hex joined by a comma, so 5 and 10 go out as "5,A". The command is
    ''' repeated until the reply echoes that exact text from index 10 on. Because RetryCount starts
    ''' at 1 and is only tested after a mismatch, a MaxRetry of 3 allows 4 sends before
    ''' SetCommandWriteError is returned.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim RetryCount As Integer
        Dim ReturnCode As Integer

        Try
            ' Every exchange in this class sets m_CommTimeOut just before sending, so the command
            ' always runs with TimeOutA as its timeout.
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "SG"
            CmdType2 = "W"
            DataString = Hex(DemandZero) & "," & Hex(SpanFCDisp)
            RcvString = ""
            RetryCount = 1
            Do
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
                If (ReturnCode <> 0) Then
                    DemandZeroSpanFCDispWrite = ReturnCode
                    Exit Function
                End If

                ' A reply shorter than 10 plus the data length makes Substring throw. The Catch
                ' below then turns that into CmdUnknowError instead of a retry.
                If (DataString = RcvString.Substring(10, DataString.Length)) Then
                    Exit Do

                ElseIf (RetryCount > g_Setting.MaxRetry) Then
                    DemandZeroSpanFCDispWrite = Rs232Result.SetCommandWriteError
                    Exit Function

                Else
                    RetryCount += 1
                End If
            Loop

            ' Only one character each is taken, at 10 and 12, so this layout fits single-digit hex
            ' values such as "5,A". The "&H" prefix makes the digit a VB hex literal string, so
            ' "A" becomes "&HA", which is 10.
            m_DemandZeroSpanFCDisp.Data1 = "&H" & RcvString.Substring(10, 1)
            m_DemandZeroSpanFCDisp.Data2 = "&H" & RcvString.Substring(12, 1)

            DemandZeroSpanFCDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            DemandZeroSpanFCDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function
#End Region

#Region "Make-up-&-Alive Disp"

    ''' <summary>
    ''' Reads both values back with the XE command. Data1 and Data2 are zeroed first, so a failed
    ''' exchange or an exception leaves zeros rather than an earlier reading.
    ''' </summary>
    Public Overrides Function MEDispAliveDispRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_MEDispAliveDisp.Data1 = 0
            m_MEDispAliveDisp.Data2 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "XE"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                MEDispAliveDispRead = ReturnCode
                Exit Function
            End If

            ' Only a hex digit 0 to F is taken here; any other character leaves Data1 at the 0
            ' set above.
            If System.Uri.IsHexDigit(RcvString.Chars(10)) = True Then
                m_MEDispAliveDisp.Data1 = "&H" & RcvString.Substring(10, 1)
            End If

            m_MEDispAliveDisp.Data2 = "&H" & RcvString.Substring(12, 1)

            MEDispAliveDispRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            MEDispAliveDispRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' Same write-then-verify loop as DemandZeroSpanFCDispWrite, using the XE command. The values
    ''' sent as hex, such as 1 and 0 giving "1,0", must come back unchanged from index 10, or the
    ''' send is repeated up to MaxRetry extra times.
    ''' </summary>
    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim RetryCount As Integer
        Dim ReturnCode As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "XE"
            CmdType2 = "W"
            ' Hex() produces upper-case digits without padding. The echo comparison is an exact
            ' string match, so the reply must use the same form.
            DataString = Hex(MEDisp) & "," & Hex(AliveDisp)
            RcvString = ""
            RetryCount = 1
            Do
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
                If (ReturnCode <> 0) Then
                    MEDispAliveDispWrite = ReturnCode
                    Exit Function
                End If

                If (DataString = RcvString.Substring(10, DataString.Length)) Then
                    Exit Do

                ElseIf (RetryCount > g_Setting.MaxRetry) Then
                    MEDispAliveDispWrite = Rs232Result.SetCommandWriteError
                    Exit Function

                Else
                    RetryCount += 1
                End If
            Loop

            m_MEDispAliveDisp.Data1 = "&H" & RcvString.Substring(10, 1)
            m_MEDispAliveDisp.Data2 = "&H" & RcvString.Substring(12, 1)

            MEDispAliveDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            MEDispAliveDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function

#End Region

#End Region

#Region "Logger"
#Region "LogaRemainDisp"

    ''' <summary>
    ''' Reads one hex digit from reply index 10 with the XD command. Read is cleared to Nothing
    ''' first, so a failure does not leave the previous value in place.
    ''' </summary>
    Public Overrides Function LogaRemainDispRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_LogaRemainDisp.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "XD"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                LogaRemainDispRead = ReturnCode
                Exit Function
            End If

            m_LogaRemainDisp.Read = "&H" & RcvString.Substring(10, 1)

            LogaRemainDispRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            LogaRemainDispRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' Unlike the echo-checked writes, this write is sent once. The reply is not compared with the
    ''' data sent; its character at index 10 simply becomes the stored value.
    ''' </summary>
    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "XD"
            CmdType2 = "W"
            DataString = Hex(dat)
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                LogaRemainDispWrite = ReturnCode
                Exit Function
            End If

            m_LogaRemainDisp.Read = "&H" & RcvString.Substring(10, 1)

            LogaRemainDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            LogaRemainDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function

#End Region

#Region "Flash Memory Dump"
    ''' <summary>
    ''' Downloads each used logger area block by block into FilePath, placing every block at its own
    ''' flash address. The area order is interval, calibration, alarm trend pages, alarm events,
    ''' trouble events and power. How much of each area is fetched comes from m_LoggerPointer, which
    ''' LoggerPointerRead must have filled. The first failing block stops the dump and its code is
    ''' returned; an exception returns -9.
    ''' </summary>
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        Dim StartSector As Long
        Dim ReturnCode As Integer
        Dim RecordNum As Integer

        ' Stored for inRecord, which reopens this same file to check trend page headers that were
        ' just downloaded.
        mBinDumpPath = FilePath

        ' Runs outside the Try, so a failure here goes to the caller. The file must exist before
        ' the first block, because GetBinDump2 opens it with FileMode.Open and seeks to the flash
        ' address.
        InitializeBinary(FilePath, FLASH_SIZE)

        Try

            ' When the over-write flag is 1, the full interval area is taken, rather than only the
            ' part up to the current write pointer.
            If m_LoggerPointer.uc_over_write = 1 Then
                StartSector = IntervalSectorSp
                ' Integer division without a remainder block, so 47 sectors' worth of bytes is
                ' rounded down to whole blocks of IRDA_GETN.
                RecordNum = (47 * IntervalSectorSz \ IRDA_GETN)

                If RecordNum > 0 Then

                    ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                    If ReturnCode <> 0 Then
                        Return ReturnCode
                    End If
                End If

            Else
                StartSector = IntervalSectorSp
                ' Used bytes are whole sectors times the sector size plus the offset into the
                ' current sector, rounded up to whole blocks. For example, with a 4096-byte
                ' sector, 64-byte blocks, pointer 2 and offset 100, that is 8292 bytes: 129 full
                ' blocks plus 1 for the remainder of 36, so 130 blocks.
                RecordNum = (m_LoggerPointer.uc_interval_pnt * IntervalSectorSz + m_LoggerPointer.ui_interval_offset) \ IRDA_GETN +
                               IIf((m_LoggerPointer.uc_interval_pnt * IntervalSectorSz + m_LoggerPointer.ui_interval_offset) Mod IRDA_GETN = 0, 0, 1)
                If RecordNum > 0 Then

                    ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                    If ReturnCode <> 0 Then
                        Return ReturnCode
                    End If
                End If
            End If


            ' Each ring area below has two possible start sectors. A sector pointer of 0 starts
            ' reading at the Sp address, and any other value starts at the Ep address.
            If m_LoggerPointer.uc_calibration_sec_pnt = 0 Then
                StartSector = CalibrationSectorSp
            Else
                StartSector = CalibrationSectorEp
            End If
            ' Same round-up rule as the interval area. For example, 5 records of 24 bytes with
            ' 64-byte blocks is 120 bytes: 1 block plus 1 for the remaining 56, so 2 blocks. A
            ' count of 0 gives 0 blocks, and the download is skipped.
            RecordNum = (m_LoggerPointer.uc_calibration_cnt * LG_CALIBRATION_SZ) \ IRDA_GETN +
                            IIf((m_LoggerPointer.uc_calibration_cnt * LG_CALIBRATION_SZ) Mod IRDA_GETN = 0, 0, 1)
            If RecordNum > 0 Then

                ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If
            End If


            Dim trendloop As Integer
            Dim troundwork As Long
            Dim loop_from As Long
            Dim loop_to As Long
            Dim tincrement As Long

            ' Each non-empty alarm trend page is fetched at the full LG_ALARM_TREND_SZ, rounded up
            ' to whole blocks, whatever its fill level.
            RecordNum = LG_ALARM_TREND_SZ \ IRDA_GETN + IIf(LG_ALARM_TREND_SZ Mod IRDA_GETN = 0, 0, 1)
            trendloop = 0

            loop_from = AlarmTrendSectorSp
            loop_to = AlarmTrendSectorEp
            tincrement = AlarmTrendSectorSz

            ' trendloop counts pages from 0 as the sector address steps through the trend area, so
            ' it gives the page index that is compared with the head page pointer.
            For troundwork = loop_from To loop_to Step tincrement
                ' The page whose index equals uc_alarm_head_page_pnt is skipped entirely. Neither
                ' its header nor its data is downloaded.
                If trendloop <> m_LoggerPointer.uc_alarm_head_page_pnt Then
                    ' Only one block at the page start is fetched first. inRecord then reads the
                    ' header back from the file at this same address.
                    ReturnCode = GetBinDump2(FilePath, troundwork, 1)
                    If ReturnCode <> 0 Then
                        Return ReturnCode
                    End If
                    ' inRecord returns 1 when the header is all &HFF bytes and 2 otherwise. Only a
                    ' page whose header holds data has its trend records fetched, starting
                    ' AlarmTrendSectorGap bytes after the header.
                    If inRecord(troundwork, LG_ALARM_HEAD_SZ) <> 1 Then
                        StartSector = troundwork + AlarmTrendSectorGap
                        ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                        If ReturnCode <> 0 Then
                            Return ReturnCode
                        End If
                    End If
                End If
                trendloop += 1
            Next

            ' The alarm event area uses the same start-sector choice and round-up block count as
            ' the calibration area.
            If m_LoggerPointer.uc_alarm_event_sec_pnt = 0 Then
                StartSector = EventAlarmSectorSp
            Else
                StartSector = EventAlarmSectorEp
            End If

            ' For example, 0 events gives 0 blocks and nothing is read. With 64-byte blocks, 3
            ' events of 32 bytes is 96 bytes, which rounds up to 2 blocks.
            RecordNum = (m_LoggerPointer.uc_alarm_event_cnt * LG_ALARM_EVENT_SZ) \ IRDA_GETN +
                                IIf((m_LoggerPointer.uc_alarm_event_cnt * LG_ALARM_EVENT_SZ) Mod IRDA_GETN = 0, 0, 1)
            If RecordNum > 0 Then
                ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If
            End If

            ' The trouble event area follows the same pattern: its sector pointer picks the start,
            ' and count times record size is rounded up to blocks.
            If m_LoggerPointer.uc_trouble_sec_pnt = 0 Then
                StartSector = EventTroubleSectorSp
            Else
                StartSector = EventTroubleSectorEp
            End If

            RecordNum = (m_LoggerPointer.uc_trouble_cnt * LG_TROUBLE_EVENT_SZ) \ IRDA_GETN +
                            IIf((m_LoggerPointer.uc_trouble_cnt * LG_TROUBLE_EVENT_SZ) Mod IRDA_GETN = 0, 0, 1)
            If RecordNum > 0 Then

                ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If
            End If

            ' The power area uses ui_power_cnt, not ui_power_count, as its record count.
            If m_LoggerPointer.uc_power_sec_pnt = 0 Then
                StartSector = PowerSectorSp
            Else
                StartSector = PowerSectorEp
            End If
            RecordNum = (m_LoggerPointer.ui_power_cnt * LG_POWER_SZ) \ IRDA_GETN +
                            IIf((m_LoggerPointer.ui_power_cnt * LG_POWER_SZ) Mod IRDA_GETN = 0, 0, 1)
            If RecordNum > 0 Then

                ReturnCode = GetBinDump2(FilePath, StartSector, RecordNum)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            ' This method reports an exception as -9, not as an Rs232Result code like the other
            ' operations.
            Return -9

        End Try
    End Function

    ''' <summary>
    ''' Fetches pBlk blocks of IRDA_GETN bytes starting at flash address pAdr with the DL command,
    ''' then writes them into the dump file at the same offset. On success the function value is
    ''' never assigned, so it returns the Integer default of 0. A failed transfer returns its code
    ''' and writes nothing. File errors are not caught here; they go to the caller's Try.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal pAdr As Long, ByVal pBlk As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim Adr As String
        Dim Blk As String
        Dim DataString As String
        Dim ReadSize As Integer

        Dim fos As System.IO.FileStream
        Dim bw As System.IO.BinaryWriter
        Dim readBuffer(IRDA_GETN * pBlk - 1) As Byte
        Dim ret As Integer

        m_CommTimeOut = g_Setting.TimeOutA

        CmdType1 = "DL"
        CmdType2 = "R"
        ' The address goes out as six upper-case hex digits and the block count as four, so
        ' address &H1A000 with 2 blocks gives "01A000,0002". Strings.Right keeps only the last
        ' digits, so larger values are cut off.
        Adr = Strings.Right("000000" & Hex(pAdr), 6)
        Blk = Strings.Right("0000" & Hex(pBlk), 4)
        DataString = Adr & "," & Blk
        ' This must equal the readBuffer size declared above, because that buffer is filled from
        ' the binary reply.
        ReadSize = IRDA_GETN * pBlk

        ret = SendStrReceiveBin(CmdType1, CmdType2, DataString, ControlChar.EOT, readBuffer, ReadSize)

        If ret <> 0 Then
            GetBinDump2 = ret
        Else
            ' The file is reopened for each block. The dump is built up by many separate
            ' seek-and-write steps, one per call.
            fos = New System.IO.FileStream(FilePath, System.IO.FileMode.Open)
            bw = New System.IO.BinaryWriter(fos, System.Text.Encoding.ASCII)
            ' Seeking to pAdr makes each file offset mirror its flash address. inRecord depends on
            ' this to find a page header by its flash address.
            bw.Seek(pAdr, SeekOrigin.Begin)
            bw.Write(readBuffer)
            bw.Close()
        End If

    End Function

    ''' <summary>
    ''' Returns 1 when every one of the recsize bytes at address in the dump file is &amp;HFF, and 2
    ''' when any byte differs. For example, a header reading FF FF 00 gives flg1 = 1 and ret1 = 0,
    ''' so the result is 2. No other value is returned.
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer) As Integer
        Dim wHandle As Integer
        Dim wBuffer As Byte()
        Dim err As Boolean
        Dim flg1 As Integer
        Dim loop1 As Integer
        Dim ret1 As Integer


        wHandle = FreeFile()
        wHandle = FreeFile()
        FileOpen(wHandle, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        ' Reads from mBinDumpPath, so FlashMemoryDumpRead must set that path and download the
        ' header block before this runs.
        wBuffer = getFlashDump(wHandle, address, recsize)
        FileClose(wHandle)

        ret1 = 0
        flg1 = 0
        err = False
        ' Stops at the first byte that is not &HFF. Only whether such a byte exists matters, not
        ' where it is.
        For loop1 = 0 To recsize - 1
            If wBuffer(loop1) <> &HFF Then
                err = True
                Exit For
            End If
        Next loop1
        If err = False Then
            ret1 = 1
        Else
            flg1 = 1
        End If
        ' Encodes the two flags: an all-&HFF header gives 0 * 2 + 1 = 1, and any other header
        ' gives 1 * 2 + 0 = 2.
        inRecord = flg1 * 2 + ret1


    End Function
#End Region

#Region "LoggerPointer"
    ''' <summary>
    ''' Fills m_LoggerPointer from the UA reply. FlashMemoryDumpRead takes its start sectors, record
    ''' counts and over-write flag from this structure.
    ''' </summary>
    Public Overrides Function LoggerPointerRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            ' Cleared first, so a NAK or a failed exchange does not leave pointer values from an
            ' earlier read.
            m_LoggerPointer = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "UA"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                ' &HFFFFFFFD is the Integer value -3. That code is not treated as a failure:
                ' NAK_UA is set and 0 is returned, with the pointer left cleared.
                If ReturnCode = &HFFFFFFFD Then
                    NAK_UA = True
                    LoggerPointerRead = 0
                    Exit Function
                End If

                LoggerPointerRead = ReturnCode
                Exit Function
            End If

            ' The reply holds fixed-position hex fields, each followed by one separator character.
            ' There are four-digit fields at 10, 15, 23 and 31, and two-digit fields from 20 to
            ' 57. Any shift in this layout puts every later field at the wrong position. Values
            ' assigned as "&H" strings depend on Option Strict Off to be converted into the
            ' field's type.
            m_LoggerPointer.ui_logger_count = "&H" & RcvString.Substring(10, 4).Trim
            m_LoggerPointer.ui_power_count = "&H" & RcvString.Substring(15, 4).Trim
            ' CInt of an "&H" string parses hex, so "0A" becomes 10. A field that is blank after
            ' Trim leaves only "&H", CInt throws, and the Catch returns CmdUnknowError.
            m_LoggerPointer.uc_interval_pnt = CInt("&H" & RcvString.Substring(20, 2).Trim)
            m_LoggerPointer.ui_interval_offset = "&H" & RcvString.Substring(23, 4).Trim
            m_LoggerPointer.uc_alarm_head_page_pnt = CInt("&H" & RcvString.Substring(28, 2).Trim)
            m_LoggerPointer.ui_power_cnt = "&H" & RcvString.Substring(31, 4).Trim
            m_LoggerPointer.uc_calibration_cnt = CInt("&H" & RcvString.Substring(36, 2).Trim)
            m_LoggerPointer.uc_alarm_event_cnt = CInt("&H" & RcvString.Substring(39, 2).Trim)
            m_LoggerPointer.uc_trouble_cnt = CInt("&H" & RcvString.Substring(42, 2).Trim)
            m_LoggerPointer.uc_over_write = CInt("&H" & RcvString.Substring(45, 2).Trim)
            m_LoggerPointer.uc_power_sec_pnt = CInt("&H" & RcvString.Substring(48, 2).Trim)
            m_LoggerPointer.uc_calibration_sec_pnt = CInt("&H" & RcvString.Substring(51, 2).Trim)
            m_LoggerPointer.uc_alarm_event_sec_pnt = CInt("&H" & RcvString.Substring(54, 2).Trim)
            m_LoggerPointer.uc_trouble_sec_pnt = CInt("&H" & RcvString.Substring(57, 2).Trim)

            LoggerPointerRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            LoggerPointerRead = Rs232Result.CmdUnknowError

        End Try
    End Function
#End Region

#Region "AlarmPointDisp"
    ''' <summary>
    ''' Reads one hex digit from reply index 10 with the AF command. Read is cleared to Nothing
    ''' first.
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_AlarmPointDisp.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "AF"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                ' On code -3, NAK_AF is set and Read is given 1. That value takes the place of a
                ' device reply, and AlarmPointDispWrite will from then on do nothing.
                If ReturnCode = &HFFFFFFFD Then
                    NAK_AF = True
                    m_AlarmPointDisp.Read = 1
                    AlarmPointDispRead = 0
                    Exit Function
                End If
                AlarmPointDispRead = ReturnCode
                Exit Function
            End If

            ' Only the single character at index 10 is kept, so the value is one hex digit from 0
            ' to F.
            m_AlarmPointDisp.Read = "&H" & RcvString.Substring(10, 1)

            AlarmPointDispRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            AlarmPointDispRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' Sends the value as unpadded hex with one AF write. The echoed digit at reply index 10 is
    ''' stored as the current value, and the reply is not compared with what was sent.
    ''' </summary>
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            ' Once a read has set NAK_AF, writes report success without touching the device. This
            ' lasts until something resets the flag.
            If NAK_AF Then
                AlarmPointDispWrite = 0
                Exit Function
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "AF"
            CmdType2 = "W"
            DataString = Hex(dat)
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                AlarmPointDispWrite = ReturnCode
                Exit Function
            End If

            ' The stored value comes from the reply, not from dat, so Read reflects what the
            ' device sent back.
            m_AlarmPointDisp.Read = "&H" & RcvString.Substring(10, 1)

            AlarmPointDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            AlarmPointDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function
#End Region


#End Region

#Region "Config"
#Region "GasNameDisp"
    ''' <summary>
    ''' Same read pattern as AlarmPointDispRead, using the UI command and the NAK_UI flag.
    ''' </summary>
    Public Overrides Function GasNameDispRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_GasNameDisp.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "UI"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                ' On code -3, Read is set to 1 in place of a reply digit, and NAK_UI then makes
                ' GasNameDispWrite do nothing.
                If ReturnCode = &HFFFFFFFD Then
                    NAK_UI = True
                    m_GasNameDisp.Read = 1
                    GasNameDispRead = 0
                    Exit Function
                End If

                GasNameDispRead = ReturnCode
                Exit Function
            End If

            m_GasNameDisp.Read = "&H" & RcvString.Substring(10, 1)

            GasNameDispRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasNameDispRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' One UI write with no echo check. The reply digit at index 10 becomes the stored value.
    ''' </summary>
    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            ' A NAK seen by GasNameDispRead turns every later write into a no-op that returns 0.
            If NAK_UI Then
                GasNameDispWrite = 0
                Exit Function
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "UI"
            CmdType2 = "W"
            DataString = Hex(dat)
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                GasNameDispWrite = ReturnCode
                Exit Function
            End If

            m_GasNameDisp.Read = "&H" & RcvString.Substring(10, 1)

            GasNameDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasNameDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function
#End Region

#Region "DateTimeDispRead"
    ''' <summary>
    ''' Same read pattern, using the UW command. The result is one hex digit from reply index 10,
    ''' and Read is cleared first.
    ''' </summary>
    Public Overrides Function DateTimeDispRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_DateTimeDisp.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "UW"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                ' On code -3, Read is set to 1 and NAK_UW is set, so DateTimeDispWrite will skip
                ' sending.
                If ReturnCode = &HFFFFFFFD Then
                    NAK_UW = True
                    m_DateTimeDisp.Read = 1
                    DateTimeDispRead = 0
                    Exit Function
                End If
                DateTimeDispRead = ReturnCode
                Exit Function
            End If

            m_DateTimeDisp.Read = "&H" & RcvString.Substring(10, 1)

            DateTimeDispRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            DateTimeDispRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' One UW write of the value as hex. The reply digit at index 10 is stored, and nothing is
    ''' retried.
    ''' </summary>
    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            ' Skips the exchange entirely after DateTimeDispRead has seen the -3 code.
            If NAK_UW Then
                DateTimeDispWrite = 0
                Exit Function
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "UW"
            CmdType2 = "W"
            DataString = Hex(dat)
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                DateTimeDispWrite = ReturnCode
                Exit Function
            End If

            m_DateTimeDisp.Read = "&H" & RcvString.Substring(10, 1)

            DateTimeDispWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            DateTimeDispWrite = Rs232Result.CmdUnknowError

        End Try
    End Function

#End Region
#Region "UserLogo"
    ''' <summary>
    ''' Reads a 20-character text field with the BN command, rather than a hex digit.
    ''' </summary>
    Public Overrides Function UserLogoRead() As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim ReturnCode As Integer

        Try
            m_UserLogo.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "BN"
            CmdType2 = "R"
            DataString = ""
            RcvString = ""
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
            If (ReturnCode <> 0) Then
                ' On code -3, the text becomes 20 spaces, the same width as a real reply, and
                ' NAK_BN blocks later writes.
                If ReturnCode = &HFFFFFFFD Then
                    NAK_BN = True
                    m_UserLogo.Read = Space(20)
                    UserLogoRead = 0
                    Exit Function
                End If
                UserLogoRead = ReturnCode
                Exit Function
            End If

            ' Takes exactly 20 characters from index 10. A shorter reply makes Substring throw,
            ' and the method returns CmdUnknowError.
            m_UserLogo.Read = RcvString.Substring(10, 20)

            UserLogoRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & ControlChars.CrLf & ex.StackTrace)
            UserLogoRead = Rs232Result.CmdUnknowError

        End Try
    End Function

    ''' <summary>
    ''' Writes the text padded to 20 characters and repeats the BN command until the reply echoes
    ''' it. Like the other verified writes, this allows at most MaxRetry + 1 sends.
    ''' </summary>
    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer
        Dim CmdType1 As String
        Dim CmdType2 As String
        Dim DataString As String
        Dim RcvString As String
        Dim RetryCount As Integer
        Dim ReturnCode As Integer

        Try
            If NAK_BN Then
                UserLogoWrite = 0
                Exit Function
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            CmdType1 = "BN"
            CmdType2 = "W"
            ' PadRight only lengthens the text. A 5-character text gets 15 trailing spaces, while
            ' text longer than 20 is sent in full.
            DataString = dat.PadRight(20, " ")
            RcvString = ""
            RetryCount = 1
            Do
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdType1, CmdType2, DataString, ControlChar.EOT, RcvString, 10)
                If (ReturnCode <> 0) Then
                    UserLogoWrite = ReturnCode
                    Exit Function
                End If

                ' Compares as many reply characters as were sent. Longer text therefore needs a
                ' longer reply, or Substring throws.
                If (DataString = RcvString.Substring(10, DataString.Length)) Then
                    Exit Do

                ElseIf (RetryCount > g_Setting.MaxRetry) Then
                    UserLogoWrite = Rs232Result.SetCommandWriteError
                    Exit Function

                Else
                    RetryCount += 1
                End If
            Loop

            m_UserLogo.Read = RcvString.Substring(10, 20)

            UserLogoWrite = 0

        Catch ex As Exception
            ' Unlike the other operations, this Catch writes nothing to g_AppLog. Only the error
            ' code is returned.
            UserLogoWrite = Rs232Result.CmdUnknowError

        End Try
    End Function
#End Region
#End Region

End Class
