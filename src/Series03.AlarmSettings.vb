' Reads and writes one device family's settings. Each method builds a two-letter command with an R
' or W mode and a parameter string, sends it through MakeCmdStrAndSendCmdStr, and parses
' fixed-width fields starting at character 10 of the reply into the class's cached m_ structures.
' Every method first sets the shared m_CommTimeOut and returns any nonzero code from the send
' routine unchanged. It maps any exception, including a reply too short for its Substring calls,
' to CommErr.ERR_EXECPTION. The list, per-sensor and pattern writes resend until the device echoes
' the parameter back and give up with CommErr.ERR_RETRYOVER after g_Setting.MaxRetry plus one
' sends, while the single-string station and user writes send once with no echo check. Per-sensor
' values are converted in both directions with the point settings cached in m_Point.Read, so those
' should be loaded before alarm or calibration values are read or written.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class Series03
    Inherits BaseDevice
#Region " REALTIME DATA "
#Region "  Realtime Train "
#End Region
#End Region

#Region " SYSTEM "
#Region " Station ID "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 01.Station ID 
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        ' Each list entry is written as its own command, so a failure part way through returns at
        ' once: earlier entries are already written to the device and cached, and later ones are
        ' left untouched.
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "XS"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""

            ' An empty lst sends nothing and returns 0, and a Nothing lst throws on Length and
            ' ends in ERR_EXECPTION.
            For i As Integer = 0 To lst.Length - 1
                ' The entry index goes out as four uppercase hex digits, then a comma, then the
                ' name padded to 16. For example, i = 10 with "ABC" gives "000A,ABC" followed by
                ' 13 spaces, 21 characters in all. A name longer than 16 is not cut, so the
                ' parameter grows and the echo check compares the longer text.
                parameter = Hex(i).PadLeft(4, "0") & "," & lst(i).PadRight(16)
                ' Attempts are counted from 1. With MaxRetry = 3, a device that never echoes gets
                ' four sends (counter 1 to 4) before the counter exceeds 3 and ERR_RETRYOVER is
                ' returned; MaxRetry = 0 allows a single send.
                Dim reSendCounter As Integer = 1
                Dim ret As Integer
                Do
                    ' A nonzero code from the send routine is returned at once without a resend;
                    ' only a mismatched echo leads to another attempt.
                    ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                    If ret <> 0 Then
                        Return ret
                    Else
                        ' The reply is accepted only when the characters from offset 10 repeat the
                        ' sent parameter exactly, which confirms that the device took the entry as
                        ' sent.
                        If parameter = retStr.Substring(10, parameter.Length) Then
                            Exit Do
                        End If
                    End If

                    ' This limit is checked only after a mismatch, so the last allowed attempt
                    ' still has its echo compared before the loop gives up.
                    If reSendCounter > g_Setting.MaxRetry Then
                        Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                    End If

                    reSendCounter += 1
                Loop

                ' The name is read back from the confirmed reply by skipping the 5 characters of
                ' index and comma (offset 15) and taking 16 characters. The cache therefore holds
                ' the device's padded text rather than the caller's string, and
                ' m_StationID.Read.List must accept every index up to lst.Length - 1.
                m_StationID.Read.List(i) = retStr.Substring(10 + 5, 16 - 1 + 1)
            Next

            Return 0
        Catch ex As Exception
            ' A reply shorter than the Substring ranges above also lands here, and every cause is
            ' reported as the same code with no detail kept.
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 01.Setting new Station ID
    ''' </summary>
    ''' <param name="Station"></param>
    ''' -----------------------------------------------------------------------------
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "XS"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""

            ' The name is padded to 16 with spaces and sent once, with no echo comparison and no
            ' resend, unlike the list overload.
            parameter = Station.PadRight(16, " ")
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' Whatever 16 characters the device returns from offset 10 become m_Station, even if
            ' they differ from what was sent.
            m_Station = retStr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region
#Region "  User Id "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 01.Getactory User Id
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function UserIDRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "XZ"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ' A read sends an empty parameter and gets the user text back at offset 10 of the
            ' reply.
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The 16 characters are stored padded and untrimmed, in the same field the single-user
            ' write fills.
            m_User = retStr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 01.Setting newset User Id
    ''' </summary>
    ''' <param name="lst"></param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer
        ' Uses the same per-entry index prefix, echo check and retry counting as the station list
        ' write, under the XZ command, and caches the confirmed names in m_UserID.Read.List.
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "XZ"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""

            For i As Integer = 0 To lst.Length - 1
                parameter = Hex(i).PadLeft(4, "0") & "," & lst(i).PadRight(16)
                Dim reSendCounter As Integer = 1
                Dim ret As Integer
                Do
                    ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                    If ret <> 0 Then
                        Return ret
                    Else
                        If parameter = retStr.Substring(10, parameter.Length) Then
                            Exit Do
                        End If
                    End If

                    If reSendCounter > g_Setting.MaxRetry Then
                        Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                    End If

                    reSendCounter += 1
                Loop

                ' Index i on the device maps to index i of the cache, taken from offset 15 after
                ' the 5-character index and comma.
                m_UserID.Read.List(i) = retStr.Substring(10 + 5, 16 - 1 + 1)
            Next

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    ''' <summary>
    ''' Writes one user text with the same XZ command but no index prefix, so the parameter is 16
    ''' characters rather than 21. It is sent once with no echo check.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "XZ"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""

            parameter = user.PadRight(16, " ")
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' Updates m_User, the field UserIDRead fills, so both paths leave the cache holding
            ' the device's reply rather than the argument.
            m_User = retStr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region

    Public Overrides Function DateTimeRead() As Integer
        Try
            ' Preset to a fixed placeholder date, so an error return or failed parse leaves that
            ' recognisable value instead of the previous reading.
            m_DateTime.Read = #4/1/2000#

            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "HC"
            Dim parameter As String = ""
            Dim mode As String = "R"
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '--- Sotre Data
            ' The reply carries 12 characters from offset 10 in yyMMddHHmmss order, two digits per
            ' field.
            m_DateTime.Read = yyMMddHHmmss2DateTime(retStr.Substring(10, 12))

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    Public Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
        Try
            ' This method clears Write and leaves it empty; the device's reply to the write is
            ' parsed into Read, so after success Read shows the clock as the device reports it.
            m_DateTime.Write = Nothing

            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "HC"
            ' The new time is sent with the same 12-digit yyMMddHHmmss layout the reply is parsed
            ' with, using a 24-hour clock. Only two year digits go out, so the century is not
            ' sent.
            Dim parameter As String = ""
            Dim mode As String = "W"
            '--- Set Send Data ---
            parameter = Format(dateTimeData, "yyMMddHHmmss")
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '--- Sotre Data
            m_DateTime.Read = yyMMddHHmmss2DateTime(retStr.Substring(10, 12))

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region

