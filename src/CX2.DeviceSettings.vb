' Reads and writes the device's configuration settings by sending two-letter commands through
' MakeCmdStrAndSendCmdStr in read ("R"), write ("W") or execute ("E") mode and parsing the data
' field that starts at index 10 of the reply. Each method sets m_CommTimeOut to TimeOutA before
' sending and stores what it parsed in the matching m_* structure, which the read-only properties
' expose. Write methods re-send until the reply echoes the sent data, allowing MaxRetry + 1
' attempts. Every method returns 0 on success, the send call's nonzero code, cERR_INVALID_DATA
' when the echo never matches, or -9 for any exception, such as a reply too short for Substring.
Partial Public Class CX2
    Inherits BaseDevice


#Region "Utility Command"

    ''' <summary>
    ''' Fills m_SerialNumber.Read from the 12 characters at reply index 10; the caller reads the
    ''' value from that structure, not from the return code.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try
            ' Cleared first, so any failed return leaves no stale serial number behind.
            Me.m_SerialNumber.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "IN"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The reply must hold at least 22 characters or Substring throws and -9 is returned;
            ' an all-blank field is stored as 12 dashes rather than as spaces.
            If strRcv.Substring(10, 12).Trim = "" Then
                Me.m_SerialNumber.Read = "------------"
            Else
                Me.m_SerialNumber.Read = strRcv.Substring(10, 12)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Writes sno as the serial number, then keeps the device's echoed value in
    ''' m_SerialNumber.Read; a Nothing sno throws in PadRight and returns -9.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "IN"
            Dim CMode As String = "W"
            ' PadRight only lengthens: "AB12" becomes "AB12" plus 8 spaces, while a value longer
            ' than 12 characters is sent and compared unchanged.
            Dim SendData As String = sno.PadRight(12)
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            ' With MaxRetry = 3 the loop sends with cnt 1, 2, 3 and 4; after the fourth mismatch
            ' cnt is 4 > 3 and cERR_INVALID_DATA is returned, so there are four attempts in all.
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                ' The write counts as accepted only when the reply carries back exactly the data
                ' that was sent.
                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            ' Only reached after a matching echo, so the stored value is the one the device
            ' confirmed.
            Me.m_SerialNumber.Read = strRcv.Substring(10, 12)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region
