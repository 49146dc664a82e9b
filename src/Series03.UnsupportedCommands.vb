Partial Public Class Series03
	Inherits BaseDevice

#Region "Common Parts"

	''' <summary>
	''' Auto WakeUP書込み
	''' </summary>
	''' <param name="typ">ON/OFFタイプ(0:OFF, 1:ON)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AutoWakeUPWrite(ByVal typ As Integer) As Integer
		' Sends 0 (off) or 1 (on) as a single digit. Returns 0 on success, the send routine's
		' own code if it fails, -5 if the echo never matches and -9 on any exception.
		Try

			' The timeout is an instance field rather than an argument, so each command sets
			' it before sending.
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "JW"
			Dim strCmd As String = "W"
			Dim WriteData As String = CStr(typ)
			Dim RecvData As String = ""
			Dim cnt As Integer = 1
			Dim iRet As Integer

			Do
				' In every reply handled here the payload starts at character 10. A reply
				' shorter than the field being read makes Substring throw, and the Catch
				' returns -9.
				iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), RecvData, 10, "02")
				If iRet <> 0 Then Return iRet
				' The device echoes the written value. Success means the echoed payload equals
				' WriteData character for character.
				If WriteData = RecvData.Substring(10, WriteData.Length) Then Exit Do
				' Allows MaxRetry + 1 attempts in all. With MaxRetry = 3, cnt runs 1 to 4, and
				' the fourth mismatch gives 4 > 3 and returns -5. A failing send returns at
				' once without a retry.
				If cnt > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
				cnt += 1
			Loop
			' Stores the echo rather than typ. They are equal here because the loop only exits
			' on a match.
			m_AutoWakeUP.Read = CInt(RecvData.Substring(10, 1))

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	Public ReadOnly Property AutoWakeUpTime() As BaseCommunication.StructureCommandResponse9
		Get
			Return m_AutoWakeUpTime
		End Get
	End Property

	''' <summary>
	''' Auto WakeUP Time 読込
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AutoWakeUpTimeRead() As Integer
		' Reads the wake-up time as a fixed 10-character field.
		Try

			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "JH"
			Dim strCmd As String = "R"
			Dim WriteData As String = ""
			Dim ReadData As String = ""
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
			If iRet <> 0 Then Return iRet
			' 10 characters fits the mm/dd/yyyy form, for example "03/15/2024". Trim removes
			' padding when the device sends fewer characters.
			m_AutoWakeUpTime.Read = ReadData.Substring(10, 10).Trim()

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Auto WakeUP Time 書込み
	''' </summary>
	''' <param name="dat">データ(mm/dd/yyyy)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AutoWakeUpTimeWrite(ByVal dat As String) As Integer
		' dat is sent unchanged and is expected as mm/dd/yyyy. Unlike the ON/OFF write, the
		' echo is not compared and there is no retry.
		Try

			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "JH"
			Dim strCmd As String = "W"
			Dim WriteData As String = dat
			Dim ReadData As String = ""
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
			If iRet <> 0 Then Return iRet
			' The property takes whatever 10-character field the device returns, not dat. It
			' reflects the device's view after the write.
			m_AutoWakeUpTime.Read = ReadData.Substring(10, 10).Trim()

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	Public ReadOnly Property AutoCalTime() As BaseCommunication.StructureCommandResponse4
		Get
			Return m_AutoCalTime
		End Get
	End Property

	''' <summary>
	''' Auto CalTime Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AutoCalTimeRead() As Integer
		Try

			' Cleared first, so a failed send, an exception or an ACK-only reply all leave 0
			' and not the previous value.
			m_AutoCalTime.Read = 0
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "SE"
			Dim strCmd As String = "R"
			Dim WriteData As String = ""
			Dim ReadData As String = ""
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
			If iRet <> 0 Then Return iRet
			' A payload starting with ACK carries no value, and the value stays 0. Otherwise
			' the first two characters are read as hex, so "1E" gives 30 and "0A" gives 10.
			' Non-hex text throws and returns -9.
			If ReadData.Substring(10, 1) <> ACK Then m_AutoCalTime.Read = CInt("&H" & ReadData.Substring(10, 2))

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Auto CalTime Write
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AutoCalTimeWrite(ByVal typ As Integer) As Integer
		Try

			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "SE"
			Dim strCmd As String = "W"
			' The value goes out as two uppercase hex digits with a leading zero, so 5 gives
			' "05" and 30 gives "1E". Only 0 to 255 keep their value. 300 is Hex "12C" and
			' goes out as "2C".
			Dim WriteData As String = Right("00" & Hex(typ), 2)
			Dim RecvData As String = ""
			Dim cnt As Integer = 1
			Dim iRet As Integer

			Do
				iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), RecvData, 10, "02")
				If iRet <> 0 Then Return iRet
				' The loop compares only the two hex characters sent against the first two
				' payload characters of the echo.
				If WriteData = RecvData.Substring(10, WriteData.Length) Then Exit Do
				If cnt > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
				cnt += 1
			Loop
			' Decodes the matched echo back from hex, so a write of 30 leaves Read = 30.
			m_AutoCalTime.Read = CInt("&H" & RecvData.Substring(10, 2))

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Alarm Test
	''' </summary>
	''' <param name="typ">Alarm on/Off Type</param>
	''' <returns></returns>
	''' <remarks>0:Off, 1:1min On 2:Continuous</remarks>
	Public Function AlarmTest(ByVal typ As Integer) As Integer
		' Sends 0 for off, 1 for one minute on and 2 for continuous. Nothing is stored on
		' success.
		Try

			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "RA"
			Dim strCmd As String = "W"
			' The Integer is converted to its decimal text by implicit conversion, so 2 is
			' sent as "2".
			Dim WriteData As String = typ
			Dim RecvData As String = ""
			Dim cnt As Integer = 1
			Dim iRet As Integer

			Do
				iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), RecvData, 10, "02")
				If iRet <> 0 Then Return iRet
				' Echo check and retry limit are the same as in AutoWakeUPWrite: MaxRetry + 1
				' attempts, then -5.
				If WriteData = RecvData.Substring(10, WriteData.Length) Then Exit Do
				If cnt > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
				cnt += 1
			Loop

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

