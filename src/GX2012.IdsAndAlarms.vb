' Reads and writes station and user IDs, the clock and per-sensor alarm and calibration values on
' the device. Each method sends one command, or one per list entry, through
' MakeCmdStrAndSendCmdStr and reads its payload from index 10 of the reply string that call fills.
' Each method first assigns g_Setting.TimeOutA to the shared m_CommTimeOut field, so none of them
' depends on a value an earlier call left there. Most write methods resend until the reply echoes
' the sent data, then parse that echo into the matching .Read field so the cached state follows
' what the device reports. Sensor-value methods format and parse through m_Point.Read, so it must
' already hold each sensor's decimal point.
Option Strict Off
Option Explicit On

Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Reads the station entry at the fixed location "****" instead of a hex index, and stores it
    ''' in m_Station rather than the list. The current argument is never read; it only selects this
    ''' overload. A nonzero transport code is returned untouched. A reply shorter than 31 characters
    ''' makes Substring throw, and the call then returns Ret.Others.
    ''' </summary>
    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim item As String = "XS"
            Dim funMode As String = "R"
            Dim itemData As String = "****"
            Dim readData As String = ""

            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            ' The payload echoes the 4-character location and a comma at indexes 10 to 14, so the
            ' 16-character value starts at index 15.
            m_Station = readData.Substring(15, 16)
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            ' Only this method in the file writes the exception to g_AppLog before returning
            ' Others. The others return Others without logging.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Writes each array entry to the station slot with the same index, one command per entry. A
    ''' transport failure or exhausted retries ends the call at once. Slots before the failing one
    ''' are already written and cached, and later ones are left as they were.
    ''' </summary>
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XS"
            Dim funMode As String = "W"
            Dim itemData As String
            Dim iRet As Integer
            Dim readData As String = ""

            For location As Integer = 0 To lst.Length - 1
                ' The location is sent as four hex digits, then a comma and the value padded to 16
                ' characters. For example, index 10 with "A" gives "000A,A" followed by 15 spaces,
                ' 21 characters in all.
                itemData = Hex(location).PadLeft(4, "0") & "," & lst(location).PadRight(16)
                Dim retry As Integer = 1
                ' Resends until the reply repeats itemData exactly from index 10. retry starts at
                ' 1 and is tested before it is incremented. With MaxRetry 2 the command goes out
                ' at most three times before SettingError is returned; with MaxRetry 0 a single
                ' mismatch ends the call.
                Do
                    iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                    If iRet <> 0 Then Return iRet
                    If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                    If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                    retry += 1
                Loop
                ' Caches the 16 characters the device echoed, so m_StationID.Read.List holds the
                ' padded value as reported, not the caller's raw string.
                m_StationID.Read.List(location) = readData.Substring(15, 16)
            Next location
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Sets the current station through location "****", without the echo check and retry used by
    ''' the list overload. Whatever 16 characters the reply carries at index 15 become m_Station. A
    ''' Nothing argument throws on PadRight, and the call returns Others.
    ''' </summary>
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XS"
            Dim funMode As String = "W"
            Dim itemData As String
            Dim readData As String = ""

            itemData = "****," & Station.PadRight(16, " ")
            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            m_Station = readData.Substring(15, 16)
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Fetches 128 user slots, locations 0 to 127 sent as "0000" to "007F", with one exchange each.
    ''' m_UserID.Read.List must hold at least 128 entries or the assignment throws. The first
    ''' transport failure stops the loop, leaving earlier slots updated and later ones with their
    ''' previous values.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XZ"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim readData As String = ""

            For location As Integer = 0 To 127
                itemData = Hex(location).PadLeft(4, "0")
                Dim iRet As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet
                m_UserID.Read.List(location) = readData.Substring(15, 16)
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Same exchange as UserIDRead, but for location "****", and the 16-character result goes to
    ''' m_User. The current argument only distinguishes the overload.
    ''' </summary>
    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XZ"
            Dim funMode As String = "R"
            Dim itemData As String = "****"
            Dim readData As String = ""

            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            m_User = readData.Substring(15, 16)
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the station list write for item "XZ". Each entry goes to the slot matching its array
    ''' index, is confirmed by the same echo-and-retry rule, and is cached into m_UserID.Read.List
    ''' from the reply.
    ''' </summary>
    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XZ"
            Dim funMode As String = "W"
            Dim itemData As String
            Dim iRet As Integer
            Dim readData As String = ""

            For location As Integer = 0 To lst.Length - 1
                itemData = Hex(location).PadLeft(4, "0") & "," & lst(location).PadRight(16)
                Dim retry As Integer = 1
                Do
                    iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                    If iRet <> 0 Then Return iRet
                    If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                    If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                    retry += 1
                Loop
                m_UserID.Read.List(location) = readData.Substring(15, 16)

            Next location
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Single-value write for the current user, with no echo comparison. m_User takes the 16
    ''' characters at reply index 15 even if they differ from the value sent.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XZ"
            Dim funMode As String = "W"
            Dim itemData As String
            Dim readData As String = ""

            itemData = "****," & user.PadRight(16, " ")
            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            m_User = readData.Substring(15, 16)
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public Overrides Function DateTimeRead() As Integer
        Try
            ' Presets Read to a fixed placeholder so that a failed exchange or parse leaves that
            ' value rather than an older reading.
            m_DateTime.Read = New System.DateTime(2000, 4, 1)
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "HC"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim readData As String = ""

            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            '12 ký tự đầu
            Dim dateData As String = readData.Substring(10, 12)
            ' The payload uses the same yyMMddHHmmss layout that DateTimeWrite sends.
            m_DateTime.Read = yyMMddHHmmss2DateTime(dateData)

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Sends the given time as twelve digits in yyMMddHHmmss order; for example, a time of 13:05:09
    ''' makes the string end in "130509". There is no echo comparison or retry. The reply's first
    ''' twelve payload characters are converted and stored in m_DateTime.Read, while
    ''' m_DateTime.Write is only reset to the default Date.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
        Try
            m_DateTime.Write = New System.DateTime
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "HC"
            Dim funMode As String = "W"
            Dim itemData As String
            Dim readData As String = ""

            itemData = Format(dateTimeData, "yyMMddHHmmss")
            Dim retVal As Integer = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If retVal <> 0 Then Return retVal

            '12 ký tự đầu
            Dim dateData As String = readData.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(dateData)
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Reads the first alarm level of every sensor from one reply. Sensor n's value takes 5
    ''' characters at 10 + (n − 1) × 6, the sixth being the comma, so sensor 3 starts at index 22.
    ''' The reply must reach 6 × SensorCmdCount + 9 characters, or Substring throws and Others is
    ''' returned.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try

            Dim item As String = "A1"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""
            Dim sens As Integer
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA

            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            For sens = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_FirstAlarm.Read
                    ' Each trimmed field is converted using the same sensor's decimal point, so
                    ' m_Point.Read.Point must have at least SensorCmdCount entries.
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Builds one comma-separated string of SensorCmdCount fields, each formatted with its sensor's
    ''' decimal point and left-padded to 5 characters. With four sensors, itemData is 4 × 5 + 3 = 23
    ''' characters. sensorValue needs at least SensorCmdCount entries; a shorter array throws, and
    ''' the call returns Others.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            Dim item As String = "A1"
            Dim funMode As String = "W"
            Dim itemData As String = ""
            Dim separator As String = ""
            Dim retry As Integer
            Dim iRet As Integer
            Dim readData As String
            Dim sensValue As String
            m_CommTimeOut = g_Setting.TimeOutA
            For sens As Integer = 0 To SensorCmdCount - 1
                sensValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(sens), m_Point.Read.Point(sens))
                itemData &= separator & sensValue.PadLeft(5, " ")
                separator = ","
            Next
            readData = ""
            retry = 1
            ' Same echo rule as the list writes: the whole itemData must reappear from index 10. A
            ' nonzero transport code ends the call without a retry.
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet

                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            ' Re-parses the echoed fields with the read-side converter, so m_FirstAlarm.Read holds
            ' the values as the device reports them rather than the caller's Singles.
            For sens As Integer = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_FirstAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Same single exchange and 6-character field stride as FirstAlarmRead, for item "A2", filling
    ''' m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try

            Dim item As String = "A2"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""
            Dim sens As Integer
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            For sens = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_SecondAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Matches FirstAlarmWrite except for item "A2" and the m_SecondAlarm.Read target. The
    ''' 5-character padded fields must keep step with the 6-character stride the parsing loop below
    ''' uses.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            Dim item As String = "A2"
            Dim funMode As String = "W"
            Dim itemData As String = ""
            Dim separator As String = ""
            Dim retry As Integer
            Dim iRet As Integer
            Dim readData As String
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            For sens As Integer = 0 To SensorCmdCount - 1
                sensValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(sens), m_Point.Read.Point(sens))
                itemData &= separator & sensValue.PadLeft(5, " ")
                separator = ","
            Next
            readData = ""
            retry = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet

                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            For sens As Integer = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_SecondAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Reads item "AS" with the same per-sensor layout as the other alarm reads and fills
    ''' m_STELAlarm.Read. If the reply is short, fields parsed before the exception are already
    ''' stored.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try

            Dim item As String = "AS"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""
            Dim sens As Integer
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            For sens = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_STELAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Sends all sensor values for item "AS" as one padded, comma-separated string. It retries
    ''' until the echo matches, then refreshes m_STELAlarm.Read from the echoed fields.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            Dim item As String = "AS"
            Dim funMode As String = "W"
            Dim itemData As String = ""
            Dim separator As String = ""
            Dim retry As Integer
            Dim iRet As Integer
            Dim readData As String
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            For sens As Integer = 0 To SensorCmdCount - 1
                sensValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(sens), m_Point.Read.Point(sens))
                itemData &= separator & sensValue.PadLeft(5, " ")
                separator = ","
            Next
            readData = ""
            retry = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet

                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            For sens As Integer = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_STELAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Reads item "AW" with the 6-character stride per sensor and stores each converted value in
    ''' m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try

            Dim item As String = "AW"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""
            Dim sens As Integer
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            For sens = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_TWAAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Writes item "AW" with the shared build, echo-check and re-parse steps, updating
    ''' m_TWAAlarm.Read only after a matching echo.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            Dim item As String = "AW"
            Dim funMode As String = "W"
            Dim itemData As String = ""
            Dim separator As String = ""
            Dim retry As Integer
            Dim iRet As Integer
            Dim readData As String
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            For sens As Integer = 0 To SensorCmdCount - 1
                sensValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(sens), m_Point.Read.Point(sens))
                itemData &= separator & sensValue.PadLeft(5, " ")
                separator = ","
            Next
            readData = ""
            retry = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet

                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            For sens As Integer = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_TWAAlarm.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Reads item "SA" the same way as the alarm reads, filling m_AutoCALDensity.Read with one
    ''' converted value per sensor.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try

            Dim item As String = "SA"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""
            Dim sens As Integer
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            For sens = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_AutoCALDensity.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' Writes item "SA". m_AutoCALDensity.Read is refreshed from the echo only after the retry loop
    ''' succeeds, so a SettingError or transport failure leaves the previous cached values.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try

            Dim item As String = "SA"
            Dim funMode As String = "W"
            Dim itemData As String = ""
            Dim separator As String = ""
            Dim retry As Integer
            Dim iRet As Integer
            Dim readData As String
            Dim sensValue As String

            m_CommTimeOut = g_Setting.TimeOutA
            For sens As Integer = 0 To SensorCmdCount - 1
                ' As in the alarm writes, the formatted values are left-padded to 5 characters
                ' here. The echo check still needs the reply to repeat the string exactly as
                ' built.
                itemData &= separator & g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(sens), m_Point.Read.Point(sens)).PadLeft(5, " ")
                separator = ","
            Next
            readData = ""
            retry = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet
                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            For sens As Integer = 1 To SensorCmdCount
                sensValue = readData.Substring(10 + (sens - 1) * 6, 5).Trim()
                With Me.m_AutoCALDensity.Read
                    .SensorValue(sens - 1) = g_ClsOther.CheckToGasValuePoint(True, sensValue, m_Point.Read.Point(sens - 1))
                End With
            Next
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    ''' <summary>
    ''' Presets Read to C_AlarmPattern.None, then inspects the single character at index 10. If it
    ''' is CTRL_ACK, None is kept. Otherwise CInt converts it, so "2" gives 2, while a non-numeric
    ''' character throws and the call returns Others.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            m_AlarmPattern.Read = C_AlarmPattern.None

            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "AP"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""

            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            If readData.Substring(10, 1) <> CTRL_ACK Then m_AlarmPattern.Read = CInt(readData.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function
    ''' <summary>
    ''' isOn is assigned to a String by implicit conversion, which Option Strict Off permits, so 1
    ''' is sent as "1". The echo must repeat that full text, but only the first payload character is
    ''' stored in m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "AP"
            Dim funMode As String = "W"
            Dim itemData As String = isOn
            Dim iRet As Integer
            Dim retry As Integer
            Dim readData As String

            readData = ""
            retry = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
                If iRet <> 0 Then Return iRet

                If itemData = readData.Substring(10, itemData.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return Cls_DockingE2.Ret.SettingError
                retry += 1
            Loop

            m_AlarmPattern.Read = CInt(readData.Substring(10, 1))
            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            ' Presets Read to HH10Minutes so that a failed exchange leaves that default in place.
            m_IntervalTrendCycle.Read = C_IntervalTrendCycle.HH10Minutes

            m_CommTimeOut = g_Setting.TimeOutA
            Dim item As String = "XP"
            Dim funMode As String = "R"
            Dim itemData As String = ""
            Dim iRet As Integer
            Dim readData As String = ""

            iRet = MakeCmdStrAndSendCmdStr(item, funMode, itemData, CTRL_EOT, readData, 10)
            If iRet <> 0 Then Return iRet

            ' The first four payload characters are hexadecimal. Prefixing "&H" lets CInt parse
            ' them, so "000A" becomes 10, while non-hex text throws and the call returns Others.
            m_IntervalTrendCycle.Read = CInt("&H" & readData.Substring(10, 4))

            Return Cls_DockingE2.Ret.Success
        Catch ex As System.Exception
            Return Cls_DockingE2.Ret.Others
        End Try
    End Function

End Class
