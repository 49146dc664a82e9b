' Loads one device record into the frmDevice03 editor, opens the editor for editing according to
' the user's permissions, and opens or reuses the log viewer for the same device. RefreshDevice
' reads the joined IDS, SETUP2012, FACTORY2012 and OTHER2012 row for m_ID, fills the header and
' the setup, factory and other pages, then lets the newest IDS row for the same serial number
' supply the memo and operator. ReloadDevice is the entry point for showing a different ID: it
' sets m_ID, refreshes the controls and rebuilds the sensor grid. If the form was in edit mode
' before the reload, it calls ToEditMode again. Errors in loading or in opening the log viewer are
' written to the application log and shown as one generic message.
Imports DockingE2.General

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the record selected by m_ID into the form's controls and then clears the modification
    ''' flags. Any exception stops the load at the point where it occurs, so the controls after that
    ''' point keep their previous values. The connection is closed in Finally whether or not the
    ''' load succeeds.
    ''' </summary>
    Private Sub RefreshDevice()

        Dim cn As OleDbCon = Nothing
        Dim msg As String
        Dim strSQL As String
        Dim dr As OleDb.OleDbDataReader
        Dim strTime, strDate As String

        Try
            ''変更のあるIDSへ接続する
            cn = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            ' The reader is read by column position, so adding or removing a column shifts every
            ' later GetValue index. BACKLIGHT_TIME, CONFIRMATION_BEEP and DESTINATION each appear
            ' twice, and the code reads the later copies at 33, 36 and 38. The literal 0 holds
            ' position 18.
            strSQL = "SELECT "
            strSQL = strSQL & " MODEL, SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
            strSQL = strSQL & " DATE_TIME, PUMP_ONOFF_DISP, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
            strSQL = strSQL & " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, ALARM_SILENCE,"
            strSQL = strSQL & " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, 0, ROMNO,"
            strSQL = strSQL & " [SUM], LOAD_DATE, [NOTE], DEMAND_ZERO, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, OXY_ALARM_TYPE,"
            strSQL = strSQL & " DESTINATION, AUTO_ZERO, PEAK_BAR_DISP, PASSWORD_ONOFF, [PASSWORD],"
            strSQL = strSQL & " BACKLIGHT_TIME, LEAK_BUZZER, DATA_LOG_CLEAR, CONFIRMATION_BEEP, PPM_AUTO, DESTINATION,"
            strSQL = strSQL & " LBMODE, BARHOLE_TIME, BATTERY, HC_MODE, ALARM_FUNC, STEL_TWA_FUNC,"
            strSQL = strSQL & " BUMP_FUNC, BUMP_LIMIT, BUMP_REMINDER, BUMP_PAST_DUE_ACT, BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME, BUMP_FAIL_CAL,"
            strSQL = strSQL & " BOARD_TYPE, BUMP_REMINDER_GAS, CAL_REMINDER_GAS, ALARM_PATTERN2ND, POWER_OFF_PASSWORD_ONOFF, TWA_TYPE, FAIL_ACT,"
            strSQL = strSQL & " DISP_MAX_SPAN, AUTO_WAKEUP, WAKEUP_TIME, ONE_TOUCH_CAL_TIME, BUZZER_SELECT, SENSOR_START "

            strSQL = strSQL & " FROM IDS,"
            strSQL = strSQL & " SETUP2012,"
            strSQL = strSQL & " FACTORY2012,"
            strSQL = strSQL & " OTHER2012"
            strSQL = strSQL & "  WHERE "
            ' m_ID is concatenated straight into the SQL, so it must be set before this method
            ' runs; ReloadDevice does this.
            strSQL = strSQL & "      IDS.ID = " & m_ID
            strSQL = strSQL & "  AND IDS.ID = SETUP2012.ID"
            strSQL = strSQL & "  AND IDS.ID = FACTORY2012.ID"
            strSQL = strSQL & "  AND IDS.ID = OTHER2012.ID"

            dr = cn.SelectSql(strSQL)

            ' The result of Read is not checked, so an ID with no row in all four tables makes the
            ' first GetValue throw, and the load ends in the Catch.
            dr.Read()

            '---------------------
            '' set title information
            txtHeaderModel.Text = CStr(dr.GetValue(0))
            txtHeaderSerialNo.Text = CStr(dr.GetValue(1))                'Serial No
            txtHeaderStationID.Text = CStr(dr.GetValue(3))
            txtHeaderUserID.Text = CStr(dr.GetValue(4))
            ' The "G" format gives the general date and time pattern of the current culture, for
            ' both DATE_TIME and LOAD_DATE.
            txtHeaderDateTime.Text = Format(dr.GetValue(5), "G")
            txtHeaderLoadDate.Text = Format(dr.GetValue(21), "G")              ''LOAD_DATE 
            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(2))

            '---------------------
            ''Page SETUP2012
            txtSerialNo.Text = CStr(dr.GetValue(1))
            txtStationID.Text = CStr(dr.GetValue(3))
            txtUserID.Text = CStr(dr.GetValue(4))
            ' The Maximum is raised before Value is assigned because a NumericUpDown rejects any
            ' value above its Maximum; a CAL_LIMIT of 400, for example, would still throw here.
            nudCalInterval.Maximum = 365
            nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(8))       ''CAL_LIMIT
            nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(9))       ''TREND_CYCLE

            '---------------------
            ''Page FACTORY2012
            txtRomNo.Text = dr.GetValue(19)
            ' This is a string comparison, not a numeric one. A ROM number of "04149" or lower
            ' hides the H/HH option, and "04150" shows it.
            If Trim(txtRomNo.Text) <= "04149" Then
                rdoH_HH.Visible = False
            Else
                rdoH_HH.Visible = True
            End If
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(20))

            '1
            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(22))
            '2
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(24))          ''OPERATOR
            '3
            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(25))
            '4
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(26))
            '5
            chkAlarmLatching.Checked = dr.GetValue(7)                            ''ALARM_PATTERN
            '6
            chkAlarmLatching2nd.Checked = dr.GetValue(56)                              ''ALARM_PATTERN2ND
            '7
            Select Case CInt(dr.GetValue(12))
                ''CAL_PAST_DUE_ACT
                Case 0
                    rdoCalLimitTypeEnable.Checked = True
                Case 1
                    rdoCalLimitTypeDisable.Checked = True
                Case 2
                    rdoCalLimitTypeNone.Checked = True
                Case Else
                    rdoCalLimitTypeEnable.Checked = True
            End Select
            '8
            If (txtHeaderModel.Text = "OX-03") Then
                ''OXY_ALARM_TYPE
                Select Case dr.GetValue(27)
                    Case 0
                        rdoL_H.Checked = True
                    Case 1
                        rdoL_LL.Checked = True
                    Case 2
                        rdoH_HH.Checked = True
                End Select
                pnlOxyAlarm.Visible = True
            Else
                pnlOxyAlarm.Visible = False
            End If
            '9
            chkCalLimitDisp.Checked = dr.GetValue(11)                ''CAL_REMINDER
            '10
            chkLogOverwirte.Checked = dr.GetValue(16)                 ''OVERWRITE
            '11
            If ((txtHeaderModel.Text = "OX-03") Or (txtHeaderModel.Text = "GP-03")) Then
                chkTWApattern.Visible = False
            Else
                chkTWApattern.Visible = True
            End If
            ' TWA_TYPE is loaded even when the checkbox is hidden for OX-03 and GP-03, so the
            ' stored value is kept in the control.
            chkTWApattern.Checked = dr.GetValue(58)                             ''TWA_TYPE
            '12
            chkAutoZero.Checked = dr.GetValue(29)                              ''AUTO_ZERO
            '13
            chkTrurnOffProtection.Checked = dr.GetValue(57)                      ''POWER_OFF_PASSWORD_ONOFF
            '14
            chkEnablePasswd.Checked = dr.GetValue(31)                  ''PASSWORD_ONOFF
            '15
            If dr.GetValue(32) Is DBNull.Value Then
                txtUserPasswd.Text = "0000"
            Else
                txtUserPasswd.Text = dr.GetValue(32)                 ''PASSWORD
            End If
            '16
            chkDemanZero.Checked = dr.GetValue(23)            ''DEMAND_ZERO
            '17
            ''destination
            cmbDestination.Items.Clear()
            cmbDestination.Items.Add("Domestic")
            cmbDestination.Items.Add("RKI")
            cmbDestination.Items.Add("Germany")
            cmbDestination.Items.Add("Foreign")
            ' The item order must match the stored DESTINATION codes: 0 is Domestic and 3 is
            ' Foreign. A code outside 0 to 3 makes the SelectedIndex assignment throw.
            cmbDestination.SelectedIndex = dr.GetValue(38)          '' DESTINATION

            '----------------------
            ''Page OTHER2012
            '''Pump Setting
            cmbFailAct.Items.Clear()
            cmbFailAct.Items.Add("No Action")
            cmbFailAct.Items.Add("Must Calibrate")
            ' FAIL_ACT must be 0 (No Action) or 1 (Must Calibrate); the list is rebuilt first so
            ' the index always refers to these two items.
            cmbFailAct.SelectedIndex = dr.GetValue(59)
            nudBacklight.Value = dr.GetValue(33)                ''BACKLIGHT_TIME
            ' Nonzero values count as on. For example, 2 checks the box and 0 clears it.
            chkBeep.Checked = IIf(dr.GetValue(36) <> 0, True, False)              ''CONFIRMATION_BEEP
            chkDispMaxSpan.Checked = IIf(dr.GetValue(60) <> 0, True, False)              ''DISP_MAX_SPAN
            '''Alarm Button Setting
            chkAutoWakeup.Checked = IIf(dr.GetValue(61) <> 0, True, False)              ''AUTO_WAKEUP 
            ' WAKEUP_TIME is read as text with the date in characters 0 to 5 as YYMMDD and the
            ' time in characters 6 to 9 as HHMM. For example, "0000000830" gives daily mode with a
            ' wake-up time of 08:30. A value shorter than 10 characters throws.
            strTime = dr.GetValue(62).ToString.Substring(6, 4)
            strDate = dr.GetValue(62).ToString.Substring(0, 6)
            ' Only the time of day matters, so today's date is combined with the stored hours and
            ' minutes, and the seconds are set to zero.
            dtpTime.Value = Format(Now, "yyyy/MM/dd") & " " & strTime.Substring(0, 2) & _
                                                    ":" & strTime.Substring(2, 2) & _
                                                    ":00"
            ' An all-zero date means the wake-up repeats daily. Any other YYMMDD selects a single
            ' day, which is expanded to "20YY/MM/DD".
            If strDate = "000000" Then
                rdoDaily.Checked = True
            Else
                rdoDay.Checked = True
                dtpDate.Value = "20" & strDate.Substring(0, 2) & "/" & strDate.Substring(2, 2) & "/" & strDate.Substring(4, 2)
            End If
            nudCalTime.Value = CDec(dr.GetValue(63))   ''ONE_TOUCH_CAL_TIME
            ''BUZZER_SELECT
            chkBuzzerSelect.Checked = IIf(dr.GetValue(64) <> 0, True, False)
            ''SENSOR_START
            strDate = CStr(dr.GetValue(65))
            ' SENSOR_START is also stored as YYMMDD and is expanded with a "20" prefix. A value
            ' such as "000000" becomes "2000/00/00", which fails IsDate, so the picker keeps its
            ' previous value.
            strDate = "20" & strDate.Substring(0, 2) & "/" & strDate.Substring(2, 2) & "/" & strDate.Substring(4, 2)
            If IsDate(strDate) Then
                dtpSensorStart.Value = strDate
            End If

            ''Bump Check
            chkBumpFunction.Checked = IIf(dr.GetValue(45) <> 0, True, False)        ''BUMP_FUNC
            nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(46))     ''BUMP_LIMIT
            chkBumpRemainder.Checked = IIf(dr.GetValue(47) <> 0, True, False)            ''BUMP_REMINDER
            ' The handler is called directly because setting Checked raises CheckedChanged only
            ' when the value actually changes. Calling it here makes whatever the handler updates
            ' match the loaded BUMP_FUNC value.
            chkBumpFunction_CheckedChanged(Nothing, Nothing)
            ' Uses the same 0 to 2 mapping as CAL_PAST_DUE_ACT, with Enable as the fallback.
            Select Case CInt(dr.GetValue(48))           ''BUMP_PAST_DUE_ACT
                Case 0
                    rdoBumpLimitTypeEnable.Checked = True
                Case 1
                    rdoBumpLimitTypeDisable.Checked = True
                Case 2
                    rdoBumpLimitTypeNone.Checked = True
                Case Else
                    rdoBumpLimitTypeEnable.Checked = True
            End Select
            nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(49))        ''BUMP_TIME
            nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(50))       ''BUMP_TOLERANCE
            nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(51))    ''BUMP_CAL_TIME
            chkCalAfterBump.Checked = IIf(dr.GetValue(52) <> 0, True, False)           ''BUMP_FAIL_CAL

            dr.Close()

            '----------------
            ''Page BIG
            '----------------
            ' This query takes the newest IDS record for the same serial number, ordered by
            ' LOAD_DATE descending. Its non-null NOTE and OPERATOR replace the values loaded from
            ' this record.
            strSQL = "SELECT ID, [NOTE], OPERATOR"
            strSQL = strSQL & " FROM IDS "
            strSQL = strSQL & " WHERE SERIALNO = "
            strSQL = strSQL & cn.Val2SqlStr(txtHeaderSerialNo.Text)
            strSQL = strSQL & " ORDER BY LOAD_DATE DESC "
            dr = cn.SelectSql(strSQL)
            ' Only the first row, which is the newest, is used. If there is no row, or the newest
            ' NOTE or OPERATOR is null, the values from the ID's own record are kept.
            If dr.Read() Then

                If dr.GetValue(1) IsNot DBNull.Value Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(1))             '1
                End If
                If dr.GetValue(2) IsNot DBNull.Value Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(2))         '2
                End If
            End If
            dr.Close()
            ' The memo is recorded after any override, so it holds the text that is actually
            ' displayed.
            m_OrgMemo = txtMemo.Text

            txtSerialNo.MaxLength = 20

            dr.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cn IsNot Nothing Then
                cn.Disconnect()
            End If
        End Try

        ' The flags are cleared after the Try block, so they end up false on success and on
        ' failure alike, after every control assignment above has been made.
        m_IsModify = False
        m_IsModifyComment = False

    End Sub

    ''' <summary>
    ''' The ID is stored before RefreshDevice runs because its query filters on m_ID.
    ''' </summary>
    Public Sub ReloadDevice(ByVal id As Integer)

        m_ID = id
        RefreshDevice()
        dgvSensor.Rows.Clear()
        initSensor()
        ' Column 13 is shown only while the bump function is enabled. The column count is checked
        ' first so that a grid with fewer columns does not throw.
        If dgvSensor.Columns.Count > 13 Then dgvSensor.Columns(13).Visible = chkBumpFunction.Checked
        ' Column 1 of the first row is selected, and only when initSensor has produced at least
        ' one row.
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)
        ' initSensor locks the grid again, so the edit mode set before the reload is restored.
        If btnOK.Enabled Then ToEditMode()

    End Sub

    ''' <summary>
    ''' Each permission in g_Setting unlocks its own group of controls, and permissions that are not
    ''' granted leave their controls as they were. btnOK.Enabled is what ReloadDevice checks to
    ''' restore edit mode.
    ''' </summary>
    Public Sub ToEditMode()

        Dim device As BaseDevice
        Dim j As Integer

        device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        ''Factory Setting
        If g_Setting.CanDeviceParameterSetting Then
            pnlParameterSetting1.Enabled = True
            pnlParameterSetting2.Enabled = True
            pnlOption1.Enabled = True
            pnlOption2.Enabled = True
            pnlOption3.Enabled = True
            ''MEMO
            txtMemo.ReadOnly = False
        End If

        ''User Setting
        If g_Setting.CanDeviceSensorSetting Then
            dgvSensor.ReadOnly = False
        End If

        ''User Setting
        If g_Setting.CanDeviceSensorChoice Then
            ' The first sensor column is unlocked cell by cell. Its background is reset to the
            ' grid's default row color so the cells no longer look locked.
            For j = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(j).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                dgvSensor.Rows(j).Cells(0).ReadOnly = False
            Next
        End If

        If g_Setting.VisibleManagementCode Then
            pnlROM.Visible = True
        End If

        ''Button
        btnOK.Enabled = True

    End Sub


    ''' <summary>
    ''' Reuses a log window that is already owned by the main form instead of opening a second one,
    ''' and points it at this device's serial number.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click

        Dim msg As String
        Dim frm As frmLog
        Dim ownedForms() As Form
        Dim i As Integer
        Dim isOpened As Boolean

        Try
            isOpened = False
            ownedForms = g_MainForm.OwnedForms
            ' For an empty array GetUpperBound returns -1, so the loop does not run and a new
            ' window is created. When a match is found, Exit For leaves i on that form, which the
            ' Else branch uses.
            For i = 0 To ownedForms.GetUpperBound(0)
                If TypeOf ownedForms(i) Is frmLog Then
                    isOpened = True
                    Exit For
                End If
            Next
            If Not isOpened Then
                frm = New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(frm)
                frm.Show()         ''The MDI form cannot be activated until it is shown.
                frm.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                ' The reused window is reset to this device before it is made visible. A minimized
                ' window is restored to Normal, and any other window is activated.
                frm = CType(ownedForms(i), frmLog)
                frm.whereFrom = frmLog.enumWhereFrom.DEVICE
                frm.SerialNo = txtHeaderSerialNo.Text
                frm.initialView()
                frm.SelectDevice(txtHeaderSerialNo.Text, True)
                frm.Visible = True
                If frm.WindowState = FormWindowState.Minimized Then
                    frm.WindowState = FormWindowState.Normal
                Else
                    frm.Activate()
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try


    End Sub

End Class
