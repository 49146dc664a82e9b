' Builds the device detail form when it loads. The form's load-time size becomes its minimum, the
' tab pages are rebuilt in a fixed order (two of them only when m_sensConf is True), and then a
' fixed sequence of init routines fills the pages and grids from the database. initTableData and
' initSensor each open their own OleDbCon, read rows keyed by m_ID, and always disconnect in
' Finally; on an error they log it and show Message000, so the form can end up partly filled.
' While load runs, m_DoneFormLoad is False. On closing with unsaved edits, the user must confirm,
' and polling is re-enabled on the matching device's cradle.
#Region " Imports "

Imports DockingE2.General
Imports DockingE2.Tools

#End Region

Partial Public Class frmDevice
	Inherits System.Windows.Forms.Form

#Region " Class Member Declarations "

#End Region

#Region " Properties "

	''' <summary>
	''' Returns m_ID, the key that every query in this file puts in its WHERE clause.
	''' </summary>
	Public ReadOnly Property Id() As Integer
		Get
			Return m_ID
		End Get
	End Property


#End Region

#Region " Form Events "

	Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Set back to True only at the end of Load, so it stays False if any step throws out of
		' Load.
		m_DoneFormLoad = False
		Cursor.Current = Cursors.WaitCursor

		'minimum size
		Dim sz As New Size
		' The size the form has when Load runs becomes its minimum, so the user can enlarge the
		' window but never shrink it below that layout.
		sz.Width = Me.Width
		sz.Height = Me.Height
		Me.MinimumSize = sz

		Me.Font = g_Setting.Font

		Me.btnViewLogs.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\MainLog.gif"))

		'add tabpage
		tabInstrument.TabPages.Clear()
		' Clearing and re-adding the pages fixes their order, and it keeps the channel-gas and
		' gas-name pages out unless m_sensConf is True.
		tabInstrument.TabPages.Add(tpgParameterSetting)
		tabInstrument.TabPages.Add(tpgSensorSetting)
		tabInstrument.TabPages.Add(tpgStationUser)
		tabInstrument.TabPages.Add(tpgConversionTable)
		tabInstrument.TabPages.Add(tpgPIDSensor)
		If m_sensConf Then
			tabInstrument.TabPages.Add(tpgChannelGas)
			tabInstrument.TabPages.Add(tpgGasName)
		End If

		TabDetailParam.TabPages.Clear()
		TabDetailParam.TabPages.Add(tpgSetup)
		TabDetailParam.TabPages.Add(tpgFactory)
		TabDetailParam.TabPages.Add(tpgOther)

		' The init calls run in this order, and the chkME check below reads the grid that
		' initSensor fills.
		initTableData()
		RefreshDevice()

		'Sensor Grid
		initSensor()
		' The chkME box stays enabled only when initSensor added row 0 and the first channel's
		' gas is "HEX".
		If dgvSensor.Rows.Count = 0 OrElse dgvSensor.Rows(0).Cells("GASNAME").Value <> "HEX" Then chkME.Enabled = False

		initChannelGas()
		initGasName()

		initDetails()

		'show icon
		If txtHeaderModel.Text = "EAGLE2" Then
			' The model icon is loaded only for EAGLE2; every other model keeps the form's
			' existing icon.
			Me.Icon = New Icon(Application.StartupPath & "\bmp\EAGLE2.ico")
		End If
		' The window title is the serial number shown in the header, and the close handler uses
		' the same text to find the device.
		Me.Text = txtHeaderSerialNo.Text

		Cursor.Current = Cursors.Default
		m_DoneFormLoad = True
	End Sub

	Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

		' Either flag triggers the prompt: Cancel keeps the form open, and OK lets the close go
		' ahead.
		If m_IsModify Or m_IsModifyComment Then
			Dim msg As String = g_ClsAppMessage.GetMessage("Message056")
			Dim result As DialogResult = MessageBox.Show( _
			msg, _
			Application.ProductName, _
			MessageBoxButtons.OKCancel, _
			MessageBoxIcon.Question)

			If result = Windows.Forms.DialogResult.Cancel Then
				e.Cancel = True
			Else
				'enable polling
				Dim d As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
				If Not d Is Nothing Then
					d.Cradle.EnablePolling = True
				End If
			End If
		End If

	End Sub

#End Region

#Region " Init Table_Data "

	''' <summary>
	''' Reads the single TABLE_DATA row for m_ID and passes its values to initStationUser,
	''' initConversion and initPID; note that initPID takes the high range before the low range.
	''' </summary>
	Private Sub initTableData()

		Dim dr As OleDb.OleDbDataReader = Nothing
		Dim obj As General.OleDbCon = Nothing

		Try
			obj = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)
			Dim mstrSQL As String
			mstrSQL = "SELECT "
			mstrSQL &= "[USER],"
			mstrSQL &= "STATION,"
			mstrSQL &= "CONVERSION_COUNT,"
			mstrSQL &= "CAT_CONVERSION,"
			mstrSQL &= "PID_LOW_RANGE,"
			mstrSQL &= "PID_HIGH_RANGE"
			mstrSQL &= " FROM TABLE_DATA"
			mstrSQL &= " WHERE "
			mstrSQL &= " ID = " & Me.m_ID
			dr = obj.SelectSql(mstrSQL)

			' The result of Read is not checked; if no row matches, the GetValue calls below
			' throw, and the Catch shows Message000.
			dr.Read()

			Dim userTsv As String = CStr(dr.GetValue(0))
			Dim stationTsv As String = CStr(dr.GetValue(1))
			' A DBNull in any of these columns makes the conversion throw, which skips all three
			' setup calls.
			Dim CONVERSION_COUNT As Integer = CInt(dr.GetValue(2))
			Dim CAT_CONVERSION As String = CStr(dr.GetValue(3))
			Dim PID_LOW_RANGE As String = CStr(dr.GetValue(4))
			Dim PID_HIGH_RANGE As String = CStr(dr.GetValue(5))

			' The reader is closed before the setup helpers run, so they work from the extracted
			' values only.
			dr.Close()

			'station user setup
			Me.initStationUser(stationTsv, userTsv)

			'conversion table setup
			Me.initConversion(CAT_CONVERSION, CONVERSION_COUNT)

			'PID low range, PID high range
			Me.initPID(PID_HIGH_RANGE, PID_LOW_RANGE)
		Catch ex As Exception
			g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
			Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
			MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			' Exit Sub still runs the Finally block, so the connection is disconnected on error as
			' well.
			Exit Sub
		Finally
			If Not obj Is Nothing Then
				obj.Disconnect()
				obj = Nothing
			End If
		End Try

	End Sub

#End Region

#Region " initDetails "

	''' <summary>
	''' Adds a three-cell row to dgvSetup, dgvFactory or dgvOther: a label, a display value, and the
	''' raw option list.
	''' </summary>
	Private Sub setRow(ByVal dgv As DataGridView, ByVal RowNo As Integer, ByVal Dat As Object, ByVal comb As String)
		Dim Str(2) As String
		Dim WhichTab As String = ""
		Try
			If dgv Is dgvSetup Then
				WhichTab = "Setup"
			ElseIf dgv Is dgvFactory Then
				WhichTab = "Factory"
			ElseIf dgv Is dgvOther Then
				WhichTab = "Other"
			End If
			' The label comes from a message key made of the grid's name and the row number padded
			' to two digits; for example, dgvFactory with row 3 gives key "Factory03". Any other
			' grid gives a key with no prefix, such as "03".
			Str(0) = g_ClsAppMessage.GetMessage(WhichTab & CStr(RowNo).PadLeft(2, "0"c))
			If comb = "" Then
				Str(1) = CStr(Dat)
			Else
				Dim combs() As String = Split(comb, "|")
				' Dat is used as an index into the "|"-separated options; for example, comb
				' "Off|On" with Dat 1 shows "On". An index out of range throws, and the exception
				' is logged, so the row is not added.
				Str(1) = combs(CInt(Dat))
			End If
			' The third cell keeps the full option string so the choices can be rebuilt from the
			' row.
			Str(2) = comb

			dgv.Rows.Add(Str)
		Catch ex As Exception
			g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
		End Try
	End Sub

#End Region

#Region " Init Sensor "

	''' <summary>
	''' Fills dgvSensor with seven channel rows (0–6) read from PORT, then two derived rows (7 =
	''' ppm, 8 = vol%) from CAT_ALARM joined to GASNAME, and an optional oxygen row 9. Afterwards it
	''' locks and shades the cells that must not be edited.
	''' </summary>
	Private Sub initSensor()

		Dim dr As OleDb.OleDbDataReader = Nothing
		Dim obj As General.OleDbCon = Nothing

		Try
			obj = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

			Dim mstrSQL As String
			mstrSQL = "SELECT "
			' Thirteen fields per channel for seven channels give 91 columns in a fixed order, so
			' channel i's field k sits at index i*13 + k.
			For i As Integer = 1 To 7
				mstrSQL &= "GASNAME" & CStr(i) & ","
				mstrSQL &= "FULL_SCALE" & CStr(i) & ","
				mstrSQL &= "POINT" & CStr(i) & ","
				mstrSQL &= "DIGIT" & CStr(i) & ","
				mstrSQL &= "UNIT" & CStr(i) & ","
				mstrSQL &= "WARNING" & CStr(i) & ","
				mstrSQL &= "ALARM" & CStr(i) & ","
				mstrSQL &= "STEL" & CStr(i) & ","
				mstrSQL &= "TWA" & CStr(i) & ","
				mstrSQL &= "AUTO_CAL" & CStr(i) & ","
				mstrSQL &= "CAL_DATE" & CStr(i) & ","
				mstrSQL &= "SENSOR_TYPE" & CStr(i) & ","
				' The seventh channel's last field gets no trailing comma, so the list ends
				' cleanly before FROM.
				mstrSQL &= "CHANNEL_MAP" & CStr(i) & IIf(i = 7, "", ",")
			Next i
			mstrSQL &= " FROM PORT"
			mstrSQL &= "  WHERE ID = " & Me.m_ID
			dr = obj.SelectSql(mstrSQL)
			dr.Read()

			' Must equal the number of fields per channel in the SELECT above; offset 2 (POINT) is
			' the decimal count passed to the formatter.
			Dim ColPerChl As Integer = 13

			'SensorSetup
			SensorSetup()

			' The array size follows the column count that SensorSetup just set (13), so the array
			' matches the grid's columns one to one.
			Dim Str(dgvSensor.Columns.Count - 1) As String

			For i As Integer = 0 To 6
				' A gas name of "---" marks an unused channel; its label becomes "---(---)", which
				' the locking loop below matches.
				If dr.GetValue(i * ColPerChl) = "---" Then
					Str(0) = "---(---)"
				Else
					' For a used channel, the label is the gas name followed by the full scale and
					' unit text in parentheses, with the full scale formatted to POINT decimals.
					Str(0) = dr.GetValue(i * ColPerChl) & "(" & _
					g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 1)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & _
					g_ClsOther.CodeUnitStr(CInt(dr.GetValue(i * ColPerChl + 4))) & ")"
				End If
				Str(1) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 5)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(2) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 6)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(3) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 7)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(4) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 8)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

				If dr.GetValue(i * ColPerChl) = "---" Then
					' Unused channels show the no-data marker for auto-cal and calibration date
					' instead of reading those fields.
					Str(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
					Str(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Else
					Str(5) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(i * ColPerChl + 9)), CInt(dr.GetValue(i * ColPerChl + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
					Str(6) = Format(dr.GetValue(i * ColPerChl + 10), "G")
				End If

				' Columns 7–12 are hidden and keep the raw full scale, point, digit, unit code,
				' sensor type and gas name for later use.
				Str(7) = CStr(dr.GetValue(i * ColPerChl + 1))
				Str(8) = CStr(dr.GetValue(i * ColPerChl + 2))
				Str(9) = CStr(dr.GetValue(i * ColPerChl + 3))
				Str(10) = CStr(dr.GetValue(i * ColPerChl + 4))
				Str(11) = CStr(dr.GetValue(i * ColPerChl + 11))
				Str(12) = CStr(dr.GetValue(i * ColPerChl + 0))

				dgvSensor.Rows.Add(Str)
			Next i

			Dim strCatEnb As String = ""
			Dim iCatAlarm As Integer = 0

			' The second query uses only the first joined row, read from CAT_RATIO, the ppm and
			' vol% thresholds, and the OXY_INERT flag with its two values.
			mstrSQL = "SELECT "
			mstrSQL &= "GASNAME.CAT_RATIO,"
			mstrSQL &= "PPM_WARNING,"
			mstrSQL &= "PPM_ALARM,"
			mstrSQL &= "VOL_WARNING,"
			mstrSQL &= "VOL_ALARM,"
			mstrSQL &= "OXY_INERT,"
			mstrSQL &= "OXY_INERT_1,"
			mstrSQL &= "OXY_INERT_2"
			mstrSQL &= " FROM CAT_ALARM, GASNAME"
			mstrSQL &= " WHERE CAT_ALARM.ID = " & Me.m_ID
			mstrSQL &= " AND CAT_ALARM.ID=GASNAME.ID"

			' The PORT reader must be closed before the same connection runs the next query.
			dr.Close()
			dr = obj.SelectSql(mstrSQL)
			dr.Read()

			'setting COM
			Str(0) = dgvSensor.Item("GASNAME", 0).Value & "(" & _
			g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(0)), 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & _
			"ppm)"
			Str(1) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(1)), 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(2) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(2)), 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(3) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(4) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(7) = CStr(dr.GetValue(0))
			Str(8) = CStr(0)
			Dim sngStep As Single
			' The step is 250 when CAT_RATIO is 25000 or more, and 100 otherwise.
			If dr.GetValue(0) >= 25000 Then
				sngStep = 250.0F
			Else
				sngStep = 100.0F
			End If
			Str(9) = CStr(sngStep)
			Str(10) = CStr(g_ClsOther.StrUnitCode("ppm"))
			' A sensor type of -1 marks rows that are derived from other rows and not read from a
			' channel.
			Str(11) = CStr(-1)
			Str(12) = CStr(dgvSensor.Item("GASNAME", 0).Value)
			dgvSensor.Rows.Add(Str)

			'setting VOL
			Str(0) = dgvSensor.Item("GASNAME", 0).Value & "(" & _
			g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(0) / 1000000 * 100), 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & _
			"vol%)"
			Str(1) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(3)), 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(2) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(4)), 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(3) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(4) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
			Str(7) = CStr(dr.GetValue(0) / 1000000 * 100)
			Str(8) = CStr(2)
			' The same 25000 threshold picks a vol% step of 0.05 or 0.01.
			If dr.GetValue(0) >= 25000 Then
				sngStep = 0.05F
			Else
				sngStep = 0.01F
			End If
			Str(9) = CStr(sngStep)
			Str(10) = CStr(g_ClsOther.StrUnitCode("vol%"))
			Str(11) = CStr(-1)
			Str(12) = dgvSensor.Item("GASNAME", 0).Value
			dgvSensor.Rows.Add(Str)

			' A null OXY_INERT counts as 0, so no oxygen row is added.
			Dim OxyInert As Integer = CInt(IIf(dr.GetValue(5) Is DBNull.Value, 0, dr.GetValue(5)))

			' The oxygen row copies its label and hidden values from grid row 1 (the second
			' channel) but takes its warning and alarm from OXY_INERT_1 and OXY_INERT_2, formatted
			' with row 1's decimals.
			If OxyInert = 1 Then 'Get OXY Parameter from OXY sensor.
				Str(0) = dgvSensor.Item("SensorFullName", 1).Value
				Str(1) = g_ClsOther.GasValueAtFormat(CSng(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(6))), CInt(dgvSensor.Item("POINT", 1).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(2) = g_ClsOther.GasValueAtFormat(CSng(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(7))), CInt(dgvSensor.Item("POINT", 1).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(3) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(4) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Str(7) = CStr(dgvSensor.Item("FULL_SCALE", 1).Value)
				Str(8) = CStr(dgvSensor.Item("POINT", 1).Value)
				Str(9) = CStr(dgvSensor.Item("DIGIT", 1).Value)
				Str(10) = CStr(dgvSensor.Item("UNIT", 1).Value)
				Str(11) = CStr(-1)
				Str(12) = CStr(dgvSensor.Item("GASNAME", 1).Value)
				dgvSensor.Rows.Add(Str)
			End If

			dr.Close()

			' Rows 7 and 8 always exist at this point because all seven channel rows come first;
			' row 9 exists only when the oxygen row was added.
			dgvSensor.Rows(7).DefaultCellStyle.ForeColor = Color.Green
			dgvSensor.Rows(8).DefaultCellStyle.ForeColor = Color.Green
			If dgvSensor.Rows.Count > 9 Then
				dgvSensor.Rows(9).DefaultCellStyle.ForeColor = Color.Green
			End If

			'Set Read Only = True
			For i As Integer = 3 To 6
				' STEL, TWA, auto-cal and date are locked on the ppm and vol% rows; the oxygen row
				' gets only the date lock from the loop below.
				dgvSensor.Rows(7).Cells(i).ReadOnly = True
				dgvSensor.Rows(7).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
				dgvSensor.Rows(8).Cells(i).ReadOnly = True
				dgvSensor.Rows(8).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
			Next

			Dim j As Integer
			' Cell-level ReadOnly flags take effect only after the grid-wide ReadOnly set in
			' SensorSetup is cleared.
			For i As Integer = 0 To dgvSensor.Rows.Count - 1

				dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
				dgvSensor.Rows(i).Cells(6).ReadOnly = True
				dgvSensor.Rows(i).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

				' Rows 0 and 1 never allow STEL or TWA edits.
				If i < 2 Then
					dgvSensor.Rows(i).Cells(3).ReadOnly = True
					dgvSensor.Rows(i).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
					dgvSensor.Rows(i).Cells(4).ReadOnly = True
					dgvSensor.Rows(i).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
				End If

				If dgvSensor.Rows(i).Cells(0).Value = "---(---)" Then
					' An unused channel has every value column from warning to auto-cal locked.
					For j = 1 To 5
						dgvSensor.Rows(i).Cells(j).ReadOnly = True
						dgvSensor.Rows(i).Cells(j).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
					Next
				End If
			Next

		Catch ex As Exception
			g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
			Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
			MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		Finally
			If Not obj Is Nothing Then
				obj.Disconnect()
				obj = Nothing
			End If
		End Try

	End Sub
	''' <summary>
	''' Configures dgvSensor's fixed 13 columns: 0–6 are shown, 7–12 are hidden raw values, and the
	''' grid is read-only overall.
	''' </summary>
	Private Sub SensorSetup()

		With Me.dgvSensor
			'set dgvSensor styles
			.AllowUserToResizeRows = False
			.AllowUserToResizeColumns = False
			.AllowUserToAddRows = False
			.AllowUserToDeleteRows = False
			.ColumnHeadersVisible = True
			.RowHeadersVisible = False
			.ReadOnly = True
			.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
			.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
			.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

			'set column header
			.ColumnCount = 13

			.Columns(0).Name = "SensorFullName"
			.Columns(0).HeaderText = "Sensor"
			.Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
			.Columns(0).ReadOnly = True
			.Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

			.Columns(1).Name = "Warning"
			.Columns(2).Name = "Alarm"
			.Columns(3).Name = "STEL"
			.Columns(4).Name = "TWA"
			.Columns(5).Name = "AUTO_CAL"
			.Columns(5).HeaderText = "Auto Cal."
			.Columns(6).Name = "CAL_DATE"
			.Columns(6).HeaderText = "Last Calibration"

			.Columns(7).Name = "FULL_SCALE"
			.Columns(8).Name = "POINT"
			.Columns(9).Name = "DIGIT"
			.Columns(10).Name = "UNIT"
			.Columns(11).Name = "SENSOR_TYPE"
			.Columns(12).Name = "GASNAME"

			'set invisible
			For i As Integer = 7 To .Columns.Count - 1
				.Columns(i).Visible = False
			Next

			'Cannot sort
			For i As Integer = 0 To .ColumnCount - 1
				.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
			Next

		End With

	End Sub

#End Region

End Class