#Region " COMMON "
#Region "  FirstAlarm "
    Public Overrides Function FirstAlarmRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "A1"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '*********************************
            Dim tempValueStr As String
            ' The reply holds one field per sensor in 6-character steps, 5 characters of value
            ' plus a separator, so sensor i starts at 10 + (i - 1) * 6. With SensorCmdCount = 4
            ' the fields start at 10, 16, 22 and 28, and the reply must reach at least 33
            ' characters.
            For i As Integer = 1 To SensorCmdCount
                ' Trim drops the padding so only the value text reaches the converter.
                tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                ' Each text is converted with the same sensor's cached point setting. The loop
                ' counts from 1, so i - 1 keeps the cache index zero-based.
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "A1"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""
            Dim i As Integer
            Dim parameterTmp As String = ""
            Dim sensorValueTmp As String = ""
            ' sensorValue must have at least SensorCmdCount entries: extra entries are ignored,
            ' and a short array throws and ends in ERR_EXECPTION.
            For i = 0 To SensorCmdCount - 1
                ' Each value is formatted with that sensor's cached point setting and then
                ' left-padded to 5 characters.
                sensorValueTmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                ' parameterTmp is empty on the first pass and a comma afterwards, so separators
                ' fall only between fields. For 3 sensors the parameter is 3 * 6 - 1 = 17
                ' characters, laid out exactly as the read reply.
                parameter = parameter & parameterTmp + sensorValueTmp.PadLeft(5, " ")
                parameterTmp = ","
            Next

            '--- First Alarm
            Dim tempValueStr As String
            retStr = ""
            Dim reSendCounter As Integer = 1
            Dim ret As Integer
            ' The full parameter is resent until the echo matches, counted the same way as the
            ' list writes.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' On a matching echo the reply is parsed with the read layout, so the cache is
                    ' filled from the device's confirmation rather than from sensorValue.
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        '*****************************************
                        '--- Sotre Data
                        For i = 1 To SensorCmdCount
                            tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                            m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
                        Next
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region
#Region "  SecondAlarm "
    ''' <summary>
    ''' Uses the same layout and point conversion as FirstAlarmRead under command A2 and fills
    ''' m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "A2"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '*********************************
            Dim tempValueStr As String
            For i As Integer = 1 To SensorCmdCount
                tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    ''' <summary>
    ''' Follows the same build, echo and resend sequence as FirstAlarmWrite with command A2.
    ''' m_SecondAlarm.Read changes only after a confirmed echo.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "A2"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""
            Dim i As Integer
            Dim parameterTmp As String = ""
            Dim sensorValueTmp As String = ""
            For i = 0 To SensorCmdCount - 1
                sensorValueTmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                parameter = parameter & parameterTmp + sensorValueTmp.PadLeft(5, " ")
                parameterTmp = ","
            Next

            '--- Second Alarm
            Dim tempValueStr As String
            retStr = ""
            Dim reSendCounter As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' After a mismatch the cache keeps its values from before the call while the
                    ' loop resends.
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        '*****************************************
                        '--- Sotre Data
                        For i = 1 To SensorCmdCount
                            tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                            m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
                        Next
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region
#Region "  STELAlarm "
    ''' <summary>
    ''' Uses the same per-sensor reply layout under command AS and fills m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AS"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '*********************************
            Dim tempValueStr As String
            For i As Integer = 1 To SensorCmdCount
                tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    ''' <summary>
    ''' Follows the same formatting, echo check and resend counting as the other alarm writes, under
    ''' command AS.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AS"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""
            Dim i As Integer
            Dim parameterTmp As String = ""
            Dim sensorValueTmp As String = ""
            For i = 0 To SensorCmdCount - 1
                sensorValueTmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                parameter = parameter & parameterTmp + sensorValueTmp.PadLeft(5, " ")
                parameterTmp = ","
            Next

            '--- STEL Alarm
            Dim tempValueStr As String
            retStr = ""
            Dim reSendCounter As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' Only a full echo of all comma-separated fields counts as success; a partial
                    ' echo is treated like a mismatch.
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        '*****************************************
                        '--- Sotre Data
                        For i = 1 To SensorCmdCount
                            tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                            m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
                        Next
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region
#Region "  TWAAlarm "
    ''' <summary>
    ''' Uses the same per-sensor reply layout under command AW and fills m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AW"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '*********************************
            Dim tempValueStr As String
            For i As Integer = 1 To SensorCmdCount
                tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    ''' <summary>
    ''' Follows the same formatting, echo check and resend counting as the other alarm writes, under
    ''' command AW.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AW"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""
            Dim i As Integer
            Dim parameterTmp As String = ""
            Dim sensorValueTmp As String = ""
            For i = 0 To SensorCmdCount - 1
                sensorValueTmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                parameter = parameter & parameterTmp + sensorValueTmp.PadLeft(5, " ")
                parameterTmp = ","
            Next

            '--- TWA Alarm
            Dim tempValueStr As String
            retStr = ""
            Dim reSendCounter As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' m_TWAAlarm.Read is refreshed only inside this branch, so an ERR_RETRYOVER
                    ' return leaves it as it was.
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        '*****************************************
                        '--- Sotre Data
                        For i = 1 To SensorCmdCount
                            tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                            m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
                        Next
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region

