' Reads and writes instrument setup values over a serial command link: language, IR auto range,
' long names, user and predefined gas conversions, gas ratios and the conversion count. Each
' method passes a two-letter command, an R or W mode and a parameter to MakeCmdStrAndSendCmdStr,
' then parses the reply from offset 10 into the matching m_*.Read field. Every write except LN
' resends until the reply echoes the parameter. FF, G1, LO and FL reads set flags that make the
' matching writes return 0 unsent, so each read should run before its write. Nonzero send codes
' pass up; exceptions are logged and return CmdUnknowError.
Imports System.Management
Imports System.IO.Ports
Imports DockingE2.General
Imports DockingE2.mPrinting
Imports DockingE2.mdlCalibrationStation
Imports DockingE2.mdlGeneralTool

Partial Public Class EAGLE2 : Inherits BaseDevice

#Region " SETUP COMMANDS "
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "UJ"
            Dim Mode As String = "W"
            Dim Param As String = CStr(language)
            Dim ReadString As String = ""
            Dim ReturnCode As Integer
            Dim iRetry As Integer = 1
            ' Retry rule shared by the echoing writes: iRetry starts at 1 and fails only once it
            ' exceeds MaxRetry, so with MaxRetry 2 the command goes out at most three times and
            ' with MaxRetry 0 once.
            Do While 1
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If

                ' A reply shorter than offset 10 plus Param.Length makes Substring throw; the
                ' Catch then returns CmdUnknowError instead of trying again.
                If Param = ReadString.Substring(10, Param.Length()) Then Exit Do
                If iRetry > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                iRetry += 1
            Loop

            ' Stores the device's echo rather than the argument, and only its first character.
            m_language.Read = CInt(ReadString.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Slot types come from m_SensorType.Read.Type entries 4 to 6, so those should already hold the
    ''' device's sensor types; a slot that is neither Ir nor PID leaves its fields unchanged.
    ''' </summary>
    Public Overrides Function IRAutoRangeRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "FF"
            Dim Mode As String = "R"
            Dim Param As String = ""
            Dim ReadString As String = ""
            Dim ReturnCode As Integer
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                Return ReturnCode
            End If

            Dim strTmp As String
            Dim i As Integer


            ' A reply longer than 16 characters is read as the long layout: AutoRange at offset
            ' 10, then three 14-character slot blocks starting at 12, 26 and 40.
            If ReadString.Length() > 16 Then
                m_IRAutoRange.Read.AutoRange = CInt(ReadString.Substring(10, 1))

                ' Inside a block: sub range at +0, a 4-digit hex value at +2, another at +7, and
                ' one hex digit at +12 holding point and unit. For slot 2 these are offsets 26,
                ' 28, 33 and 38.
                i = 1
                If m_SensorType.Read.Type(3 + i) = SensorTypePID.Ir Then
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(strTmp)

                    ' The point/unit digit is decoded before the two 4-digit values because both
                    ' are scaled with IR_HiPoint; swapping the order would scale them with the
                    ' point left from the previous reply.
                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 12, 1).Trim
                    ' The same hex digit is passed to BitUnitPoint twice: the selector 0 result
                    ' becomes the point, the selector 1 result is mapped through StrUnitCode to
                    ' the unit.
                    m_IRAutoRange.Read.IR_HiPoint(i - 1) = CSng(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 0))
                    m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(CStr(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 1)))


                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 2, 4).Trim
                    m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 7, 4).Trim
                    m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                ElseIf m_SensorType.Read.Type(3 + i) = SensorTypePID.PID Then
                    ' A PID slot records only its low-range digit; its IR fields keep their old
                    ' values.
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(strTmp)
                End If

                ' Slots 2 and 3 repeat slot 1's decoding with i set to 2 and 3.
                i = 2
                If m_SensorType.Read.Type(3 + i) = SensorTypePID.Ir Then
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(strTmp)

                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 12, 1).Trim
                    m_IRAutoRange.Read.IR_HiPoint(i - 1) = CSng(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 0))
                    m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(CStr(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 1)))


                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 2, 4).Trim
                    m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 7, 4).Trim
                    m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                ElseIf m_SensorType.Read.Type(3 + i) = SensorTypePID.PID Then
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(strTmp)
                End If
                i = 3
                If m_SensorType.Read.Type(3 + i) = SensorTypePID.Ir Then
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(strTmp)

                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 12, 1).Trim
                    m_IRAutoRange.Read.IR_HiPoint(i - 1) = CSng(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 0))
                    m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(CStr(g_ClsOther.BitUnitPoint(CInt("&H" + strTmp), 1)))


                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 2, 4).Trim
                    m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                    strTmp = ReadString.Substring(12 + (i - 1) * 14 + 7, 4).Trim
                    m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" + strTmp, CInt(m_IRAutoRange.Read.IR_HiPoint(i - 1)))

                ElseIf m_SensorType.Read.Type(3 + i) = SensorTypePID.PID Then
                    strTmp = ReadString.Substring(12 + (i - 1) * 14, 1).Trim
                    m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(strTmp)
                End If
                ' Clearing m_invalidFF allows IRAutoRangeWrite to send.
                m_invalidFF = False
            Else
                ' Otherwise only AutoRange and single digits at offsets 12, 14 and 16 are taken,
                ' and m_invalidFF is set so IRAutoRangeWrite returns 0 without sending.
                m_IRAutoRange.Read.AutoRange = CInt(ReadString.Substring(10, 1))
                strTmp = ReadString.Substring(12, 1).Trim

                If m_SensorType.Read.Type(3 + 0 + 1) = SensorTypePID.Ir Then
                    m_IRAutoRange.Read.SubAutoRange(0) = CInt(strTmp)
                ElseIf m_SensorType.Read.Type(3 + 0 + 1) = SensorTypePID.PID Then
                    m_IRAutoRange.Read.PIDLowRange(0) = CInt(strTmp)
                End If

                strTmp = ReadString.Substring(14, 1).Trim
                If m_SensorType.Read.Type(3 + 1 + 1) = SensorTypePID.Ir Then
                    m_IRAutoRange.Read.SubAutoRange(1) = CInt(strTmp)
                ElseIf m_SensorType.Read.Type(3 + 1 + 1) = SensorTypePID.PID Then
                    m_IRAutoRange.Read.PIDLowRange(1) = CInt(strTmp)
                End If

                strTmp = ReadString.Substring(16, 1).Trim
                If m_SensorType.Read.Type(3 + 2 + 1) = SensorTypePID.Ir Then
                    m_IRAutoRange.Read.SubAutoRange(2) = CInt(strTmp)
                ElseIf m_SensorType.Read.Type(3 + 2 + 1) = SensorTypePID.PID Then
                    m_IRAutoRange.Read.PIDLowRange(2) = CInt(strTmp)
                End If

                m_invalidFF = True
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
        Try
            If m_invalidFF Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "FF"
            Dim Mode As String = "W"
            ' Param is "dat,s0,s1,s2", e.g. "1,0,2,1"; Subdat needs at least three elements,
            ' otherwise the index error is caught and CmdUnknowError returned.
            Dim Param As String = CStr(dat) & "," & CStr(Subdat(0)) & "," & CStr(Subdat(1)) & "," & CStr(Subdat(2))

            Dim ReadString As String = ""
            Dim ReturnCode As Integer
            Dim iRetry As Integer = 1

            Do While 1
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If

                If Param = ReadString.Substring(10, Param.Length()) Then Exit Do
                If iRetry > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                iRetry += 1
            Loop
            ' The fixed offsets 10, 12, 14 and 16 line up with the echo only when each value is
            ' one digit, as in "1,0,2,1". Only AutoRange and the sub-range or PID digits are
            ' refreshed; IR point, unit and full scale keep what the last read stored.
            m_IRAutoRange.Read.AutoRange = CInt(ReadString.Substring(10, 1))

            Dim strTmp As String
            strTmp = ReadString.Substring(12, 1).Trim
            If m_SensorType.Read.Type(0) = SensorTypePID.Ir Then
                m_IRAutoRange.Read.SubAutoRange(0) = CInt(strTmp)
            ElseIf m_SensorType.Read.Type(0) = SensorTypePID.PID Then
                m_IRAutoRange.Read.PIDLowRange(0) = CInt(strTmp)
            End If

            strTmp = ReadString.Substring(14, 1).Trim
            If m_SensorType.Read.Type(1) = SensorTypePID.Ir Then
                m_IRAutoRange.Read.SubAutoRange(1) = CInt(strTmp)
            ElseIf m_SensorType.Read.Type(1) = SensorTypePID.PID Then
                m_IRAutoRange.Read.PIDLowRange(1) = CInt(strTmp)
            End If

            strTmp = ReadString.Substring(16, 1).Trim
            If m_SensorType.Read.Type(2) = SensorTypePID.Ir Then
                m_IRAutoRange.Read.SubAutoRange(2) = CInt(strTmp)
            ElseIf m_SensorType.Read.Type(2) = SensorTypePID.PID Then
                m_IRAutoRange.Read.PIDLowRange(2) = CInt(strTmp)
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "G1"
            Dim Mode As String = "R"
            Dim Param As String = CStr(typ)
            Dim ReadString As String = ""
            Dim RecPtr As String
            Dim ReturnCode As Integer

            ' Return code -3 counts as success: NAK_G1 and m_invalidG1 are set so LongNameWrite
            ' later skips sending, and 0 is returned. Nothing in these methods sets NAK_G1 back to
            ' False.
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                If ReturnCode = -3 Then
                    NAK_G1 = True
                    m_invalidG1 = True
                    Return 0
                End If
                Return ReturnCode
            Else
                ' Cuts the 10 leading and 4 trailing characters and splits on commas; field 1 is
                ' stored, e.g. payload "5,ABC" puts "ABC" in Data(typ). A reply without a comma
                ' throws and returns CmdUnknowError.
                RecPtr = ReadString.Substring(10)
                RecPtr = Microsoft.VisualBasic.Left(RecPtr, Len(RecPtr) - 4)
                Dim result() As String
                result = Split(RecPtr, ",")
                m_invalidG1 = False
                m_LongName.Read.Data(typ) = result(1)
                Return 0
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
        Try
            ' Sends only when no G1 read got -3 and, for typ 5, when its read was valid.
            ' Otherwise it returns 0 without sending.
            If (NAK_G1 = False AndAlso (m_invalidG1 = False Or typ <> 5)) = False Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "G1"
            Dim Mode As String = "W"
            ' PadRight fills to 20 spaces but never shortens, so a 25-character name goes out
            ' whole and the echo check compares all of it.
            Dim Param As String = CStr(typ) & "," & dat.PadRight(20, " "c)

            Dim ReadString As String = ""
            Dim ReturnCode As Integer

            Dim iRetry As Integer = 1
            Do While 1
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If

                If Param = ReadString.Substring(10, Param.Length()) Then Exit Do
                If iRetry > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                iRetry += 1
            Loop

            ' Offset 12 assumes a one-digit typ and its comma after offset 10; the 20 stored
            ' characters include the padding spaces.
            m_LongName.Read.Data(typ) = ReadString.Substring(12, 20)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Reads user conversion No with LO. The number goes out as unpadded hex, unlike LB, which pads
    ''' it to two digits. The short name is kept without the padding UserConvWrite gives it.
    ''' </summary>
    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "LO"
            Dim Mode As String = "R"
            Dim Param As String = Hex(No)
            Dim ReadString As String = ""
            Dim RecPtr As String
            Dim ReturnCode As Integer

            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                Return ReturnCode
            End If

            RecPtr = ReadString.Substring(10)
            RecPtr = Microsoft.VisualBasic.Left(RecPtr, Len(RecPtr) - 4)
            Dim result() As String
            result = Split(RecPtr, ",")
            ' Fields 1 to 3 are long name, short name and factor; the long name keeps any spaces,
            ' the factor is read as hex with point 2.
            m_UserConv.Read(No).Lname = result(1)
            m_UserConv.Read(No).Sname = Trim(result(2))
            ' The factor is converted before the length check, so a non-hex field throws after the
            ' names are stored and leaves m_invalidLO unchanged.
            m_UserConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" + result(3), 2)

            ' Only a 4-character factor field lets UserConvWrite send; the flag reflects the most
            ' recent No read, not each No separately.
            If Len(result(3)) = 4 Then
                m_invalidLO = False
            Else
                m_invalidLO = True
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        Try
            ' Skips sending when the last LO read flagged its factor field.
            If m_invalidLO Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "LO"
            Dim Mode As String = "W"
            Dim Param As String = ""
            Dim ReadString As String = ""

            Dim comma As String = ""
            Dim ReturnCode As Integer
            Dim ValueAtString As String
            Dim iRetry As Integer = 1

            comma = ","
            ' Builds "No,lname,sname,factor": for No 3 the long name is right-aligned in 20
            ' characters at offsets 12 to 31, the short name in 3 at 33 to 35, the factor as 4
            ' zero-padded digits at 37 to 40. Longer values are not cut.
            Param &= Hex(No)
            Param &= comma & lname.PadLeft(20)
            Param &= comma & sname.PadLeft(3)
            ValueAtString = g_ClsOther.GasValueAtFormatSendPoint(factor, 2)
            Param &= comma & ValueAtString.PadLeft(4, "0"c)


            Do While 1
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If

                If Param = ReadString.Substring(10, Param.Length()) Then Exit Do
                If iRetry > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                iRetry += 1
            Loop
            ' These offsets assume Hex(No) is one digit, i.e. No 0 to 15; for No 16 ("10") every
            ' field shifts right by one. Lname keeps its left padding, Sname is trimmed.
            m_UserConv.Read(No).Lname = ReadString.Substring(12, 20)
            m_UserConv.Read(No).Sname = Trim(ReadString.Substring(33, 3))
            m_UserConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" + ReadString.Substring(37, 4), 2)


            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function GasRatioRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "FL"
            Dim Mode As String = "R"
            Dim Param As String = ""
            Dim ReadString As String = ""
            Dim ReturnCode As Integer

            Dim strTmp As String

            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                Return ReturnCode
            End If

            ' 14 is the 10 leading and 4 trailing characters the other reads strip; 19 is four
            ' 4-digit hex fields plus three commas. Fields start every 5 characters: offsets 10,
            ' 15, 20 and 25.
            If (ReadString.Length() - 14) >= 19 Then
                For i As Integer = 1 To 4
                    strTmp = ReadString.Substring(10 + (i - 1) * 5, 4)
                    m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm(CInt("&H" + strTmp))
                Next
                m_invalidFL = False
            Else
                ' A shorter reply fills only Data(0) and Data(1), leaving Data(2) and Data(3) as
                ' they were, and sets m_invalidFL so GasRatioWrite returns 0 without sending.
                For i As Integer = 1 To 2
                    strTmp = ReadString.Substring(10 + (i - 1) * 5, 4)
                    m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm(CInt("&H" + strTmp))
                Next
                m_invalidFL = True
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
        Try
            If m_invalidFL Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "FL"
            Dim Mode As String = "W"
            Dim Param As String = ""
            Dim ReadString As String = ""
            Dim comma As String = ""
            Dim ReturnCode As Integer
            Dim strTmp As String

            ' Joins four Hex4format values with commas and no leading comma; sensorValue must hold
            ' at least four entries.
            Dim index As Integer = 0
            For i As Integer = 1 To 4
                Param &= comma & g_ClsOther.Hex4format(sensorValue(index))
                comma = ","
                index += 1
            Next
            Dim iRetry As Integer = 1
            Do While 1
                ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
                If ReturnCode <> 0 Then
                    Return ReturnCode
                End If

                If Param = ReadString.Substring(10, Param.Length()) Then Exit Do
                If iRetry > g_Setting.MaxRetry Then Return Rs232Result.SetCommandWriteError
                iRetry += 1
            Loop

            ' The echoed fields go back through code2ppm, so Data holds what the device accepted
            ' rather than the inputs.
            For i As Integer = 1 To 4
                strTmp = ReadString.Substring(10 + (i - 1) * 5, 4)
                m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm(CInt("&H" + strTmp))
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function ConvCntRead() As Integer
        Try
            ' Cleared first so a failed or throwing read leaves 0 instead of the previous count.
            m_ConvCnt.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "LN"
            Dim Mode As String = "R"
            Dim Param As String = ""
            Dim ReadString As String = ""
            Dim ReturnCode As Integer

            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                Return ReturnCode
            End If

            ' Two hex digits, e.g. "1A" gives 26; the range is 0 to 255.
            m_ConvCnt.Read = CInt("&H" + ReadString.Substring(10, 2))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "LN"
            Dim Mode As String = "W"
            ' cnt 10 goes out as "0A"; values above 255 give three or more digits because PadLeft
            ' does not cut.
            Dim Param As String = Hex(cnt).PadLeft(2, "0"c)
            Dim ReadString As String = ""
            Dim ReturnCode As Integer

            ' Unlike the other writes this sends once, with no echo comparison or retry;
            ' m_ConvCnt.Read takes whatever two digits come back.
            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                Return ReturnCode
            End If

            m_ConvCnt.Read = CInt("&H" + ReadString.Substring(10, 2))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdString As String = "LB"
            Dim Mode As String = "R"
            Dim Param As String = Hex(No).PadLeft(2, "0"c)
            Dim ReadString As String = ""
            Dim RecPtr As String
            Dim ReturnCode As Integer

            ReturnCode = MakeCmdStrAndSendCmdStr(CmdString, Mode, Param, MES_EOT, ReadString, 10)
            If ReturnCode <> 0 Then
                ' -3 is handled as in LongNameRead: NAK_LB and m_invalidLB are set and 0 is
                ' returned.
                If ReturnCode = -3 Then
                    NAK_LB = True
                    m_invalidLB = True
                    Return 0
                End If
                Return ReturnCode
            Else
                RecPtr = ReadString.Substring(10)
                RecPtr = Microsoft.VisualBasic.Left(RecPtr, Len(RecPtr) - 4)
                Dim result() As String
                result = Split(RecPtr, ",")
                ' Same field layout as LO, but the short name is stored untrimmed; m_invalidLB
                ' follows the factor field's length as m_invalidLO does.
                m_PreDefConv.Read(No).Lname = result(1)
                m_PreDefConv.Read(No).Sname = result(2)
                m_PreDefConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" + result(3), 2)

                If Len(result(3)) = 4 Then
                    m_invalidLB = False
                Else
                    m_invalidLB = True
                End If
                Return 0
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region
End Class
