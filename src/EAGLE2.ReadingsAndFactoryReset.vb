' Implements one device's serial readout, setting and reset commands. Most methods set the timeout
' from g_Setting.TimeOutA, then send a two-letter command with a signal letter (R read, W write, E
' execute) through MakeCmdStrAndSendCmdStr, and pass any non-zero transport result straight back.
' They parse the reply from character offset 10 and store the results in m_ fields rather than
' returning them. Any exception is logged and mapped to CmdUnknowError. The read methods set
' m_invalidLP and m_invalidLI, which the matching write methods test, so those reads must run
' before their writes; the density and gas-table reads also need m_Point loaded beforehand.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports DockingE2.General

#End Region

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "[FUNCTION]"
    ''' <summary>
    ''' Each sensor reading is a 4-hex-digit field at offset 10+(i-1)*5, with one separator
    ''' character between fields. Every field from 1 to SensorCmdCount is decoded and formatted with
    ''' that sensor's decimal point count from m_Point.
    ''' </summary>
    Public Overrides Function NowDensityValueRead() As Integer
        Try
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "DN"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' An ACK in the first data position means the device sent no readings, so nothing is
            ' stored and -5 is returned.
            If strRecvStr.Substring(10, 1) <> ASCII.ACK Then
                Dim i As Integer
                For i = 1 To Me.SensorCmdCount
                    ' Stride trace: sensor 1 reads characters 10..13, sensor 2 reads 15..18 and
                    ' sensor 3 reads 20..23. Trim removes any padding before the hex parse.
                    Dim getData As String = strRecvStr.Substring(10 + (i - 1) * 5, 4).Trim
                    Dim dData As Single
                    ' Wire-type sensors are converted through code2ppm and then scaled. Every
                    ' other type keeps the raw decoded count.
                    If m_SensorType.Read.Type(i - 1) = EnumSensorType.WIRE_TYPE Then
                        ' The NODATA sentinel is compared against the whole four-digit value and
                        ' passed through unconverted, so it reaches the formatter as itself.
                        If CInt("&H" & getData) <> mdlBinaryDump.NODATA Then
                            ' High byte times 256 plus low byte gives the same number as parsing
                            ' all four digits. For example, "1A2B" gives 26*256+43 = 6699, which
                            ' is then handed to code2ppm.
                            Dim dTemp As Integer = g_ClsOther.code2ppm(CInt("&H" & Mid$(getData, 1, 2)) * 256 + CInt("&H" & Mid$(getData, 3, 2)))
                            ' Every sensor divides by Ratio(0), not by its own index. For example,
                            ' dTemp 500 with full scale 100 and ratio 50 gives 500*2 = 1000.
                            dData = dTemp * (m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0))
                        Else
                            dData = mdlBinaryDump.NODATA
                        End If
                        ' The value is passed as text, and CheckToGasValuePoint applies the
                        ' sensor's decimal point count to it.
                        m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(CStr(dData), m_Point.Read.Point(i - 1))
                    Else
                        ' This is the non-wire path: the same byte decode, with no ppm conversion
                        ' or scaling.
                        If CInt("&H" & getData) <> mdlBinaryDump.NODATA Then
                            dData = CInt("&H" & Mid$(getData, 1, 2)) * 256 + CInt("&H" & Mid$(getData, 3, 2))
                        Else
                            dData = mdlBinaryDump.NODATA
                        End If
                        m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(CStr(dData), m_Point.Read.Point(i - 1))
                    End If
                Next
            Else
                ' -5 is a literal status, not an Rs232Result value, so callers must test for it
                ' separately.
                Return -5
            End If
            Return 0
        Catch ex As Exception
            ' A reply too short for Substring also lands here. Sensor values already stored in
            ' this call keep their new contents.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Reads five characters at offset 10 as the ROM number, with surrounding spaces trimmed.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Try
            ' Cleared first, so a transport error or exception leaves Nothing instead of the
            ' previous device's value.
            m_RomNumber.Read = Nothing
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "VP"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' No ACK test is made here, so whatever five characters sit at offset 10 are stored.
            m_RomNumber.Read = strRecvStr.Substring(10, 5).Trim
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Keeps four reply characters as raw text, not hex-decoded. When the device answers with ACK,
    ''' "----" is stored as a display placeholder.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Try
            ' Cleared before sending, so a failed call leaves Nothing.
            m_SUMValue.Read = Nothing
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "VS"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) <> ASCII.ACK Then
                m_SUMValue.Read = strRecvStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Fills Ch(0) through Ch(13) from 14 hex fields at stride 5. The last field starts at 10+13*5
    ''' = 75, so the reply needs at least 79 characters or the call ends in CmdUnknowError. Unlike
    ''' the density read, no NODATA check is made.
    ''' </summary>
    Public Overrides Function ADValueRead() As Integer
        Try
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "HA"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' Fields already parsed stay in Ch if a later field fails to convert.
            For i As Integer = 0 To 13
                Dim getData As String = strRecvStr.Substring(10 + i * 5, 4).Trim
                m_ADValue.Read.Ch(i) = CInt("&H" & getData)
            Next i
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Fills Ch(14) through Ch(25), the second half of the same array that ADValueRead fills from 0
    ''' to 13, so Ch must hold at least 26 entries.
    ''' </summary>
    Public Overrides Function SubADValueRead() As Integer
        Try
            ' Zeroed first, so a failed exchange leaves these channels at 0 rather than stale
            ' values.
            For i As Integer = 0 To 11
                m_ADValue.Read.Ch(14 + i) = 0
            Next i

            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "H2"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' Reply field i goes to channel 14+i. For example, field 0 at offset 10 goes to
            ' Ch(14), and field 11 at offset 65 goes to Ch(25).
            For i As Integer = 0 To 11
                Dim getData As String = strRecvStr.Substring(10 + i * 5, 4).Trim
                m_ADValue.Read.Ch(14 + i) = CInt("&H" & getData)
            Next i
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Each sensor has a 14-character record starting at 10+(i-1)*14. Within the record, the name
    ''' is at +0 (3 chars), full scale at +4 (4 hex), digit at +9 (2 hex) and unit at +12 (1 hex).
    ''' Trace for sensor 2: the base is 24, so the name is 24..26, full scale 28..31, digit 33..34
    ''' and unit 36.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        Try
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "GJ"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            For i As Integer = 1 To Me.SensorCmdCount
                Dim getData As String = strRecvStr.Substring(10 + (i - 1) * 14, 3)
                ' "".PadRight(3, "-"c) builds "---", which marks an unused sensor slot; all four
                ' fields for that slot are blanked.
                If getData = "".PadRight(3, "-"c) Then
                    m_AllGasData.Read.GasName(i - 1) = ""
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = 0
                    m_AllGasData.Read.Digit(i - 1) = 0
                Else
                    m_AllGasData.Read.GasName(i - 1) = getData

                    getData = strRecvStr.Substring(10 + ((i - 1) * 14 + 4), 4)
                    ' The hex text goes in with its "&H" prefix, and CheckToGasValuePoint scales
                    ' it by this sensor's point count, so m_Point must already be loaded.
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & getData, m_Point.Read.Point(i - 1))

                    getData = strRecvStr.Substring(10 + ((i - 1) * 14 + 4 + 5), 2)
                    ' The digit value is also formatted with the sensor's point count, exactly
                    ' like the full scale.
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & getData, m_Point.Read.Point(i - 1))

                    getData = strRecvStr.Substring(10 + ((i - 1) * 14 + 4 + 5 + 3), 1)
                    ' The single unit-code digit is mapped to display text by CodeUnitStr.
                    m_AllGasData.Read.Unit(i - 1) = g_ClsOther.CodeUnitStr(CInt("&H" & getData))
                End If
            Next i
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function AllGasDataWrite(ByVal gas() As String _
                                              , ByVal unit() As String _
                                              , ByVal fullscale() As String _
                                              , ByVal digit() As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' The E signal runs the clear on the device. Complete becomes True only when the first reply
    ''' character is ACK.
    ''' </summary>
    Public Overrides Function DataLogClearExec() As Integer
        Try
            ' Reset before sending, so a transport error, exception or non-ACK reply all leave
            ' Complete False.
            m_DataLogClear.Complete = False
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "XC"
            Dim strSignal As String = "E"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) = ASCII.ACK Then
                m_DataLogClear.Complete = True
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Reads the clear setting as a single decimal digit at offset 10. An ACK reply leaves the
    ''' field at Nothing.
    ''' </summary>
    Public Overrides Function DataLogClearRead() As Integer
        Try
            m_DataLogClear.Read = Nothing
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "XC"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) <> ASCII.ACK Then
                m_DataLogClear.Read = CInt(strRecvStr.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Sends isOn as decimal text and resends until the device echoes it at offset 10. Sends are
    ''' repeated until wCount exceeds MaxRetry, so MaxRetry 2 allows three sends before
    ''' SetCommandWriteError, and MaxRetry 0 allows one.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Try
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "XC"
            Dim strSignal As String = "W"
            Dim strData As String = CStr(isOn)
            Dim strRecvStr As String = ""
            Dim wCount As Integer = 1
            Do
                Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
                If nRet <> 0 Then Return nRet

                ' If the reply is shorter than the sent data, Substring throws, and the call ends
                ' in CmdUnknowError instead of retrying.
                If strData = strRecvStr.Substring(10, strData.Length) Then Exit Do

                If wCount > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                wCount += 1
            Loop

            ' Only the first echoed character is stored, so the cached value reflects a one-digit
            ' setting.
            m_DataLogClear.Read = CInt(strRecvStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Sends the write with no data and treats an ACK at offset 10 as acceptance, recorded in
    ''' Write. The flag is cleared first, so early returns leave it False. DefaultSetWrite,
    ''' FactorySaveSetWrite and FactoryRestoreWrite repeat this pattern with their own command and
    ''' flag.
    ''' </summary>
    Public Overrides Function PowerOffWrite() As Integer
        Try
            m_PowerOff.Write = False
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "RO"
            Dim strSignal As String = "W"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' Any non-ACK reply still returns 0; only the flag reports rejection.
            If strRecvStr.Substring(10, 1) = ASCII.ACK Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Same acceptance pattern with the UX command; the result is in m_DefaultSet.Write.
    ''' </summary>
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            m_DefaultSet.Write = False
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "UX"
            Dim strSignal As String = "W"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) = ASCII.ACK Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Same acceptance pattern with the UD command; the result is in m_FactorySaveSet.Write.
    ''' </summary>
    Public Overrides Function FactorySaveSetWrite() As Integer
        Try
            m_FactorySaveSet.Write = False
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "UD"
            Dim strSignal As String = "W"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) = ASCII.ACK Then
                m_FactorySaveSet.Write = True
            Else
                m_FactorySaveSet.Write = False
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Same acceptance pattern with the UP command; the result is in m_FactoryRestore.Write.
    ''' </summary>
    Public Overrides Function FactoryRestoreWrite() As Integer
        Try
            m_FactoryRestore.Write = False
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "UP"
            Dim strSignal As String = "W"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            If strRecvStr.Substring(10, 1) = ASCII.ACK Then
                m_FactoryRestore.Write = True
            Else
                m_FactoryRestore.Write = False
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Reads two single-digit values at offsets 10 and 12, with a separator at 11. Whether the
    ''' second value is present also decides whether FlammablePatternWrite is allowed to send.
    ''' </summary>
    Public Overrides Function FlammablePatternRead() As Integer
        Try
            m_FlammablePattern.Data1 = Nothing
            m_FlammablePattern.Data2 = Nothing
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "LP"
            Dim strSignal As String = "R"
            Dim strData As String = ""
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' IsNumeric guards against an ACK or other non-digit, which leaves Data1 at Nothing.
            If IsNumeric(strRecvStr.Substring(10, 1)) Then
                m_FlammablePattern.Data1 = CInt(strRecvStr.Substring(10, 1))
            End If
            ' The second value is taken only when the reply has at least 17 characters. A
            ' 16-character reply gives 16-14 = 2, which is not above 2, so m_invalidLP is set.
            If (strRecvStr.Length - 14) > 2 Then
                m_FlammablePattern.Data2 = CInt(strRecvStr.Substring(12, 1))
                m_invalidLP = False
            Else
                m_invalidLP = True
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Does nothing and returns 0 when the last FlammablePatternRead found no second value. A
    ''' skipped write therefore looks like success to the caller.
    ''' </summary>
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            If m_invalidLP Then Return 0

            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "LP"
            Dim strSignal As String = "W"
            ' The data is sent as "data1,data2". For example, 1 and 3 send "1,3", and the device
            ' must echo exactly that.
            Dim strData As String = data1 & "," & data2
            Dim strRecvStr As String = ""
            Dim wCount As Integer = 1
            Do
                Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
                If nRet <> 0 Then Return nRet

                If strData = strRecvStr.Substring(10, strData.Length) Then Exit Do

                If wCount > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                wCount += 1
            Loop

            ' Parsing expects one digit for each value, at 10 and 12, with the comma at 11.
            m_FlammablePattern.Data1 = CInt(strRecvStr.Substring(10, 1))
            m_FlammablePattern.Data2 = CInt(strRecvStr.Substring(12, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Selects table entry No, sent as hexadecimal padded to two digits (10 becomes "0A"). The
    ''' reply is split on commas, and every value is stored at index 1 of that entry's arrays.
    ''' </summary>
    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer
        Try
            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Command Line
            Dim strCmdStr As String = "LI"
            Dim strSignal As String = "R"
            Dim strData As String = Hex(No).PadLeft(2, CChar("0"))
            Dim strRecvStr As String = ""
            Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
            If nRet <> 0 Then Return nRet

            ' Everything from offset 10 onward, with the last four characters dropped by the next
            ' line before splitting.
            Dim getData = strRecvStr.Substring(10)
            getData = Left(getData, Len(getData) - 4) '截去eot前3个字节（ack,,,eot)

            Dim ary As String() = Split(getData, ",")
            ' ary(2) is parsed as a plain decimal first, because every other value except the
            ' factor is scaled by this point count.
            Dim point As Integer = CInt(ary(2))
            m_PIDtable.Read(No).Point(1) = point
            ' Field order after the id in ary(0): full scale 1, point 2, unit 3, digit 4, warn 5,
            ' alarm 6, stel 7, twa 8, auto-cal 9, with an optional factor at 10. A reply with
            ' fewer than ten fields throws and ends in CmdUnknowError.
            m_PIDtable.Read(No).FullScale(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(1), point)
            m_PIDtable.Read(No).Unit(1) = g_ClsOther.CodeUnitStr(CInt("&H" & ary(3)))
            m_PIDtable.Read(No).Digit(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(4), point)
            m_PIDtable.Read(No).Warn(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(5), point)
            m_PIDtable.Read(No).Alarm(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(6), point)
            m_PIDtable.Read(No).Stel(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(7), point)
            m_PIDtable.Read(No).Twa(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(8), point)
            m_PIDtable.Read(No).AutoCal(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(9), point)

            ' m_invalidLI records whether the factor field was present, and PIDLowWrite declines
            ' to send while it is set.
            If ary.Length = 11 Then  '有Factor 带0E指令升级过的才有
                ' The factor always uses two decimal places, independent of the entry's point
                ' count.
                m_PIDtable.Read(No).Factor(1) = g_ClsOther.CheckToGasValuePoint("&H" & ary(10), 2)
                m_invalidLI = False
            Else
                m_invalidLI = True
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Skips without sending while m_invalidLI or m_invalidLJ is set. Otherwise it builds the comma
    ''' list in the same field order that PIDLowRead parses, then retries until the device echoes it
    ''' exactly.
    ''' </summary>
    Public Overrides Function PIDLowWrite(No As Integer, Digit As Single, Point As Integer, Unit As Integer _
                                          , FullScale As Single, Warn As Single, Alarm As Single, Stel As Single _
                                          , Twa As Single, AutoCal As Single, Factor As Single) As Integer
        Try
            If m_invalidLI OrElse m_invalidLJ Then Return 0

            'Set Timeout
            m_CommTimeOut = g_Setting.TimeOutA


            'Command Line
            Dim strCmdStr As String = "LI"
            Dim strSignal As String = "W"
            Dim strData As String = ""
            Dim delim As String = ""
            Dim strRecvStr As String = ""
            delim = ","
            strData &= Hex(No).PadLeft(2, CChar("0")) '<id number(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(FullScale, Point) '<full scale(2byte hex)>
            ' Hex gives no padding, so point and unit fill one character only for values 0 to 15.
            strData &= delim & Hex(Point) '<point(1byte hex)>
            strData &= delim & Hex(Unit) '<unit code(1byte hex)>
            ' Digit is divided by 0.1^Point to get a whole count. For example, 0.5 with Point 1
            ' gives 5, which Hex rounds and pads to "05". Right keeps only the last two hex
            ' digits, so counts above 255 lose their high digits.
            strData &= delim & Right("00" & Hex(Digit / Math.Pow(0.1, (Point))), 2) '<digit(1byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(Warn, Point) '<warn value(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(Alarm, Point)  '<alarm value(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(Stel, Point) '<stel value(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(Twa, Point) '<twa value(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(AutoCal, Point) '<a-cal time value(2byte hex)>
            strData &= delim & g_ClsOther.GasValueAtFormatSendPoint(Factor, 2) '<factor value(2byte hex)>

            Dim wCount As Integer = 1
            Do
                Dim nRet = MakeCmdStrAndSendCmdStr(strCmdStr, strSignal, strData, MES_EOT, strRecvStr, 10)
                If nRet <> 0 Then Return nRet

                ' The echo must match from offset 10 for the full length of the sent string, or
                ' the write is resent.
                If strData = strRecvStr.Substring(10, strData.Length) Then Exit Do

                If wCount > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                wCount += 1
            Loop

            ' The fixed offsets below assume a two-character id, four-character values and
            ' one-character point and unit. Traced from offset 10: id 10..11, full scale 13..16,
            ' point 18, unit 20, digit 22..23, and then warn, alarm, stel, twa, auto-cal and
            ' factor start every five characters from 25.
            Dim pointValue As Integer = CInt(strRecvStr.Substring(18, 1))
            m_PIDtable.Read(No).Point(1) = pointValue
            m_PIDtable.Read(No).FullScale(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(13, 4), pointValue)
            m_PIDtable.Read(No).Unit(1) = g_ClsOther.CodeUnitStr(CInt("&H" & strRecvStr.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(22, 2), pointValue)
            m_PIDtable.Read(No).Warn(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(25, 4), pointValue)
            m_PIDtable.Read(No).Alarm(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(30, 4), pointValue)
            m_PIDtable.Read(No).Stel(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(35, 4), pointValue)
            m_PIDtable.Read(No).Twa(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(40, 4), pointValue)
            m_PIDtable.Read(No).AutoCal(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(45, 4), pointValue)
            ' The factor is read back with two decimal places, matching how it was sent.
            m_PIDtable.Read(No).Factor(1) = g_ClsOther.CheckToGasValuePoint("&H" & strRecvStr.Substring(50, 4), 2)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

End Class