#Region "  Auto Calibration Density "
    ''' <summary>
    ''' The SA reply uses the same 6-character-per-sensor layout and point conversion as the alarm
    ''' thresholds.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "SA"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '***************************
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '*********************************
            Dim tempValueStr As String
            For i As Integer = 1 To SensorCmdCount
                tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
    ''' <summary>
    ''' Builds the parameter inline instead of through sensorValueTmp, but the text and the
    ''' echo-and-resend sequence are the same as the alarm writes.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "SA"
            Dim parameter As String = ""
            Dim mode As String = "W"

            '***************************
            Dim retStr As String = ""
            Dim i As Integer
            Dim parameterTmp As String = ""
            For i = 0 To SensorCmdCount - 1
                ' As in the alarm writes, values are left-padded to 5 characters, matching the
                ' 6-character stride the reply is parsed with.
                parameter = parameter & parameterTmp + g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i)).PadLeft(5, " ")
                parameterTmp = ","
            Next

            '--- Auto Calibration Density 
            Dim tempValueStr As String
            retStr = ""
            Dim reSendCounter As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' A mismatched echo leaves m_AutoCALDensity.Read as it was before the call and
                    ' leads to a resend.
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        '*****************************************
                        '--- Sotre Data
                        For i = 1 To SensorCmdCount
                            tempValueStr = retStr.Substring(10 + (i - 1) * 6, 5).Trim
                            m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tempValueStr, m_Point.Read.Point(i - 1))
                        Next
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region