#End Region 'Common Parts

#Region "Command"

	''' <summary>
	''' Flammable Pattern Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function FlammablePatternRead() As Integer

	End Function

	''' <summary>
	''' Flammable Pattern Write
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer

	End Function

	Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer

	End Function

	Public Overrides Function GasCalibrationCheck2() As Integer
		Return 0
	End Function

	Overrides Function AlarmPointDispRead() As Integer

	End Function

	Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' LB mode Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LBModeRead() As Integer

	End Function

	''' <summary>
	''' LB Mode書込み
	''' </summary>
	''' <param name="LBMenu">0:off, 1:leak, 2:purge</param>
	''' <param name="BarTime">leak-4:10-60,purge-0:1-7</param>
	''' <param name="LeakBuzzer">0:off, 1-5:1min on, 6:contuniouse</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer

	End Function

	''' <summary>
	''' Launch Break On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LaunchBreakOnOffRead() As Integer

	End Function

	''' <summary>
	''' Launch Break On/Off Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' Alarm Silence On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function AlarmSilenceOnOffRead() As Integer

	End Function

	''' <summary>
	''' Alarm Silence On/Off Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' ID value visible On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function IDVisibleOnOffRead() As Integer

	End Function

	''' <summary>
	''' ID value visible On/Off Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' Zero follower Read
	''' </summary>
	''' <returns></returns>
	''' <remarks>Zero Follower範囲 0-99</remarks>
	Overrides Function ZeroFollowerRead() As Integer

	End Function

	''' <summary>
	''' Zero follower write
	''' </summary>
	''' <param name="sensorValue"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' PID Name Read
	''' </summary>
	''' <param name="No">1,2,3</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' PID Name Write
	''' </summary>
	''' <param name="No">1,2,3</param>
	''' <param name="lname">Long name</param>
	''' <param name="sname">short name</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

	End Function

	''' <summary>
	''' Alarm Range On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function AlrRangeOnOffRead() As Integer

	End Function

	''' <summary>
	''' Alarm Range On/Off write
	''' </summary>
	''' <param name="Oxy">0/1</param>
	''' <param name="H2s">0/1</param>
	''' <param name="Co">0/1</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer

	End Function

	''' <summary>
	''' Ppm Range Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ppmRangeRead() As Integer

	End Function

	''' <summary>
	''' Ppm Range Write
	''' </summary>
	''' <param name="isppm">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer

	End Function

	''' <summary>
	''' Data Log clear after calibration Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function DataLogClearRead() As Integer

	End Function

	''' <summary>
	''' Data Log clear after calibration Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' Sh/Dry Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ShDryRead() As Integer

	End Function

	''' <summary>
	''' Sh/Dry Write
	''' </summary>
	''' <param name="isDry">0:sh, 1:Dry</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer

	End Function

	Public ReadOnly Property PumpOffDisplay() As Short
		Get
			Return m_PumpOffDisplay
		End Get
	End Property

	''' <summary>
	''' PumpOff Display 読込
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Function PumpOffDisplayRead() As Integer
		Try
			' Reset before the exchange so an exception never leaves the previous reading in
			' place.
			m_PumpOffDisplay = 0
			m_CommTimeOut = g_Setting.TimeOutA

			Dim strCmdID As String = "X8"
			Dim strCmd As String = "R"
			Dim strWriteData As String = ""
			Dim strRecvData As String = ""
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, strWriteData, Chr(CHAR_EOT), strRecvData, 10, "02")
			If iRet <> 0 AndAlso iRet <> -3 Then Return iRet
			' Only the first payload character is used. The valid settings are 0 (off), 1 (1
			' min), 2 (1 h) and 3 (all day).
			If strRecvData.Substring(10, 1) <> NAK Then
				' A non-digit character other than NAK makes CShort throw, and the method
				' returns -9.
				m_PumpOffDisplay = CShort(strRecvData.Substring(10, 1))
			Else
				' -1 marks a NAK reply, kept apart from 0, which means off. The method still
				' returns 0 in this case.
				m_PumpOffDisplay = -1
			End If

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' PumpOff Display 書込み
	''' </summary>
	''' <param name="isOn">0：Off  1：1Min  2：1H  3：All Day</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
		Try
			m_CommTimeOut = g_Setting.TimeOutA

			Dim strCmdID As String = "X8"
			Dim strCmd As String = "W"
			' isOn is sent as its decimal text. Values 0 to 3 fit the one-character field read
			' back below.
			Dim strWriteData As String = CStr(isOn)
			Dim strRecvData As String = ""
			Dim cnt As Integer = 1
			Dim iRet As Integer

			Do
				iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, strWriteData, Chr(CHAR_EOT), strRecvData, 10, "02")
				If iRet <> 0 Then Return iRet
				' The write is accepted only when the device echoes the same text. Otherwise
				' it is resent up to MaxRetry more times, then -5.
				If strWriteData = strRecvData.Substring(10, strWriteData.Length) Then Exit Do
				If cnt > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
				cnt += 1
			Loop

			' The stored setting comes from the echoed character, which equals strWriteData
			' after the loop.
			m_PumpOffDisplay = CInt(strRecvData.Substring(10, 1))

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Battery Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function BatteryRead() As Integer

	End Function

	''' <summary>
	''' Battery Write
	''' </summary>
	''' <param name="dat">0(Alkari)/1(Ni-Mh)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function BatteryWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' Cat Alarm Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function CATAlarmRead() As Integer

	End Function

	''' <summary>
	''' Cat Alarm Write
	''' </summary>
	''' <param name="sensorValue">0 - 99</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer

	End Function

	''' <summary>
	''' LCD Contrast Read
	''' </summary>
	''' <returns></returns>
	''' <remarks>-6 - 6</remarks>
	Public Overrides Function LCDContrastRead() As Integer

	End Function

	''' <summary>
	''' LCD Contrast write
	''' </summary>
	''' <param name="contrast">-6 - 6</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer

	End Function

	''' <summary>
	''' Sub AD value Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function SubADValueRead() As Integer

	End Function

	''' <summary>
	''' Station User Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function Station_UserRead() As Integer

	End Function

	''' <summary>
	''' Station User Write
	''' </summary>
	''' <param name="Station">0(DM)/1(INDUS)</param>
	''' <param name="User">0(EU)/1(US)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer

	End Function

	''' <summary>
	''' Gas Combination Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasCombinationRead() As Integer

	End Function

	''' <summary>
	''' Gas Combination Write
	''' </summary>
	''' <param name="lst">0:CO, 1:H2S, 2:O2, 3:CO2, 4:SO2, 5:Ch4, 6:O3, 7:Ext</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer

	End Function

	''' <summary>
	''' Gas Full Scale Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasFullScaleRead() As Integer

	End Function

	''' <summary>
	''' Gas Full Scale Write
	''' </summary>
	''' <param name="sensorValue">Gas fullScale data Data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer

	End Function

	''' <summary>
	''' Gas Digit Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasDigitRead() As Integer

	End Function

	''' <summary>
	''' GasDigit Write
	''' </summary>
	''' <param name="sensorValue">Digit data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer

	End Function

	''' <summary>
	''' Gas Unit Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasUnitRead() As Integer

	End Function

	''' <summary>
	''' Gas Unit Write
	''' </summary>
	''' <param name="sensorValue">0:ppm, 1:%, 2:%LEL, 3:OXY,   4:H2S,   5:CO,      6:CO2,     7:SO2,   8:Noxious  9:</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' Conversion On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ConversionOnOffRead() As Integer

	End Function

	''' <summary>
	''' Conversion On/Off Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' Password On/Off Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PasswordOnOffRead() As Integer

	End Function

	''' <summary>
	''' Password On/Off Write
	''' </summary>
	''' <param name="isOn">0:off, 1:on</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer

	End Function

	''' <summary>
	''' Password Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PasswordRead() As Integer

	End Function

	''' <summary>
	''' Password Write
	''' </summary>
	''' <param name="dat">Password data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PasswordWrite(ByVal dat As String) As Integer

	End Function

	''' <summary>
	''' IR Auto Range Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function IRAutoRangeRead() As Integer

	End Function

	''' <summary>
	''' Auto IR Range Write
	''' </summary>
	''' <param name="dat">0:low, 1:high, 2:super, 3:custom</param>
	''' <param name="Subdat">1-100, Hi 1-100, Super 1-100, Custom 1-100, over 1-100</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer

	End Function

	''' <summary>
	''' Long Name Read
	''' </summary>
	''' <param name="typ">ID typ(1-9)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer

	End Function

	''' <summary>
	''' Long Name Write
	''' </summary>
	''' <param name="typ">ID TYP（1-9）</param>
	''' <param name="dat">long name</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer

	End Function

	''' <summary>
	''' User Conv Read
	''' </summary>
	''' <param name="No">1-2</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function UserConvRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' User Conversion Write
	''' </summary>
	''' <param name="No">1-2</param>
	''' <param name="lname">Long Name</param>
	''' <param name="sname">Short Name</param>
	''' <param name="factor">FactorDM-03,Tx 1.00 *0.01-*2000</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

	End Function

	''' <summary>
	''' Gas Ratio Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasRatioRead() As Integer

	End Function

	''' <summary>
	''' Gas Ratio Write
	''' </summary>
	''' <param name="sensorValue">ORDER:H2S, ORDER:CO, ORDER:Oxy, ORDER:CO2, ORDER:SO2, ORDER:Ch4, ORDER:O3, ORDER:OtherGas</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' Conv Count Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ConvCntRead() As Integer

	End Function

	''' <summary>
	''' Conv Count Write
	''' </summary>
	''' <param name="cnt">0 - 9 Conversion</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer

	End Function

	''' <summary>
	''' Predefine conversion Read
	''' </summary>
	''' <param name="No">1-10</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' Predefine conversion Write 
	''' </summary>
	''' <param name="No">1-10</param>
	''' <param name="lname">Long name</param>
	''' <param name="sname">Short name</param>
	''' <param name="factor">fector DM-03,TX 1.00 *0.01-*2000</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

	End Function

	''' <summary>
	''' Gas Name Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasNameRead() As Integer

	End Function

	''' <summary>
	''' Gas Name Write
	''' </summary>
	''' <param name="sensorValue">Gas Name Data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer

	End Function

	''' <summary>
	''' Gas Sensor type Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasSensorTypeRead() As Integer

	End Function

	''' <summary>
	''' Gas Sensor Type Write
	''' </summary>
	''' <param name="sensorValue">0:New, 1:Har, 2:Nwk</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' Gas Point Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasPointRead() As Integer

	End Function

	''' <summary>
	''' Gas Point Write
	''' </summary>
	''' <param name="sensorValue">Gas point data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' Zero Suppress Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ZeroSuppressRead() As Integer

	End Function

	''' <summary>
	''' Zero Suppress Write
	''' </summary>
	''' <param name="sensorValue">Zero Suppress data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer

	End Function

	''' <summary>
	''' Cat Me EV Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function CatMeEVRead() As Integer

	End Function

	''' <summary>
	''' Cat Me EV Write
	''' </summary>
	''' <param name="CATData">Cat data</param>
	''' <param name="MEData">Me data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer

	End Function

	''' <summary>
	''' Cat Me H2 Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function CatMeH2DARead() As Integer

	End Function

	''' <summary>
	''' Cat Me H2 Write
	''' </summary>
	''' <param name="CATData">Cat data</param>
	''' <param name="MEData">Me data</param>
	''' <param name="H2Data">H2 Data</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer

	End Function

	''' <summary>
	''' Cat Me Zero/DA Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function CatMeZeroDARead() As Integer

	End Function

	''' <summary>
	''' ME Zero Span Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function MEZeroSpanRead() As Integer

	End Function

	''' <summary>
	''' Factory Save Set Write
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function FactorySaveSetWrite() As Integer

	End Function

	''' <summary>
	''' Factory Restore Write
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function FactoryRestoreWrite() As Integer

	End Function

	''' <summary>
	''' PID LOW Read
	''' </summary>
	''' <param name="No">1-3</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' PID LOW Write
	''' </summary>
	''' <param name="No">1-3</param>
	''' <param name="Digit">digit</param>
	''' <param name="Point">point</param>
	''' <param name="Unit">unit</param>
	''' <param name="FullScale">full scale</param>
	''' <param name="Warn">warn</param>
	''' <param name="Alarm">alarm</param>
	''' <param name="Stel">stel</param>
	''' <param name="Twa">twa</param>
	''' <param name="AutoCal">auto cal</param>
	''' <param name="Factor">factor</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

	End Function

	''' <summary>
	''' PID HIGH Read
	''' </summary>
	''' <param name="No">1-3</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' PID High write
	''' </summary>
	''' <param name="No">1-3</param>
	''' <param name="Digit">digit</param>
	''' <param name="Point">point</param>
	''' <param name="Unit">unit</param>
	''' <param name="FullScale">full scale</param>
	''' <param name="Warn">warn</param>
	''' <param name="Alarm">alarm</param>
	''' <param name="Stel">stel</param>
	''' <param name="Twa">twa</param>
	''' <param name="AutoCal">auto cal</param>
	''' <param name="Factor">factor</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

	End Function

	''' <summary>
	''' MEDisp AliveDisp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function MEDispAliveDispRead() As Integer

	End Function

	''' <summary>
	''' MEDisp AliveDisp Write
	''' </summary>
	''' <param name="MEDisp">0：Insert Measurement Value  1：Insert Sensor Name</param>
	''' <param name="AliveDisp">0：Insert Battery Value 1：Insert Sensor Name</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer

	End Function

	''' <summary>
	''' Loga Remain Disp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LogaRemainDispRead() As Integer

	End Function

	''' <summary>
	''' Loga Remain Disp Write
	''' </summary>
	''' <param name="dat">Min（0-999）</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' Logger Point Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LoggerPointerRead() As Integer

	End Function

	''' <summary>
	''' Sub board Write
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function SubBoardWrite() As Integer

	End Function

	''' <summary>
	''' Conv Info Read
	''' </summary>
	''' <param name="No">1</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer

	End Function

	''' <summary>
	''' Conv Info write
	''' </summary>
	''' <param name="No">1</param>
	''' <param name="Warn">warn</param>
	''' <param name="Alarm">alarm</param>
	''' <param name="Ratio">ratio</param>
	''' <param name="type">type 0:Conv,1:Sub</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer

	End Function

	''' <summary>
	''' Other EV Read
	''' </summary>
	''' <returns></returns>
	Public Overrides Function OtherEVRead() As Integer

	End Function

	''' <summary>
	''' Other EV Write
	''' </summary>
	''' <param name="dat">Other EV data 0 - 255</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' Logo Disp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function LogoDispRead() As Integer

	End Function

	''' <summary>
	''' Logo Disp Write
	''' </summary>
	''' <param name="dat">0:Off, 1:On</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' GasName Disp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GasNameDispRead() As Integer

	End Function

	''' <summary>
	''' Gas name Disp Write
	''' </summary>
	''' <param name="dat">0:Off, 1:On</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' Date Time Disp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function DateTimeDispRead() As Integer

	End Function

	''' <summary>
	''' Date time Disp write
	''' </summary>
	''' <param name="dat">0:Off, 1:On</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer

	End Function

	''' <summary>
	''' user Logo Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function UserLogoRead() As Integer

	End Function

	''' <summary>
	''' User Logo Write
	''' </summary>
	''' <param name="dat">Disp Longname add sort name</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function UserLogoWrite(ByVal dat As String) As Integer

	End Function

	''' <summary>
	''' Balve Pomp Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function BalvePompRead() As Integer
		Try
			' Cleared first, so a failed send returns with Read = 0.
			m_BalvePomp.Read = 0
			m_CommTimeOut = g_Setting.TimeOutA

			Dim strCmdID As String = "BP"
			Dim strCmd As String = "R"
			Dim WriteData As String = ""
			Dim RecvData As String = ""
			Dim iRet As Integer

			' Unlike the Common Parts commands, the valve/pump, flow threshold and flow volume
			' commands pass "01" as the last argument.
			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), RecvData, 10, "01")
			If iRet <> 0 Then Return iRet
			' One character, trimmed. A blank or non-digit character makes CInt throw, and the
			' method returns -9.
			m_BalvePomp.Read = CInt(RecvData.Substring(10, 1).Trim())

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Balve Pomp Write
	''' </summary>
	''' <param name="value">0/1</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
		Try
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "BP"
			Dim strCmd As String = "W"
			Dim WriteData As String = CStr(value)
			Dim ReadData As String = ""
			Dim iRet As Integer

			' There is no echo comparison and no retry. A zero return only means the exchange
			' itself succeeded.
			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "01")
			If iRet <> 0 Then Return iRet
			' Read takes the state the device reports after the write, which may differ from
			' value.
			m_BalvePomp.Read = CInt(ReadData.Substring(10, 1).Trim())

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Flow Value Threshold Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function FlowValueThresholdRead() As Integer
		Try
			' Both fields are cleared. This command only fills Read, so OptRead is always 0
			' after this method.
			m_FlowValueThreshold.Read = 0
			m_FlowValueThreshold.OptRead = 0
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "CP"
			Dim strCmd As String = "R"
			Dim WriteData As String = ""
			Dim ReadData As String = ""
			Dim tmp As String
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "01")
			If iRet <> 0 Then Return iRet
			' A 4-character field, trimmed: " 120" gives 120.
			tmp = ReadData.Substring(10, 4).Trim()
			' An all-blank field leaves Read at 0 instead of throwing in CInt.
			If tmp <> "" Then m_FlowValueThreshold.Read = CInt(tmp)

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Flow Volume Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function FlowVolumeRead() As Integer
		Try

			' Cleared first, so a failed send or a blank field leaves 0.
			m_FlowVolume.Read = 0
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "DD"
			Dim strCmd As String = "R"
			Dim WriteData As String = ""
			Dim ReadData As String = ""
			Dim tmp As String
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "01")
			If iRet <> 0 Then Return iRet
			' Same 4-character layout as the flow threshold: "  85" gives 85. Non-numeric text
			' throws and is logged below.
			tmp = ReadData.Substring(10, 4).Trim()
			If tmp <> "" Then m_FlowVolume.Read = CInt(tmp)

			Return 0

		Catch ex As Exception
			' This is the only command in this file that logs its exception before returning
			' -9.
			g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' Devace Connection Confirm Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
		Try
			m_CommTimeOut = g_Setting.TimeOutA
			Dim strCmdID As String = "RC"
			Dim strCmd As String = "R"
			' The identifier is padded with spaces to at least 7 characters. PadRight never
			' shortens, so a longer dat is sent in full.
			Dim WriteData As String = dat.PadRight(7, " "c)
			Dim ReadData As String = ""
			Dim SerialNo As String
			Dim iRet As Integer

			iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
			If iRet <> 0 Then Return iRet
			' The serial number occupies 12 payload characters.
			SerialNo = ReadData.Substring(10, 12).Trim()
			' The model is taken from the first of "GP", "EC" or "OX" found in the serial
			' number, tested in that order. A serial number containing none of them leaves
			' m_Model unchanged.
			If InStr(SerialNo, "GP") <> 0 Then
				m_Model = "GP-03"
			ElseIf InStr(SerialNo, "EC") <> 0 Then
				m_Model = "EC-03"
			ElseIf InStr(SerialNo, "OX") <> 0 Then
				m_Model = "OX-03"
			End If

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' 画面書き換えコマンド
	''' </summary>
	''' <param name="dat">画面情報</param>
	''' <returns></returns>
	''' <remarks>主にキャリブレーションの時に使用する</remarks>
	Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
		Try
			m_CommTimeOut = g_Setting.TimeOutA
			' Screen content is sent as given in dat. It is used mainly during calibration.
			Dim strCmdID As String = "EX"
			Dim strCmd As String = "W"
			Dim WriteData As String = dat
			Dim ReadData As String = ""
			Dim cnt As Integer = 1
			Dim iRet As Integer

			Do
				iRet = MakeCmdStrAndSendCmdStr(strCmdID, strCmd, WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
				If iRet <> 0 Then Return iRet
				' This command has no echo. Success is an ACK as the first payload character,
				' with the same MaxRetry + 1 attempts before -5.
				If ACK = ReadData.Substring(10, 1) Then Exit Do
				If cnt > g_Setting.MaxRetry Then Return CommErr.ERR_RETRYOVER
				cnt += 1
			Loop

			Return 0

		Catch ex As Exception
			Return CommErr.ERR_EXECPTION
		End Try
	End Function

	''' <summary>
	''' CAT ON/ OFF Read
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function catOnOffRead() As Integer

	End Function

	''' <summary>
	''' CAT On/Off Write
	''' </summary>
	''' <param name="data1">0：Off    1：On</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer

	End Function

	''' <summary>
	''' キャリブレーション、ゼロ調整の完了チェック
	''' </summary>
	''' <param name="cmd">コマンド(JC,J0)</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean

		' Checks whether a calibration (JC) or zeroing (J0) has finished by sending subcommand
		' "C" for the given command ID.
		Try
			m_CommTimeOut = g_Setting.TimeOutA
			Dim iRet As Integer
			Dim WriteData As String = ""
			Dim ReadData As String = ""

			iRet = MakeCmdStrAndSendCmdStr(cmd, "C", WriteData, Chr(CHAR_EOT), ReadData, 10, "02")
			' The raw send result is kept in Ret so callers can tell a timeout or error code
			' apart from plain completion. Complete is True only when that code is 0.
			m_Complete.Ret = iRet
			If iRet = 0 Then
				m_Complete.Complete = True
			Else
				m_Complete.Complete = False
			End If

			Return m_Complete.Complete

		Catch ex As Exception
			Return False
		End Try

	End Function

#End Region 'Command

End Class
