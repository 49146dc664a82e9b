Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "AT_CATAlarm Write"
    ''' <summary>
    ''' Sends exactly four CAT alarm values, whatever SensorCmdCount is. The first two are formatted
    ''' with zero decimal places and the last two with two, rather than using m_Point. Each is
    ''' left-padded with zeros to at least four characters and joined with commas, so four
    ''' 4-character fields give a 19-character parameter.
    ''' </summary>
    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            ' m_CommTimeOut is instance state, so every command here sets it before sending rather
            ' than relying on whatever the previous command left.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AC"
            Dim iVB6ReadWrite As String = "W"
            Dim iVB6CmdParameter As String = ""
            Dim iCutChar As String = ""
            Dim iTmpValue As String
            Dim iResult As Integer

            iCutChar = ","
            ' sensorValue needs at least four elements; a shorter array throws
            ' IndexOutOfRangeException, which the Catch turns into ERR_PortSys.
            iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), 0)
            ' PadLeft only widens the text and never truncates it, so a formatted value longer
            ' than four characters is sent at its full length.
            iVB6CmdParameter += iTmpValue.PadLeft(4, "0"c)
            iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(1), 0)
            iVB6CmdParameter = iVB6CmdParameter & iCutChar & iTmpValue.PadLeft(4, "0"c)
            iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(2), 2)
            iVB6CmdParameter = iVB6CmdParameter & iCutChar & iTmpValue.PadLeft(4, "0"c)
            iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(3), 2)
            iVB6CmdParameter = iVB6CmdParameter & iCutChar & iTmpValue.PadLeft(4, "0"c)

            Dim iVB6ResMessage As String = ""
            Dim iRetryCount As Integer = 1
            Do While (True)
                ' A nonzero send result is returned unchanged, so callers see the transport's own
                ' code rather than ERR_PortSys.
                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                ' The device echoes the parameter starting at offset 10 of the reply. A reply
                ' shorter than 10 plus the parameter length makes Substring throw, which ends in
                ' ERR_PortSys rather than another retry.
                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    ' The counter starts at 1 and is tested only after a mismatch. With MaxRetry =
                    ' 3, mismatches on sends 1 to 3 loop again and a mismatch on send 4 returns,
                    ' so there are MaxRetry + 1 sends in all.
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            Dim iPoint As Integer
            For iCurrentSensorNumber = 1 To 4
                ' Each field is four characters plus one separator, giving a stride of 5. Sensor
                ' 3, for example, is read from offset 10 + 2 * 5 = 20. Trim drops padding spaces
                ' before the hex parse.
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()
                ' These decimal places mirror the ones used when formatting, so sensors 1 and 2
                ' decode with 0 and sensors 3 and 4 with 2.
                If iCurrentSensorNumber < 3 Then
                    iPoint = 0
                Else
                    iPoint = 2
                End If
                ' The "&H" prefix makes the field a VB hex literal for CheckToGasValuePoint. The
                ' result goes into the Read cache, so it reflects the echoed value rather than the
                ' caller's input.
                m_CATAlarm.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, iPoint)
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            ' The message and stack trace are logged in RELEASE mode, and every exception,
            ' including a parse or index failure, maps to the single code ERR_PortSys.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_STELAlarm"
    ''' <summary>
    ''' Reads SensorCmdCount STEL values with an empty parameter. Each field is decoded with that
    ''' sensor's decimal places from m_Point.Read.Point, which must already be filled, because this
    ''' method does not fetch it.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AS"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            ' The loop counts sensors from 1 for the offset arithmetic, and the arrays are indexed
            ' with one subtracted.
            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()
                m_STELAlarm.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function

    ''' <summary>
    ''' Formats SensorCmdCount STEL values using each sensor's decimal places and sends them. It
    ''' retries until the device echoes them back and then caches the echo in m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AS"
            Dim iVB6ReadWrite As String = "W"
            Dim iVB6CmdParameter As String = ""
            Dim iCutChar As String = ""
            Dim iTmpValue As String
            Dim iResult As Integer

            Dim iCurrentSensorNumber As Integer
            For iCurrentSensorNumber = 0 To SensorCmdCount - 1
                iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(iCurrentSensorNumber), m_Point.Read.Point(iCurrentSensorNumber))
                ' iCutChar is empty on the first pass and becomes a comma afterwards, so three
                ' sensors give "aaaa,bbbb,cccc" with no leading separator. This matches the
                ' 5-character stride used in decoding.
                iVB6CmdParameter = iVB6CmdParameter & iCutChar & iTmpValue.PadLeft(4, "0"c)
                iCutChar = ","
            Next

            Dim iVB6ResMessage As String = ""
            Dim iRetryCount As Integer = 1
            Do While (True)
                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                ' The echo is compared over the whole parameter, including the commas. A mismatch
                ' at any sensor resends the entire set.
                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            Dim iTmpSensorValue As String
            ' The confirmed echo is decoded exactly as STELAlarmRead decodes a read reply.
            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()
                m_STELAlarm.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_TWAAlarm"
    ''' <summary>
    ''' Uses the same reply layout and decoding as the STEL read, but sends the "AW" command and
    ''' fills m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AW"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()
                m_TWAAlarm.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function

    ''' <summary>
    ''' Mirrors STELAlarmWrite for the TWA thresholds: it formats per-sensor values, retries until
    ''' the echo matches, and caches the echo in m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AW"
            Dim iVB6ReadWrite As String = "W"
            Dim iVB6CmdParameter As String = ""
            Dim iCutChar As String = ""
            Dim iTmpValue As String
            Dim iResult As Integer

            Dim iCurrentSensorNumber As Integer
            For iCurrentSensorNumber = 0 To SensorCmdCount - 1
                ' sensorValue must have at least SensorCmdCount elements, and m_Point.Read.Point
                ' must have the same count.
                iTmpValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(iCurrentSensorNumber), m_Point.Read.Point(iCurrentSensorNumber))
                iVB6CmdParameter = iVB6CmdParameter & iCutChar & iTmpValue.PadLeft(4, "0"c)
                iCutChar = ","
            Next

            Dim iVB6ResMessage As String = ""
            Dim iRetryCount As Integer = 1
            Do While (True)
                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            Dim iTmpSensorValue As String
            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()
                ' The echo is decoded into m_TWAAlarm.Read rather than being read again, so one
                ' exchange both writes the thresholds and refreshes the cache.
                m_TWAAlarm.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "ICommProtocol Members"
    ''' <summary>
    ''' Reads, for each sensor, the date of its last calibration and the values before and after it.
    ''' Gas sensors have both values rescaled by full scale over ratio.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "SO"
            Dim iVB6ReadWrite As String = "R"
            ' This command is sent with the parameter "0", unlike the other reads here, which send
            ' an empty one.
            Dim iVB6CmdParameter As String = "0"
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            ' Each sensor record is 23 characters: a 12-character date, a separator, a 4-character
            ' before value, a separator, a 4-character after value, and one more separator to
            ' reach the next record.
            Const LastCalibrationValueLen As Integer = 23
            For iCurrentSensorNumber = 1 To SensorCmdCount
                ' Records start at offset 12 rather than 10. For sensor 2, the date is read from
                ' 12 + 23 = 35 to 46, the before value from 48 and the after value from 53.
                iTmpSensorValue = iVB6ResMessage.Substring(12 + (iCurrentSensorNumber - 1) * LastCalibrationValueLen, 12)
                ' The 12-character field is parsed as yyMMddHHmmss by yyMMddHHmmss2DateTime.
                m_LastCalibration.Read.CalDate(iCurrentSensorNumber - 1) = yyMMddHHmmss2DateTime(iTmpSensorValue)
                iTmpSensorValue = iVB6ResMessage.Substring(12 + (iCurrentSensorNumber - 1) * LastCalibrationValueLen + 13, 4)
                m_LastCalibration.Read.Before(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
                ' Only gas-type sensors are rescaled; other sensor types keep the decoded value.
                If m_SensorType.Read.Type(iCurrentSensorNumber - 1) = EnumSensorType.e_SensorType.e_Gas Then
                    ' Values of zero or below are left unscaled, so those stay exactly as decoded.
                    If m_LastCalibration.Read.Before(iCurrentSensorNumber - 1) > 0 Then
                        ' Example: a decoded value of 20 with a full scale of 100 and
                        ' m_Ratio.Read.Data(0) of 50 becomes 20 * (100 / 50) = 40. Element 0 of
                        ' the ratio is used for every sensor.
                        m_LastCalibration.Read.Before(iCurrentSensorNumber - 1) = m_LastCalibration.Read.Before(iCurrentSensorNumber - 1) * (m_FullScale.Read.Data(iCurrentSensorNumber - 1) / m_Ratio.Read.Data(0))
                    End If
                End If

                ' The after value sits 13 + 5 characters into the record, just past the before
                ' value and its separator.
                iTmpSensorValue = iVB6ResMessage.Substring(12 + (iCurrentSensorNumber - 1) * LastCalibrationValueLen + 13 + 5, 4)
                m_LastCalibration.Read.After(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
                If m_SensorType.Read.Type(iCurrentSensorNumber - 1) = EnumSensorType.e_SensorType.e_Gas Then
                    If m_LastCalibration.Read.After(iCurrentSensorNumber - 1) > 0 Then
                        m_LastCalibration.Read.After(iCurrentSensorNumber - 1) = m_LastCalibration.Read.After(iCurrentSensorNumber - 1) * (m_FullScale.Read.Data(iCurrentSensorNumber - 1) / m_Ratio.Read.Data(0))
                    End If
                End If
            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function


#Region "Function_AutoCALDensity"
    ''' <summary>
    ''' Reads the auto-calibration concentration for each sensor. Gas sensors are converted from a
    ''' device code through code2ppm and rescaled; other fields go through the plain hex decode.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "SA"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer
            Dim ppm As Integer
            Dim tmp As Single

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()

                ' Non-gas sensors, and any field equal to "DDDD", skip the conversion and take the
                ' plain hex decode in the Else branch.
                If (m_SensorType.Read.Type(iCurrentSensorNumber - 1) = EnumSensorType.e_SensorType.e_Gas) AndAlso (iTmpSensorValue <> "DDDD") Then
                    ' The field is parsed as hex into an integer code before code2ppm, and the
                    ' result is assigned to the Integer ppm.
                    ppm = g_ClsOther.code2ppm(CInt("&H" & iTmpSensorValue))
                    ' The scaling uses this sensor's full scale but always m_Ratio.Read.Data(0).
                    ' For example, 50 ppm with a full scale of 100 and a ratio of 50 gives 100.
                    tmp = ppm * (m_FullScale.Read.Data(iCurrentSensorNumber - 1) / m_Ratio.Read.Data(0))
                    ' CStr(tmp) is passed without "&H", so this branch hands CheckToGasValuePoint
                    ' decimal text rather than a hex literal.
                    m_AutoCALDensity.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint(CStr(tmp), m_Point.Read.Point(iCurrentSensorNumber - 1))

                Else
                    m_AutoCALDensity.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
                End If

            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
    ''' <summary>
    ''' Sends an auto-calibration concentration for each sensor, dividing gas values by full scale
    ''' over ratio before formatting. It then retries until the echo matches and decodes the echo as
    ''' AutoCALDensityRead does.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "SA"
            Dim iVB6ReadWrite As String = "W"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer
            Dim ppm As Integer
            Dim tmp As Single

            Dim iCurrentSensorNumber As Integer
            Dim iTmpSensorValue As String
            Dim iCutChar As String = ""
            For iCurrentSensorNumber = 0 To SensorCmdCount - 1
                ' A value equal to enumGasEventNODATA, or any non-gas sensor, bypasses the
                ' division and is formatted as given.
                If (m_SensorType.Read.Type(iCurrentSensorNumber) = EnumSensorType.e_SensorType.e_Gas) AndAlso (sensorValue(iCurrentSensorNumber) <> enumGasEventNODATA) Then
                    ' This divides by the same factor AutoCALDensityRead multiplies by. For
                    ' example, 40 with a full scale of 100 and a ratio of 50 is sent formatted
                    ' from 40 / 2 = 20.
                    iVB6CmdParameter += iCutChar & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(iCurrentSensorNumber) / (m_FullScale.Read.Data(iCurrentSensorNumber) / m_Ratio.Read.Data(0)), m_Point.Read.Point(iCurrentSensorNumber))
                Else
                    ' Fields here are appended exactly as GasValueAtFormatSendPoint returns them,
                    ' without the four-character PadLeft used by the other writes.
                    iVB6CmdParameter += iCutChar & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(iCurrentSensorNumber), m_Point.Read.Point(iCurrentSensorNumber))
                End If

                iCutChar = ","
            Next

            Dim iRetryCount As Integer = 1
            Do While (True)

                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                ' The echo check covers the full comma-joined parameter, however wide its fields
                ' turned out to be.
                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            For iCurrentSensorNumber = 1 To SensorCmdCount
                iTmpSensorValue = iVB6ResMessage.Substring(10 + (iCurrentSensorNumber - 1) * 5, 4).Trim()

                ' The decoding matches AutoCALDensityRead, including the "DDDD" bypass and the use
                ' of Ratio element 0.
                If (m_SensorType.Read.Type(iCurrentSensorNumber - 1) = EnumSensorType.e_SensorType.e_Gas) AndAlso (iTmpSensorValue <> "DDDD") Then
                    ppm = g_ClsOther.code2ppm(CInt("&H" & iTmpSensorValue))
                    tmp = ppm * (m_FullScale.Read.Data(iCurrentSensorNumber - 1) / m_Ratio.Read.Data(0))
                    m_AutoCALDensity.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint(CStr(tmp), m_Point.Read.Point(iCurrentSensorNumber - 1))

                Else
                    m_AutoCALDensity.Read.SensorValue(iCurrentSensorNumber - 1) = g_ClsOther.CheckToGasValuePoint("&H" & iTmpSensorValue, m_Point.Read.Point(iCurrentSensorNumber - 1))
                End If

            Next

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys

        End Try
    End Function
#End Region

#End Region

#Region "AT_AlarmPattern Read"
    ''' <summary>
    ''' Reads a single-character alarm pattern setting into m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            ' The cache is cleared first, so a send failure, an exception or an ACK reply all
            ' leave it at 0 instead of an older value.
            m_AlarmPattern.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AP"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            ' An ACK at offset 10 means the reply carries no value, and the cache stays 0.
            If iVB6ResMessage.Substring(10, 1) <> ASCII.ACK Then
                ' CInt without "&H" parses the character as decimal, so only a digit converts; any
                ' other character throws and returns ERR_PortSys.
                m_AlarmPattern.Read = CInt(iVB6ResMessage.Substring(10, 1))
            End If

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_AlarmPattern Write"
    ''' <summary>
    ''' Sends isOn as decimal text, retries until it is echoed, and then caches the echoed first
    ''' character.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "AP"
            Dim iVB6ReadWrite As String = "W"
            ' An isOn of 1 is sent as "1". A two-digit value such as 12 is sent and compared in
            ' full, but only its first digit is cached afterwards.
            Dim iVB6CmdParameter As String = CStr(isOn)
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer
            Dim iRetryCount As Integer = 1
            Do While (True)
                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            ' The cache is updated only after a matching echo, so on any failure return it keeps
            ' its previous value.
            m_AlarmPattern.Read = CInt(iVB6ResMessage.Substring(10, 1))

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_CalibrationInterval Read"
    ''' <summary>
    ''' Reads the calibration interval as four hex characters into m_CalibrationInterval.Read, which
    ''' is cleared to 0 first so failures and ACK replies leave 0.
    ''' </summary>
    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "SC"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            If iVB6ResMessage.Substring(10, 1) <> ASCII.ACK Then
                ' Example: a reply field of "001E" gives CInt("&H001E") = 30.
                m_CalibrationInterval.Read = CInt("&H" & iVB6ResMessage.Substring(10, 4))
            End If

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_CalibrationInterval Write"
    ''' <summary>
    ''' Sends the period as at least four hex digits, retries until it is echoed, and then caches
    ''' the first four echoed characters parsed as hex.
    ''' </summary>
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "SC"
            Dim iVB6ReadWrite As String = "W"
            ' Example: 30 becomes Hex "1E", padded to "001E". A period above 65535 gives more than
            ' four hex digits, which are all sent and compared, while the read-back takes only the
            ' first four.
            Dim iVB6CmdParameter As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            ' The echo at offset 10 is parsed again as hex after the loop, so
            ' m_CalibrationInterval.Read holds the device's value rather than calibrationPeriod.
            Dim iRetryCount As Integer = 1
            Do While (True)
                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            '成功,返回0
            m_CalibrationInterval.Read = CInt("&H" & iVB6ResMessage.Substring(10, 4))
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys

        End Try
    End Function

#End Region

#Region "AT_IntervalTrendCycle Read"
    ''' <summary>
    ''' Reads the trend interval as a single device code and translates it from
    ''' Enum_IntervalTrendCycle_PC into the matching EnumIntervalTrendCycle value.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer
        ' tmpValue starts at 0, and Select Case has no Else, so an unrecognised device code stores
        ' 0 in the cache.
        Dim tmpValue As Integer
        Try
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "XP"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            If iVB6ResMessage.Substring(10, 1) <> ASCII.ACK Then
                ' The single character is parsed as hex, so one digit from 0 to F is accepted; a
                ' reply with any other character at offset 10 throws and becomes ERR_PortSys.
                Select Case CInt("&H" & iVB6ResMessage.Substring(10, 1))
                    Case Enum_IntervalTrendCycle_PC.s5
                        tmpValue = EnumIntervalTrendCycle.s5
                    Case Enum_IntervalTrendCycle_PC.s10
                        tmpValue = EnumIntervalTrendCycle.s10
                    Case Enum_IntervalTrendCycle_PC.s20
                        tmpValue = EnumIntervalTrendCycle.s20
                    Case Enum_IntervalTrendCycle_PC.s30
                        tmpValue = EnumIntervalTrendCycle.s30
                    Case Enum_IntervalTrendCycle_PC.s60
                        tmpValue = EnumIntervalTrendCycle.s60
                    Case Enum_IntervalTrendCycle_PC.s180
                        tmpValue = EnumIntervalTrendCycle.s180
                    Case Enum_IntervalTrendCycle_PC.s300
                        tmpValue = EnumIntervalTrendCycle.s300
                    Case Enum_IntervalTrendCycle_PC.s600
                        tmpValue = EnumIntervalTrendCycle.s600
                End Select
                m_IntervalTrendCycle.Read = tmpValue
            End If

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
    ''' <summary>
    ''' Translates the application's interval into the device code, sends it, retries until it is
    ''' echoed, and decodes the echo back into m_IntervalTrendCycle.Read.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Dim tmpValue As Integer
        Try
            ' The cache is cleared up front, so a failed write leaves 0 rather than the previous
            ' interval.
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "XP"
            Dim iVB6ReadWrite As String = "W"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            ' Any interval outside the eight listed cases is sent as the s300 code rather than
            ' being rejected.
            Select Case intervalTrendCycle
                Case EnumIntervalTrendCycle.s5
                    ' CStr gives decimal text, while the read-back parses one character as hex.
                    ' The two agree only while each device code is a single decimal digit.
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s5)
                Case EnumIntervalTrendCycle.s10
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s10)
                Case EnumIntervalTrendCycle.s20
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s20)
                Case EnumIntervalTrendCycle.s30
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s30)
                Case EnumIntervalTrendCycle.s60
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s60)
                Case EnumIntervalTrendCycle.s180
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s180)
                Case EnumIntervalTrendCycle.s300
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s300)
                Case EnumIntervalTrendCycle.s600
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s600)
                Case Else
                    iVB6CmdParameter = CStr(Enum_IntervalTrendCycle_PC.s300)
            End Select

            Dim iRetryCount As Integer = 1
            Do While (True)

                iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
                If iResult <> 0 Then
                    Return iResult
                End If

                If iVB6CmdParameter = iVB6ResMessage.Substring(10, iVB6CmdParameter.Length) Then
                    Exit Do
                Else
                    If iRetryCount > g_Setting.MaxRetry Then
                        Return enumErr.ERR_CheckDataErr
                    End If
                End If

                iRetryCount += 1
            Loop

            ' The echo is decoded with the same one-character mapping as IntervalTrendCycleRead,
            ' so an unmapped echo also stores 0.
            If iVB6ResMessage.Substring(10, 1) <> ASCII.ACK Then
                Select Case CInt("&H" & iVB6ResMessage.Substring(10, 1))
                    Case Enum_IntervalTrendCycle_PC.s5
                        tmpValue = EnumIntervalTrendCycle.s5
                    Case Enum_IntervalTrendCycle_PC.s10
                        tmpValue = EnumIntervalTrendCycle.s10
                    Case Enum_IntervalTrendCycle_PC.s20
                        tmpValue = EnumIntervalTrendCycle.s20
                    Case Enum_IntervalTrendCycle_PC.s30
                        tmpValue = EnumIntervalTrendCycle.s30
                    Case Enum_IntervalTrendCycle_PC.s60
                        tmpValue = EnumIntervalTrendCycle.s60
                    Case Enum_IntervalTrendCycle_PC.s180
                        tmpValue = EnumIntervalTrendCycle.s180
                    Case Enum_IntervalTrendCycle_PC.s300
                        tmpValue = EnumIntervalTrendCycle.s300
                    Case Enum_IntervalTrendCycle_PC.s600
                        tmpValue = EnumIntervalTrendCycle.s600
                End Select
                m_IntervalTrendCycle.Read = tmpValue
            End If

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function
#End Region

#Region "AT_IDVisibleOnOff Read"
    ''' <summary>
    ''' Reads the ID visibility flag as one decimal character into m_IDVisibleOnOff.Read, cleared to
    ''' 0 first so failures leave 0.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Try
            m_IDVisibleOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim iVB6Cmd As String = "XI"
            Dim iVB6ReadWrite As String = "R"
            Dim iVB6CmdParameter As String = ""
            Dim iVB6ResMessage As String = ""
            Dim iResult As Integer

            iResult = MakeCmdStrAndSendCmdStr(iVB6Cmd, iVB6ReadWrite, iVB6CmdParameter, ASCII.EOT, iVB6ResMessage, 10)
            If iResult <> 0 Then
                Return iResult
            End If

            ' As in AlarmPatternRead, an ACK reply leaves 0 and a non-digit character throws and
            ' returns ERR_PortSys.
            If iVB6ResMessage.Substring(10, 1) <> ASCII.ACK Then
                m_IDVisibleOnOff.Read = CInt(iVB6ResMessage.Substring(10, 1))
            End If

            '成功,返回0
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return enumErr.ERR_PortSys
        End Try
    End Function

#End Region

End Class
