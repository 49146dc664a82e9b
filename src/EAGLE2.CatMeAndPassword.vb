' Reads and writes individual device settings through a fixed request/reply exchange. Each method
' sends a two-letter command with sub-command "R" or "W" through MakeCmdStrAndSendCmdStr, then
' parses the reply in strRev starting at character index 10 into one of the m_ setting fields.
' Write methods resend until the reply echoes the sent data, and then refresh the same field from
' that echo. CatMeH2DARead and LBModeRead set m_invalidHE and m_invalidWB, and the matching writes
' check those flags, so each read should run before its write. Any exception is logged and turned
' into Rs232Result.CmdUnknowError instead of being rethrown.
Imports DockingE2.General.AppLog

Partial Public Class EAGLE2
    Inherits BaseDevice


    ''' <summary>
    ''' Sends HH/R and decodes two 2-digit hex fields at indexes 10 and 13, with one separator
    ''' character between them. Data3 is always left at 0 here. For example, a payload of "1A,3F"
    ''' gives Data1 = 26 and Data2 = 63.
    ''' </summary>
    Public Overrides Function CatMeEVRead() As Integer

        Try
            'initialize
            m_CatMeEV.Data1 = 0
            ' The fields are cleared before the exchange, so any failed return leaves them at 0
            ' rather than holding the previous reading.
            m_CatMeEV.Data2 = 0
            m_CatMeEV.Data3 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HH"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer
            Dim strTemp As String = ""

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            ' A nonzero send result is passed back unchanged to the caller, with the fields still
            ' at 0.
            If res <> 0 Then Return res

            'extract cat,me,ev
            strTemp = strRev.Substring(10, 2)
            m_CatMeEV.Data1 = CInt("&H" + strTemp)

            strTemp = strRev.Substring(13, 2)
            m_CatMeEV.Data2 = CInt("&H" + strTemp)

            Return 0

        Catch ex As Exception
            ' A reply shorter than the offsets read or containing non-hex text throws here
            ' (Substring range or CInt), and is reported as CmdUnknowError after logging.
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Writes two hex bytes with HH/W, then stores the values the device echoed rather than the
    ''' arguments. For example, CATData = 10 and MEData = 200 are sent as "0A,C8".
    ''' </summary>
    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HH"

            Dim subCmd As String = "W"
            Dim datOut As String = Hex(CATData).PadLeft(2, "0"c) & "," & Hex(MEData).PadLeft(2, "0"c)
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            ' The loop runs until the echo matches. With MaxRetry = 3 the checks see numTrial 1,
            ' 2, 3 and 4, so up to four sends happen before SetCommandWriteError. With MaxRetry =
            ' 0 there is only one send.
            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                ' The echo is compared over exactly the length of the sent text. A reply too short
                ' for that Substring throws and ends in CmdUnknowError, not a retry.
                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract cat/me/ev
            m_CatMeEV.Data1 = CInt("&H" + strRev.Substring(10, 2))
            m_CatMeEV.Data2 = CInt("&H" + strRev.Substring(13, 2))

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function


    ''' <summary>
    ''' The HE payload is variable-length: everything after index 10, minus its last 4 characters,
    ''' split on commas. Two fields are required. A third field is optional, and its presence
    ''' decides m_invalidHE.
    ''' </summary>
    Public Overrides Function CatMeH2DARead() As Integer

        Try
            'initialize
            m_CatMeH2DA.Data1 = 0
            m_CatMeH2DA.Data2 = 0
            m_CatMeH2DA.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HE"

            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim res As Integer
            Dim strRev As String = ""
            Dim strTemp As String
            Dim values() As String

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            strTemp = strRev.Substring(10)
            ' This drops the last four characters of the reply. A remainder shorter than 4 makes
            ' Left throw, which is caught below.
            strTemp = Left(strTemp, Len(strTemp) - 4)
            values = Split(strTemp, ",")
            m_CatMeH2DA.Data1 = CInt("&H" + values(0))
            ' A payload with a single field fails here with an index error and ends as
            ' CmdUnknowError.
            m_CatMeH2DA.Data2 = CInt("&H" + values(1))
            ' Exactly three fields count as valid. Two, or four or more, take the Else branch. For
            ' example, "01,02" stores Data3 = &HAA and sets m_invalidHE.
            If values.Length = 3 Then
                m_CatMeH2DA.Data3 = CInt("&H" + values(2))
                m_invalidHE = False
            Else
                m_CatMeH2DA.Data3 = &HAA
                m_invalidHE = True
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer

        Try
            ' When the last HE read did not return three fields, nothing is sent and 0 is
            ' returned. The caller therefore sees success although the device was not written.
            If m_invalidHE Then Return 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HE"

            Dim subCmd As String = "W"
            ' Each value is padded to at least two hex digits. For example, 1, 2 and 255 become
            ' "01,02,FF", which matches the fixed offsets 10, 13 and 16 used after the echo.
            Dim datOut As String = Hex(CATData).PadLeft(2, "0"c) & "," & Hex(MEData).PadLeft(2, "0"c) & "," & Hex(H2Data).PadLeft(2, "0"c)
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract cat/me/h2
            m_CatMeH2DA.Data1 = CInt("&H" + strRev.Substring(10, 2))
            m_CatMeH2DA.Data2 = CInt("&H" + strRev.Substring(13, 2))
            m_CatMeH2DA.Data3 = CInt("&H" + strRev.Substring(16, 2))

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Sends RP/R and decodes two 4-digit hex fields at indexes 10 and 15. For example, "01F4,0032"
    ''' gives Data1 = 500 and Data2 = 50. Data3 stays 0.
    ''' </summary>
    Public Overrides Function CatMeZeroDARead() As Integer

        Try
            'initialize
            m_CatMeZeroDA.Data1 = 0
            m_CatMeZeroDA.Data2 = 0
            m_CatMeZeroDA.Data3 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "RP"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer
            Dim strTemp As String

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract cat,me zero
            strTemp = strRev.Substring(10, 4)
            m_CatMeZeroDA.Data1 = CInt("&H" + strTemp)

            strTemp = strRev.Substring(15, 4)
            m_CatMeZeroDA.Data2 = CInt("&H" + strTemp)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads four 4-digit hex values, using a stride of 5 (four digits plus a separator), at
    ''' indexes 10, 15, 20 and 25. m_MEZeroSpan.Data must hold at least indexes 0 to 3.
    ''' </summary>
    Public Overrides Function MEZeroSpanRead() As Integer

        Try
            'initialize
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SI"

            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim res As Integer
            Dim strRev As String = ""
            Dim i As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract me,me,me,me
            For i = 0 To 3
                m_MEZeroSpan.Data(i) = CInt("&H" + strRev.Substring(10 + i * 5, 4))
            Next

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' This uses the same variable-field parsing as CatMeH2DARead, but on the WB command. When the
    ''' payload does not hold exactly three fields, Data3 keeps the 0 set above and m_invalidWB is
    ''' raised.
    ''' </summary>
    Public Overrides Function LBModeRead() As Integer

        Try
            'initialize
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "WB"

            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim res As Integer
            Dim strRev As String = ""
            Dim strTemp As String
            Dim values() As String

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            strTemp = strRev.Substring(10)
            strTemp = Left(strTemp, Len(strTemp) - 4)
            values = Split(strTemp, ",")
            m_LBMode.Data1 = CInt("&H" + values(0))
            m_LBMode.Data2 = CInt("&H" + values(1))
            ' The result of this three-field check is what LBModeWrite uses to decide whether to
            ' skip the write entirely.
            If (values.Length = 3) Then
                m_LBMode.Data3 = CInt("&H" + values(2))
                m_invalidWB = False
            Else
                m_invalidWB = True
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Sends three unpadded hex values, such as 1, 5 and 0 as "1,5,0". The echo is then read back
    ''' as single characters at indexes 10, 12 and 14, which matches that one-digit-per-field
    ''' layout.
    ''' </summary>
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer

        Try

            ' This skip mirrors CatMeH2DAWrite: it reports success without any traffic when the
            ' last WB read was not three-field.
            If m_invalidWB Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "WB"

            Dim subCmd As String = "W"
            Dim datOut As String = Hex(LBMenu) & "," & Hex(BarTime) & "," & Hex(LeakBuzzer)
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract lb mode
            m_LBMode.Data1 = CInt("&H" + strRev.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" + strRev.Substring(12, 1))
            m_LBMode.Data3 = CInt("&H" + strRev.Substring(14, 1))

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads a single decimal character at index 10. A non-numeric character leaves Read at the 0
    ''' set above instead of throwing.
    ''' </summary>
    Public Overrides Function AutoZeroRead() As Integer

        Try
            'initialize
            m_AutoZero.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SJ"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract auto zero
            If IsNumeric(strRev.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(strRev.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' AutoZero is converted implicitly to its decimal text, so 1 is sent as "1". The echo is then
    ''' compared over that text's length.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SJ"

            Dim subCmd As String = "W"
            Dim datOut As String = AutoZero
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract auto zero
            m_AutoZero.Read = strRev.Substring(10, 1)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads the character at index 10, comparing it as a string against ASCII.ACK. An ACK
    ''' character leaves Read at 0. Any other character is parsed as a decimal number, and
    ''' non-numeric text throws.
    ''' </summary>
    Public Overrides Function ConversionOnOffRead() As Integer

        Try
            'initialize
            m_ConversionOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LF"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract conversion on/off
            If strRev.Substring(10, 1) <> ASCII.ACK Then
                m_ConversionOnOff.Read = CInt(strRev.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' This follows the same echo-and-retry pattern as AutoZeroWrite, sending isOn as decimal text
    ''' with the LF command.
    ''' </summary>
    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LF"

            Dim subCmd As String = "W"
            Dim datOut As String = isOn
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract conversion on/off
            m_ConversionOnOff.Read = strRev.Substring(10, 1)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads one hex digit at index 10, passes it through g_ClsOther.Dec2Bin, and left-pads the
    ''' result to 8 characters. A "1" at positions 7, 6 and 5 stores 2, 4 and 8 in Data1, Data2 and
    ''' Data3; anything else stores 0.
    ''' </summary>
    Public Overrides Function AlrRangeOnOffRead() As Integer

        Try
            'initialize
            m_AlrRangeOnOff.Data1 = 0
            m_AlrRangeOnOff.Data2 = 0
            m_AlrRangeOnOff.Data3 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LR"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract value
            Dim strValue = g_ClsOther.Dec2Bin(CInt("&H" + strRev.Substring(10, 1))).PadLeft(8, "0"c)
            ' The stored values 2, 4 and 8 are the same weights that AlrRangeOnOffWrite sums, so a
            ' read result can be passed back to the write unchanged.
            m_AlrRangeOnOff.Data1 = IIf(Mid(strValue, 7, 1) = "1", 2, 0)
            m_AlrRangeOnOff.Data2 = IIf(Mid(strValue, 6, 1) = "1", 4, 0)
            m_AlrRangeOnOff.Data3 = IIf(Mid(strValue, 5, 1) = "1", 8, 0)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' The three flags are added together and sent as one hex number. For example, Oxy = 2, H2s = 0
    ''' and Co = 8 give 10, which is sent as "A". Callers are expected to pass 0 or the weight for
    ''' each flag.
    ''' </summary>
    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LR"

            Dim subCmd As String = "W"
            Dim datOut As String = Hex(Oxy + H2s + Co)
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract alarm range on/off
            Dim strValue As String = g_ClsOther.Dec2Bin(CInt("&H" + strRev.Substring(10, 1))).PadLeft(8, "0"c)
            m_AlrRangeOnOff.Data1 = IIf(Mid(strValue, 7, 1) = "1", 2, 0)
            m_AlrRangeOnOff.Data2 = IIf(Mid(strValue, 6, 1) = "1", 4, 0)
            m_AlrRangeOnOff.Data3 = IIf(Mid(strValue, 5, 1) = "1", 8, 0)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads the character at index 10 and assigns it without the IsNumeric guard used by
    ''' AutoZeroRead and LanguageRead.
    ''' </summary>
    Public Overrides Function PasswordOnOffRead() As Integer

        Try
            'initialize
            m_PasswordOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AL"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract password on/off
            m_PasswordOnOff.Read = strRev.Substring(10, 1)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Sends isOn as decimal text with AL/W. After the echo matches, the first echoed character is
    ''' stored into m_PasswordOnOff.Read.
    ''' </summary>
    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AL"

            Dim subCmd As String = "W"
            Dim datOut As String = isOn
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract password on/off
            m_PasswordOnOff.Read = strRev.Substring(10, 1)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads a 4-character value at index 10. It is cleared to Nothing first, so a failed exchange
    ''' leaves Nothing rather than the previous value.
    ''' </summary>
    Public Overrides Function PasswordRead() As Integer

        Try
            'initialize
            m_Password.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AQ"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract password
            m_Password.Read = strRev.Substring(10, 4)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' dat is sent as given, and the echo check covers its full length. After a match, Read takes
    ''' four characters from index 10 regardless of how long dat was.
    ''' </summary>
    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AQ"

            Dim subCmd As String = "W"
            Dim datOut As String = dat
            Dim strRev As String = ""
            Dim res As Integer
            Dim numTrial As Integer = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
                If res <> 0 Then Return res

                If datOut = strRev.Substring(10, datOut.Length) Then
                    Exit Do
                End If

                If numTrial > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If

                numTrial += 1
            Loop

            'extract password
            m_Password.Read = strRev.Substring(10, 4)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

    ''' <summary>
    ''' Reads a single decimal character at index 10 with UJ/R. A non-numeric character leaves Read
    ''' at the 0 set above, as in AutoZeroRead.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer

        Try
            'initialize
            m_language.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UJ"
            Dim subCmd As String = "R"
            Dim datOut As String = ""
            Dim strRev As String = ""
            Dim res As Integer

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, datOut, MES_EOT, strRev, 10)
            If res <> 0 Then Return res

            'extract language
            If IsNumeric(strRev.Substring(10, 1)) Then
                m_language.Read = CInt(strRev.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try

    End Function

End Class
