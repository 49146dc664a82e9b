' Reads and writes device user options by exchanging two-letter commands through
' MakeCmdStrAndSendCmdStr. Each read method sends type "R", then parses the data field at
' character 10 of the reply into the matching m_... .Read field, unless that character is ACK.
' Each write method sends type "W" with the value as decimal or hex text, and most of them resend
' until the reply echoes that text at character 10. They then store the echoed value. Every method
' sets the shared m_CommTimeOut to TimeOutA before sending. A method returns 0 on success, passes
' through any nonzero send result, or returns an Rs232Result code.
Option Strict Off
Option Explicit On

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Sends command XI with isOn as decimal text, using the echo-and-retry pattern shared by most
    ''' writes here, then stores the echoed digit. An exception here returns CmdUnknowError without
    ''' writing to the log.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffWrite(isOn As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XI"
            cmdType = "W"
            dataCmd = CStr(isOn)
            respCmdStr = ""

            ' i counts attempts. After a mismatched echo on attempt i, the method gives up only
            ' when i > MaxRetry, so MaxRetry = 3 allows four sends and MaxRetry = 0 allows one.
            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            ' Only one character is parsed, so the stored value is a single decimal digit taken
            ' from the echo rather than from isOn.
            m_IDVisibleOnOff.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads command SM. It stores one decimal digit, or 0 when the device answers with ACK in
    ''' place of data.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            ' Cleared before sending, so a failed send or an ACK-only reply leaves 0 rather than a
            ' value from an earlier read.
            m_CalibrationPeriodCheckMethod.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "SM"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                ' ACK at the data position means the reply carries no value, and Read keeps the 0
                ' set above.
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    ' Trim lets a space-padded digit parse. A blank position trims to an empty
                    ' string, which CInt rejects, and the Catch below handles it.
                    m_CalibrationPeriodCheckMethod.Read = CInt(respCmdStr.Substring(10, 1).Trim)
                End If
            End If

            Return 0
        Catch ex As Exception
            ' The message and stack trace are logged at RELEASE level before the generic error
            ' code is returned.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Writes command SM with the echo-and-retry pattern. On success it stores the echoed digit,
    ''' trimmed as in the read.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(checkMethod As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "SM"
            cmdType = "W"
            dataCmd = CStr(checkMethod)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_CalibrationPeriodCheckMethod.Read = CInt(respCmdStr.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command SD as a single decimal digit. Read is reset to 0 first and stays 0 on an
    ''' ACK-only reply; this method's Catch does not log.
    ''' </summary>
    Public Overrides Function CalibrationReminderRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CalibrationReminder.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "SD"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_CalibrationReminder.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command SD with isOn as decimal text, retrying until echoed, then stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function CalibrationReminderWrite(isOn As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "SD"
            cmdType = "W"
            dataCmd = CStr(isOn)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_CalibrationReminder.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads command XL as a single decimal digit. It leaves 0 on an ACK-only reply, and its Catch
    ''' does not log.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_LaunchBreakOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XL"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_LaunchBreakOnOff.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command XL with isOn as decimal text, retrying until echoed, then stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffWrite(isOn As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XL"
            cmdType = "W"
            dataCmd = CStr(isOn)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_LaunchBreakOnOff.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command XA as a single decimal digit, leaving 0 on an ACK-only reply.
    ''' </summary>
    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_AlarmSilenceOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XA"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_AlarmSilenceOnOff.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command XA with isOn as decimal text, retrying until echoed, then stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function AlarmSilenceOnOffWrite(isOn As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            ' Read is cleared before sending, so any early return leaves 0 here. The other write
            ' methods keep whatever value was stored before.
            m_AlarmSilenceOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XA"
            cmdType = "W"
            dataCmd = CStr(isOn)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_AlarmSilenceOnOff.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command XB as a single decimal digit. It leaves 0 on an ACK-only reply, and its Catch
    ''' does not log.
    ''' </summary>
    Public Overrides Function ConfirmationBeepRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_ConfirmationBeep.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XB"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_ConfirmationBeep.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command XB with typ as decimal text, retrying until echoed, then stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function ConfirmationBeepWrite(typ As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XB"
            cmdType = "W"
            dataCmd = CStr(typ)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_ConfirmationBeep.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command XW as a single decimal digit, leaving 0 on an ACK-only reply.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_DataLogOverwriteOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XW"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_DataLogOverwriteOnOff.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command XW with isOn as decimal text, retrying until echoed, then stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffWrite(isOn As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XW"
            cmdType = "W"
            dataCmd = CStr(isOn)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            m_DataLogOverwriteOnOff.Read = CInt(respCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads command XT, whose data field is two hex digits rather than one decimal digit.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_LCDBacklightTime.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XT"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                ' Only the first character is compared with ACK. The second digit is read only
                ' when that first one is not ACK.
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    ' Prefixing "&H" makes CInt parse hex, so "1E" becomes 30 and "05" becomes 5.
                    m_LCDBacklightTime.Read = CInt("&H" & respCmdStr.Substring(10, 2))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command XT as two hex digits with the echo-and-retry pattern, then stores the echoed
    ''' value.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeWrite(time As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "XT"
            cmdType = "W"
            ' Hex gives uppercase digits without leading zeros, so padding makes 5 become "05" and
            ' 30 become "1E". This keeps the sent text the two-character width that the read side
            ' parses.
            dataCmd = Hex(time).PadLeft(2, "0"c)
            respCmdStr = ""

            Dim i As Integer = 1
            Do
                Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
                If result <> 0 Then
                    Return result
                ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                    Exit Do
                Else
                    If i > g_Setting.MaxRetry Then
                        Return Rs232Result.SetCommandWriteError
                    End If
                End If
                i += 1
            Loop

            ' Two echoed hex digits are parsed after trimming. For example, "1E" is stored as 30.
            m_LCDBacklightTime.Read = CInt("&H" & respCmdStr.Substring(10, 2).Trim)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function


    ''' <summary>
    ''' Reads command UL as a single hex digit, so values 0 to 15 can be represented; for example,
    ''' "A" is stored as 10.
    ''' </summary>
    Public Overrides Function LCDContrastRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_LCDContrast.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "UL"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_LCDContrast.Read = CInt("&H" & respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Writes command UL with one send and no echo comparison or retry. It stores the first hex
    ''' digit of the reply.
    ''' </summary>
    Public Overrides Function LCDContrastWrite(contrast As Integer) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "UL"
            cmdType = "W"
            ' No padding is applied, so 12 is sent as "C", while 16 or more is sent as two or more
            ' digits.
            dataCmd = Hex(contrast)
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                m_LCDContrast.Read = CInt("&H" & respCmdStr.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command UZ, a two-hex-digit field that unpacks into one 0/1 flag per sensor. Sensors
    ''' are not reset first, so an ACK-only reply leaves the previous flags.
    ''' </summary>
    Public Overrides Function ZeroFollowerRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "UZ"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    ' The two hex digits become an integer, which g_ClsOther.Dec2Bin turns into a
                    ' digit string. That string is left-padded with "0" to at least seven
                    ' characters.
                    Dim s As String = g_ClsOther.Dec2Bin(CInt("&H" & respCmdStr.Substring(10, 2))).PadLeft(7, "0"c)
                    Dim sensorIndex As Integer = 0
                    ' The loop walks from the last character to the first, so Sensor(0) gets the
                    ' rightmost digit. For example, "0000101" sets Sensor(0)=1, Sensor(1)=0 and
                    ' Sensor(2)=1, and Sensors 3 to 6 get 0. The string length decides how many
                    ' sensors are written.
                    For i As Integer = s.Length To 1 Step -1
                        Me.m_ZeroFollower.Read.Sensor(sensorIndex) = CInt(s.Substring(i - 1, 1))
                        sensorIndex += 1
                    Next
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Packs the sensor flags into command UZ and stores the flags decoded from the reply. It uses
    ''' a single send with no echo check or retry.
    ''' </summary>
    Public Overrides Function ZeroFollowerWrite(sensorValue As Integer()) As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "UZ"
            cmdType = "W"
            dataCmd = ""
            respCmdStr = ""

            Dim s, sBin As String
            sBin = ""
            ' Digits are appended from the highest index down to 0, so sensorValue(0) ends up
            ' rightmost, matching the read-side mapping. For example, with SensorCmdCount = 7,
            ' values 1,0,1,0,0,0,0 give "0000101". sensorValue needs at least SensorCmdCount
            ' entries, or the index throws and the Catch returns CmdUnknowError.
            For i As Integer = SensorCmdCount - 1 To 0 Step -1
                sBin &= CStr(sensorValue(i))
            Next
            ' The digit string goes through g_ClsOther.Bin2Dec, and the result is sent as hex
            ' padded to two characters, the same width the read decodes.
            dataCmd = Hex(g_ClsOther.Bin2Dec(sBin)).PadLeft(2, "0"c)

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                ' The reply is decoded exactly as in ZeroFollowerRead, so the Sensor flags reflect
                ' what the device returned rather than sensorValue itself.
                s = g_ClsOther.Dec2Bin(CInt("&H" & respCmdStr.Substring(10, 2))).PadLeft(7, "0"c)
                Dim sensorIndex As Integer = 0
                For i As Integer = s.Length To 1 Step -1
                    Me.m_ZeroFollower.Read.Sensor(sensorIndex) = CInt(s.Substring(i - 1, 1))
                    sensorIndex += 1
                Next
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function
    ''' <summary>
    ''' Reads command AT as a single decimal digit, leaving 0 on an ACK-only reply.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Try
            Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

            m_OxyAlarmType.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            commandID = "AT"
            cmdType = "R"
            dataCmd = ""
            respCmdStr = ""

            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            Else
                If respCmdStr.Substring(10, 1) <> ASCII.ACK Then
                    m_OxyAlarmType.Read = CInt(respCmdStr.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Writes command AT with the echo-and-retry pattern, then stores the echoed digit. There is no
    ''' Try block, so an exception from the send or from a short reply reaches the caller instead of
    ''' becoming CmdUnknowError.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(OxyAlarmType As Integer) As Integer

        m_CommTimeOut = g_Setting.TimeOutA

        Dim commandID As String, dataCmd As String, cmdType As String, respCmdStr As String

        commandID = "AT"
        cmdType = "W"
        dataCmd = CStr(OxyAlarmType)
        respCmdStr = ""

        Dim i As Integer = 1
        Do
            Dim result As Integer = MakeCmdStrAndSendCmdStr(commandID, cmdType, dataCmd, MES_EOT, respCmdStr, 10)
            If result <> 0 Then
                Return result
            ElseIf dataCmd = respCmdStr.Substring(10, dataCmd.Length) Then
                Exit Do
            Else
                If i > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
            End If
            i += 1
        Loop

        ' The value stored is the first echoed character, parsed as decimal.
        m_OxyAlarmType.Read = CInt(respCmdStr.Substring(10, 1))

        Return 0

    End Function
End Class
