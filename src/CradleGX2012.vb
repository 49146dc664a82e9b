' Drives one docking cradle over a serial port with a framed text protocol, and tracks the
' detector docked in it. Every command goes through MakeCmdStrAndSendCmdStr, which frames,
' checksums, sends, validates and retries; each read or write method then fills one m_ field of
' the base class from the reply's data area, which starts at character index 10. The constructor
' reads the cradle and starts a background thread running Polling. At each inquiry interval,
' Polling confirms the port through the USB registry entries and runs CradleCheck to attach,
' replace, download from or detach the device. While m_Polling is False, the same thread instead
' carries out the device's pending Download, GoOff or ClearLogs request, and then sets m_Polling
' back to True.
Imports System.IO.Ports
Imports System.Threading
Imports DockingE2.General

Public Class CradleGX2012
	Inherits BaseCradle

	''' <summary>
	''' Sets up the cradle on port pt, then starts its polling thread. ReadCradle runs here on the
	''' caller's thread before the thread exists, so the first identity reads are made
	''' synchronously. Polling repeats ReadCradle later if any of them is still Nothing.
	''' </summary>
	Public Sub New(ByVal pt As String)
		MyBase.New(pt)

		m_Model = "SDM-2012"

		g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")

		ReadCradle()

		m_Cnt += 1

		m_SolenoidCount = 2

		m_Polling = True

		' The thread is a background thread, so it does not keep the process alive. Its name
		' carries m_Address to tell the cradles' threads apart.
		m_PollingThread = New Threading.Thread(AddressOf Polling)
		m_PollingThread.IsBackground = True
		m_PollingThread.Name = "Polling" & CStr(m_Address)
		m_PollingThread.Start()

	End Sub

	''' <summary>
	''' Sends one command and returns 0 on a good reply, -5 when the cradle answers with character
	''' &amp;H1A, or the last error code once g_Setting.MaxRetry attempts are used up: -1 timeout,
	''' -2 checksum, -3 NAK, -4 bad header, anything else from SendCommand. retStr receives the raw
	''' reply of the last attempt.
	''' </summary>
	Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, _
					ByVal subcmd As String, _
					ByVal data As String, _
					ByVal endStr As String, _
					ByRef retStr As String) As Integer

		Dim intCnt As Integer
		Dim tmpCmd As String

		Dim intRtn As Integer
		Dim oneAddress As String
		Dim oneMsgNo As String
		Dim errMsg As String

		oneAddress = "00"
		oneMsgNo = "01"

		' The frame is STX, address "00", message number "01", command, comma, subcommand, comma,
		' data, ETX, checksum, end character. For example, RC/R with empty data becomes STX
		' "0001RC,R," ETX, then the sum and ChrW(4).
		tmpCmd = ChrW(2) & oneAddress & oneMsgNo & cmd & "," & subcmd & "," & data & ChrW(3)
		tmpCmd = tmpCmd & CalculateSum(tmpCmd) & endStr

		intCnt = 1
		Do

			' The limit is checked before each send, so with MaxRetry = 3 the attempts run at
			' intCnt 1, 2 and 3, and at intCnt 4 the code from attempt 3 is logged and returned.
			If intCnt > g_Setting.MaxRetry Then
				errMsg = "Command " & cmd & " "
				Select Case intRtn
					Case -1 : errMsg = errMsg & "Timeout error"
					Case -2 : errMsg = errMsg & "Check sum error"
					Case -3 : errMsg = errMsg & "Response error"
					Case -4 : errMsg = errMsg & "Header error"
					Case Else : errMsg = errMsg & "COM error"
				End Select
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
				Return intRtn
			End If

			If intCnt > 1 Then
				g_MainForm.WriteLogList(2, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & intCnt & ") ]")
			End If
			' Cleared before every attempt so that a failed send cannot leave an earlier reply in
			' retStr.
			retStr = ""
			' The flag is raised only for the duration of the send, so the form can show port
			' activity.
			g_MainForm.SetPortSignal = True
			intRtn = SendCommand(tmpCmd, retStr)
			g_MainForm.SetPortSignal = False

			If intRtn = -1 Then 'timeout error
				errMsg = "Command " & cmd & " Timeout error"
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
			End If

			If intRtn = 0 Then
				'header key confirm - ok
				If retStr.Length < 10 Then intRtn = -4
				If intRtn = 0 AndAlso retStr.Substring(0, 1) <> ChrW(2) Then intRtn = -4
				' The first 8 characters are STX, the two address digits, the two message-number
				' digits, the two-letter command and a comma. A reply to a different command or
				' address therefore fails here with -4.
				If intRtn = 0 AndAlso retStr.Substring(0, 8) <> tmpCmd.Substring(0, 8) Then intRtn = -4
			End If

			If intRtn = 0 Then
				'check sum confirm - ok
				If Not (ChechSum(retStr)) Then intRtn = -2
			End If

			If intRtn = 0 Then

				' Index 10 is the first data character. A NAK there gives -3, and the same frame
				' is sent again; &H1A gives -5, which the next check returns at once without any
				' retry.
				If retStr.Substring(10, 1) = ChrW(&H15) Then intRtn = -3
				If retStr.Substring(10, 1) = ChrW(&H1A) Then intRtn = -5
			End If

			' Only retries and failures are written to the list and the log, so a clean first
			' attempt leaves no trace.
			If intCnt > 1 Or Not intRtn = 0 Then
				g_MainForm.WriteLogList(2, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & intCnt & ") -> " & intRtn & " ]")
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "#" & Me.CommPort & " [ " & cmd & " " & subcmd & " (" & intCnt & ") -> " & intRtn & " ]")
			End If

			' -5 is returned to the caller immediately, like a success; the caller decides what it
			' means.
			If intRtn = 0 Or intRtn = -5 Then
				Return intRtn
			End If

			' After a checksum error (-2) or any other negative code apart from -1, -3 and -4, the
			' next frame carries a NAK character as its data in place of the original data. After
			' a timeout, NAK reply or bad header, the original frame is rebuilt unchanged.
			If (intRtn < 0 And Not intRtn = -1) And Not intRtn = -3 And Not intRtn = -4 Then
				tmpCmd = ChrW(2) & oneAddress & oneMsgNo & cmd & "," & subcmd & "," & ChrW(&H15) & ChrW(3)
				tmpCmd = tmpCmd & CalculateSum(tmpCmd) & endStr
			Else
				tmpCmd = ChrW(2) & oneAddress & oneMsgNo & cmd & "," & subcmd & "," & data & ChrW(3)
				tmpCmd = tmpCmd & CalculateSum(tmpCmd) & endStr
			End If

			intCnt += 1
		Loop

	End Function

	''' <summary>
	''' Checks a reply's checksum. The body is everything up to and including the first ETX, and the
	''' sum is the two characters just before the final end character.
	''' </summary>
	Private Function ChechSum(ByVal cmdStr As String) As Boolean

		Dim tmpBody As String
		Dim tmpSum As String

		' InStr is 1-based, so its result equals the length up to and including ETX. For example,
		' ETX at position 13 gives a 13-character body. If there is no ETX, InStr gives 0 and the
		' body is empty.
		tmpBody = cmdStr.Substring(0, InStr(cmdStr, ChrW(3)))
		' For a 16-character reply, this takes characters 13 and 14; character 15 is the end
		' character.
		tmpSum = cmdStr.Substring(cmdStr.Length - 3, 2)

		Return (CalculateSum(tmpBody) = tmpSum)

	End Function

	''' <summary>
	''' Reads the cradle's display data with EX/R and stores it in m_InstrumentDisplayData. Any
	''' exception, including a reply too short to cut, is turned into -9.
	''' </summary>
	Friend Overrides Function InstrumentDisplayRead() As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "EX"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' Removes the 10-character header and the last 4 characters (ETX, two sum characters,
			' end character). For example, a 20-character reply leaves 6 characters of data.
			Me.m_InstrumentDisplayData = ReceiveData.Substring(10, Len(ReceiveData) - 14)

			InstrumentDisplayRead = 0
		Catch ex As Exception
			InstrumentDisplayRead = -9

		End Try
	End Function

	''' <summary>
	''' Writes dat with EX/W and repeats the command until the first data character of the reply is
	''' ACK.
	''' </summary>
	Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "EX"
			Dim CommandSubCode As String = "W"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = dat

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If

				If ChrW(6) = ReceiveData.Substring(10, 1) Then Exit Do
				' The check follows the send, so with MaxRetry = 3 the command is sent at Cnt 1 to
				' 4, four times in all, before -5 is returned. Each of those sends can itself
				' retry inside MakeCmdStrAndSendCmdStr.
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt += 1
			Loop

			RefreshDisplay = 0
		Catch ex As Exception
			RefreshDisplay = -9
		End Try
	End Function

	''' <summary>
	''' Reads the valve state with BC/R. Read is cleared first, so a failure leaves it Nothing.
	''' </summary>
	Public Overrides Function ElectromagneticValveControlRead() As Integer
		Try
			Me.m_ElectromagneticValveControl.Read = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "BC"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' The whole reply frame, header and checksum included, is stored, not just the data
			' area.
			Me.m_ElectromagneticValveControl.Read = ReceiveData
			ElectromagneticValveControlRead = 0
		Catch ex As Exception
			ElectromagneticValveControlRead = -9
		End Try
	End Function

	''' <summary>
	''' Writes valveOpenFlag with BC/W and repeats until the cradle echoes the same text at the
	''' start of its data area.
	''' </summary>
	Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
		Try
			Me.m_ElectromagneticValveControl.Write = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "BC"
			Dim CommandSubCode As String = "W"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = valveOpenFlag

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If
				' The comparison covers only as many characters as were sent, so trailing reply
				' characters are ignored.
				If CommandData = ReceiveData.Substring(10, CommandData.Length) Then
					Exit Do
				End If
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt = Cnt + 1
			Loop

			Me.m_ElectromagneticValveControl.Write = ReceiveData

			ElectromagneticValveControlWrite = 0
		Catch ex As Exception
			ElectromagneticValveControlWrite = -9
		End Try
	End Function

	''' <summary>
	''' Reads the docking state with RC/R. CradleCheck and the clear-log waits compare the result
	''' with "NOTUSED" and "BUSY".
	''' </summary>
	Public Overrides Function DeviceConnectionConfirmRead() As Integer
		Try
			Me.m_DeviceConnectionConfirm.Read = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "RC"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' The state is a 7-character field, trimmed so that shorter words such as "BUSY"
			' compare directly.
			Me.m_DeviceConnectionConfirm.Read = ReceiveData.Substring(10, 7).Trim
			DeviceConnectionConfirmRead = 0
		Catch ex As Exception
			DeviceConnectionConfirmRead = -9
		End Try
	End Function

	''' <summary>
	''' Reads the LED state at one position with RK/R. Read is set to 0 first, so a failure leaves
	''' 0.
	''' </summary>
	Public Overrides Function CradleLEDRead(ByVal position As BaseCradle.EnumLEDPosition) As Integer
		Try
			Me.m_CradleLED.Read = 0
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "RK"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			' The enum is converted to its numeric text to form the data field.
			CommandData = position

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' The LED state is the single digit at the start of the data area.
			Me.m_CradleLED.Read = CShort(ReceiveData.Substring(10, 1))
			CradleLEDRead = 0
		Catch ex As Exception
			CradleLEDRead = -9
		End Try
	End Function

	''' <summary>
	''' Sets one LED with RK/W, repeats until the cradle echoes the data, and stores the echoed LED
	''' value in m_CradleLED.Read.
	''' </summary>
	Public Overrides Function CradleLEDWrite(ByVal Led As BaseCradle.EnumLED, ByVal position As EnumLEDPosition) As Integer

		Try
			Me.m_CradleLED.Read = 0
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "RK"
			Dim CommandSubCode As String = "W"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			' The data is "position,led" in numbers. For example, position 1 with LED 3 sends
			' "1,3".
			CommandData = position & "," & Led

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If
				If CommandData = ReceiveData.Substring(10, CommandData.Length) Then Exit Do
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt += 1
			Loop

			' Takes the part after the comma in the echo. For "1,3" that gives 3.
			Me.m_CradleLED.Read = CShort(ReceiveData.Substring(10, CommandData.Length).Split(","c)(1))
			CradleLEDWrite = 0

		Catch ex As Exception
			CradleLEDWrite = -9
		End Try

	End Function

	''' <summary>
	''' Reads the BP state as a single digit. Read is reset to 0 first.
	''' </summary>
	Public Overrides Function BalvePompCradleRead() As Integer
		Try
			Me.m_BalvePompCradle.Read = 0
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "BP"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' Only one character is read, so the value is expected to be a single digit.
			Me.m_BalvePompCradle.Read = CInt(ReceiveData.Substring(10, 1).Trim)
			BalvePompCradleRead = 0
		Catch ex As Exception
			BalvePompCradleRead = -9
		End Try
	End Function

	''' <summary>
	''' Writes value with BP/W, with no echo loop, and stores the single digit the cradle returns.
	''' </summary>
	Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
		Try
			Me.m_BalvePompCradle.Read = 0
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "BP"
			Dim CommandSubCode As String = "W"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			' The integer is sent as its decimal text.
			CommandData = value

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			Me.m_BalvePompCradle.Read = CInt(ReceiveData.Substring(10, 1).Trim)
			BalvePompCradleWrite = 0
		Catch ex As Exception
			BalvePompCradleWrite = -9
		End Try
	End Function

	''' <summary>
	''' Reads the 20-character serial number field with IN/R.
	''' </summary>
	Public Overrides Function SerialNumberRead() As Integer
		Try
			Me.m_SerialNumber.Read = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "IN"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' An all-blank field is shown as twenty dashes. Otherwise the field is kept untrimmed,
			' spaces included.
			If ReceiveData.Substring(10, 20).Trim = "" Then
				Me.m_SerialNumber.Read = "--------------------"
			Else
				Me.m_SerialNumber.Read = ReceiveData.Substring(10, 20)
			End If
			SerialNumberRead = 0

		Catch ex As Exception
			SerialNumberRead = -9

		End Try
	End Function

	''' <summary>
	''' Writes a serial number with IN/W and repeats until it is echoed back.
	''' </summary>
	Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "IN"
			Dim CommandSubCode As String = "W"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			' The field is padded to 20 characters. PadRight does not shorten, so a longer sno is
			' sent as it is.
			CommandData = sno.PadRight(20)

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If
				If CommandData = ReceiveData.Substring(10, CommandData.Length) Then
					Exit Do
				End If
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt += 1
			Loop

			' After a confirmed echo, the cached serial number is set from the reply, not from
			' sno.
			Me.m_SerialNumber.Read = ReceiveData.Substring(10, 20)

			SerialNumberWrite = 0

		Catch ex As Exception
			SerialNumberWrite = -9

		End Try
	End Function

	''' <summary>
	''' Reads a 5-character field with VP/R, trimmed, into m_RomNumber.Read.
	''' </summary>
	Public Overrides Function RomNumberRead() As Integer
		Try
			Me.m_RomNumber.Read = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "VP"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			Me.m_RomNumber.Read = ReceiveData.Substring(10, 5).Trim
			RomNumberRead = 0
		Catch ex As Exception
			RomNumberRead = -9
		End Try
	End Function

	''' <summary>
	''' Reads a 4-character value with VS/R.
	''' </summary>
	Public Overrides Function SUMValueRead() As Integer
		Try
			Me.m_SUMValue.Read = Nothing
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "VS"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			' If the data area starts with ACK, the cradle gave no value, and "----" is stored.
			If Not ReceiveData.Substring(10, 1) = ChrW(6) Then
				Me.m_SUMValue.Read = ReceiveData.Substring(10, 4)
			Else
				Me.m_SUMValue.Read = "----"
			End If
			SUMValueRead = 0
		Catch ex As Exception
			SUMValueRead = -9
		End Try
	End Function

	''' <summary>
	''' Reads the charge state with JB/R. The previous state is kept in LastState, so a change can
	''' be seen.
	''' </summary>
	Public Overrides Function ChargeStateRead() As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "JB"
			Dim CommandSubCode As String = "R"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""
			commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)

			If Not commandReturn = 0 Then Return commandReturn
			Me.m_ChargeState.LastState = m_ChargeState.State
			Me.m_ChargeState.State = CInt(ReceiveData.Substring(10, 1))
			' Characters 12 to 15 are read as hexadecimal. For example, "003C" gives 60. Character
			' 11 sits between the state digit and this field.
			Me.m_ChargeState.Sec = CInt("&H" & ReceiveData.Substring(12, 4))
			ChargeStateRead = 0
		Catch ex As Exception
			ChargeStateRead = -9
		End Try
	End Function

	''' <summary>
	''' Starts charging with JB/S and no data. With empty CommandData, both sides of the echo test
	''' are empty, so the loop ends after the first good reply.
	''' </summary>
	Public Overrides Function ChargeStart() As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "JB"
			Dim CommandSubCode As String = "S"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If
				If CommandData = ReceiveData.Substring(10, CommandData.Length) Then Exit Do
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt += 1
			Loop

			ChargeStart = 0
		Catch ex As Exception
			ChargeStart = -9
		End Try
	End Function

	''' <summary>
	''' Stops charging with JB/E. As in ChargeStart, the empty data makes the echo test pass on the
	''' first good reply.
	''' </summary>
	Public Overrides Function ChargeStop() As Integer
		Try
			Me.m_CommTimeOut = g_Setting.TimeOutA

			Dim CommandCode As String = "JB"
			Dim CommandSubCode As String = "E"

			Dim CommandData As String
			Dim commandReturn As Integer

			Dim ReceiveData As String

			CommandData = ""

			ReceiveData = ""

			Dim Cnt As Integer = 1
			Do
				commandReturn = MakeCmdStrAndSendCmdStr(CommandCode, CommandSubCode, CommandData, ChrW(4), ReceiveData)
				If Not commandReturn = 0 Then
					Return commandReturn
				End If
				If CommandData = ReceiveData.Substring(10, CommandData.Length) Then Exit Do
				If Cnt > g_Setting.MaxRetry Then Return -5
				Cnt += 1
			Loop

			ChargeStop = 0
		Catch ex As Exception
			ChargeStop = -9
		End Try

	End Function

	''' <summary>
	''' Body of the polling thread. It loops every 100 ms for the object's lifetime. An exception
	''' reaching the outer Catch ends the loop, and with it all polling for this cradle.
	''' </summary>
	Friend Sub Polling()
		' Waits before the first poll, after the constructor's ReadCradle.
		Threading.Thread.Sleep(3000)

		Dim strTmp As String
		Dim intRtn As Integer

		Dim NextPollingTime As DateTime

		Try
			NextPollingTime = Now
			Do
				If m_Polling Then
					' NextPollingTime starts at Now, so the first check runs straight away.
					' Afterwards it is moved on by InquiryInterval seconds whether or not the port
					' was confirmed.
					If Now >= NextPollingTime Then
						If ConfirmCommPort() Then
							' The identity is read again only while one of the three values is
							' still missing.
							If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then
								ReadCradle()
							End If
							CradleCheck()
						End If
						NextPollingTime = Now.AddSeconds(g_Setting.InquiryInterval)
					End If
				Else
					' While m_Polling is False, the thread serves the device's pending request
					' instead of running CradleCheck.
					If Not Device Is Nothing Then
						'-----------------------------------------------Downloading-----------------------------------------------
						If Device.Status = BaseDevice.EnumStatus.Download Then
							Try
								g_MainForm.RefreshDeviceList()
								intRtn = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)

								If Not intRtn = 0 Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
									g_MainForm.WriteLogList(1, strTmp)
								End If

								intRtn = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)

								If Not intRtn = 0 Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
									g_MainForm.WriteLogList(1, strTmp)
								End If

								' Both LEDs blink orange before the logs are downloaded. An LED
								' failure is only logged and does not stop the download.
								Device.DownloadLogs()
							Catch e As Exception
								g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbNewLine & e.StackTrace)
								g_MainForm.WriteLogList(1, g_ClsAppMessage.GetMessage("Message000"))
							Finally
								' Each request branch sets m_Polling back to True in Finally, so
								' normal polling resumes even when the branch throws.
								m_Polling = True
							End Try

							'-----------------------------------------------TurnOff!-----------------------------------------------
						ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
							Try
								' Only a successful power-off removes the device from the global
								' list and switches both LEDs off. On failure, the device stays
								' listed.
								intRtn = Device.PowerOffWrite()

								If Not intRtn = 0 Then
									strTmp = g_ClsAppMessage.GetMessage("Message061")
									g_MainForm.WriteLogList(1, strTmp)
								Else
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
									g_MainForm.WriteLogList(1, strTmp)

									g_Cradles.RemoveDeviceByID(Device.ID)
									Debug.Print("Device = " & (Device Is Nothing))
									g_MainForm.RefreshDeviceList()

									intRtn = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)

									If Not intRtn = 0 Then
										strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
										g_MainForm.WriteLogList(1, strTmp)
									End If

									intRtn = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)

									If Not intRtn = 0 Then
										strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
										g_MainForm.WriteLogList(1, strTmp)
									End If

								End If
							Catch e As Exception
								g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbNewLine & e.StackTrace)
							Finally
								m_Polling = True
							End Try

							'-----------------------------------------------ClearLogs-----------------------------------------------
						ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
							Try
								intRtn = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)

								If Not intRtn = 0 Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
									g_MainForm.WriteLogList(1, strTmp)
								End If

								intRtn = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)

								If Not intRtn = 0 Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
									g_MainForm.WriteLogList(1, strTmp)
								End If

								strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
								g_MainForm.WriteLogList(1, strTmp)

								intRtn = Device.DataLogClearExec()

								If Not intRtn = 0 Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
									g_MainForm.WriteLogList(1, strTmp)

									Device.Status = BaseDevice.EnumStatus.Standby
								End If

								' Checks once per second. It leaves only when the status is no
								' longer ClearLogs: either after completion, or after a failed
								' DataLogClearExec has set Standby, or when RC reads NOTUSED
								' because the detector was taken out, or after one minute.
								Dim clearWaitTo As Date = Now.AddMinutes(1)
								' Device.Status can be changed by CheckComplete's branch, by the
								' timeout branch below, or elsewhere, and the status check at the
								' end is the only way out.
								Do
									If Device.CheckComplete("XC") Then
										strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
										g_MainForm.WriteLogList(1, strTmp)

										Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
										Device.Status = BaseDevice.EnumStatus.Standby
										g_MainForm.RefreshDeviceListStatus()

										intRtn = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)

										If Not intRtn = 0 Then
											strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
											g_MainForm.WriteLogList(1, strTmp)
										End If

										intRtn = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)

										If Not intRtn = 0 Then
											strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
											g_MainForm.WriteLogList(1, strTmp)
										End If
									End If
									If Device.Status = BaseDevice.EnumStatus.ClearLogs AndAlso (Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = 0 AndAlso DeviceConnectionConfirm.Read = "NOTUSED")) Then
										strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
										g_MainForm.WriteLogList(1, strTmp)
										Device.Status = BaseDevice.EnumStatus.Standby
										g_MainForm.RefreshDeviceListStatus()
									End If
									If Not Device.Status = BaseDevice.EnumStatus.ClearLogs Then Exit Do
									Threading.Thread.Sleep(1000)
								Loop

							Catch e As Exception
								g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbNewLine & e.StackTrace)
								If Not Device Is Nothing Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
									g_MainForm.WriteLogList(1, strTmp)
									Device.Status = BaseDevice.EnumStatus.Standby
								End If
							Finally
								m_Polling = True
							End Try

						End If

						' A command is sent if none has gone out for 58 seconds. This runs only in
						' the request branch with a device present.
						If LastSendTime.AddSeconds(58) <= Now Then
							' Characters 1 to 9 of the last command are the header after STX. For
							' example, "0001RC,R," gives address, message number, command and
							' subcommand.
							g_MainForm.WriteLogList(2, "Idole " & (Now.Subtract(LastSendTime)).ToString & " " & LastCommand.Substring(1, 9))
							intRtn = DeviceConnectionConfirmRead()
						End If
					End If
				End If

				' A fixed 100 ms pause sets how quickly a change of m_Polling or a due poll is
				' noticed.
				Threading.Thread.Sleep(100)
			Loop
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
		End Try

	End Sub

	''' <summary>
	''' One inquiry pass. It finds whether a detector is docked, compares its serial number with the
	''' current Device, and then attaches a new one, drops a replaced or removed one, runs the
	''' download sequence, or does the battery and power-off checks. Failures are raised as
	''' exceptions so they share one error path that counts errors toward STS_ERROR.
	''' </summary>
	Friend Sub CradleCheck()
		Dim strTmp As String
		Try
			Dim tmpDev As BaseDevice = Nothing
			Dim dev As BaseDevice = Nothing
			Dim dev2 As BaseCradle = Nothing

			Dim tmpStr As String = ""
			Dim tmpStr2 As String = ""
			Dim tmpStr3 As String = ""
			Dim AutoCommandFlag As Short = 0
			Dim str As String

			Dim intRtn As Integer
			Dim tmpErr As EnumErrString
			Dim span As TimeSpan

			Try

				' Device is copied once, so the rest of the pass works on a fixed snapshot even if
				' Device is replaced.
				If Not Device Is Nothing Then
					tmpDev = Device
					tmpStr = tmpDev.SerialNo
					' During a download, the model name is used as the docking state, so the RC
					' query is skipped and the pass goes straight to the serial number read.
					If tmpDev.Status = BaseDevice.EnumStatus.Download Then
						tmpStr3 = tmpDev.Model
					Else
						tmpStr3 = ""
					End If
				Else
					tmpDev = Nothing
					tmpStr = ""
					tmpStr3 = ""
				End If

				' The error flag is reset at the start of every pass, so it reflects only the
				' current pass.
				tmpErr = CradleErrString
				CradleErrString = EnumErrString.Standby

				' Exit Try leaves for the Finally block, so the error count is still checked.
				If Not EnablePolling Then Exit Try

				If tmpStr3 = "" Then
					intRtn = DeviceConnectionConfirmRead()
					If Not intRtn = 0 Then
						strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
						' Err.Raise throws an ordinary exception, which the Catch below logs
						' before it counts the error.
						Err.Raise(vbObjectError + 513, , strTmp)
					End If
					tmpStr3 = DeviceConnectionConfirm.Read
				End If

				' Anything other than NOTUSED or BUSY is treated as a detector present.
				If Not tmpStr3 = "NOTUSED" And Not tmpStr3 = "BUSY" Then

					If Not EnablePolling Then Exit Try
					'------------------------------------------------------------------------------
					dev = New GX2012
					'------------------------------------------------------------------------------
					dev.Cradle = Me
					' ID -1 marks the temporary device. The Catch blocks remove ID -1 from
					' g_Cradles if the pass fails.
					dev.ID = -1
					dev.datetimeTmp = Now

					intRtn = dev.SerialNumberRead
					If Not intRtn = 0 Then
						strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
						Err.Raise(vbObjectError + 513, , strTmp)
					End If

					' A serial number already held by a cradle on another port is rejected: Device
					' is cleared and the pass fails with DuplicateSerialNo.
					dev2 = g_Cradles.cradleByDeviceSerialNo(dev.SerialNumber.Read)

					If Not dev2 Is Nothing Then
						If dev2.PortName <> PortName Then
							strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(dev.SerialNumber.Read), "", "")
							g_MainForm.WriteLogList(1, strTmp)
							dev = Nothing
							Device = dev
							dev2 = Nothing
							CradleErrString = EnumErrString.DuplicateSerialNo
							g_MainForm.RefreshDeviceList()
							Err.Raise(vbObjectError + 513, , strTmp)
						End If
					End If

					dev.SerialNo = dev.SerialNumber.Read
					tmpStr2 = dev.SerialNumber.Read
					If Not EnablePolling Then Exit Try

					'------------------------------------------------------------------------------
					If tmpStr = "" And Not tmpStr2 = "" Then
						' With no previous device and a serial number read, the new device is
						' attached, prepared and shown the cradle's display data.
						Device = dev
						dev.Prepare_read()

						'----------------------------------------------------------
						intRtn = Me.InstrumentDisplayRead
						If intRtn = 0 Then
							dev.RefreshDisplay(Me.m_InstrumentDisplayData)
						End If
						'------------------------------------------------------------------------

					ElseIf Not tmpStr = "" And Not tmpStr2 = "" And Not tmpStr2 = tmpStr Then
						'del obj
						Delete_object(tmpStr)
					ElseIf Not tmpStr = "" And Not tmpStr2 = "" And tmpStr2 = tmpStr Then

						' The snapshot tmpDev is used from here on. Clearing dev stops the Catch
						' from removing ID -1.
						dev = Nothing
						' The download sequence runs only when polling is on and the device is
						' flagged Download. Otherwise the device gets the battery and
						' auto-power-off checks.
						If m_Polling And tmpDev.Status = BaseDevice.EnumStatus.Download Then

							Dim Now3 As DateTime = Now
							span = Now3.Subtract(tmpDev.datetimeTmp)
							g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & tmpDev.SerialNo & ") " & Format(Int(span.TotalMinutes), "00") & ":" & Format(span.Seconds, "00"))

							' BalvePompWrite(0) is the first device command of the download. If it
							' fails, the pass aborts through the error path.
							intRtn = tmpDev.BalvePompWrite(0)

							If Not intRtn = 0 Then
								strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
								Err.Raise(vbObjectError + 513, , strTmp)
							End If

							'----------------------------------------------------------
							intRtn = Me.InstrumentDisplayRead
							If intRtn = 0 Then
								tmpDev.RefreshDisplay(Me.m_InstrumentDisplayData)
							End If
							'------------------------------------------------------------------------

							intRtn = tmpDev.getAllParameter
							' If getAllParameter fails, the pass ends here, and the clear-log and
							' AutoCheck steps are skipped.
							If Not intRtn = 0 Then
								strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), tmpStr, "", "")
								Err.Raise(vbObjectError + 513, , strTmp)
							Else
								' Logs are cleared only if this download stored them and the
								' setting asks for it.
								If tmpDev.Downloaded And g_Setting.ClearLogAfterStored Then
									strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), tmpStr2, "", "")
									g_MainForm.WriteLogList(1, strTmp)

									' The status is set to ClearLogs before the clear command and
									' always set back to Standby afterwards, whatever the wait's
									' outcome.
									tmpDev.Status = BaseDevice.EnumStatus.ClearLogs
									intRtn = tmpDev.DataLogClearExec()

									If Not intRtn = 0 Then
										strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), tmpDev.SerialNo, "", "")
										g_MainForm.WriteLogList(1, strTmp)
									Else
										' Leaves when CheckComplete("XC") returns True, or when RC
										' reads NOTUSED because the detector was taken out, or
										' after one minute, checking once per second.
										Dim clearWaitTo As Date = Now.AddMinutes(1)
										Do
											If tmpDev.CheckComplete("XC") Then
												strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), tmpDev.SerialNo, "", "")
												g_MainForm.WriteLogList(1, strTmp)
												Exit Do
											End If
											If Now > clearWaitTo OrElse (DeviceConnectionConfirmRead() = 0 AndAlso DeviceConnectionConfirm.Read = "NOTUSED") Then
												strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), tmpDev.SerialNo, "", "")
												g_MainForm.WriteLogList(1, strTmp)
												Exit Do
											End If
											Threading.Thread.Sleep(1000)
										Loop

									End If
									tmpDev.Status = BaseDevice.EnumStatus.Standby
								End If

								AutoCheck(tmpDev)

							End If

							'------------------------------------------||||
							intRtn = ChargeStateRead()
							With m_ChargeState
								' A charge state of 2 switches the device to Charge and resets
								' intTmp. A failed read leaves the status as it was.
								If intRtn = 0 AndAlso .State = 2 Then
									tmpDev.Status = BaseDevice.EnumStatus.Charge
									tmpDev.intTmp = 0
								End If
							End With

							' A cradle in STS_FAILURE keeps that status. The error count is reset
							' after the successful download.
							If Not CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
								CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
							End If
							CradleErrorCount = 0

							g_MainForm.RefreshDeviceList()
						Else
							' EnablePolling is checked between steps, so a pass can stop between
							' the battery and power-off checks.
							If Not EnablePolling Then Exit Try
							BatteryCheck(tmpDev)
							If Not EnablePolling Then Exit Try
							AutoPowerOff(tmpDev)
							If Not EnablePolling Then Exit Try
						End If
					End If

				Else
					' No detector is docked: any remembered device is deleted and the cradle is
					' marked normal.
					If tmpStr <> "" Then
						Delete_object(tmpStr)
						CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
						CradleErrorCount = 0
						g_MainForm.RefreshDeviceList()
					Else
						g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
					End If

					' The LEDs are switched off only when both positions read SOFT_ORG. The CAL
					' LED is read only if the BUMP LED matches.
					CradleLEDRead(EnumLEDPosition.BUMP)
					If CradleLED.Read = EnumLED.SOFT_ORG Then
						CradleLEDRead(EnumLEDPosition.CAL)
						If CradleLED.Read = EnumLED.SOFT_ORG Then
							CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
							CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
						End If
					End If

				End If

				' A pass that reaches here without an exception clears an earlier STS_ERROR.
				If CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
					CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
					CradleErrorCount = 0
					g_MainForm.RefreshDeviceList()
					g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2012")
				End If
			Catch ex As Threading.ThreadAbortException
				' On thread abort, only the temporary ID -1 device is removed, and nothing is
				' counted.
				If Not dev Is Nothing Then
					g_Cradles.RemoveDeviceByID(-1)
					dev = Nothing
				End If
			Catch ex As Exception
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
				If Not dev Is Nothing Then
					g_Cradles.RemoveDeviceByID(-1)
					dev = Nothing
				End If

				If Not EnablePolling Then Exit Try

				' LastCommand is saved and restored around the RC probe, so the idle log still
				' shows the command that failed.
				str = LastCommand
				intRtn = DeviceConnectionConfirmRead()
				tmpStr3 = DeviceConnectionConfirm.Read
				LastCommand = str

				' An error with a detector still docked counts toward STS_ERROR. An error after
				' removal only puts the device back to Standby.
				If Not tmpStr3 = "NOTUSED" And Not tmpStr3 = "BUSY" Then
					CradleErrorCount += 1
				Else
					If Not tmpDev Is Nothing Then tmpDev.Status = BaseDevice.EnumStatus.Standby
					If Not dev Is Nothing Then dev.Status = BaseDevice.EnumStatus.Standby
				End If
			Finally
				' The count is capped at TimeOutB + 1. For example, with TimeOutB = 3, the fourth
				' consecutive failure sets STS_ERROR, and later failures keep the count at 4 and
				' log the message again.
				If CradleErrorCount > g_Setting.TimeOutB Then
					CradleErrorCount = g_Setting.TimeOutB + 1
					strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
					g_MainForm.WriteLogList(1, strTmp)
					CradleStatus = BaseCradle.EnumStatus.STS_ERROR
					g_MainForm.RefreshDeviceList()
					g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2012")
				End If
			End Try
		Catch ex As Threading.ThreadAbortException
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
			strTmp = g_ClsAppMessage.GetMessage("Message000")
			g_MainForm.WriteLogList(1, strTmp)
		End Try
	End Sub

	''' <summary>
	''' Returns True when some USB device entry in WMI leads to a registry "Device Parameters" key
	''' whose PortName equals m_CommPort. Errors are logged, and the result found so far is
	''' returned.
	''' </summary>
	Friend Function ConfirmCommPort() As Boolean
		Dim rslt As Boolean = False
		Dim errMsg As String

		Dim tmpStr2 As String

		Dim usbDeviceNameIndex As Integer
		Dim usbCradleRegistryKeyString As String
		Dim usbCradleSerialNumber As String
		Dim usbCradleRegistryKey As Microsoft.Win32.RegistryKey
		Dim usbCradleRegistryValueKeyNames() As String
		Dim indexUsbCradleRegistryValueKeyNames As Integer
		Dim usbCradleRegistryValueKeyValuePortName As String

		' USB デバイス番号を変換する
		usbCradleRegistryKeyString = ""
		Try
			' Both the searcher and its result collection are disposed when the loop ends or
			' throws.
			Using managementObjectSearcherSerialNo As New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice")
			Using managementObjectCollection As Management.ManagementObjectCollection = managementObjectSearcherSerialNo.Get

			For Each oReturn As Management.ManagementObject In managementObjectCollection
				' The path is upper-cased so that the search below matches regardless of case.
				tmpStr2 = CStr(oReturn("Dependent")).ToUpper

				usbDeviceNameIndex = InStr(tmpStr2, "\DUMMY2012\", CompareMethod.Binary)
				If usbDeviceNameIndex Then

					' InStr gives the position of the leading backslash. Adding the length of the
					' searched text plus one moves past the segment and the backslash after it, to
					' the start of the instance part.
					usbDeviceNameIndex += Len("\DUMMY2012\") + 1

					usbCradleRegistryKeyString = Mid(tmpStr2, usbDeviceNameIndex)
					' The last character of the path is dropped from the instance part.
					usbCradleRegistryKeyString = Mid(usbCradleRegistryKeyString, 1, Len(usbCradleRegistryKeyString) - 1)
					usbCradleRegistryKeyString = "SYSTEM\CurrentControlSet\Enum\USB\\dummy2012\\" & usbCradleRegistryKeyString & "\Device Parameters"

					usbCradleRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(usbCradleRegistryKeyString)

					If Not usbCradleRegistryKey Is Nothing Then
						usbCradleRegistryValueKeyNames = usbCradleRegistryKey.GetValueNames()
						For indexUsbCradleRegistryValueKeyNames = 0 To usbCradleRegistryValueKeyNames.GetUpperBound(0)
							If usbCradleRegistryValueKeyNames(indexUsbCradleRegistryValueKeyNames) = "PortName" Then
								usbCradleRegistryValueKeyValuePortName = CStr(usbCradleRegistryKey.GetValue(usbCradleRegistryValueKeyNames(indexUsbCradleRegistryValueKeyNames)))
								' The loop carries on after a match. rslt only ever changes from
								' False to True.
								If m_CommPort = usbCradleRegistryValueKeyValuePortName Then
									rslt = True
								End If
							End If
						Next
						usbCradleRegistryKey.Close()
					End If

				End If

				' Each WMI object is disposed as soon as its path has been read.
				oReturn.Dispose()
			Next
			End Using
			End Using

		Catch ex4 As UnauthorizedAccessException
			' A denied registry or WMI access is only logged, and the port counts as not found
			' unless a match was already made.
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
		Catch ex3 As Management.ManagementException
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex3.Message & vbNewLine & ex3.StackTrace)
			errMsg = g_ClsAppMessage.GetMessage("Message000")
			g_MainForm.WriteLogList(1, errMsg)
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
		Finally

		End Try
		' The miss is logged only in DEBUG mode and reported by the cradle's address.
		If Not rslt Then g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & CStr(m_Address) & " Not found ???")

		Return rslt
	End Function

End Class
