' Loads one device record into this form and prepares the form for editing. RefreshDevice reads a
' joined row for m_ID by column position into the controls. It then replaces the note and operator
' with those from the newest IDS row for the same serial number. initStationUser fills the station
' and user grids and their combo lists from tab-separated text. ReloadDevice clears the grids and
' reruns the loaders in a fixed order, and ToEditMode unlocks controls according to the g_Setting
' permissions. btnViewLogs_Click opens a log window owned by the main form, or reuses the one
' already open.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports DockingE2.Base


Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads every value by ordinal, so the SELECT list order is the contract for all the GetValue
    ''' indexes below. Any column added or removed in the middle shifts every later index.
    ''' </summary>
    Private Sub RefreshDevice()

        Dim rs As OleDb.OleDbDataReader
        Dim con As OleDbCon = Nothing
        Dim sql As String

        Try
            con = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)
            '-- Load ID information from IDS table
            sql = "SELECT "
            ' Positions run 0 ('GX-2012') to 55. BOARD_TYPE is 53, BUMP_REMINDER_GAS is 54 and
            ' CAL_REMINDER_GAS is 55. BACKLIGHT_TIME, CONFIRMATION_BEEP and DESTINATION appear
            ' twice, and the code reads them at 33, 36 and 38.
            sql = sql & " 'GX-2012', SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
            sql = sql & " DATE_TIME, PUMP_ONOFF_DISP, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
            sql = sql & " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, ALARM_SILENCE,"
            sql = sql & " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, 0, ROMNO,"
            sql = sql & " [SUM], LOAD_DATE, [NOTE], DEMAND_ZERO, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, OXY_ALARM_TYPE,"
            sql = sql & " DESTINATION, AUTO_ZERO, PEAK_BAR_DISP, PASSWORD_ONOFF, [PASSWORD],"
            sql = sql & " BACKLIGHT_TIME, LEAK_BUZZER, DATA_LOG_CLEAR, CONFIRMATION_BEEP, PPM_AUTO, DESTINATION,"
            sql = sql & " LBMODE, BARHOLE_TIME, BATTERY, HC_MODE, ALARM_FUNC, STEL_TWA_FUNC,"
            sql = sql & " BUMP_FUNC, BUMP_LIMIT, BUMP_REMINDER, BUMP_PAST_DUE_ACT, BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME, BUMP_FAIL_CAL,"
            sql = sql & " BOARD_TYPE, BUMP_REMINDER_GAS, CAL_REMINDER_GAS  "

            sql = sql & " FROM IDS,"
            sql = sql & " SETUP2012,"
            sql = sql & " FACTORY2012,"
            sql = sql & " OTHER2012"
            sql = sql & "  WHERE "
            ' m_ID is appended as a bare number. The comma join with these equality tests returns
            ' a row only when all four tables hold that ID.
            sql = sql & "      IDS.ID = " & m_ID
            sql = sql & "  AND IDS.ID = SETUP2012.ID"
            sql = sql & "  AND IDS.ID = FACTORY2012.ID"
            sql = sql & "  AND IDS.ID = OTHER2012.ID"

            rs = con.SelectSql(sql)
            rs.Read()

            ' BOARD_TYPE 1 shows the Gas Tracer header and enables the leak-buzzer and auto-ppm
            ' options. Any other value shows GX-2012 and disables both.
            If rs.GetValue(53) = 1 Then
                Me.txtHeaderModel.Text = "Gas Tracer"
                Me.chkLeakBuzzer.Enabled = True
                Me.chkAutoPpm.Enabled = True
            Else
                Me.txtHeaderModel.Text = "GX-2012"
                Me.chkLeakBuzzer.Enabled = False
                Me.chkAutoPpm.Enabled = False
            End If

            Me.txtHeaderSerialNo.Text = rs.GetValue(1)
            Me.txtHeaderStationID.Text = rs.GetValue(3)
            Me.txtHeaderUserID.Text = rs.GetValue(4)
            ' "G" is the general date/time pattern of the current culture.
            Me.txtHeaderDateTime.Text = Format(rs.GetValue(5), "G")
            Me.txtHeaderLoadDate.Text = Format(rs.GetValue(21), "G")
            ' Nullable columns go through DBNull2NullStr or DBNull2Zero, while the plain
            ' assignments take the reader value as it is.
            Me.txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(2))
            Me.txtSerialNo.Text = rs.GetValue(1)
            Me.cmbStationID.Text = rs.GetValue(3)
            Me.cmbUserID.Text = rs.GetValue(4)

            ' Maximum is set before Value because a NumericUpDown throws
            ' ArgumentOutOfRangeException for a value outside Minimum..Maximum.
            Me.nudCalInterval.Maximum = 365
            Me.nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(8))
            Me.nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(9))
            Me.txtRomNo.Text = rs.GetValue(19)
            ' Compares strings, not numbers. For example, "04149" or "03000" hides the H-HH
            ' option, while "04150" keeps it visible.
            If Trim(Me.txtRomNo.Text) <= "04149" Then
                Me.rdoH_HH.Visible = False
            End If

            ' A null or -1 BUMP_REMINDER_GAS hides the label and combo. Any other value becomes
            ' the selected index, so 2 selects the third item.
            If Not rs.GetValue(54) Is DBNull.Value Then
                If rs.GetValue(54) <> -1 Then
                    Me.cmbBmpChk.SelectedIndex = rs.GetValue(54)
                Else
                    Me.lblBmpChk.Visible = False
                    Me.cmbBmpChk.Visible = False
                End If
            Else
                Me.lblBmpChk.Visible = False
                Me.cmbBmpChk.Visible = False
            End If
            ' Same rule as BUMP_REMINDER_GAS, applied to CAL_REMINDER_GAS and the
            ' calibration-check controls.
            If Not rs.GetValue(55) Is DBNull.Value Then
                If rs.GetValue(55) <> -1 Then
                    Me.cmbCalChk.SelectedIndex = rs.GetValue(55)
                Else
                    Me.lblCalChk.Visible = False
                    Me.cmbCalChk.Visible = False
                End If
            Else
                Me.lblCalChk.Visible = False
                Me.cmbCalChk.Visible = False
            End If

            Me.txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(20))

            ' Uses the same BOARD_TYPE test as the header model above.
            Me.chkCustom.Checked = IIf(rs.GetValue(53) = 1, True, False)

            Me.txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(22))
            Me.txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(24))
            Me.txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(25))
            Me.txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(26))
            ' Raw column values go straight into Checked. With Option Strict Off, any nonzero
            ' number converts to True.
            Me.chkAlarmLatching.Checked = rs.GetValue(7)
            Me.chkAlarmSilence.Checked = rs.GetValue(14)
            Me.chkIDDisp.Checked = rs.GetValue(10)
            Me.chkLunchBreak.Checked = rs.GetValue(13)
            ' CAL_PAST_DUE_ACT values 0, 1 and 2 pick Enable, Disable and None, and any other
            ' value falls back to Enable. CInt throws InvalidCastException on DBNull.
            Select Case CInt(rs.GetValue(12))
                Case 0 : Me.rdoCalLimitTypeEnable.Checked = True
                Case 1 : Me.rdoCalLimitTypeDisable.Checked = True
                Case 2 : Me.rdoCalLimitTypeNone.Checked = True
                Case Else : Me.rdoCalLimitTypeEnable.Checked = True
            End Select
            ' There is no Case Else, so an OXY_ALARM_TYPE outside 0–2 leaves the alarm-type radio
            ' buttons unchanged.
            Select Case rs.GetValue(27)
                Case 0 : Me.rdoL_H.Checked = True
                Case 1 : Me.rdoL_LL.Checked = True
                Case 2 : Me.rdoH_HH.Checked = True
            End Select
            Me.chkCalLimitDisp.Checked = rs.GetValue(11)
            Me.chkLogOverwirte.Checked = rs.GetValue(16)
            Me.chkAutoZero.Checked = rs.GetValue(29)
            Me.chkEnablePasswd.Checked = rs.GetValue(31)
            ' A null password is shown as "0000".
            If rs.GetValue(32) Is DBNull.Value Then
                Me.txtUserPasswd.Text = "0000"
            Else
                Me.txtUserPasswd.Text = rs.GetValue(32)
            End If
            Me.chkDemanZero.Checked = rs.GetValue(23)
            ' PUMP_ONOFF_DISP follows the same null or -1 rule: either one hides the checkbox
            ' instead of setting it.
            If Not rs.GetValue(6) Is DBNull.Value Then
                If rs.GetValue(6) <> -1 Then
                    Me.chkPumpDisp.Checked = rs.GetValue(6)
                Else
                    Me.chkPumpDisp.Visible = False
                End If
            Else
                Me.chkPumpDisp.Visible = False
            End If
            ' The list is rebuilt on each refresh, so repeated reloads do not stack items. The
            ' item order defines the stored index, so DESTINATION 2 selects "Germany".
            Me.cmbDestination.Items.Clear()
            Me.cmbDestination.Items.Add("Domestic")
            Me.cmbDestination.Items.Add("RALRINOR")
            Me.cmbDestination.Items.Add("Germany")
            Me.cmbDestination.Items.Add("Foreign")
            Me.cmbDestination.SelectedIndex = rs.GetValue(38)
            Me.nudBacklight.Value = rs.GetValue(33)
            Me.chkLogaClear.Checked = rs.GetValue(35)
            Me.chkBeep.Checked = IIf(rs.GetValue(36) <> 0, True, False)

            ' LBMODE is an index into this list, so 3 selects "BH & LC".
            Me.cmbLBmode.Items.Clear()
            Me.cmbLBmode.Items.Add("OFF")
            Me.cmbLBmode.Items.Add("LEAK CHECK ONLY")
            Me.cmbLBmode.Items.Add("BAR HOLE ONLY")
            Me.cmbLBmode.Items.Add("BH & LC")

            Me.cmbLBmode.SelectedIndex = rs.GetValue(39)
            ' BARHOLE_TIME is a code, not seconds: 0, 1 and 2 become 30, 45 and 60. For example,
            ' code 1 sets 45. Any other code leaves nudBhTime unchanged.
            Select Case rs.GetValue(40)
                Case 0 : Me.nudBhTime.Value = 30
                Case 1 : Me.nudBhTime.Value = 45
                Case 2 : Me.nudBhTime.Value = 60
            End Select
            Me.chkLeakBuzzer.Checked = IIf(rs.GetValue(34) <> 0, True, False)
            Me.chkAutoPpm.Checked = IIf(rs.GetValue(37) <> 0, True, False)
            Me.chkPeakBar.Checked = IIf(rs.GetValue(30) <> 0, True, False)
            ' BATTERY 0 selects ALKALINE and 1 selects Ni-MH.
            Me.cmbBattery.Items.Clear()
            Me.cmbBattery.Items.Add("ALKALINE")
            Me.cmbBattery.Items.Add("Ni-MH")
            Me.cmbBattery.SelectedIndex = rs.GetValue(41)

            ' HC_MODE 0, 1 and 2 select Auto, %LEL ONLY and vol% ONLY.
            Me.cmbHcPattern.Items.Clear()
            Me.cmbHcPattern.Items.Add("Auto")
            Me.cmbHcPattern.Items.Add("%LEL ONLY")
            Me.cmbHcPattern.Items.Add("vol% ONLY")
            Me.cmbHcPattern.SelectedIndex = rs.GetValue(42)
            Me.chkAlarm.Checked = IIf(rs.GetValue(43) <> 0, True, False)
            Me.chkStelTwa.Checked = IIf(rs.GetValue(44) <> 0, True, False)
            Me.chkBumpFunction.Checked = IIf(rs.GetValue(45) <> 0, True, False)
            Me.nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(46))
            Me.chkBumpRemainder.Checked = IIf(rs.GetValue(47) <> 0, True, False)
            ' Runs the handler directly with Nothing arguments, after the bump fields above are
            ' set, so its logic reflects the loaded Checked value.
            Call chkBumpFunction_CheckedChanged(Nothing, Nothing)
            ' BUMP_PAST_DUE_ACT uses the same 0/1/2 mapping and Enable fallback as the calibration
            ' past-due setting.
            Select Case CInt(rs.GetValue(48))
                Case 0 : Me.rdoBumpLimitTypeEnable.Checked = True
                Case 1 : Me.rdoBumpLimitTypeDisable.Checked = True
                Case 2 : Me.rdoBumpLimitTypeNone.Checked = True
                Case Else : Me.rdoBumpLimitTypeEnable.Checked = True
            End Select
            Me.nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(49))
            Me.nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(50))
            Me.nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(51))
            Me.chkCalAfterBump.Checked = IIf(rs.GetValue(52) <> 0, True, False)

            ' The first reader must be closed before the next query runs on the same connection,
            ' because an OLE DB connection allows one open reader at a time.
            rs.Close()

            '-- Load ID information from IDS table
            Dim curMemo As String = ""
            Dim curOperator As String = ""

            ' Newest LOAD_DATE comes first and only that row is read. Its non-null note or
            ' operator overrides the values loaded above, and a null leaves them as they are.
            sql = "SELECT ID, [NOTE], OPERATOR"
            sql = sql & " FROM IDS "
            sql = sql & " WHERE SERIALNO = " & con.Val2SqlStr(Me.txtHeaderSerialNo.Text)
            sql = sql & " ORDER BY LOAD_DATE DESC "

            rs = con.SelectSql(sql)
            If rs.Read Then
                If Not rs.GetValue(1) Is DBNull.Value Then
                    Me.txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(1))
                End If
                If Not rs.GetValue(2) Is DBNull.Value Then
                    Me.txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(2))
                End If
            End If
            rs.Close()

            ' Snapshot of the memo as finally shown, taken after the newest-record override.
            Me.m_OrgMemo = Me.txtMemo.Text

            Me.txtSerialNo.MaxLength = 20

            rs.Close()
        Finally
            If Not con Is Nothing Then
                con.Disconnect()
            End If
        End Try

        ' The modified flags are reset only after every control has been filled, so the form
        ' starts unmodified. If loading throws, this line is never reached.
        Me.m_IsModify = False
        Me.m_IsModifyComment = False
    End Sub

    ''' <summary>
    ''' Each input is lines ending in CRLF. Field 1 of each tab-split line becomes the name, and the
    ''' row number counts from 1. Text after the last CRLF is ignored, and a line without a tab
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub initStationUser(ByVal StationTsv As String, ByVal UserTsv As String)
        Dim i As Integer
        Dim stHead As Integer
        Dim values() As String
        Dim row(1) As String
        Dim delmiter As String = vbTab

        dgvStation.AllowUserToResizeRows = False
        dgvStation.AllowUserToResizeColumns = False
        dgvStation.ReadOnly = True
        dgvStation.ColumnCount = 2
        For i = 0 To dgvStation.ColumnCount - 1
            dgvStation.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        dgvStation.Columns(0).Name = "No"
        dgvStation.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvStation.Columns(0).ReadOnly = True
        dgvStation.Columns(0).DefaultCellStyle.BackColor = dgvStation.RowHeadersDefaultCellStyle.BackColor
        dgvStation.Columns(1).Name = "Station"
        dgvStation.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvStation.Columns(1).ReadOnly = False

        ' Only the combo list is cleared here. Grid rows are cleared by ReloadDevice before this
        ' runs, otherwise the rows would be added again.
        Me.cmbStationID.Items.Clear()
        i = 0
        Do
            stHead = InStr(StationTsv, vbCrLf)
            If stHead = 0 Then
                Exit Do
            End If
            Dim line As String = Mid(StationTsv, 1, stHead - 1)
            values = line.Split(delmiter)
            row(0) = i + 1
            row(1) = values(1)
            Me.dgvStation.Rows.Add(row)

            Me.cmbStationID.Items.Add(values(1))
            i = i + 1
            ' The remainder starts at the LF of the CRLF, so the next line's field 0 begins with
            ' LF. Field 0 is never used. For example, "1\tNorth\r\n2\tSouth\r\n" yields rows (1,
            ' North) and (2, South).
            StationTsv = Mid(StationTsv, stHead + 1)
        Loop

        dgvUser.AllowUserToResizeRows = False
        dgvUser.AllowUserToResizeColumns = False
        dgvUser.ReadOnly = True
        dgvUser.ColumnCount = 2
        For i = 0 To dgvUser.ColumnCount - 1
            dgvUser.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        dgvUser.Columns(0).Name = "No"
        dgvUser.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvUser.Columns(0).ReadOnly = True
        dgvUser.Columns(0).DefaultCellStyle.BackColor = dgvUser.RowHeadersDefaultCellStyle.BackColor
        dgvUser.Columns(1).Name = "User"
        dgvUser.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvUser.Columns(1).ReadOnly = False

        Me.cmbUserID.Items.Clear()
        i = 0
        Do
            stHead = InStr(UserTsv, vbCrLf)
            If stHead = 0 Then
                Exit Do
            End If
            Dim line As String = Mid(UserTsv, 1, stHead - 1)
            values = line.Split(delmiter)
            row(0) = i + 1
            row(1) = values(1)
            Me.dgvUser.Rows.Add(row)

            Me.cmbUserID.Items.Add(values(1))
            i = i + 1
            UserTsv = Mid(UserTsv, stHead + 1)
        Loop
    End Sub

#Region "機器一覧からダブルクリック"
    ''' <summary>
    ''' Sets m_ID first, because RefreshDevice builds its query from it.
    ''' </summary>
    Public Sub ReloadDevice(ByVal id As Integer)
        m_ID = id
        ' Same order as Load: initTableData edits sensor row 0 and refills the station and user
        ' grids, and RefreshDevice picks from their lists.
        dgvSensor.Rows.Clear()
        dgvStation.Rows.Clear()
        dgvUser.Rows.Clear()
        initSensor()
        initTableData()
        RefreshDevice()
        ' The sensor grid's column 13 follows the bump-function checkbox, and only when that
        ' column exists.
        If dgvSensor.Columns.Count > 13 Then dgvSensor.Columns(13).Visible = chkBumpFunction.Checked
        ' Puts the current cell on column 1 of the first sensor row, when there is a row.
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)
        ' initSensor locks the grid again, so the edit mode set before the reload is restored.
        If btnOK.Enabled Then ToEditMode()
    End Sub

