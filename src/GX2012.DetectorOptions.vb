' Reads and writes GX2012 device settings, each with one two-letter command sent through
' MakeCmdStrAndSendCmdStr. Each non-empty method first sets the shared m_CommTimeOut from
' g_Setting.TimeOutA. It then sends the command with operation "R" or "W" and a payload, and
' returns any nonzero send result unchanged. The reply in prm is decoded, mostly from index 10,
' into the matching m_ field that the properties here return. Most writes resend until the reply
' echoes the payload and stop with SettingError past g_Setting.MaxRetry; any exception during
' sending or parsing becomes Cls_DockingE2.Ret.Others.
Partial Public Class GX2012
    Inherits BaseDevice

    '***************************************************************************************
	' NAME			: SPENoRead
	' FUNCTION		: 
	'                   
	' AGRUMENT		:
	' RETURN		:   0:Success,     0<:Error Code   
	' RIRAKU        :   
    '***************************************************************************************
    Public ReadOnly Property SPENo() As BaseCommunication.StructureCommandResponse9
        Get
            Return Me.m_SPENo
        End Get
    End Property
    ''' <summary>
    ''' Fetches the BS value as a ten-character field at reply indexes 10 to 19, trimmed of padding,
    ''' into m_SPENo.Read. Unlike most reads here it does not clear the field first, so a failed
    ''' request leaves the previous value in place.
    ''' </summary>
    Public Function SPENoRead() As Integer
        Try
            ' m_CommTimeOut is instance state read during the exchange, so it must be set before
            ' each send; every method in this file uses TimeOutA.
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "BS"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ' A nonzero ret is passed straight back to the caller and no parsing is attempted, so
            ' the stored field keeps whatever it held before.
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            m_SPENo.Read = prm.Substring(10, 10).Trim

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            ' A reply too short for Substring(10, 10), i.e. under 20 characters, raises here and
            ' is reported as Others rather than as a communication error.
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Reads the HF value as up to two hex digits at reply indexes 10 and 11, e.g. "1A" gives 26
    ''' and "0F" gives 15. m_PressureOffset.Read is set to 0 before the request, so an error or a
    ''' blank field leaves 0.
    ''' </summary>
    Public Function PressureOffsetRead() As Integer
        Try
            m_PressureOffset.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "HF"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            ' 戻りデータ取得
            Dim tmp As String = prm.Substring(10, 2).Trim
            ' Only a field with something left after trimming is parsed; an all-space field keeps
            ' the 0 set at the top.
            If tmp <> "" Then
                m_PressureOffset.Read = CInt("&H" & tmp)
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function


    ''' <summary>
    ''' Reads the XB setting as one decimal digit at reply index 10 into m_ConfirmationBeep.Read,
    ''' which is reset to 0 first so any early return leaves 0.
    ''' </summary>
    Public Overrides Function ConfirmationBeepRead() As Integer
        Try
            m_ConfirmationBeep.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XB"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                ' Runs only when index 10 is not CTRL_ACK; an ACK there leaves the 0 set above.
                ' Any other non-digit makes CInt throw, giving Others.
                m_ConfirmationBeep.Read = CInt(prm.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends typ as its decimal text, e.g. 1 becomes "1", and requires the device to echo it at
    ''' reply index 10. After a match, the echoed first character is stored in
    ''' m_ConfirmationBeep.Read as the read-back value.
    ''' </summary>
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XB"
            Dim ope As String = "W"
            Dim dat As String = typ
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ' i starts at 1 and is tested only after a mismatch, so the command is sent up to
                ' MaxRetry + 1 times; with MaxRetry 2, the third mismatch returns SettingError. A
                ' send error ends the loop at once.
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_ConfirmationBeep.Read = CInt(prm.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Reads the WB triple into m_LBMode with all three fields reset to 0 first. Each value is one
    ''' hex digit at reply indexes 10, 12 and 14, the positions of the comma-separated layout that
    ''' LBModeWrite sends.
    ''' </summary>
    Public Overrides Function LBModeRead() As Integer
        Try
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "WB"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            m_LBMode.Data1 = CInt("&H" & prm.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" & prm.Substring(12, 1))
            ' Data3 is parsed only when prm.Length exceeds 17 (Length - 14 > 3): an 18-character
            ' reply qualifies, a 17-character one does not. In the short case Data3 keeps the 0
            ' set above.
            If prm.Length - 14 > 3 Then
                m_LBMode.Data3 = CInt("&H" & prm.Substring(14, 1))
                m_invalidWB = False ' 0xFFはありえない
            Else
                ' GX9014Aの場合戻りデータは2byteとなる。3byte目は無視する。
                m_invalidWB = True  ' GX9014Aの場合cur_setting.LBMode.Data3は0xFFとなる。cur_setting.LBMode.Data3は使ってはいけない。
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Builds the payload as hex values joined by commas, e.g. 10, 0 and 15 give "A,0,F", and
    ''' retries until echoed like the other writes. The read-back at indexes 10, 12 and 14 lines up
    ''' only while each argument is 0 to 15, since Hex of 16 or more yields two digits and shifts
    ''' the later fields. Unlike LBModeRead it always parses Data3 and leaves m_invalidWB unchanged.
    ''' </summary>
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "WB"
            Dim ope As String = "W"
            Dim dat As String = Hex(LBMenu) & "," & Hex(BarTime) & "," & Hex(LeakBuzzer)
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_LBMode.Data1 = CInt("&H" & prm.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" & prm.Substring(12, 1))
            m_LBMode.Data3 = CInt("&H" & prm.Substring(14, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function


    ''' <summary>
    ''' Same ACK-aware single-digit decoding as ConfirmationBeepRead, for the XL command into
    ''' m_LaunchBreakOnOff.Read, cleared to 0 first.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Try
            m_LaunchBreakOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XL"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                m_LaunchBreakOnOff.Read = CInt(prm.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' XL counterpart of ConfirmationBeepWrite: isOn is sent as decimal text and must be echoed at
    ''' index 10 before m_LaunchBreakOnOff.Read is updated from that echo.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XL"
            Dim ope As String = "W"
            Dim dat As String = isOn
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_LaunchBreakOnOff.Read = CInt(prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Decodes the XA reply like the other on/off reads: 0 if the first data character is CTRL_ACK,
    ''' otherwise that decimal digit.
    ''' </summary>
    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        Try
            m_AlarmSilenceOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XA"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                m_AlarmSilenceOnOff.Read = CInt(prm.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' XA write with the same echo-and-retry loop. Here the stored value is cleared to 0 before
    ''' sending, so a failed or unconfirmed write leaves 0 rather than the last known setting.
    ''' </summary>
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_AlarmSilenceOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XA"
            Dim ope As String = "W"
            Dim dat As String = isOn
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_AlarmSilenceOnOff.Read = CInt(prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' XI on/off read; an ACK at index 10 or any failure leaves m_IDVisibleOnOff.Read at 0.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Try
            m_IDVisibleOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XI"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                m_IDVisibleOnOff.Read = CInt(prm.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' XI write: isOn is sent as decimal text and echoed, and after a match the echoed digit
    ''' becomes m_IDVisibleOnOff.Read; this field is not cleared first.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XI"
            Dim ope As String = "W"
            Dim dat As String = isOn
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_IDVisibleOnOff.Read = CInt(prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    '***************************************************************************************
    ' NAME			: ZeroFollowerRead
    ' FUNCTION		: 
    '                   
    ' AGRUMENT		:
    ' RETURN		:   0:Success,     0<:Error Code   
    ' RIRAKU        : 
    '***************************************************************************************
    Public Overrides Function ZeroFollowerRead() As Integer
        ' Reads the UZ reply as five decimal digits at indexes 10 to 14 into Sensor(0) to
        ' Sensor(4). The array is not cleared first, so an ACK reply or an error keeps earlier
        ' values, and a non-digit throws partway and leaves the sensors before it updated.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "UZ"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                ' Reply index i maps to sensor i - 10, e.g. "10110" at indexes 10 to 14 sets the
                ' sensors to 1, 0, 1, 1, 0.
                For i As Integer = 10 To 14
                    m_ZeroFollower.Read.Sensor(i - 10) = CInt(prm.Substring(i, 1))
                Next
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    '***************************************************************************************
    ' NAME			: ZeroFollowerWrite
    ' FUNCTION		: 
    '                   
    ' AGRUMENT		:
    ' RETURN		:   0:Success,     0<:Error Code   
    ' RIRAKU        : 
    '***************************************************************************************
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
        ' Concatenates the first SensorCmdCount values as decimal text, e.g. {1, 0, 1, 1, 0} gives
        ' "10110"; an array shorter than SensorCmdCount throws and returns Others. There is no
        ' echo check or retry: the five digits at reply indexes 10 to 14 are stored whatever they
        ' are.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "UZ"
            Dim ope As String = "W"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim chk As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                dat &= CStr(sensorValue(i))
            Next
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            For i As Integer = 10 To 14
                m_ZeroFollower.Read.Sensor(i - 10) = CInt(prm.Substring(i, 1))
            Next

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    '*******************************************************************************
    'EBコマンド　（ピークバー表示On/Off）
    Public ReadOnly Property DispPeakBar() As BaseCommunication.StructureCommandResponse4
        Get
            Return Me.m_DispPeakBar
        End Get
    End Property

    ''' <summary>
    ''' Reads the EB setting as one hex digit at index 10, e.g. "A" gives 10, into
    ''' m_DispPeakBar.Read, which is cleared to 0 beforehand.
    ''' </summary>
    Public Function DispPeakBarRead() As Integer
        Try
            Me.m_DispPeakBar.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "EB"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            Me.m_DispPeakBar.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends Hex(dat), e.g. 11 as "B", once without an echo comparison. It then stores the hex
    ''' digit found at reply index 10, so the stored value reflects the device reply rather than
    ''' dat.
    ''' </summary>
    Public Function DispPeakBarWrite(ByVal dat As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd1 As String = "EB"
            Dim ope As String = "W"
            Dim DevSetting As String = Hex(dat)
            Dim prm As String = ""
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, DevSetting, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            m_DispPeakBar.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    '*******************************************************************************
    'LEコマンド（ppm自動レンジ機能）
    Public ReadOnly Property ppmAuto() As BaseCommunication.StructureCommandResponse4
        Get
            Return Me.m_ppmAuto
        End Get
    End Property

    ''' <summary>
    ''' LE read decoded like DispPeakBarRead: one hex digit at index 10, with m_ppmAuto.Read cleared
    ''' to 0 first.
    ''' </summary>
    Public Function ppmAutoRead() As Integer
        Try
            Me.m_ppmAuto.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "LE"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            Me.m_ppmAuto.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Single LE write without retry. Hex(dat) is sent and the reply digit at index 10 is stored;
    ''' values above 15 produce a multi-digit payload of which only one digit is read back.
    ''' </summary>
    Public Function ppmAutoWrite(ByVal dat As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd1 As String = "LE"
            Dim ope As String = "W"
            Dim DevSetting As String = Hex(dat)
            Dim prm As String = ""
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, DevSetting, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            m_ppmAuto.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    '*******************************************************************************
    ' XFコマンド(校正間隔設定)
    Public ReadOnly Property Customize() As BaseCommunication.StructureCommandResponse4
        Get
            Return Me.m_Customize
        End Get
    End Property

    ''' <summary>
    ''' XF read: one hex digit at reply index 10 into m_Customize.Read, reset to 0 so that errors
    ''' leave 0.
    ''' </summary>
    Public Function CustomizeRead() As Integer
        Try
            Me.m_Customize.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "XF"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            Me.m_Customize.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' XF write following DispPeakBarWrite: one send of Hex(dat), with no echo comparison, then the
    ''' reply digit at index 10 is stored in m_Customize.Read.
    ''' </summary>
    Public Function CustomizeWrite(ByVal dat As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd1 As String = "XF"
            Dim ope As String = "W"
            Dim DevSetting As String = Hex(dat)
            Dim prm As String = ""
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, DevSetting, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            m_Customize.Read = CInt("&H" & prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    '*******************************************************************************
    ' PID Table Name コマンドの設定、読出し
    ' Memo  : dummy(未処理)

    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer
        ' Requests table entry No, sent as two hex digits, e.g. 5 as "05" and 26 as "1A". From the
        ' reply it copies 20 characters at index 13 as LongName and 3 at index 34 as Name,
        ' untrimmed, into slot No of m_PIDtable.Read. A No outside that array or a reply under 37
        ' characters throws and returns Others.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "LS"
            Dim ope As String = "R"
            Dim dat As String = Hex(No).PadLeft(2, "0"c)
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            m_PIDtable.Read(No).LongName = prm.Substring(13, 20)
            m_PIDtable.Read(No).Name = prm.Substring(34, 3)
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer

    End Function
    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer

    End Function
    ' ppm range /% range 
    Public Overrides Function ppmRangeRead() As Integer
        ' Clears m_ppmRange, then reads LR as one decimal digit at index 10. There is no ACK check
        ' here, so a non-digit in that position makes CInt throw and returns Others.
        Try
            Me.m_ppmRange = Nothing
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "LR"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret
            '戻りデータ取得
            m_ppmRange.Read = CInt(prm.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Payload is Hex(isppm), echoed and retried like the other writes. The stored value is then
    ''' parsed from index 10 as decimal, which agrees with the hex payload only for 0 to 9.
    ''' </summary>
    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "LR"
            Dim ope As String = "W"
            Dim dat As String = Hex(isppm)
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_ppmRange.Read = CInt(prm.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' X7 read with the usual ACK handling: CTRL_ACK at index 10 leaves m_DataLogClear.Read at the
    ''' 0 set first; otherwise that digit is stored.
    ''' </summary>
    Public Overrides Function DataLogClearRead() As Integer
        Try
            m_DataLogClear.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "X7"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
            If ret <> 0 Then Return ret

            '戻りデータ取得
            If prm.Substring(10, 1) <> CTRL_ACK Then
                m_DataLogClear.Read = CInt(prm.Substring(10, 1))
            End If

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' X7 write: isOn goes out as decimal text, is retried until echoed or MaxRetry is passed, and
    ''' the echoed digit is stored; the field is not cleared before sending.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "X7"
            Dim ope As String = "W"
            Dim dat As String = isOn
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop
            '戻りデータ取得
            m_DataLogClear.Read = CInt(prm.Substring(10, 1))

            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Sends SQ as a read inside the write-style loop. Because dat is empty, the comparison takes a
    ''' zero-length substring, which equals dat for any reply of at least 10 characters, so the
    ''' first reply ends the loop. m_ShDry.Read is not cleared first and is set from one decimal
    ''' digit at index 10.
    ''' </summary>
    Public Overrides Function ShDryRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd1 As String = "SQ"
            Dim ope As String = "R"
            Dim dat As String = ""
            Dim prm As String = ""
            Dim ret As Integer
            Dim i As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd1, ope, dat, CTRL_EOT, prm, 10)
                If ret <> 0 Then Return ret
                If dat = prm.Substring(10, dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                i += 1
            Loop

            m_ShDry.Read = CInt(prm.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

End Class