#Region "  Alarm Pattern "
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            ' Reset to 0 first, so an error return or an ACK-only reply leaves 0 rather than the
            ' previous pattern.
            m_AlarmPattern.Read = 0
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AP"
            Dim parameter As String = ""
            Dim mode As String = "R"
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '--- Sotre Data
            If retStr.Substring(10, 1) <> CommCommand.ACK Then
                ' Only the first character at offset 10 is kept. When that character is the ACK
                ' code, the device sent no pattern and the value stays 0.
                m_AlarmPattern.Read = retStr.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function

    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AP"
            ' isOn goes out as its decimal text, so 1 becomes "1" and 12 becomes "12", and the
            ' echo check compares that many characters.
            Dim parameter As String = isOn
            Dim mode As String = "W"
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            Dim reSendCounter As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            ' Only the first echoed character is cached, so a multi-digit isOn such as 12 is
            ' confirmed in full but stored as "1".
            m_AlarmPattern.Read = retStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Exposes the second-pattern structure filled by AlarmPattern2ndRead and AlarmPattern2ndWrite.
    ''' </summary>
    Public ReadOnly Property AlarmPattern2() As StructureCommandResponse4
        Get
            Return m_AlarmPattern2
        End Get
    End Property
    Public Function AlarmPattern2ndRead() As Integer
        Try
            ' Mirrors AlarmPatternRead under command AU, with the same reset to 0 and the same ACK
            ' check on the first reply character.
            m_AlarmPattern2.Read = 0

            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AU"
            Dim parameter As String = ""
            Dim mode As String = "R"

            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            '--- Sotre Data
            If retStr.Substring(10, 1) <> CommCommand.ACK Then
                m_AlarmPattern2.Read = retStr.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
    Public Function AlarmPattern2ndWrite(ByVal isOn As Integer) As Integer
        Try
            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AU"
            ' Uses the same decimal-text parameter and echo-and-resend sequence as
            ' AlarmPatternWrite under AU. m_AlarmPattern2.Read is set only after a matching echo.
            Dim parameter As String = isOn
            Dim mode As String = "W"
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            Dim reSendCounter As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    If parameter = retStr.Substring(10, parameter.Length) Then
                        Exit Do
                    End If
                End If

                If reSendCounter > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER 'cannot comminucation with Device
                End If

                reSendCounter += 1
            Loop

            m_AlarmPattern2.Read = retStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#Region " Auto Stop time "
    Public Function AutoStopTimeRead() As Integer
        Try
            ' Reset to 0 so that an error return leaves 0 rather than an older value.
            m_AutoStopTime.Read = 0

            '--- Set TimeOut ---
            m_CommTimeOut = g_Setting.TimeOutA
            '--- Set Send String ---
            Dim cmd2Send As String = "AI"
            Dim parameter As String = ""
            Dim mode As String = "R"
            '--- Read Data 
            Dim retStr As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd2Send, mode, parameter, Chr(CHAR_EOT), retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The two reply characters are prefixed with "&H". When Read is numeric, Visual
            ' Basic's implicit conversion reads them as hexadecimal, so "1E" becomes 30 and "FF"
            ' becomes 255. Non-hex characters make the conversion throw, which ends in
            ' ERR_EXECPTION.
            m_AutoStopTime.Read = "&H" & retStr.Substring(10, 2)
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION 'UnknownError
        End Try
    End Function
#End Region
#End Region
End Class