#Region "Cold Type"
    ''' <summary>
    ''' Holds the last value read or confirmed by ColdTypeRead or ColdTypeWrite.
    ''' </summary>
    Public ReadOnly Property ColdType() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_ColdType
        End Get
    End Property

    ''' <summary>
    ''' Parses the two reply characters as hexadecimal through the "&amp;H" prefix, unlike
    ''' OxyAlarmTypeRead, which parses decimal.
    ''' </summary>
    Public Function ColdTypeRead() As Integer

        Try
            Me.m_ColdType.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "UV"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' For example, a field of "1A" becomes "&H1A" and is stored as 26; a non-hex field
            ' throws and gives -9.
            Me.m_ColdType.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Unlike the read methods, Read is not cleared here, so a failed write leaves the previous
    ''' value in m_ColdType.
    ''' </summary>
    Public Function ColdTypeWrite(ByVal isOn As Integer) As Integer


        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "UV"
            Dim CMode As String = "W"
            ' isOn = 1 is sent as "01"; the prefix makes single-digit values fill the
            ' two-character field.
            Dim SendData As String = "0" & isOn
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            ' Re-parses the echoed field as hex, so a confirmed "01" stores 1.
            Me.m_ColdType.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Parses the two-character field as a decimal integer, so "12" is stored as 12 and a field
    ''' such as "0A" throws and returns -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer


        Try
            Me.m_OxyAlarmType.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AP"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' m_OxyAlarmType.Read stays Nothing if this conversion fails, because it was cleared
            ' at the start.
            Me.m_OxyAlarmType.Read = CType(strRcv.Substring(10, 2), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function

    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer


        ' A reply too short for Substring, or a field that is not numeric, returns -9 instead of
        ' throwing to the caller.
        Try
        Me.m_CommTimeOut = g_Setting.TimeOutA
        Dim cmd As String = "AP"
        Dim CMode As String = "W"
        ' OxyAlarmType = 2 is sent as "02"; the echo must match this exact string.
        Dim SendData As String = "0" & OxyAlarmType
        Dim strRcv As String = ""
        Dim cnt As Integer = 1
        Dim ret As Integer
        Do
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            If SendData = strRcv.Substring(10, SendData.Length) Then
                Exit Do
            Else
                If cnt > g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                cnt = cnt + 1
            End If
        Loop

        ' The confirmed echo is stored as a decimal value, matching how OxyAlarmTypeRead parses
        ' it.
        Me.m_OxyAlarmType.Read = CType(strRcv.Substring(10, 2), Integer)
        Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the alarm pattern with command "AT", parsing the two-character field as decimal into
    ''' m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            Me.m_AlarmPattern.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AT"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Me.m_AlarmPattern.Read = CType(strRcv.Substring(10, 2), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the "AT" pattern value with the same echo-and-retry rule as the other writes; the
    ''' previous Read value is kept on failure.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AT"
            Dim CMode As String = "W"
            Dim SendData As String = "0" & isOn
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            Me.m_AlarmPattern.Read = CType(strRcv.Substring(10, 2), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#Region "Alarm Pattern 2nd"

    ''' <summary>
    ''' Holds the result of the "AU" command from AlarmPattern2ndRead and AlarmPattern2ndWrite, kept
    ''' apart from m_AlarmPattern.
    ''' </summary>
    Public ReadOnly Property AlarmPattern2nd() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AlarmPattern2
        End Get
    End Property

    ''' <summary>
    ''' Same layout as AlarmPatternRead but with command "AU" and storing into m_AlarmPattern2; the
    ''' field is parsed as decimal.
    ''' </summary>
    Public Function AlarmPattern2ndRead() As Integer

        Try

            Me.m_AlarmPattern2.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AU"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Me.m_AlarmPattern2.Read = CType(strRcv.Substring(10, 2), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' isOn = 3 is sent as "03"; after a matching echo m_AlarmPattern2.Read becomes 3.
    ''' </summary>
    Public Function AlarmPattern2ndWrite(ByVal isOn As Integer) As Integer


        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AU"
            Dim CMode As String = "W"
            Dim SendData As String = "0" & isOn
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            Me.m_AlarmPattern2.Read = CType(strRcv.Substring(10, 2), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Holds the value from the "AV" command, filled by VibrationRead and VibrationWrite.
    ''' </summary>
    Public ReadOnly Property Vibration() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_Vibration
        End Get
    End Property

    ''' <summary>
    ''' Parses the reply field as hexadecimal, so "0F" is stored as 15.
    ''' </summary>
    Public Function VibrationRead() As Integer


        Try
            Me.m_Vibration.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AV"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Me.m_Vibration.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Sends "0" followed by isOn, retries until echoed, then stores the echo parsed as hex.
    ''' </summary>
    Public Function VibrationWrite(ByVal isOn As Integer) As Integer

        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AV"
            Dim CMode As String = "W"
            Dim SendData As String = "0" & isOn
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            Me.m_Vibration.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the backlight time as a two-digit hex field, so "1E" is stored as 30.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer


        Try
            Me.m_LCDBacklightTime.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XT"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Me.m_LCDBacklightTime.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends time as hex, not decimal, so that LCDBacklightTimeRead reads back the same number.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer


        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XT"
            Dim CMode As String = "W"

            ' time = 30 gives Hex "1E", left as is; time = 5 gives "5", padded to "05".
            Dim SendData As String = Hex(time).PadLeft(2, "0"c)
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            ' The confirmed echo is trimmed and parsed as hex, so an echoed "1E" stores 30.
            Me.m_LCDBacklightTime.Read = CType(String.Concat("&H", strRcv.Substring(10, 2).Trim), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the password on/off setting with command "AL", parsing the field as hex into
    ''' m_PasswordOnOff.Read.
    ''' </summary>
    Public Overrides Function PasswordOnOffRead() As Integer


        Try
            Me.m_PasswordOnOff.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AL"
            Dim CMode As String = "R"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Me.m_PasswordOnOff.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' OnOff = 1 is sent as "01"; after a matching echo m_PasswordOnOff.Read holds 1.
    ''' </summary>
    Public Overrides Function PasswordOnOffWrite(ByVal OnOff As Integer) As Integer


        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AL"
            Dim CMode As String = "W"
            Dim SendData As String = "0" & OnOff
            Dim strRcv As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If SendData = strRcv.Substring(10, SendData.Length) Then
                    Exit Do
                Else
                    If cnt > g_Setting.MaxRetry Then
                        Return cERR_INVALID_DATA
                    End If
                    cnt = cnt + 1
                End If
            Loop

            Me.m_PasswordOnOff.Read = CType(String.Concat("&H", strRcv.Substring(10, 2)), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends the "RO" command and records in m_PowerOff.Write whether the device acknowledged it.
    ''' </summary>
    Public Overrides Function PowerOffWrite() As Integer
        Try
            Me.m_PowerOff.Write = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "RO"
            Dim CMode As String = "W"
            Dim SendData As String = ""
            Dim strRcv As String = ""

            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' A reply whose first data character is vbAck sets Write to True; anything else leaves
            ' Nothing, yet the method still returns 0, so callers must check m_PowerOff.Write.
            If strRcv.Substring(10, 1) = vbAck Then
                Me.m_PowerOff.Write = True
            Else
                Me.m_PowerOff.Write = Nothing
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Succeeds when the send call returns 0; the content of the reply is not inspected.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer


        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "RC"
            Dim CMode As String = "R"
            ' dat is padded with spaces to 6 characters: "AB" becomes "AB" plus 4 spaces, while
            ' longer values are sent unchanged.
            Dim SendData As String = dat.PadRight(6, " "c)
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Sends "DW" in write mode with no data; success depends only on the send call's return code.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer


        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DW"
            Dim CMode As String = "W"
            Dim SendData As String = ""
            Dim strRcv As String = ""
            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Runs "XC" in execute mode and sets m_DataLogClear.Complete only when the device
    ''' acknowledges.
    ''' </summary>
    Public Overrides Function DataLogClearExec() As Integer

        Try
            ' Reset first, so a reply without vbAck leaves Complete as Nothing while the method
            ' still returns 0.
            Me.m_DataLogClear.Complete = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XC"
            Dim CMode As String = "E"
            Dim SendData As String = ""
            Dim strRcv As String = ""

            Dim ret As Integer = 0
            ret = Me.MakeCmdStrAndSendCmdStr(cmd, CMode, SendData, vbEot, strRcv, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Only the first data character is checked; the reply must reach index 10 or Substring
            ' throws and -9 is returned.
            If strRcv.Substring(10, 1) = vbAck Then
                Me.m_DataLogClear.Complete = True
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        Return 0
    End Function


End Class