#End Region


#Region "ToEditMode"
    ''' <summary>
    ''' Unlocks the import buttons, then each area whose g_Setting permission is True. btnOK is
    ''' enabled last, and ReloadDevice reads it as the edit-mode marker.
    ''' </summary>
    Public Sub ToEditMode()
        Dim device As BaseDevice
        Dim i As Integer

        device = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)

        Me.btnStationImport.Enabled = True
        Me.btnUserImport.Enabled = True

        If g_Setting.CanDeviceParameterSetting = True Then
            Me.pnlParameterSetting1.Enabled = True
            Me.pnlParameterSetting2.Enabled = True
            Me.pnlOption1.Enabled = True
            Me.pnlOption2.Enabled = True
            Me.pnlOption3.Enabled = True

            Me.txtMemo.ReadOnly = False

        End If

        If g_Setting.CanDeviceSensorSetting = True Then
            Me.dgvSensor.ReadOnly = False
        End If

        ' Column 0 cells are unlocked one by one and given the normal row background, replacing
        ' the locked look.
        If g_Setting.CanDeviceSensorChoice = True Then
            For i = 0 To Me.dgvSensor.Rows.Count - 1
                Me.dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                Me.dgvSensor.Rows(i).Cells(0).ReadOnly = False
            Next
        End If

        If g_Setting.VisibleManagementCode = True Then
            Me.pnlROM.Visible = True
        End If

        Me.btnOK.Enabled = True
    End Sub
