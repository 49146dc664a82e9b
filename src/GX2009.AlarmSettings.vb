' Reads and writes alarm thresholds, the clock, a user ID and several single-value settings on a
' GX2009 device. Each call is a two-letter command code plus an R or W action, passed to
' MakeCmdStrAndSendCmdStr, and each reply's payload is parsed from index 10 into the Read slot of
' the matching member. Except for UserIDWrite and DateTimeWrite, every write resends until the
' device echoes the payload, then refreshes that Read slot from the echo. Every method returns 0
' on success, passes on the helper's non-zero code unchanged, returns -5 when the echo never
' matches, and returns -9 on any exception. Gas values travel as five-character fields joined by
' commas, scaled through g_ClsOther with the matching m_Point.Read.Point entry.
Option Strict Off
Option Explicit On


Partial Public Class GX2009
    Inherits BaseDevice


    ''' <summary>
    ''' Sends the name right-padded with spaces to 16 characters, with no echo check or retry, then
    ''' stores the 16 characters found at index 10 of the reply in m_User. A Nothing argument throws
    ''' on PadRight and returns -9.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Try

            ' m_CommTimeOut is object state, so the value set here persists after the call
            ' returns; each method in this file sets it again before sending.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdDevice As String = "XZ"
            Dim cmdAction As String = "W"
            ' PadRight only lengthens, so a name longer than 16 characters is sent whole while
            ' only 16 characters are read back into m_User.
            Dim cmdDataSend As String = user.PadRight(16, " "c)

            Dim cmdDataReceive As String = ""
            ' The reply must reach at least index 25 (10 + 16) for the Substring below; a shorter
            ' reply throws and ends as -9.
            Dim returnCode As Integer = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If
            '拆解回傳值
            m_User = cmdDataReceive.Substring(10, 16)

            Return 0
        Catch ex As Exception
            ' Any exception, whether from a short reply in Substring or a failed conversion, is
            ' reduced to -9 and its details are discarded.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Stores a fixed default in m_DateTime.Read before contacting the device. A caller that checks
    ''' only Read after a failed call then sees that default rather than an earlier reading.
    ''' </summary>
    Public Overrides Function DateTimeRead() As Integer
        Try
            m_DateTime.Read = #4/1/2000#
            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "HC"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If


            ' The clock comes back as twelve digits (two each for year, month, day, hour, minute
            ' and second) at indices 10 through 21, and yyMMddHHmmss2DateTime turns them into a
            ' Date.
            Dim tempDateTime As String = cmdDataReceive.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(tempDateTime)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Resets m_DateTime.Write to the zero Date value and makes a single attempt, with no echo
    ''' comparison and no retry loop.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
        Try
            m_DateTime.Write = New Date
            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "HC"
            Dim cmdAction As String = "W"
            ' The two-digit year drops the century and fractions of a second are discarded, so the
            ' device receives only twelve digits.
            Dim cmdDataSend As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If


            ' The device's reply goes into m_DateTime.Read, not m_DateTime.Write, so after success
            ' Read holds the time the device reported back.
            Dim tempDateTime As String = cmdDataReceive.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(tempDateTime)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Fetches one first-level value per sensor with command A1. There is no reset, so if a
    ''' conversion throws partway, earlier entries of m_FirstAlarm.Read already hold new values and
    ''' later ones keep old ones.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "A1"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            Dim i As Integer
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                ' Fields are five characters wide plus a one-character separator, so sensor i
                ' starts at 10 + (i - 1) * 6. For example, sensor 3 spans indices 22 to 26 and its
                ' comma sits at 27; Trim removes the left padding.
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                ' Scaling uses the same sensor's m_Point.Read entry, so the stored number depends
                ' on what m_Point.Read held when this call ran.
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Joins SensorCmdCount formatted fields, resends until echoed, then reloads m_FirstAlarm.Read
    ''' from the echo. sensorValue and m_Point.Read.Point each need at least SensorCmdCount entries,
    ''' or the index error returns -9.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "A1"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = ""
            Dim strSplit As String = ""
            Dim i As Integer
            For i = 0 To SensorCmdCount - 1

                Dim strGasValue As String

                strGasValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                ' strSplit is empty for the first field and a comma afterwards, giving "f1,f2,f3".
                ' Each formatted value has to fit in five characters for the six-character stride
                ' used when parsing the echo to line up.
                cmdDataSend &= strSplit & strGasValue.PadLeft(5, " "c)
                strSplit = ","
            Next

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            ' The loop allows MaxRetry + 1 sends in total. With MaxRetry 3, sends happen with
            ' counter 1, 2, 3 and 4, and -5 follows the fourth mismatch; with MaxRetry 0, it gives
            ' up after the first mismatch.
            Dim counter As Integer = 1

            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                ' A non-zero helper code leaves at once, so communication errors are not retried
                ' here; only a wrong echo is.
                If returnCode <> 0 Then
                    Return returnCode
                End If

                ' Only the slice with the sent payload's length is compared, so extra trailing
                ' reply text is ignored. A reply shorter than 10 plus that length throws and
                ' returns -9 instead of retrying.
                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            ' Parses the confirmed echo rather than sensorValue, so m_FirstAlarm.Read reflects the
            ' formatted text the device accepted instead of the raw Single values passed in.
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Uses the FirstAlarmRead layout with command A2, filling m_SecondAlarm.Read. With four
    ''' sensors the reply must reach index 32 (10 + 3 * 6 + 5 - 1), or the last field throws and
    ''' returns -9.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "A2"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            Dim i As Integer
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes second-level values with command A2 using the same build, echo-retry and read-back
    ''' sequence as FirstAlarmWrite.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "A2"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = ""
            Dim strSplit As String = ""
            Dim i As Integer
            For i = 0 To SensorCmdCount - 1

                Dim strGasValue As String

                strGasValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                cmdDataSend &= strSplit & strGasValue.PadLeft(5, " "c)
                strSplit = ","
            Next

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1

            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                ' A case-sensitive string equality, so the echo must match the padded text
                ' exactly, spaces included.
                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            ' Reached only after a matching echo, so on -5 or a helper error m_SecondAlarm.Read
            ' keeps its previous contents.
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads per-sensor values with command AS into m_STELAlarm.Read. A helper error returns before
    ''' the array is touched, so every entry stays as it was.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "AS"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            Dim i As Integer
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the AS values through the shared pattern, leaving m_STELAlarm.Read equal to the
    ''' echoed payload on success.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "AS"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = ""
            Dim strSplit As String = ""
            Dim i As Integer
            For i = 0 To SensorCmdCount - 1

                Dim strGasValue As String

                strGasValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                cmdDataSend &= strSplit & strGasValue.PadLeft(5, " "c)
                strSplit = ","
            Next

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1

            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                ' With two sensors the payload might be "  1.0, 25.0", eleven characters, so the
                ' slice compared is indices 10 through 20 of the reply.
                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads per-sensor values with command AW into m_TWAAlarm.Read, using the same six-character
    ''' stride as the other alarm reads.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "AW"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            Dim i As Integer
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the AW values; the retry limit comes from g_Setting.MaxRetry as in the other writes.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "AW"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = ""
            Dim strSplit As String = ""
            Dim i As Integer
            For i = 0 To SensorCmdCount - 1

                Dim strGasValue As String

                strGasValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                cmdDataSend &= strSplit & strGasValue.PadLeft(5, " "c)
                strSplit = ","
            Next

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1

            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    ' Returning here skips the read-back below, so m_TWAAlarm.Read is left as
                    ' before the call.
                    Return -5
                End If
                counter = counter + 1
            Loop
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads per-sensor values with command SA. A field of five asterisks is stored as -1 instead
    ''' of being converted.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "SA"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            Dim i As Integer
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                ' Trim does not touch asterisks, so only exactly "*****" selects -1; any other
                ' text goes to CheckToGasValuePoint, and a conversion that throws returns -9.
                If strGasValue = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = -1
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The inverse of the read mapping: a -1 entry goes out as "*****". Reading then writing the
    ''' same array therefore keeps marked sensors marked.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "SA"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = ""
            Dim strSplit As String = ""
            Dim i As Integer
            For i = 0 To SensorCmdCount - 1

                Dim strGasValue As String
                ' Exact Single equality, so only -1 itself selects the marker; "*****" already
                ' fills the five-character field, so it needs no padding.
                If sensorValue(i) = -1 Then
                    cmdDataSend &= strSplit & "*****"
                Else
                    strGasValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                    cmdDataSend &= strSplit & strGasValue.PadLeft(5, " "c)
                End If
                strSplit = ","
            Next

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1

            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            For i = 1 To SensorCmdCount
                Dim strGasValue As String
                strGasValue = cmdDataReceive.Substring(10 + (i - 1) * 6, 5).Trim
                ' The echo is decoded with the same asterisk rule, so m_AutoCALDensity.Read uses
                ' the -1 convention that callers pass in.
                If strGasValue = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = -1
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, strGasValue, m_Point.Read.Point(i - 1))
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads one character with command AP into m_AlarmPattern.Read, resetting it to 0 first so a
    ''' helper error also leaves 0.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            'set default value if error
            m_AlarmPattern.Read = 0
            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "AP"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If
            ' When the payload begins with ACK rather than a digit, the
            ' default 0 set above is kept. Any other non-digit character throws in CInt and
            ' returns -9.
            If cmdDataReceive.Substring(10, 1) <> ACK Then
                ' CInt of one character yields 0 to 9, so only single-digit patterns can be
                ' represented.
                m_AlarmPattern.Read = CInt(cmdDataReceive.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' 設定警報方式-頻率
    ''' </summary>
    ''' <param name="isOn">
    ''' 1：設定為間歇警報
    ''' 2：設定為同時警報
    ''' </param>
    ''' <returns>工作階段傳回值</returns>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        ' Sends isOn as decimal text with echo retry. Unlike the read, there is no reset and no
        ' ACK test. The read-back parses only the first echoed character, so it reproduces isOn
        ' only for a single digit such as 1 or 2.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdDevice As String = "AP"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = CStr(isOn)
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1
            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            m_AlarmPattern.Read = CInt(cmdDataReceive.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads four hex digits with command XP into m_IntervalTrendCycle.Read, resetting it to 0
    ''' first.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            'set default value if error
            m_IntervalTrendCycle.Read = 0

            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "XP"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If

            ' The "&H" prefix makes CInt parse hexadecimal, so "012C" becomes 300 and "0E10"
            ' becomes 3600; a non-hex character throws, leaves the 0 default and returns -9.
            m_IntervalTrendCycle.Read = CInt("&H" & cmdDataReceive.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Clears m_IntervalTrendCycle.Read to 0 before sending, so any failure leaves 0 rather than
    ''' the earlier value.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            m_IntervalTrendCycle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "XP"
            Dim cmdAction As String = "W"
            ' Hex gives upper-case digits without leading zeros; for example, 300 gives "12C",
            ' padded to "012C". PadLeft adds zeros only, so four digits hold for 0 through 65535.
            Dim cmdDataSend As String = Hex(intervalTrendCycle).PadLeft(4, "0"c)
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1
            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                ' The device must echo the hex digits in the same upper case that Hex produced,
                ' since the comparison is exact.
                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            ' Parses the echoed four digits back to an Integer, so Read holds the interval the
            ' device confirmed.
            m_IntervalTrendCycle.Read = CInt("&H" & cmdDataReceive.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads one character with command SD into m_CalibrationReminder.Read, defaulting to 0 before
    ''' the request.
    ''' </summary>
    Public Overrides Function CalibrationReminderRead() As Integer
        Try

            m_CalibrationReminder.Read = 0

            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdDevice As String = "SD"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If
            '拆解回傳值
            If cmdDataReceive.Substring(10, 1) <> ACK Then
                ' The ACK test before this line keeps the 0 default when the payload starts with
                ' ACK; any other non-digit throws and returns -9.
                m_CalibrationReminder.Read = CInt(cmdDataReceive.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends isOn with command SD and echo retry. There is no reset, so on -5 or -9
    ''' m_CalibrationReminder.Read keeps its prior value.
    ''' </summary>
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdDevice As String = "SD"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = CStr(isOn)
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1
            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            '抓到資料內容
            m_CalibrationReminder.Read = CInt(cmdDataReceive.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads one character with command SM into m_CalibrationPeriodCheckMethod.Read, defaulting to
    ''' 0.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            'set default value if error
            m_CalibrationPeriodCheckMethod.Read = 0

            '設定通訊逾時
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdDevice As String = "SM"
            Dim cmdAction As String = "R"
            Dim cmdDataSend As String = ""

            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
            If returnCode <> 0 Then
                Return returnCode
            End If
            '拆解回傳值
            If cmdDataReceive.Substring(10, 1) <> ACK Then
                ' Trim turns a lone space into an empty string, which CInt rejects. A blank method
                ' character therefore returns -9 with Read left at 0.
                m_CalibrationPeriodCheckMethod.Read = CInt(cmdDataReceive.Substring(10, 1).Trim)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends checkMethod as decimal text with command SM, resending until echoed and then storing
    ''' the first echoed digit.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdDevice As String = "SM"
            Dim cmdAction As String = "W"
            Dim cmdDataSend As String = CStr(checkMethod)
            Dim cmdDataReceive As String = ""
            Dim returnCode As Integer
            Dim counter As Integer = 1
            Do
                returnCode = MakeCmdStrAndSendCmdStr(cmdDevice, cmdAction, cmdDataSend, EOT, cmdDataReceive, 10, "02")
                If returnCode <> 0 Then
                    Return returnCode
                End If

                ' Compares only as many characters as CStr(checkMethod) produced; for a one-digit
                ' method that is index 10 alone.
                If cmdDataSend = cmdDataReceive.Substring(10, cmdDataSend.Length) Then
                    Exit Do
                End If
                If counter > g_Setting.MaxRetry Then
                    Return -5
                End If
                counter = counter + 1
            Loop
            '抓到資料內容
            m_CalibrationPeriodCheckMethod.Read = CInt(cmdDataReceive.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
