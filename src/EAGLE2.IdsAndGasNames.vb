' Reads and writes the instrument's identity and gas-setup records over a two-letter command
' protocol. These records are predefined conversion entries, gas names, serial and manufacture
' numbers, station and user ID lists, the selected station/user pair, the gas combination, and
' full-scale and digit values. Each method that talks to the device sets m_CommTimeOut to
' g_Setting.TimeOutA and sends one "R" or "W" command through MakeCmdStrAndSendCmdStr. It returns
' any nonzero code from that call unchanged and otherwise parses fixed-width fields from the
' reply, starting at character 10 or later. Every write except Station_UserWrite resends until the
' reply echoes the sent argument, then refreshes the matching cached Read values from that echo.
' Fields tie the methods together: GasNameRead sets m_invalidGN, which gates GasNameWrite; gas
' values are scaled by m_Point.Read.Point; and Station_UserRead indexes the station and user
' lists, so those must be read first.
Imports DockingE2.General
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseDevice

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Writes entry No of the predefined conversion table as "NN,long name,short name,factor" and,
    ''' once echoed, caches the device's copy under m_PreDefConv.Read(No). When NAK_LB or
    ''' m_invalidLB is True it returns 0 without sending anything, so a skipped write also reports
    ''' 0.
    ''' </summary>
    Public Overrides Function PreDefConvWrite(ByVal No As Integer, _
                                              ByVal lname As String, _
                                              ByVal sname As String, _
                                              ByVal factor As Single) As Integer
        Try
            ' The double negative reduces to: skip when either NAK_LB or m_invalidLB is True.
            ' Because the check comes before the timeout is set, a skipped call leaves
            ' m_CommTimeOut unchanged.
            If (NAK_LB = False AndAlso m_invalidLB = False) = False Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "LB"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim Comma As String
            Dim NoStr As String
            Dim FactorStr As String


            Comma = ","
            ' Hex gives uppercase digits with no prefix, padded to two: No = 10 gives "0A".
            ' PadLeft never truncates, so a No above 255 gives three digits.
            NoStr = Hex(No).PadLeft(2, "0")
            ' Formatted with a fixed 2 decimal points; the echoed factor is parsed below as
            ' hexadecimal with the same point count.
            FactorStr = g_ClsOther.GasValueAtFormatSendPoint(factor, 2)

            ' PadLeft(4, "0") only widens, so a factor string that is already four or more
            ' characters long is sent unchanged.
            arg = arg & NoStr & Comma & lname & Comma & sname & Comma & FactorStr.PadLeft(4, "0")

            ' Resend loop shared by the write methods: nRetry starts at 1 and is checked only
            ' after a mismatched echo. The command therefore goes out at most g_Setting.MaxRetry +
            ' 1 times (MaxRetry = 2 gives three sends) before SetCommandWriteError; a nonzero
            ' transport code ends the loop at once.
            Dim nRetry As Integer = 1
            Do
                ' The reply carries the echoed argument from character 10. A reply shorter than 10
                ' + arg.Length throws in the comparison and ends in CmdUnknowError rather than a
                ' retry.
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            ' Offsets follow the sent layout: 10–11 index, 12 comma, 13–32 long name, 34–36 short
            ' name, 38–41 factor. The parse therefore assumes a 20-character long name and a
            ' 3-character short name.
            m_PreDefConv.Read(No).Lname = ReceiveData.Substring(13, 20)
            m_PreDefConv.Read(No).Sname = ReceiveData.Substring(34, 3)
            m_PreDefConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" & ReceiveData.Substring(38, 4), 2)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads the gas name list: eight 3-character names at a stride of 4 (offsets 10, 14, … 38),
    ''' then a ninth at 42 when the reply is long enough. Whether the ninth name is present decides
    ''' m_invalidGN, which GasNameWrite checks before sending.
    ''' </summary>
    Public Overrides Function GasNameRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GN"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim sTmp As String

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To 8
                m_name.Read.Data(I - 1) = ReceiveData.Substring(10 + ((I - 1) * 4), 3)  ' STR 변환
            Next


            ' 위치변경
            sTmp = m_name.Read.Data(1)
            ' Rotates slots 1–7 left by one, so the second name in the reply ends up in slot 7:
            ' reply order A,B,C,D,E,F,G,H is stored as A,C,D,E,F,G,H,B. GasNameWrite's reply parse
            ' also puts the second echoed name in slot 7.
            For I As Integer = 1 To 6
                m_name.Read.Data(I) = m_name.Read.Data(I + 1)
            Next
            m_name.Read.Data(7) = sTmp


            ' if ReceiveData.Length> 보다 크면  -> 9번째 GN 데이터 확인
            If ReceiveData.Length - 14 > 32 Then
                ' A reply length over 46 (Length − 14 > 32) is taken as a ninth name at offsets
                ' 42–44. Otherwise slot 8 keeps its previous value and m_invalidGN is set, which
                ' makes later GasNameWrite calls return 0 without touching the device.
                m_name.Read.Data(8) = ReceiveData.Substring(42, 3)
                m_invalidGN = False
            Else
                m_invalidGN = True
            End If
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Sends six names from sensorValue indices 0, 1, 5, 6, 7 and 8, comma-separated, so the array
    ''' needs at least nine elements; a shorter one throws and returns CmdUnknowError. Returns 0
    ''' without sending when the last GasNameRead found no ninth name.
    ''' </summary>
    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer

        Try
            If m_invalidGN Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GN"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim sTmp As String = ""

            arg = arg & sensorValue(0) & ","
            arg = arg & sensorValue(1) & ","
            arg = arg & sensorValue(5) & ","
            arg = arg & sensorValue(6) & ","
            arg = arg & sensorValue(7) & ","
            arg = arg & sensorValue(8)

            Dim nRetry As Integer = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            ' Echoed names sit at a stride of 4 from offset 10 and are cached in slots 0, 7, 4, 5,
            ' 6 and 8. So sensorValue(1) lands in slot 7 and sensorValue(5) to (7) land in slots 4
            ' to 6, while slots 1 to 3 keep what they held.
            m_name.Read.Data(0) = ReceiveData.Substring(10, 3)
            m_name.Read.Data(7) = ReceiveData.Substring(14, 3)
            m_name.Read.Data(4) = ReceiveData.Substring(18, 3)
            m_name.Read.Data(5) = ReceiveData.Substring(22, 3)
            m_name.Read.Data(6) = ReceiveData.Substring(26, 3)
            m_name.Read.Data(8) = ReceiveData.Substring(30, 3)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Reads the 20-character serial number field at offset 10. The cached value is cleared to
    ''' Nothing first, so any failure leaves Nothing rather than an older number.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try

            m_SerialNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "IN"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""

            Dim iRet As Integer = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            ' A field of only whitespace is replaced by a dash placeholder of the same width, so a
            ' successful read here never caches a blank serial.
            If ReceiveData.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = ReceiveData.Substring(10, 20)
            End If
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Pads the serial to 20 characters on the right. PadRight does not shorten, so a longer value
    ''' is sent whole and the echo check compares its full length. The cached value is the raw
    ''' echoed field, with no dash placeholder even when blank.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "IN"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            arg = sno.PadRight(20)

            Dim nRetry As Integer = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            m_SerialNumber.Read = ReceiveData.Substring(10, 20)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Same shape as SerialNumberRead but with the HN command, and a blank field is cached as
    ''' returned, without the dash placeholder.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer
        Try

            m_ManufactureNumber.Read = Nothing


            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "HN"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            m_ManufactureNumber.Read = ReceiveData.Substring(10, 20)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Mirror of SerialNumberWrite for the HN field: pads to 20, resends until echoed, and caches
    ''' the echoed 20 characters.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "HN"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            arg = sno.PadRight(20)

            Dim nRetry As Integer = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            m_ManufactureNumber.Read = ReceiveData.Substring(10, 20)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Fills the station list with two XS reads: argument "00" loads List(0) to List(63) and "FF"
    ''' loads List(64) to List(127). If the second request fails, its code is returned with the
    ''' first half already replaced.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XS"
            Dim Oper As String = "R"

            Dim arg As String = ""

            Dim ReceiveData As String = ""
            Dim iRet As Integer

            arg = "00"
            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To 64
                ' Entries are 16 characters at a stride of 17 starting at 13, so entry k (0-based)
                ' spans 13 + 17k to 28 + 17k. The last entry ends at 1099, so each reply needs at
                ' least 1100 characters or the parse throws.
                m_StationID.Read.List(I - 1) = ReceiveData.Substring(13 + ((I - 1) * 17), 16)
            Next

            arg = "FF"
            ReceiveData = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To 64
                m_StationID.Read.List(64 + I - 1) = ReceiveData.Substring(13 + ((I - 1) * 17), 16)
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes each element of lst as its own XS command "II,name". II is the 1-based position in
    ''' two hex digits and the name is right-padded to 16, so the tenth element becomes "0A," plus
    ''' 16 characters. Each entry is echo-checked before the next is sent, so a failure part-way
    ''' returns with the earlier entries already written and cached.
    ''' </summary>
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XS"
            Dim Oper As String = "W"

            Dim arg As String = ""

            Dim ReceiveData As String = ""
            Dim iRet As Integer

            For I As Integer = 1 To lst.Length
                arg = Hex(I).PadLeft(2, "0") & "," & lst(I - 1).PadRight(16)

                Dim nRetry As Integer = 1
                Do
                    iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                    If iRet <> 0 Then
                        Return iRet
                    End If

                    ' Data Response 확인
                    If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                        Exit Do
                    End If

                    ' Retry Count 확인
                    If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                        Return Rs232Result.SetCommandWriteError
                    End If
                    nRetry += 1
                Loop

                ' The echoed name starts at 13, after the two-digit index and comma at 10–12, and
                ' is cached in the same 0-based slot it had in lst.
                m_StationID.Read.List(I - 1) = ReceiveData.Substring(13, 16)
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' A single XZ read with argument "00" fills 32 user list entries, using the same 16-character,
    ''' stride-17 layout from offset 13 as StationIDRead. The reply needs at least 13 + 17·31 + 16 =
    ''' 556 characters.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XZ"
            Dim Oper As String = "R"

            Dim arg As String = ""

            Dim ReceiveData As String = ""
            Dim iRet As Integer

            arg = "00"
            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To 32
                m_UserID.Read.List(I - 1) = ReceiveData.Substring(13 + ((I - 1) * 17), 16)
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Per-entry XZ write with the same "II,name" format, echo check and early-return behaviour as
    ''' StationIDWrite.
    ''' </summary>
    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XZ"
            Dim Oper As String = "W"

            Dim arg As String = ""

            Dim ReceiveData As String = ""
            Dim iRet As Integer

            For I As Integer = 1 To lst.Length
                arg = Hex(I).PadLeft(2, "0") & "," & lst(I - 1).PadRight(16)

                Dim nRetry As Integer = 1
                Do
                    iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                    If iRet <> 0 Then
                        Return iRet
                    End If

                    ' Data Response 확인
                    If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                        Exit Do
                    End If

                    ' Retry Count 확인
                    If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                        Return Rs232Result.SetCommandWriteError
                    End If
                    nRetry += 1
                Loop

                m_UserID.Read.List(I - 1) = ReceiveData.Substring(13, 16)
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads the selected station and user numbers as two hex fields (offsets 10–11 and 13–14). It
    ''' then looks up their names in StationID.Read.List and UserID.Read.List, using the numbers as
    ''' 1-based positions. Those lists must already hold current entries, so StationIDRead and
    ''' UserIDRead belong before this call.
    ''' </summary>
    Public Overrides Function Station_UserRead() As Integer
        Try
            m_station_user.Read.Station = Nothing
            m_station_user.Read.User = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XV"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            ' Example: fields "05" and "1A" give Station 5 and User 26, so m_Station becomes list
            ' entry 4 and m_User becomes entry 25.
            m_station_user.Read.Station = CInt("&H" & ReceiveData.Substring(10, 2))
            m_station_user.Read.User = CInt("&H" & ReceiveData.Substring(13, 2))

            ' A number of 0 indexes position −1 and throws, as does one past the list length. The
            ' catch turns that into CmdUnknowError after both numbers have already been stored.
            m_Station = StationID.Read.List(m_station_user.Read.Station - 1)
            m_User = UserID.Read.List(m_station_user.Read.User - 1)

            Return 0

        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Sends "SS,UU" with both numbers in two-digit hex (Station 5, User 26 gives "05,1A") in a
    ''' single attempt, without the echo comparison used by the other writes. The cached numbers are
    ''' refreshed from the reply, but m_Station and m_User keep their previous names until
    ''' Station_UserRead runs.
    ''' </summary>
    Public Overrides Function Station_UserWrite(ByVal Station As Integer, _
                                                ByVal User As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XV"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            arg = Hex(Station).PadLeft(2, "0") & "," & Hex(User).PadLeft(2, "0")
            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            m_station_user.Read.Station = CInt("&H" & ReceiveData.Substring(10, 2))
            m_station_user.Read.User = CInt("&H" & ReceiveData.Substring(13, 2))

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads one character per sensor for SensorCmdCount sensors, at a stride of 2 from offset 10
    ''' (a character plus a comma). It stores the character code minus 48, so "0" to "9" become 0 to
    ''' 9; for example, "1,0,3" at offset 10 stores 1, 0 and 3.
    ''' </summary>
    Public Overrides Function GasCombinationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "UG"
            Dim Oper As String = "R"

            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To SensorCmdCount
                m_GasCombination.Read.Sensor(I - 1) = Asc(ReceiveData.Substring(10 + ((I - 1) * 2), 1)) - 48
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Encodes each value as Chr(value + 48), joined by commas with none after the last, so {1, 0,
    ''' 3} is sent as "1,0,3"; only 0 to 9 map to digits. After the echo matches, the cache is
    ''' refilled for SensorCmdCount sensors from the reply, whatever lst.Length is.
    ''' </summary>
    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "UG"
            Dim Oper As String = "W"

            Dim arg As String = ""

            Dim ReceiveData As String = ""
            Dim iRet As Integer

            For I As Integer = 1 To lst.Length
                arg = arg & Chr(lst(I - 1) + 48) & IIf(I = lst.Length, "", ",")
            Next

            Dim nRetry As Integer = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            For I As Integer = 1 To SensorCmdCount
                m_GasCombination.Read.Sensor(I - 1) = Asc(ReceiveData.Substring(10 + ((I - 1) * 2), 1)) - 48
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads one 4-digit hex field per sensor at a stride of 5 from offset 10, so sensor 2 starts
    ''' at 20. Each field is converted with that sensor's decimal point count from
    ''' m_Point.Read.Point, so the point counts must be loaded first for the values to scale
    ''' correctly.
    ''' </summary>
    Public Overrides Function GasFullScaleRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GF"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim sTmp As String

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To SensorCmdCount
                sTmp = ReceiveData.Substring(10 + ((I - 1) * 5), 4)
                m_FullScale.Read.Data(I - 1) = g_ClsOther.CheckToGasValuePoint("&H" & sTmp, m_Point.Read.Point(I - 1))  ' STR 변환
            Next

            Return 0

        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Sends full-scale values only for sensors 0, 4, 5 and 6, each formatted with its own point
    ''' count from m_Point.Read.Point, so sensorValue needs at least seven elements. The other
    ''' full-scale slots are neither sent nor changed.
    ''' </summary>
    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GF"
            Dim Oper As String = "W"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim sTmp As String = ""

            arg = arg & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)) & ","
            arg = arg & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(4), m_Point.Read.Point(4)) & ","
            arg = arg & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(5), m_Point.Read.Point(5)) & ","
            arg = arg & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(6), m_Point.Read.Point(6))

            Dim nRetry As Integer = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

                If iRet <> 0 Then
                    Return iRet
                End If

                ' Data Response 확인
                If arg = ReceiveData.Substring(10, arg.Length) Then ' DATA 가 같음
                    Exit Do
                End If

                ' Retry Count 확인
                If nRetry > g_Setting.MaxRetry Then ' Response Data 오류.
                    Return Rs232Result.SetCommandWriteError
                End If
                nRetry += 1
            Loop

            ' Echoed fields are four hex characters separated by commas at 10, 15, 20 and 25,
            ' mapped back to sensors 0, 4, 5 and 6 in send order.
            m_FullScale.Read.Data(0) = g_ClsOther.CheckToGasValuePoint("&H" & ReceiveData.Substring(10, 4), m_Point.Read.Point(0))
            m_FullScale.Read.Data(4) = g_ClsOther.CheckToGasValuePoint("&H" & ReceiveData.Substring(15, 4), m_Point.Read.Point(4))
            m_FullScale.Read.Data(5) = g_ClsOther.CheckToGasValuePoint("&H" & ReceiveData.Substring(20, 4), m_Point.Read.Point(5))
            m_FullScale.Read.Data(6) = g_ClsOther.CheckToGasValuePoint("&H" & ReceiveData.Substring(25, 4), m_Point.Read.Point(6))
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads one 2-digit hex field per sensor at a stride of 3 from offset 10 and converts it with
    ''' that sensor's point count, like GasFullScaleRead. Sensor k's field starts at 10 + 3k, so
    ''' sensor 3 is read from 19–20.
    ''' </summary>
    Public Overrides Function GasDigitRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GD"
            Dim Oper As String = "R"
            Dim arg As String = ""
            Dim ReceiveData As String = ""
            Dim iRet As Integer
            Dim sTmp As String

            iRet = MakeCmdStrAndSendCmdStr(Cmd, Oper, arg, MES_EOT, ReceiveData, 10)

            If iRet <> 0 Then
                Return iRet
            End If

            For I As Integer = 1 To SensorCmdCount
                sTmp = ReceiveData.Substring(10 + ((I - 1) * 3), 2)
                m_digit.Read.Data(I - 1) = g_ClsOther.CheckToGasValuePoint("&H" & sTmp, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

End Class
