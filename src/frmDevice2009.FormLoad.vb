' Loads one stored device record, keyed by m_ID, into this settings form and switches the form
' between view and edit modes. The Load handler resets the tabs, then calls initTableData,
' RefreshDevice and initSensor in that order. RefreshDevice fills the header, parameter and option
' controls and sets m_IsBumpVer and chkBumpFunction; initSensor and its SensorSetup then read
' those to build and fill the four-row sensor grid. ReloadDevice repeats the same sequence for
' another ID, and ToEditMode unlocks whatever the global settings permit. Each query opens its own
' OleDbCon and disconnects it in a Finally block.
Imports DockingE2.General
Imports System.Data.OleDb

Partial Public Class frmDevice2009
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Exposes m_ID, the record key that every query in this form filters on and that ReloadDevice
	''' replaces.
	''' </summary>
	Public ReadOnly Property Id() As Integer
		Get
			Return m_ID
		End Get
	End Property


	''' <summary>
	''' フォームロード
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim fSize As Size
		' Stays False for the whole load and becomes True only at the end, so code that reads it
		' can tell a load is still running.
		m_DoneFormLoad = False
		Cursor.Current = Cursors.WaitCursor

		' Takes the form's size at load time as its minimum, so the user can enlarge the window
		' but never shrink it below its starting size.
		fSize.Width = Width
		fSize.Height = Height
		MinimumSize = fSize
		Font = g_Setting.Font

		btnViewLogs.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\" & "MainLog.gif"))


		' Clearing and re-adding leaves exactly these two pages, parameters first and sensors
		' second, whatever pages the form held before.
		tabInstrument.TabPages.Clear()

		tabInstrument.TabPages.Add(tpgParameterSetting)
		tabInstrument.TabPages.Add(tpgSensorSetting)

		'データ初期化(テーブルレイアウト)
		initTableData()

		'データ挿入
		RefreshDevice()

		'データ初期化
		initSensor()

		' Column 13 must be set again here: SensorSetup ran before RefreshDevice's value for
		' chkBumpFunction was final, and the grid's bump-date column has to follow it. Skipped
		' when initSensor failed before SensorSetup added the columns.
		If dgvSensor.Columns.Count > 13 Then dgvSensor.Columns(13).Visible = chkBumpFunction.Checked
		' Skipped when initSensor added no rows; the Item call throws on an empty grid.
		If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor(1, 0)

		' The icon file and the button image both come from the bmp folder under the startup path,
		' so a missing file there makes Load throw.
		Icon = New Icon(Application.StartupPath & "\bmp\" & "GX2009.ico")
		' The window caption is the serial number that RefreshDevice has just written into the
		' header.
		Text = txtHeaderSerialNo.Text

		Cursor.Current = Cursors.Default

		m_DoneFormLoad = True
	End Sub

	''' <summary>
	''' フォーム終了
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub frmDevice_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
	 Handles Me.Closing
		Dim cls As BaseDevice
		' With neither flag set, the form closes without a prompt, and polling is not re-enabled
		' here.
		If m_IsModify = True Or m_IsModifyComment = True Then
			Dim msg As String = g_ClsAppMessage.GetMessage("Message056")
			Dim dlgResult As DialogResult = MessageBox.Show(msg, Application.ProductName, _
				MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
			' Cancel keeps the form open. OK lets it close, discards the edits and turns polling
			' back on for the cradle that holds the device with this serial number, if one is
			' found.
			If dlgResult = Windows.Forms.DialogResult.Cancel Then
				e.Cancel = True
			Else
				cls = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
				If cls IsNot Nothing Then
					cls.Cradle.EnablePolling = True
				End If

			End If
		End If
	End Sub

	''' <summary>
	''' テーブルデータ初期化
	''' </summary>
	Private Sub initTableData()
		' Reads USER and STATION for the current ID. Any failure is logged and reported with
		' Message000 rather than rethrown. That includes having no row for m_ID, where Read
		' returns False and GetValue then throws.
		Dim OleDbReader As OleDb.OleDbDataReader
		Dim connect As OleDbCon = Nothing
		Try
			connect = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

			' Builds the query by string concatenation, with m_ID appended as a number.
			Dim strSql As String = "SELECT "
			strSql &= "[USER],"
			strSql &= "STATION"
			strSql &= " FROM TABLE_DATA2012"
			strSql &= " WHERE "
			strSql = strSql & " ID = " & m_ID
			OleDbReader = connect.SelectSql(strSql)
			OleDbReader.Read()

			Dim user As String = CType(OleDbReader.GetValue(0), String)
			Dim station As String = CType(OleDbReader.GetValue(1), String)
			OleDbReader.Close()

		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)

			Dim strError As String = g_ClsAppMessage.GetMessage("Message000")
			MessageBox.Show(strError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If connect IsNot Nothing Then
				connect.Disconnect()
				connect = Nothing
			End If
		End Try

	End Sub

	''' <summary>
	''' センサー欄初期化
	''' </summary>
	Private Sub initSensor()
		Dim OleDbReader As OleDb.OleDbDataReader
		Dim connect As OleDbCon = Nothing
		' The PORT table holds four sensor slots, each with the same 13 numbered fields.
		Dim nMaxColNum As Integer = 4

		Try
			connect = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

			Dim strSql As String = "SELECT "
			' Field order per slot is GASNAME, FULL_SCALE, POINT, DIGIT, UNIT, WARNING, ALARM,
			' STEL, TWA, AUTO_CAL, CAL_DATE, SENSOR_TYPE, BUMP_DATE. The last field of slot 4 gets
			' no trailing comma, so FROM follows cleanly.
			For i As Integer = 1 To nMaxColNum
				strSql &= "GASNAME" & i & ","
				strSql &= "FULL_SCALE" & i & ","
				strSql &= "POINT" & i & ","
				strSql &= "DIGIT" & i & ","
				strSql &= "UNIT" & i & ","
				strSql &= "WARNING" & i & ","
				strSql &= "ALARM" & i & ","
				strSql &= "STEL" & i & ","
				strSql &= "TWA" & i & ","
				strSql &= "AUTO_CAL" & i & ","
				strSql &= "CAL_DATE" & i & ","
				strSql &= "SENSOR_TYPE" & i & ","
				strSql = strSql & "BUMP_DATE" & i & IIf(i = nMaxColNum, "", ",")
			Next i
			strSql &= " FROM PORT"
			strSql = strSql & "  WHERE ID = " & m_ID
			OleDbReader = connect.SelectSql(strSql)
			OleDbReader.Read()

			' Must run before the data array is sized, because the array length comes from the 14
			' columns that SensorSetup creates.
			SensorSetup()

			' Slot i starts at reader index i*13. For example, slot 2 (i = 1) has GASNAME2 at 13,
			' POINT2 at 15, UNIT2 at 17, WARNING2 at 18 and BUMP_DATE2 at 25.
			Dim NUM_COLS As Integer = 13
			' 各フィールドの値を文字列に格納する
			Dim data(dgvSensor.Columns.Count - 1) As String

			For i As Integer = 0 To nMaxColNum - 1
				' A gas name of "---" marks an empty slot. Its caption becomes "---(---)" and the
				' full-scale formatting is skipped.
				If OleDbReader.GetValue(i * NUM_COLS) = "---" Then
					data(0) = "---(---)"
				Else
					' Caption is the gas name followed by the full scale formatted with the slot's
					' POINT value (offset 2) plus the unit text for the UNIT code (offset 4), all
					' in parentheses.
					data(0) = OleDbReader.GetValue(i * NUM_COLS) & "(" _
						   & g_ClsOther.GasValueAtFormat( _
							CSng(OleDbReader.GetValue(i * NUM_COLS + 1)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), _
							enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & g_ClsOther.CodeUnitStr( _
							CInt(OleDbReader.GetValue(i * NUM_COLS + 4))) & ")"
				End If


				' Columns 1 to 4 hold WARNING, ALARM, STEL and TWA (offsets 5 to 8). Each is
				' formatted with the same POINT value as the caption, so all of a slot's readings
				' show the same decimals.
				data(1) = g_ClsOther.GasValueAtFormat _
						(CSng(OleDbReader.GetValue(i * NUM_COLS + 5)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

				data(2) = g_ClsOther.GasValueAtFormat _
						(CSng(OleDbReader.GetValue(i * NUM_COLS + 6)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

				data(3) = g_ClsOther.GasValueAtFormat _
						(CSng(OleDbReader.GetValue(i * NUM_COLS + 7)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

				data(4) = g_ClsOther.GasValueAtFormat _
						(CSng(OleDbReader.GetValue(i * NUM_COLS + 8)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

				' For an empty slot, the AUTO_CAL and calibration-date cells get the NODATA text
				' instead of database values.
				If OleDbReader.GetValue(i * NUM_COLS) = "---" Then
					data(5) = g_ClsOther.GasValueAtFormat _
							(enumGasEventNODATA, CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
					data(6) = g_ClsOther.GasValueAtFormat _
							(enumGasEventNODATA, CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				Else
					data(5) = g_ClsOther.GasValueAtFormat _
							(CSng(OleDbReader.GetValue(i * NUM_COLS + 9)), CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
					data(6) = Format(OleDbReader.GetValue(i * NUM_COLS + 10), "G")
				End If

				' Columns 7 to 12 keep the raw stored values. SensorSetup hides them, but they
				' stay in the row for other code to read.
				data(7) = OleDbReader.GetValue(i * NUM_COLS + 1)
				data(8) = OleDbReader.GetValue(i * NUM_COLS + 2)
				data(9) = OleDbReader.GetValue(i * NUM_COLS + 3)
				data(10) = OleDbReader.GetValue(i * NUM_COLS + 4)
				data(11) = OleDbReader.GetValue(i * NUM_COLS + 11)
				data(12) = OleDbReader.GetValue(i * NUM_COLS + 0)

				' The bump-test date is shown only for an occupied slot on a device whose
				' RefreshDevice found bump support. Otherwise the cell gets the NODATA text.
				If Not (OleDbReader.GetValue(i * NUM_COLS) = "---") AndAlso m_IsBumpVer = True Then
					data(13) = Format(OleDbReader.GetValue(i * NUM_COLS + 12), "G")
				Else
					data(13) = g_ClsOther.GasValueAtFormat _
							(enumGasEventNODATA, CInt(OleDbReader.GetValue(i * NUM_COLS + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
				End If

				' Rows added before an exception stay in the grid, because the Catch block neither
				' clears nor rethrows.
				dgvSensor.Rows.Add(data) ' 例外発生の可能性大

			Next i

			OleDbReader.Close()

			cmbSensor.Visible = False

			'黒にする。
			For i As Integer = 0 To dgvSensor.Rows.Count - 1
				' These cells take the header colour and are locked. The grid is also ReadOnly
				' from SensorSetup, so ToEditMode can lift the grid-wide lock while these cells
				' stay locked.
				dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

				'Last caliburation date
				dgvSensor.Rows(i).Cells(6).ReadOnly = True
				dgvSensor.Rows(i).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
				' Row indexes 2 and 3, the third and fourth slots, keep STEL and TWA editable. The
				' other rows lock both cells.
				If (i <> 2 And i <> 3) Then
					'STEL
					dgvSensor.Rows(i).Cells(3).ReadOnly = True
					dgvSensor.Rows(i).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

					'Twa
					dgvSensor.Rows(i).Cells(4).ReadOnly = True
					dgvSensor.Rows(i).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
				End If
				'Bumptest colum
				dgvSensor.Rows(i).Cells(13).ReadOnly = True
				dgvSensor.Rows(i).Cells(13).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
			Next i

		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)

			Dim strError As String = g_ClsAppMessage.GetMessage("Message000")
			MessageBox.Show(strError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If connect IsNot Nothing Then
				connect.Disconnect()
				connect = Nothing
			End If
		End Try

	End Sub

	Private Sub SensorSetup()
		Dim i As Integer
		With dgvSensor
			' Configures the grid for a fixed four-row layout: users cannot add, delete or resize.
			' ReadOnly starts True and is cleared only by ToEditMode.
			.AllowUserToResizeRows = False
			.AllowUserToResizeColumns = False
			.AllowUserToAddRows = False
			.AllowUserToDeleteRows = False

			.ColumnHeadersVisible = True
			.RowHeadersVisible = False
			.ReadOnly = True
			' AllCells sizing widens each column to fit both its header and the longest value in
			' it.
			.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
			.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
			.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

			'Sensorの数
			.ColumnCount = 14

			.Columns(0).Name = "SensorFullName"
			.Columns(0).HeaderText = "Sensor"
			.Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
			.Columns(0).ReadOnly = True

			' Set Warning
			.Columns(1).Name = "Warning"

			' Set Alarm
			.Columns(2).Name = "Alarm"

			' Set Stel
			.Columns(3).Name = "STEL"

			' Set Twa
			.Columns(4).Name = "TWA"

			' Set AUTO_CAL
			.Columns(5).Name = "AUTO_CAL"
			.Columns(5).HeaderText = "Auto Cal."

			' Set last calibration
			.Columns(6).Name = "CAL_DATE"
			.Columns(6).HeaderText = "Last Calibration"

			' Set FULL_SCALE
			.Columns(7).Name = "FULL_SCALE"

			' Set Point
			.Columns(8).Name = "POINT"

			' Set Digit
			.Columns(9).Name = "DIGIT"

			' Set Unit
			.Columns(10).Name = "UNIT"

			' Set SENSOR_TYPE
			.Columns(11).Name = "SENSOR_TYPE"


			' Set GASNAME
			.Columns(12).Name = "GASNAME"

			' Set BUMP_DATE
			.Columns(13).Name = "BUMP_DATE"
			.Columns(13).HeaderText = "Last Bump test"


			' 最終列までカラム非表示
			For i = 7 To (.Columns.Count - 2)
				.Columns(i).Visible = False
			Next i

			If chkBumpFunction.Checked = False Then
				.Columns(13).Visible = False
			End If
			'ソートモードをプログラム的変更に設定
			For i = 0 To .ColumnCount - 1
				.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
			Next i
		End With
	End Sub

	Private Sub RefreshDevice()
		Dim OleDbReader As OleDb.OleDbDataReader
		Dim connect As OleDbCon = Nothing
		Dim strSql, oldSerialNo, oldSNO As String

		Try
			connect = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

			strSql = "SELECT "
			' Reader indexes follow this list: 0 is the literal model name, 1 is SERIALNO, 2 is
			' CRADLE_SERIALNO, 21 is LOAD_DATE, 38 is the second DESTINATION, 45 to 52 run from
			' BUMP_FUNC to BUMP_FAIL_CAL, and 53 is BOARD_TYPE. Some fields appear twice, so later
			' indexes count every duplicate.
			strSql &= " 'GX-2009', SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
			strSql &= " DATE_TIME, HC_MODE, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
			strSql &= " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, ALARM_SILENCE,"
			strSql &= " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, 0, ROMNO,"
			strSql &= " [SUM], LOAD_DATE, [NOTE], DEMAND_ZERO, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, OXY_ALARM_TYPE,"
			strSql &= " DESTINATION, AUTO_ZERO, PEAK_BAR_DISP, PASSWORD_ONOFF, [PASSWORD],"
			strSql &= " BACKLIGHT_TIME, LEAK_BUZZER, DATA_LOG_CLEAR, CONFIRMATION_BEEP, PPM_AUTO, DESTINATION,"
			strSql &= " LBMODE, BARHOLE_TIME, BATTERY, HC_MODE, ALARM_FUNC, STEL_TWA_FUNC,"
			strSql &= " BUMP_FUNC, BUMP_LIMIT, BUMP_REMINDER, BUMP_PAST_DUE_ACT, BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME, BUMP_FAIL_CAL,"
			strSql &= " BOARD_TYPE "
			strSql &= " FROM IDS,"
			strSql &= " SETUP2012,"
			strSql &= " FACTORY2012,"
			strSql &= " OTHER2012"
			strSql &= "  WHERE "
			strSql = strSql & "      IDS.ID = " & m_ID
			strSql &= "  AND IDS.ID = SETUP2012.ID"
			strSql &= "  AND IDS.ID = FACTORY2012.ID"
			strSql &= "  AND IDS.ID = OTHER2012.ID"


			OleDbReader = connect.SelectSql(strSql)
			' Unlike the other loaders, this method has no Catch. A missing row or bad value
			' throws to the caller after the Finally block disconnects.
			OleDbReader.Read()

			txtHeaderModel.Text = CType(OleDbReader.GetValue(0), String)
			txtHeaderSerialNo.Text = CType(OleDbReader.GetValue(1), String)
			txtHeaderStationID.Text = CType(OleDbReader.GetValue(3), String)
			txtHeaderUserID.Text = CType(OleDbReader.GetValue(4), String)
			txtHeaderDateTime.Text = Format(OleDbReader.GetValue(5), "G")
			txtHeaderLoadDate.Text = Format(OleDbReader.GetValue(21), "G")
			txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(2))

			' Device Param
			txtSerialNo.Text = CType(OleDbReader.GetValue(1), String)
			txtStationID.Text = CType(OleDbReader.GetValue(3), String)
			txtUserID.Text = CType(OleDbReader.GetValue(4), String)
			' Maximum is raised before Value is assigned. A stored CAL_LIMIT above the control's
			' maximum would make NumericUpDown throw ArgumentOutOfRangeException.
			nudCalInterval.Maximum = 365
			nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(8))
			nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(9))

			' Management Code
			txtRomNo.Text = CType(OleDbReader.GetValue(19), String)
			txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(20))
			txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(22))
			txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(24))
			txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(25))
			txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(26))


			chkAlarmLatching.Checked = CType(OleDbReader.GetValue(7), Boolean)

			' CAL_PAST_DUE_ACT maps 0, 1 and 2 to Enable, Disable and None. Any other value falls
			' back to Enable.
			Select Case CType(OleDbReader.GetValue(12), Integer)
				Case 0 : rdoCalLimitTypeEnable.Checked = True
				Case 1 : rdoCalLimitTypeDisable.Checked = True
				Case 2 : rdoCalLimitTypeNone.Checked = True
				Case Else : rdoCalLimitTypeEnable.Checked = True
			End Select

			' OXY_ALARM_TYPE other than 0 or 1 leaves both buttons as they were.
			Select Case OleDbReader.GetValue(27)
				Case 0 : rdoL_H.Checked = True
				Case 1 : rdoL_LL.Checked = True
			End Select

			chkCalLimitDisp.Checked = CType(OleDbReader.GetValue(11), Boolean)
			chkLogOverwirte.Checked = CType(OleDbReader.GetValue(16), Boolean)
			chkAutoZero.Checked = CType(OleDbReader.GetValue(29), Boolean)
			chkEnablePasswd.Checked = CType(OleDbReader.GetValue(31), Boolean)
			' A null stored password shows as "0000".
			If OleDbReader.GetValue(32) Is System.DBNull.Value Then
				txtUserPasswd.Text = "0000"
			Else
				txtUserPasswd.Text = CType(OleDbReader.GetValue(32), String)
			End If
			chkDemanZero.Checked = CType(OleDbReader.GetValue(23), Boolean)

			cmbDestination.Items.Clear()
			cmbDestination.Items.Add("Domestic")
			cmbDestination.Items.Add("Foreign")
			' The second DESTINATION column selects Domestic for 0 and Foreign for 1. Any other
			' value makes SelectedIndex throw.
			cmbDestination.SelectedIndex = CType(OleDbReader.GetValue(38), Integer)
			' Option 2の表示可否
			If OleDbReader.GetValue(46) = -1 Then
				m_IsBumpVer = False
				tabOption.TabPages.Clear()
				tabOption.TabPages.Add(TabPage1)
			Else
				tabOption.TabPages.Clear()
				tabOption.TabPages.Add(TabPage1)
				tabOption.TabPages.Add(TabPage2)
				m_IsBumpVer = True

				' Set Bump test to One time, Manual, Calibration
				chkBumpFunction.Checked = IIf(OleDbReader.GetValue(45) <> 0, True, False)
				nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(46))
				chkBumpRemainder.Checked = IIf(OleDbReader.GetValue(47) <> 0, True, False)
				' The handler is called directly because assigning Checked raises CheckedChanged
				' only when the value actually changes.
				chkBumpFunction_CheckedChanged(Nothing, Nothing)
				' BUMP_PAST_DUE_ACT uses the same 0, 1, 2 mapping as the calibration setting, with
				' Enable as the fallback.
				Select Case CType(OleDbReader.GetValue(48), Integer)
					Case 0 : rdoBumpLimitTypeEnable.Checked = True
					Case 1 : rdoBumpLimitTypeDisable.Checked = True
					Case 2 : rdoBumpLimitTypeNone.Checked = True
					Case Else : rdoBumpLimitTypeEnable.Checked = True
				End Select

				nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(49))
				nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(50))
				nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(OleDbReader.GetValue(51))
				chkCalAfterBump.Checked = IIf(OleDbReader.GetValue(52) <> 0, True, False)
			End If
			OleDbReader.Close()

			oldSerialNo = ""
			oldSNO = ""

			' Finds every record with the same serial number, newest LOAD_DATE first. Only the
			' first row is read, and its non-null NOTE and OPERATOR override the values shown from
			' the current record.
			strSql = "SELECT ID, [NOTE], OPERATOR"
			strSql &= " FROM IDS "
			strSql = strSql & " WHERE SERIALNO = " & connect.Val2SqlStr(txtHeaderSerialNo.Text)
			strSql &= " ORDER BY LOAD_DATE DESC "

			OleDbReader = connect.SelectSql(strSql)

			If OleDbReader.Read = True Then
				If OleDbReader.GetValue(1) IsNot DBNull.Value Then
					txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(1))
				End If
				If OleDbReader.GetValue(2) IsNot DBNull.Value Then
					txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(OleDbReader.GetValue(2))
				End If
			End If
			OleDbReader.Close()
			' メモの現在値保存
			m_OrgMemo = txtMemo.Text

			txtSerialNo.MaxLength = 20

			OleDbReader.Close()

		Finally
			If connect Is Nothing = False Then
				connect.Disconnect()
			End If

		End Try

		' Both flags are cleared only after a successful fill, so a freshly loaded record counts
		' as unmodified and the close prompt does not appear.
		m_IsModify = False
		m_IsModifyComment = False

	End Sub
	''' <summary>
	''' 装置データ再描画
	''' </summary>
	''' <param name="id"></param>
	''' <remarks></remarks>
	Public Sub ReloadDevice(ByVal id As Integer)
		' IDの注意
		m_ID = id
		' RefreshDevice runs first so m_IsBumpVer and chkBumpFunction match the new record before
		' the grid is rebuilt.
		RefreshDevice()
		' initSensor appends rows, and SensorSetup only resets columns, so the old record's rows
		' must be cleared first.
		dgvSensor.Rows.Clear()
		initSensor()
		If dgvSensor.Columns.Count > 13 Then dgvSensor.Columns(13).Visible = chkBumpFunction.Checked
		If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor(1, 0)
		' initSensor locks the grid again, so the edit mode set before the reload is restored.
		If btnOK.Enabled Then ToEditMode()
	End Sub

	''' <summary>
	''' 設定画面を編集モードにする
	''' </summary>
	''' <remarks></remarks>
	Public Sub ToEditMode()
		Dim cls As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

		' Each area unlocks only when its own permission in g_Setting is True. Areas without
		' permission keep their view-mode state.
		If g_Setting.CanDeviceParameterSetting = True Then
			pnlParameterSetting1.Enabled = True
			pnlParameterSetting2.Enabled = True
			pnlOption1.Enabled = True
			pnlOption2.Enabled = True
			pnlOption2.Enabled = True
			txtMemo.ReadOnly = False
		End If

		If g_Setting.CanDeviceSensorSetting = True Then
			dgvSensor.ReadOnly = False

		End If

		' センサーの選択(GADの場合のみ可能)
		If g_Setting.CanDeviceSensorChoice = True Then

			For nRowCnt As Integer = 0 To dgvSensor.Rows.Count - 1
				' Gives the sensor-name cells the normal row colour and makes them editable,
				' undoing the header-coloured lock that initSensor applied.
				dgvSensor.Rows(nRowCnt).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
				dgvSensor.Rows(nRowCnt).Cells(0).ReadOnly = False
			Next
		End If

		' 管理コードの表示
		If g_Setting.VisibleManagementCode = True Then
			pnlROM.Visible = True
		End If

		' The enabled OK button marks edit mode, which ReloadDevice checks to restore this mode
		' after reloading.
		btnOK.Enabled = True
	End Sub


End Class
