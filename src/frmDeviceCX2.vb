' A form that shows one stored CX-2 device record: header and parameter fields from the joined
' IDS/SETUP2012/FACTORY2012/OTHER2012 tables, and two sensor rows from PORT in a grid. On load,
' RefreshDevice fills the text boxes and option controls, then initSensor builds the grid through
' SensorSetup and adds the rows, with the row key held in m_ID. ReloadDevice repeats both reads
' for another ID, and ToEditMode unlocks controls according to the g_Setting permission flags.
' m_IsModify and m_IsModifyComment are shared state that RefreshDevice clears and the Closing
' handler checks before the form may close.
Option Strict Off
Option Explicit On

Partial Public Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exposes the row key m_ID that both database queries filter on; ReloadDevice is the only
    ''' shown code that assigns it.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Id = m_ID
        End Get
    End Property

    Private Sub frmInstrumentSummary_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' m_DoneFormLoad stays False for the whole load sequence and only becomes True on the last
        ' line, so it marks whether loading has finished.
        m_DoneFormLoad = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim MinSize As Size
        ' The size at load time becomes the minimum, so the user can enlarge the window but not
        ' shrink it below that size.
        MinSize.Width = Me.Width
        MinSize.Height = Me.Height
        Me.MinimumSize = MinSize

        Me.Font = g_Setting.Font

        Me.btnViewLogs.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & _
            "\bmp\MainLog.gif"))

        ' The tabs are removed and added back, so only these two pages show, in this order.
        tabInstrument.TabPages.Clear()
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)

        ' RefreshDevice has no Catch, so a database error here ends Load early with the cursor
        ' still set to wait; initSensor handles its own errors.
        RefreshDevice()
        initSensor()
        ' Skipped when initSensor added no rows; the Item call throws on an empty grid.
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)

        Me.Icon = New Icon(Application.StartupPath & "\bmp\CX2HX2.ico")
        ' txtHeaderSerialNo was filled by RefreshDevice above, so the caption shows the device
        ' serial number.
        Text = txtHeaderSerialNo.Text

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        m_DoneFormLoad = True
    End Sub

    Private Sub frmDevice_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Asks only when there are pending changes; with both flags False the form closes without
        ' any prompt.
        If m_IsModify Or m_IsModifyComment Then
            Dim msg As String = g_ClsAppMessage.GetMessage("Message056")
            Dim rtn As DialogResult = MessageBox.Show(msg, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If rtn = DialogResult.Cancel Then
                ' Cancel keeps the form open and the edits stay in place.
                eventArgs.Cancel = True
            Else
                ' On OK the changes are dropped, and polling is turned back on for the cradle of
                ' the connected device with this serial number; if no such device is connected,
                ' nothing more happens.
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
                If Not (dev Is Nothing) Then dev.Cradle.EnablePolling = True
            End If
        End If
    End Sub

    '---------------------------------------------------------------------------------
    '   機能      : センサ設定タブでのコントロールの初期化
    '
    '   返り値    : なし
    '---------------------------------------------------------------------------------
    Private Sub initSensor()
        Dim cn As General.OleDbCon = Nothing
        Dim rd As OleDb.OleDbDataReader
        Dim sql As String
        Dim msg As String

        ' Both the SQL builder and the row loop depend on this count; PORT is expected to hold
        ' numbered columns GASNAME1, GASNAME2, and so on.
        Const sensorCount As Integer = 2
        Try
            Dim pos As Integer
            Dim i As Integer
            cn = New General.OleDbCon(g_Setting.DataLocation _
                                    , "<DB_PASSWORD>" _
                                    , 1000 _
                                    , 10)

            sql = "SELECT "
            ' Each sensor adds 13 columns in a fixed order. The reads below find them by offset i
            ' * 13 + k: 0 GASNAME, 1 FULL_SCALE, 2 POINT, 3 DIGIT, 4 UNIT, 5 WARNING, 6 ALARM, 7
            ' STEL, 8 TWA, 9 AUTO_CAL, 10 CAL_DATE, 11 SENSOR_TYPE, 12 BUMP_DATE.
            For i = 1 To sensorCount
                sql = sql & "GASNAME" & i & ","
                sql = sql & "FULL_SCALE" & i & ","
                sql = sql & "POINT" & i & ","
                sql = sql & "DIGIT" & i & ","
                sql = sql & "UNIT" & i & ","
                sql = sql & "WARNING" & i & ","
                sql = sql & "ALARM" & i & ","
                sql = sql & "STEL" & i & ","
                sql = sql & "TWA" & i & ","
                sql = sql & "AUTO_CAL" & i & ","
                sql = sql & "CAL_DATE" & i & ","
                sql = sql & "SENSOR_TYPE" & i & ","
                ' Only the last sensor's BUMP_DATE has no trailing comma. With sensorCount = 2 the
                ' list ends "...BUMP_DATE2 FROM PORT".
                sql = sql & "BUMP_DATE" & i & IIf(i = sensorCount, "", ",")
            Next i
            sql = sql & " FROM PORT"
            sql = sql & "  WHERE ID = " & m_ID
            rd = cn.SelectSql(sql)

            ' The result of Read is not checked. If no PORT row matches, the first GetValue
            ' throws, and the Catch below logs it and shows Message000 with an empty grid.
            rd.Read()
            ' SensorSetup must run before the item array is sized, because it creates the 13
            ' columns; colCount is then 12, and VB's Dim item(12) gives 13 elements.
            SensorSetup()

            Dim colCount As Integer
            Dim itemCount As Integer
            colCount = dgvSensor.Columns.Count - 1
            Dim item(colCount) As String

            ' This must equal the number of columns each sensor adds in the SELECT. For example,
            ' the second sensor (i = 1) reads its ALARM value at 1 * 13 + 6 = 19.
            itemCount = 13
            For i = 0 To (sensorCount - 1) Step 1
                ' A GASNAME of "---" gives the fixed display text "---(---)" instead of the name
                ' with a formatted full scale and unit.
                If rd.GetValue(i * itemCount) = "---" Then
                    item(0) = "---(---)"
                Else
                    ' Produces "name(full-scale unit)". The full scale is formatted with POINT
                    ' (offset 2) as its decimal setting, the same as every other gas value in the
                    ' row.
                    item(0) = rd.GetValue(i * itemCount) & "(" _
                        & g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 1), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) _
                        & g_ClsOther.CodeUnitStr(rd.GetValue(i * itemCount + 4)) _
                        & ")"
                End If
                item(1) = g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 5), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                item(2) = g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 6), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                item(3) = g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 7), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                item(4) = g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 8), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                If rd.GetValue(i * itemCount) = "---" Then
                    ' For a "---" sensor, the Auto Cal and calibration date cells get the NODATA
                    ' formatting instead of the database values.
                    item(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    item(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    item(5) = g_ClsOther.GasValueAtFormat(rd.GetValue(i * itemCount + 9), rd.GetValue(i * itemCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    ' CAL_DATE is shown in the general date/time format.
                    item(6) = Format(rd.GetValue(i * itemCount + 10), "G")
                End If
                ' Hidden columns 7 to 12 keep the raw database values beside the formatted visible
                ' cells. BUMP_DATE (offset 12) is read but never placed in the grid.
                item(7) = rd.GetValue(i * itemCount + 1)
                item(8) = rd.GetValue(i * itemCount + 2)
                item(9) = rd.GetValue(i * itemCount + 3)
                item(10) = rd.GetValue(i * itemCount + 4)
                item(11) = rd.GetValue(i * itemCount + 11)
                item(12) = rd.GetValue(i * itemCount + 0)
                dgvSensor.Rows.Add(item)
            Next i
            rd.Close()

            ' Paints column 0 and column 6 like row headers and locks column 6 in every row. STEL
            ' and TWA (columns 3 and 4) are also locked and greyed in every row except the first.
            cmbSensor.Visible = False
            For pos = 0 To (dgvSensor.Rows.Count - 1) Step 1
                dgvSensor.Rows(pos).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                dgvSensor.Rows(pos).Cells(6).ReadOnly = True
                dgvSensor.Rows(pos).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                If pos <> 0 Then
                    dgvSensor.Rows(pos).Cells(3).ReadOnly = True
                    dgvSensor.Rows(pos).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(pos).Cells(4).ReadOnly = True
                    dgvSensor.Rows(pos).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If
            Next
            ' Returning here still runs the Finally block, so the connection is closed on both the
            ' success path and the error path.
            Exit Sub

        Catch exp As Exception
            ' The error is logged with its stack trace, and the user sees the generic Message000;
            ' no exception reaches Load.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not (cn Is Nothing) Then
                cn.Disconnect()
                cn = Nothing
            End If
        End Try

    End Sub

    Private Sub SensorSetup()
        Dim pos As Integer
        Dim dgv As DataGridView = dgvSensor
        ' Starts the grid as read-only and non-resizable; ToEditMode is what later clears
        ' ReadOnly, if permissions allow.
        With dgv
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

            ' Setting ColumnCount to 13 creates the columns that the named entries below
            ' configure. The name order matches the item indexes filled in initSensor.
            .ColumnCount = 13

            .Columns(0).Name = "SensorFullName"
            .Columns(0).HeaderText = "Sensor"
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True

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
            ' Columns 7 to 12 hold raw values used for internal lookups and are never shown.
            For pos = 7 To (.Columns.Count - 1) Step 1
                .Columns(pos).Visible = False
            Next
            ' Sorting is turned off so that row 0 is always the first sensor, which the per-row
            ' locking in initSensor relies on.
            For pos = 0 To (.ColumnCount - 1) Step 1
                .Columns(pos).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End With
    End Sub

    '---------------------------------------------------------------------------------
    '   機能      : データベースの情報を画面に表示する
    '
    '   返り値    : なし
    '---------------------------------------------------------------------------------
    Private Sub RefreshDevice()

        Dim cn As General.OleDbCon = Nothing
        Dim rd As OleDb.OleDbDataReader
        Dim sql As String
        Try
            cn = New General.OleDbCon(g_Setting.DataLocation _
                                        , "<DB_PASSWORD>" _
                                        , 1000 _
                                        , 10)

            ' Every field is read by position, so adding or moving a column in this list shifts
            ' every later index. For example, 17 is BACKLIGHT_TIME, 27 OXY_ALARM_TYPE, 38
            ' DESTINATION and 54 ALARM_PATTERN2ND. Some names, such as BACKLIGHT_TIME, appear
            ' twice, and the reads use the first one.
            sql = "SELECT "
            sql = sql & " 'CX-2', SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
            sql = sql & " DATE_TIME, HC_MODE, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
            sql = sql & " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, ALARM_SILENCE,"
            sql = sql & " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, 0, ROMNO,"
            sql = sql & " [SUM], LOAD_DATE, [NOTE], DEMAND_ZERO, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, OXY_ALARM_TYPE,"
            sql = sql & " DESTINATION, AUTO_ZERO, PEAK_BAR_DISP, PASSWORD_ONOFF, [PASSWORD],"
            sql = sql & " BACKLIGHT_TIME, LEAK_BUZZER, DATA_LOG_CLEAR, CONFIRMATION_BEEP, PPM_AUTO, DESTINATION,"
            sql = sql & " COLD_DISTRICTS, DISP_WARMUP_TIME, WARMUP_TIME, VIBRATION, ALARM_FUNC, STEL_TWA_FUNC,"
            sql = sql & " BUMP_FUNC, BUMP_LIMIT, BUMP_REMINDER, BUMP_PAST_DUE_ACT, BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME, BUMP_FAIL_CAL,"
            sql = sql & " BOARD_TYPE, ALARM_PATTERN2ND "
            sql = sql & " FROM IDS,"
            sql = sql & " SETUP2012,"
            sql = sql & " FACTORY2012,"
            sql = sql & " OTHER2012"
            sql = sql & "  WHERE "
            ' The four tables are joined on ID, so a device missing from any of them returns no
            ' row, and the unchecked Read makes the first GetValue throw to the caller.
            sql = sql & "      IDS.ID = " & m_ID
            sql = sql & "  AND IDS.ID = SETUP2012.ID"
            sql = sql & "  AND IDS.ID = FACTORY2012.ID"
            sql = sql & "  AND IDS.ID = OTHER2012.ID"
            rd = cn.SelectSql(sql)

            rd.Read()

            txtHeaderModel.Text = rd.GetValue(0)
            txtHeaderSerialNo.Text = rd.GetValue(1)

            txtHeaderStationID.Text = rd.GetValue(3)
            txtHeaderUserID.Text = rd.GetValue(4)
            txtHeaderDateTime.Text = Format(rd.GetValue(5), "G")
            txtHeaderLoadDate.Text = Format(rd.GetValue(21), "G")
            ' Nullable columns go through DBNull2NullStr. The rest are assigned directly and
            ' expect a value.
            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(2))

            txtSerialNo.Text = rd.GetValue(1)
            txtStationID.Text = rd.GetValue(3)
            txtUserID.Text = rd.GetValue(4)

            txtRomNo.Text = rd.GetValue(19)
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(20))

            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(22))
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(24))

            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(25))
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(26))

            chkAlarmLatching.Checked = rd.GetValue(7)
            chkAlarmLatching2nd.Checked = rd.GetValue(54)
            ' OXY_ALARM_TYPE 1 selects rdoL_H and 0 selects rdoL_LL; any other value leaves both
            ' buttons as they were.
            Select Case rd.GetValue(27)
                Case 1
                    rdoL_H.Checked = True

                Case 0
                    rdoL_LL.Checked = True

            End Select

            nudBacklight.Value = CInt(rd.GetValue(17))
            chkEnablePasswd.Checked = rd.GetValue(31)

            cmbDestination.Items.Clear()
            cmbDestination.Items.Add("Domestic")
            cmbDestination.Items.Add("Foreign")
            ' The stored value is used as the list index, so 0 means Domestic and 1 means Foreign,
            ' following the Add order above.
            cmbDestination.SelectedIndex = rd.GetValue(38)
            ' COLD_DISTRICTS is inverted: a stored 0 shows as checked, and any other value shows
            ' as unchecked.
            chkColdDistricts.Checked = IIf(rd.GetValue(39) = 0, True, False)
            chkDispWarmingupTime.Checked = IIf(rd.GetValue(40) <> 0, True, False)
            nudWarmTime.Value = CInt(rd.GetValue(41))
            cmbVibration.Items.Clear()
            cmbVibration.Items.Add("All OFF")
            cmbVibration.Items.Add("Only Power ON")
            cmbVibration.Items.Add("All ON")

            ' VIBRATION 0, 1 and 2 map to All OFF, Only Power ON and All ON, in the order the
            ' items were added.
            cmbVibration.SelectedIndex = rd.GetValue(42)

            rd.Close()

            Dim note As String = ""
            Dim opr As String = ""
            ' A second read finds the most recently loaded IDS row with the same serial number,
            ' and its non-null NOTE and OPERATOR replace the values from this ID. This lets the
            ' memo carry over to newer records of the same device.
            sql = "SELECT ID, [NOTE], OPERATOR"
            sql = sql & " FROM IDS "
            sql = sql & " WHERE SERIALNO = " & cn.Val2SqlStr(txtHeaderSerialNo.Text)
            sql = sql & " ORDER BY LOAD_DATE DESC "
            rd = cn.SelectSql(sql)
            If rd.Read Then
                If Not (rd.GetValue(1) Is System.DBNull.Value) Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(1))
                End If
                If Not (rd.GetValue(2) Is System.DBNull.Value) Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rd.GetValue(2))
                End If
            End If
            rd.Close()

            ' Stores the memo as finally displayed, after both queries, as the original value.
            m_OrgMemo = txtMemo.Text

            txtSerialNo.MaxLength = 12

            rd.Close()

        Finally
            ' There is no Catch here, so an error closes the connection and then propagates. In
            ' that case the modify flags below are not reset.
            If Not (cn Is Nothing) Then cn.Disconnect()
        End Try

        ' Cleared only after every control has been filled, so freshly loaded values count as
        ' unmodified.
        m_IsModify = False
        m_IsModifyComment = False

    End Sub

    ''' <summary>
    ''' Re-reads the fields filled by RefreshDevice and the sensor rows of dgvSensor. Any
    ''' pending-change flags are cleared.
    ''' </summary>
    Public Sub ReloadDevice(ByVal id As Integer)
        m_ID = id
        RefreshDevice()
        ' initSensor only adds rows, so the old rows must be cleared first or the two sensors
        ' would appear twice.
        dgvSensor.Rows.Clear()
        initSensor()
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)
        ' initSensor locks the grid again, so the edit mode set before the reload is restored.
        If btnOK.Enabled Then ToEditMode()
    End Sub

    Public Sub ToEditMode()
        ' dev is looked up here but not used in this method.
        Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Dim pos As Integer
        ' Each permission flag unlocks its own area separately, so a user may, for example, edit
        ' sensor values without being allowed to change the sensor choice in column 0.
        If g_Setting.CanDeviceParameterSetting Then
            Me.pnlParameterSetting1.Enabled = True
            Me.pnlParameterSetting2.Enabled = True
            Me.pnlOption1.Enabled = True
            Me.txtMemo.ReadOnly = False
        End If
        If g_Setting.CanDeviceSensorSetting Then
            Me.dgvSensor.ReadOnly = False
        End If
        If g_Setting.CanDeviceSensorChoice Then
            For pos = 0 To (dgvSensor.Rows.Count - 1) Step 1
                ' Column 0 gets the normal row color and becomes editable, undoing the
                ' header-style lock that initSensor applied.
                Me.dgvSensor.Rows(pos).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                Me.dgvSensor.Rows(pos).Cells(0).ReadOnly = False
            Next
        End If
        If g_Setting.VisibleManagementCode Then
            Me.pnlROM.Visible = True
        End If

        ' An enabled OK button is the marker ReloadDevice checks to decide whether to reapply edit
        ' mode after a reload.
        btnOK.Enabled = True
    End Sub

    Private Sub btnViewLogs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnViewLogs.Click
        Dim msg As String
        Try

            Dim IsActive As Boolean = False

            Dim frm As Form

            ' Only one log window is kept. It is found among the main form's owned forms, and
            ' after Exit For, frm still refers to that window.
            For Each frm In g_MainForm.OwnedForms
                If TypeOf frm Is frmLog Then
                    IsActive = True
                    Exit For
                End If
            Next

            If Not IsActive Then

                ' A new log window is owned by the main form, so the search above finds it next
                ' time. It is shown before SelectDevice is called, and with False rather than the
                ' True used for a reused window.
                Dim frmLog As New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(frmLog)
                frmLog.Show()
                frmLog.SelectDevice(txtHeaderSerialNo.Text, False)

            Else
                Dim frmLog As frmLog = CType(frm, frmLog)

                ' A reused window is pointed at this device and has its view reset before the
                ' device is selected.
                frmLog.whereFrom = frmLog.enumWhereFrom.DEVICE
                frmLog.SerialNo = txtHeaderSerialNo.Text
                frmLog.initialView()
                frmLog.SelectDevice(txtHeaderSerialNo.Text, True)
                frmLog.Visible = True
                ' A minimized window is restored to normal; otherwise it is brought to the front.
                If frmLog.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                    frmLog.WindowState = System.Windows.Forms.FormWindowState.Normal
                Else
                    frmLog.Activate()
                End If
            End If

        Catch exp As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        End Try

    End Sub

End Class
