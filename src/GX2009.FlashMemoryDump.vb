' Implements GX2009 device operations over text command frames, and dumps the device's flash log
' sectors to a binary file. Each command method sends a two-letter command with an R or W switch
' through MakeCmdStrAndSendCmdStr and reads its fields from the reply starting at character 10. It
' stores the result in the matching member's Read, Write or Complete field and returns 0, the
' send's own nonzero code, -5 or -9. FlashMemoryDumpRead drives GetBinDump2 and inRecord, checking
' blocks already written to the file to decide which sector to read next and how far.
' AllGasDataRead fills the per-sensor point positions that NowDensityValueRead and
' LastCalibrationRead use to scale values, so it must run before them.
Partial Public Class GX2009
    Inherits BaseDevice

#Region "   Definitions "

#End Region

#Region "   Timer Methods   "

    'ƒ^ƒCƒgƒ‹: ƒLƒƒƒŠƒuƒŒ[ƒVƒ‡ƒ“ŠúŠÔ®”‚Ì“Ç‚İ‚İ
    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            ' Zeroed first so that a reply with ACK at character 10, which carries no value,
            ' leaves 0 rather than a stale reading. A nonzero send code is returned unchanged, and
            ' any exception becomes -9.
            m_CalibrationInterval.Read = 0
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            '//ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "SC"
            Const SW As String = "R"
            Const DATA As String = ""
            '// ‘—M‚·‚é
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' Every reply in this file carries its payload from character 10. The code treats ACK
            ' in that position as a reply with no data.
            If data_get.Substring(10, 1) <> ACK Then
                ' The "&H" prefix makes a numeric target parse the four characters as hexadecimal,
                ' e.g. "001E" becomes 30.
                m_CalibrationInterval.Read = "&H" & data_get.Substring(10, 4)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "SC"
            Dim SW As String = "W"
            ' The value is sent as at least four upper-case hex digits, e.g. 300 gives "12C" and
            ' then "012C".
            Dim DATA As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim data_get As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            ' The command is resent until the reply echoes DATA at character 10. With MaxRetry 3
            ' there are 4 sends, and a fourth mismatch returns -5 because i is then 4.
            Do
                ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
                If ret <> 0 Then Return ret
                If DATA = data_get.Substring(10, DATA.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop
            ' Reached only after a matching echo, so Read holds the value the device confirmed.
            m_CalibrationInterval.Read = "&H" & data_get.Substring(10, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            ' Cleared so that an ACK-only reply reports 0. Otherwise Read takes the single flag
            ' character at position 10.
            m_DataLogOverwriteOnOff.Read = 0


            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA

            '//ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "XW"
            Const SW As String = "R"
            Const DATA As String = ""

            '// ‘—M‚·‚é
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret

            If data_get.Substring(10, 1) <> ACK Then
                m_DataLogOverwriteOnOff.Read = data_get.Substring(10, 1)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA

            '//ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "XW"
            Const SW As String = "W"
            ' The flag goes out as its decimal text, e.g. 1 becomes "1", so only one echoed
            ' character is compared.
            Dim DATA As String = CStr(isOn)
            Dim data_get As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
                If ret <> 0 Then Return ret
                If DATA = data_get.Substring(10, DATA.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_DataLogOverwriteOnOff.Read = data_get.Substring(10, 1)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


#End Region

#Region "   Others  "
    'ƒ^ƒCƒgƒ‹: LCDƒoƒbƒNƒ‰ƒCƒg“_“”‚Ì“Ç‚İ‚İ
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            'LCD“_“”ƒNƒŠƒA
            m_LCDBacklightTime.Read = 0
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            '// ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "XT"
            Const SW As String = "R"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' There is no ACK check here, so the four characters at position 10 are always read as
            ' hex digits.
            m_LCDBacklightTime.Read = "&H" & data_get.Substring(10, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const CMD As String = "XT"
            Const SW As String = "W"
            Dim DATA As String = Hex(time).PadLeft(4, "0"c)
            Dim data_get As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
                If ret <> 0 Then Return ret
                If DATA = data_get.Substring(10, DATA.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop
            ' Trim is applied before the hex conversion, which tolerates padded spaces in the
            ' echoed field.
            m_LCDBacklightTime.Read = "&H" & data_get.Substring(10, 4).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'ƒ^ƒCƒgƒ‹: Œ»İ‚ÌƒKƒX“à•”“x“Ç‚İ‚İ
    Public Overrides Function NowDensityValueRead() As Integer
        Try
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA


            '//ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "DN"
            Const SW As String = "R"
            Const DATA As String = ""

            '// ‘—M‚·‚é
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret

            ' An ACK in place of data is reported as -5, the same code the write loops use for a
            ' failed echo.
            If data_get.Substring(10, 1) <> ACK Then
                For i As Integer = 1 To SensorCmdCount
                    ' Sensor fields are 5 characters on a 6-character stride, so sensor 2 starts
                    ' at 16 and sensor 3 at 22.
                    Dim str As String = data_get.Substring(10 + (i - 1) * 6, 5).Trim
                    If str <> "*****" Then
                        ' Scaling uses m_Point for the same sensor, so the points must already be
                        ' loaded by AllGasDataRead.
                        m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
                    Else
                        ' A field of "*****" marks a sensor with no reading, and &HDDDD is stored
                        ' as its marker instead of a converted value.
                        m_NowDensityValue.Read.SensorValue(i - 1) = &HDDDD
                    End If
                Next
            Else
                Return -5
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA

            '// ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "VP"
            Const SW As String = "R"
            Const DATA As String = ""

            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' The ROM number is taken as the 5 characters from position 10 with padding trimmed.
            m_RomNumber.Read = data_get.Substring(10, 5).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'ƒ^ƒCƒgƒ‹: SUMŽæ“¾
    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            '// ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "VS"
            Const SW As String = "R"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' The 4-character value is kept as text, and "----" shows that the device answered
            ' with ACK instead.
            If data_get.Substring(10, 1) <> ACK Then
                m_SUMValue.Read = data_get.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'ƒ^ƒCƒgƒ‹: ADÝ’èƒf[ƒ^“Ç‚İ‚İ
    Public Overrides Function ADValueRead() As Integer
        Try
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            '//ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "HA"
            Const SW As String = "R"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            Dim str As String
            For i As Integer = 0 To 7
                ' There are eight 4-character channels on a 5-character stride: channel 0 is at
                ' 10, channel 7 at 45.
                str = data_get.Substring(10 + i * 5, 4).Trim
                m_ADValue.Read.Ch(i) = "&H" & str
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DataLogClearExec() As Integer
        Try
            m_DataLogClear.Complete = False

            m_CommTimeOut = g_Setting.TimeOutA
            'ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "XC"
            Const SW As String = "W"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' Complete becomes True only on an ACK reply. The method still returns 0 when the
            ' device answers otherwise.
            If data_get.Substring(10, 1) = ACK Then
                m_DataLogClear.Complete = True
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function PowerOffWrite() As Integer
        Try
            m_PowerOff.Write = False

            m_CommTimeOut = g_Setting.TimeOutA
            'ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "RO"
            Const SW As String = "W"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' As with the log clear, the outcome is in m_PowerOff.Write, while the return value
            ' covers only transport errors and exceptions.
            If data_get.Substring(10, 1) = ACK Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' inRecord reopens the dump through mBinDumpPath, so the path must be set before any
        ' sector check below.
        mBinDumpPath = FilePath

        ' GetBinDump2 opens the file with FileMode.Open, which fails if the file is missing, so
        ' this call comes before any block is written.
        Call InitializeBinary(FilePath, FLASH_SIZE)

        Dim sp_addr As Integer
        Dim ep_addr As Integer
        Dim mp_addr As Integer
        Dim ep_end_addr As Integer
        Dim hp_addr As Integer
        Try
            '// --- POWER
            sp_addr = PowerSectorSp / IRDA_GETN
            ep_addr = PowerSectorEp / IRDA_GETN
            mp_addr = sp_addr + PowerSectorSz / IRDA_GETN - 1
            ep_end_addr = ep_addr + PowerSectorSz / IRDA_GETN - 1
            ' Only the first block of the start sector is fetched, since recsize 0 turns off
            ' record checks. Its contents decide which sector to read next.
            GetBinDump2(FilePath, sp_addr, sp_addr, 0)

            ' 1 means the first block holds no records, so the Ep sector is read instead. 2 means
            ' the block is full, so reading continues through the Sp sector. 3 means the records
            ' end inside this block, so nothing more is needed.
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ)
                Case 1
                    GetBinDump2(FilePath, ep_addr, ep_end_addr, LG_POWER_SZ)
                Case 2
                    GetBinDump2(FilePath, sp_addr + 1, mp_addr, LG_POWER_SZ)
                Case 3
            End Select

            '// --- ALARM TREND
            Dim j As Long = 1
            sp_addr = AlarmTrendSectorSp / IRDA_GETN
            Do While True
                mp_addr = sp_addr + AlarmTrendSectorSz / IRDA_GETN - 1
                ' hp_addr marks the middle block. For example, a 16-block sector at block 0 gives
                ' mp_addr 15 and hp_addr 8.
                hp_addr = sp_addr + AlarmTrendSectorSz / IRDA_GETN / 2
                GetBinDump2(FilePath, sp_addr, sp_addr, 0)
                ' With break True, a result of 2 or more means the first header slot holds data.
                ' Only then is the first half read in full and the second half read until an empty
                ' data record appears.
                If inRecord(sp_addr * IRDA_GETN, LG_ALARM_HEAD_SZ, True) >= 2 Then
                    GetBinDump2(FilePath, sp_addr + 1, hp_addr, 0)
                    GetBinDump2(FilePath, hp_addr + 1, mp_addr, LG_ALARM_DATA_SZ)
                End If
                j = j + 1
                If j > 10 Then Exit Do
                sp_addr = mp_addr + 1
            Loop

            '// --- INTERVAL
            sp_addr = IntervalSectorSp / IRDA_GETN
            ' mp_addr is the last block of the span from IntervalSectorSp to the end of the Ep
            ' sector. That block is fetched first.
            mp_addr = sp_addr + (IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN - 1
            GetBinDump2(FilePath, mp_addr, mp_addr, 0)
            ' One slot covers the whole block, so 2 or more means the last block is not entirely
            ' &HFF. In that case every earlier block is read without record checks.
            If inRecord(mp_addr * IRDA_GETN, IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, sp_addr, mp_addr - 1, 0)
            Else
                GetBinDump2(FilePath, sp_addr, mp_addr - 1, IntervalSectorSz)
            End If

            '// --- EVENT ALARM
            sp_addr = EventAlarmSectorSp / IRDA_GETN
            ep_addr = EventAlarmSectorEp / IRDA_GETN
            mp_addr = sp_addr + EventAlarmSectorSz / IRDA_GETN - 1
            ep_end_addr = ep_addr + EventAlarmSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sp_addr, sp_addr, 0)
            ' Same start-block test and case handling as the power sector, here with event alarm
            ' record sizes.
            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, ep_addr, ep_end_addr, LG_ALARM_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sp_addr + 1, mp_addr, LG_ALARM_EVENT_SZ)
                Case 3
            End Select

            '// --- TROUBLE EVENT
            sp_addr = EventTroubleSectorSp / IRDA_GETN
            ep_addr = EventTroubleSectorEp / IRDA_GETN
            mp_addr = sp_addr + EventTroubleSectorSz / IRDA_GETN - 1
            ep_end_addr = ep_addr + EventTroubleSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sp_addr, sp_addr, 0)
            ' Same pattern again, for trouble events.
            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, ep_addr, ep_end_addr, LG_TROUBLE_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sp_addr + 1, mp_addr, LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            '// --- CALIBRATION
            sp_addr = CalibrationSectorSp / IRDA_GETN
            ep_addr = CalibrationSectorEp / IRDA_GETN
            mp_addr = sp_addr + CalibrationSectorSz / IRDA_GETN - 1
            ep_end_addr = ep_addr + CalibrationSectorSz / IRDA_GETN - 1
            GetBinDump2(FilePath, sp_addr, sp_addr, 0)
            ' Same pattern again, for calibration records.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ)
                Case 1
                    GetBinDump2(FilePath, ep_addr, ep_end_addr, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, sp_addr + 1, mp_addr, LG_CALIBRATION_SZ)
                Case 3
            End Select

            ' Each GetBinDump2 result is discarded, so this returns 0 unless an exception is
            ' thrown.
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Fetches blocks sb to eb with the "EP" command and writes each one at block number ×
    ''' IRDA_GETN in the file, so the file mirrors flash addresses. A nonzero recsize stops the read
    ''' after the first block that is not entirely full of records.
    ''' </summary>
    Private Function GetBinDump2( _
                        ByVal FilePath As String, _
                        ByVal sb As Integer, _
                        ByVal eb As Integer, _
                        Optional ByVal recsize As Integer = 0) _
                                     As Boolean

        ' // get dump
        m_CommTimeOut = g_Setting.TimeOutA
        Dim offset As Long
        Dim sbs As String
        Dim sp_hex As String
        Dim read_buf(IRDA_GETN - 1) As Byte
        'ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
        Const CMD As String = "EP"
        Dim ret As Integer
        Const SW As String = "R"

        sbs = CStr(sb)

        While True
            offset = IRDA_GETN * CDbl(sbs)
            ' The block number is sent as the last four hex digits, e.g. block 300 becomes "012C".
            sp_hex = Right("0000" & Hex(sbs), 4)

            ret = SendStrReceiveBin(CMD, SW, sp_hex, EOT, read_buf, IRDA_GETN)
            ' Any nonzero send result returns False. Blocks already written stay in the file.
            If ret Then Return False

            ' The file is opened and closed for each block so that inRecord can reopen it for the
            ' check that follows.
            Dim w As System.IO.BinaryWriter = New System.IO.BinaryWriter(New System.IO.FileStream(FilePath, System.IO.FileMode.Open), System.Text.Encoding.ASCII)
            w.Seek(offset, System.IO.SeekOrigin.Begin)
            w.Write(read_buf)
            w.Close()

            If 0 <> recsize Then '// record monitor correct
                ' inRecord with break returns 2 only if every whole slot in the block holds data,
                ' so the loop ends at the first block with an all-&HFF record.
                If 2 <> inRecord(offset, recsize, True) Then      '// BREAK if record end is found
                    Exit While
                End If
            End If

            sbs = CStr(CDbl(sbs) + 1)
            ' The limit is checked after the write, so sb is always fetched even when it exceeds
            ' eb.
            If CDbl(sbs) > eb Then Exit While
        End While

        Return True
    End Function

    ''' <summary>
    ''' Reads the IRDA_GETN-byte block at byte address from the dump and tests it in slots of
    ''' recsize bytes. The result is stp*2+sret: 1 means an empty (all &amp;HFF) slot was found, 2
    ''' means only filled slots were seen, 3 means both, and 0 means there were no slots.
    ''' </summary>
    Private Function inRecord( _
        ByVal address As Long, _
        ByVal recsize As Integer, _
        Optional ByVal break As Boolean = False) _
                               As Integer

        Dim read_buf() As Byte
        Dim c As Boolean
        Dim FileNumber As Integer = FreeFile()
        Dim i As Integer
        Dim j As Integer
        Dim stp As Integer
        Dim sret As Integer

        ' The second FreeFile value is the one used for the open.
        FileNumber = FreeFile()
        Call FileOpen(FileNumber, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        read_buf = getFlashDump(FileNumber, address, IRDA_GETN)
        Call FileClose(FileNumber)

        sret = 0

        '// check 1byte
        stp = 0
        ' Only whole slots are tested, and any bytes after the last full slot are ignored. If
        ' recsize exceeds IRDA_GETN there are no slots, and the result is 0.
        For i = 0 To IRDA_GETN - recsize Step recsize
            c = False
            For j = 0 To recsize - 1
                If &HFF& <> read_buf(i + j) Then
                    c = True
                    Exit For
                End If
            Next

            If Not c Then
                sret = 1
                ' With break set, the scan stops at the first empty slot. An empty first slot
                ' therefore gives 1, even if later slots hold data.
                If break Then Exit For
            Else
                stp = 1
            End If

            ' Once both a filled and an empty slot are known, the result can only be 3. For
            ' example, with 4 slots of which the first two hold data, the scan stops at slot 2.
            If (1 = sret) And (1 = stp) Then Exit For

        Next

        inRecord = stp * 2 + sret

    End Function

#End Region

#Region "   FlashMemory Access"

    Public Overrides Function DefaultSetWrite() As Integer
        Try
            m_DefaultSet.Write = False

            m_CommTimeOut = g_Setting.TimeOutA
            'ƒ}ƒCƒNƒ‰ƒRƒ}ƒ“ƒhì¬
            Const CMD As String = "UX"
            Const SW As String = "W"
            Const DATA As String = ""
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret
            ' m_DefaultSet.Write is set only on an ACK reply. Any other answer still returns 0.
            If data_get.Substring(10, 1) = ACK Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function LastCalibrationRead() As Integer
        Try
            '// ’Êmƒ^ƒCƒ€ƒAƒEƒg
            m_CommTimeOut = g_Setting.TimeOutA
            Const CMD As String = "SO"
            Const SW As String = "R"
            Dim DATA As String = ""
            Dim data_get As String = ""
            '// ‘—M‚·‚é
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret

            ' Each sensor record is 23 characters: a 12-character yyMMddHHmmss time, then the
            ' 5-character before and after values. Sensor 2 therefore starts at 33.
            For i As Integer = 1 To SensorCmdCount
                Dim tmp As String = data_get.Substring(10 + (i - 1) * 23, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(tmp)
                tmp = data_get.Substring(10 + (i - 1) * 23 + 12, 5)
                ' The before and after values are scaled with the sensor's point from
                ' AllGasDataRead.
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                tmp = data_get.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function AllGasDataRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const CMD As String = "GJ"
            Const SW As String = "R"
            Dim DATA As String = ""

            '// ‘—M‚·‚é
            Dim data_get As String = ""
            Dim ret = MakeCmdStrAndSendCmdStr(CMD, SW, DATA, EOT, data_get, 10, "02")
            If ret <> 0 Then Return ret

            For i As Integer = 1 To SensorCmdCount
                ' Sensor entries are 18 characters on a 19-character stride, so sensor 3 starts at
                ' 48. Mid below is 1-based, unlike Substring.
                Dim tmp As String = data_get.Substring(10 + (i - 1) * 19, 18)

                ' Eighteen asterisks mark an empty slot. The name becomes "---" and the numeric
                ' fields -101, so that slot is recognisably absent.
                If tmp = "".PadRight(18, "*"c) Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101


                    m_GasCombination.Read.Sensor(i - 1) = Nothing
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = Nothing

                Else
                    ' The point is derived first from characters 10–14, because the full-scale and
                    ' digit conversions below scale with it.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(tmp, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(tmp, 1, 3).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tmp, 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tmp, 10, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(tmp, 15, 4).Trim

                    m_GasCombination.Read.Sensor(i - 1) = i
                    m_name.Read.Data(i - 1) = Mid(tmp, 1, 3).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tmp, 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tmp, 10, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(tmp, 15, 4).Trim)
                    ' Sensor type depends only on slot position. Slots past index 3 receive no
                    ' type here.
                    Select Case i - 1
                        Case 0 : m_SensorType.Read.Type(i - 1) = EnumSensorType.CatalystCombustible
                        Case 1 : m_SensorType.Read.Type(i - 1) = EnumSensorType.OxygenConcentration
                        Case 2 : m_SensorType.Read.Type(i - 1) = EnumSensorType.ElectrochemicalToxic
                        Case 3 : m_SensorType.Read.Type(i - 1) = EnumSensorType.ElectrochemicalToxic
                    End Select
                End If
            Next
            Return 0
        Catch ex As Exception
            ' Only this method logs the exception before returning -9.
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

#End Region


End Class