#End Region

#Region "menuViewLogs_Click"
    ''' <summary>
    ''' Looks for an open log window among the main form's owned forms. A new one is registered with
    ''' AddOwnedForm so that later clicks find and reuse it.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Try
            Dim frm As frmLog = Nothing

            Dim flgLogManager As Boolean = False
            Dim ownedForm As System.Windows.Forms.Form
            For Each ownedForm In g_MainForm.OwnedForms
                If TypeOf (ownedForm) Is frmLog Then
                    flgLogManager = True
                    Exit For
                End If
            Next

            If flgLogManager = False Then
                frm = New frmLog(frmLog.enumWhereFrom.DEVICE, Me.txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(frm)
                frm.Show()
                frm.SelectDevice(Me.txtHeaderSerialNo.Text, False)
            Else
                ' After Exit For, the loop variable still holds the matched form. Option Strict
                ' Off allows assigning that Form to frmLog without a cast.
                frm = ownedForm
                frm.whereFrom = frmLog.enumWhereFrom.DEVICE
                frm.SerialNo = Me.txtHeaderSerialNo.Text
                frm.initialView()
                frm.SelectDevice(Me.txtHeaderSerialNo.Text, True)
                frm.Visible = True
                ' A minimized window is restored, and otherwise the open window is brought forward
                ' with Activate.
                If frm.WindowState = FormWindowState.Minimized Then
                    frm.WindowState = FormWindowState.Normal
                Else
                    frm.Activate()
                End If
            End If

        Catch ex As Exception
            ' Errors are logged with their stack trace and shown as the generic Message000 text,
            ' and are not passed back to the caller.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.CrLf + ex.StackTrace)
            Dim anApplicationMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(anApplicationMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
