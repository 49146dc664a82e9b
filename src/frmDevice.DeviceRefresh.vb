' Loads one device record from the database into this form's header, parameter and option
' controls, and builds the station, user, conversion and PID grids from tab-separated text.
' ReloadDevice sets the record id, re-reads the record through RefreshDevice, rebuilds the sensor
' grid and re-enters edit mode when btnOK shows editing was active. RefreshDevice reads one joined
' row by fixed column position, so the SELECT list and every GetValue index must change together.
' initStationUser, initConversion and initPID all walk CRLF-terminated lines split on tabs.
' ToEditMode unlocks controls according to global settings and the restriction flags of the
' matching cradle device.
Option Explicit On

Imports System.Windows.Forms
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    'ReloadDevice用
    Public Sub ReloadDevice(ByVal id As Integer)
        ' m_ID must be set before RefreshDevice, because the main query filters IDS.ID by it.
        m_ID = id
        RefreshDevice()
        ' Rows are cleared first so that initSensor replaces the previous device's sensors instead
        ' of appending to them.
        dgvSensor.Rows.Clear()
        initSensor()
        ' OrElse checks the row count first, so Rows(0) is never indexed on an empty grid. This
        ' line only disables chkME and never re-enables it.
        If dgvSensor.Rows.Count = 0 OrElse dgvSensor.Rows(0).Cells("GASNAME").Value <> "HEX" Then chkME.Enabled = False
        ' initSensor locks the grid again, so the edit mode set before the reload is restored.
        If btnOK.Enabled Then ToEditMode()
    End Sub
    ''' <summary>
    ''' Copies the IDS, SETUP and OTHER row for m_ID into the controls by position. It then lets the
    ''' most recently loaded IDS record with the same serial number supply memo and operator.
    ''' Finally disconnects even when a step throws, and the modification flags after the Try are
    ''' cleared only when nothing escaped.
    ''' </summary>
    Private Sub RefreshDevice()
        Dim rs As OleDb.OleDbDataReader
        Dim SQL As String
        Dim cls As OleDbCon = Nothing

        Try
            cls = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' 基本

            SQL = "SELECT "
            ' The literal 'EAGLE2' sits at position 0 and becomes the model text. Positions run 0
            ' to 45 across this list, so inserting a column shifts every later index.
            ' BACKLIGHT_TIME, CONFIRMATION_BEEP, CONTRAST and HC_MODE each appear twice; the
            ' controls read the later copies at 33, 36, 37 and 42.
            SQL += " 'EAGLE2', SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
            SQL += " DATE_TIME, HC_MODE, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
            SQL += " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, ALARM_SILENCE,"
            SQL += " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, 0, ROMNO,"
            SQL += " [SUM], LOAD_DATE, [NOTE], CONTRAST, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, OXY_ALARM_TYPE,"
            SQL += " [LANGUAGE], AUTO_ZERO, SPAN_FACTOR, PASSWORD_ONOFF, [PASSWORD],"
            SQL += " BACKLIGHT_TIME, CONVERSION, DATA_LOG_CLEAR, CONFIRMATION_BEEP, CONTRAST, DATE_FORMAT,"
            SQL += " LBMODE, BARHOLE_TIME, BATTERY, HC_MODE,"
            SQL += " OTHER.LEAK_BUZZER, OTHER.CAT_UNIT, OTHER.OTHER_EV"
            SQL += " FROM IDS,"
            SQL += " SETUP,"
            SQL += " OTHER"
            SQL += "  WHERE "
            ' m_ID is an Integer, so CStr gives plain digits. The ID equality across all three
            ' tables yields no row if SETUP or OTHER lacks a matching ID.
            SQL += "      IDS.ID = " & CStr(m_ID)
            SQL += "  AND IDS.ID = SETUP.ID"
            SQL += "  AND IDS.ID = OTHER.ID"
            rs = cls.SelectSql(SQL)

            ' Only the first row is used. If no row matched, the GetValue calls below raise an
            ' exception, and the Finally block still disconnects.
            rs.Read()

            ' Model
            txtHeaderModel.Text = CStr(rs.GetValue(0))
            ' Serial No.
            txtHeaderSerialNo.Text = CStr(rs.GetValue(1))
            ' Station ID
            txtHeaderStationID.Text = CStr(rs.GetValue(3))
            ' User ID
            txtHeaderUserID.Text = CStr(rs.GetValue(4))
            ' Last Down Load Date/Time
            txtHeaderDateTime.Text = Format(rs.GetValue(5), "G")
            ' Last Load Date/Time
            txtHeaderLoadDate.Text = Format(rs.GetValue(21), "G")
            ' Advanced Cradle
            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(2))


            ' Parameter Setting-Calibration
            '   Serial No.
            txtSerialNo.Text = CStr(rs.GetValue(1))
            '   Station ID
            cmbStationID.Text = CStr(rs.GetValue(3))
            '   User ID
            cmbUserID.Text = CStr(rs.GetValue(4))
            '   Calibrate Interval
            nudCalInterval.Maximum = 365
            ' Maximum is raised to 365 before Value is assigned, because NumericUpDown throws
            ' ArgumentOutOfRangeException for a value outside Minimum to Maximum. DBNull2Zero
            ' turns a null limit into 0.
            nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(8))
            '   Sampling Interval
            nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(rs.GetValue(9))
            '   ROM No.
            txtRomNo.Text = CStr(rs.GetValue(19))
            '   SUM
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(20))
            '   Memo
            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(22))
            '   Operator
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(24))
            '   Cradle ROM No.
            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(25))
            '   Cradle SUM
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(26))


            ' Parameter Setting-Calibration Limit
            '   Alarm Latching (Cal.Limit)
            chkAlarmLatching.Checked = CBool(IIf(rs.GetValue(7) = 0, True, False))
            '   Alarm Silence
            chkAlarmSilence.Checked = CBool(rs.GetValue(14))
            '   ID/Tag Code/Station ID display
            chkIDDisp.Checked = CBool(rs.GetValue(10))
            '   Lunch Break
            chkLunchBreak.Checked = CBool(rs.GetValue(13))
            '   Cal. Limit
            Select Case CInt(rs.GetValue(12))
                ' Stored 2 selects Enable, 1 Disable and 0 None. Any other value, for example 5,
                ' falls back to Enable.
                Case 2
                    rdoCalLimitTypeEnable.Checked = True
                Case 1
                    rdoCalLimitTypeDisable.Checked = True
                Case 0
                    rdoCalLimitTypeNone.Checked = True
                Case Else
                    rdoCalLimitTypeEnable.Checked = True
            End Select
            '   O2 Alarm Type
            Select Case rs.GetValue(27)
                ' Values 0, 1 and 2 select L/H, L/LL and H/HH. Any other value checks nothing, so
                ' on a reload the previous device's radio selection remains.
                Case 0
                    rdoL_H.Checked = True
                Case 1
                    rdoL_LL.Checked = True
                Case 2
                    rdoH_HH.Checked = True
            End Select


            ' Parameter Setting-Option
            '   Language
            cmbLang.Items.Clear()
            ' Items are rebuilt on every refresh so the stored number works directly as an index.
            ' For example, 2 selects FRENCH, and a value outside 0 to 4 makes SelectedIndex throw.
            cmbLang.Items.Add("ENGLISH")
            cmbLang.Items.Add("SPANISH")
            cmbLang.Items.Add("FRENCH")
            cmbLang.Items.Add("ITALIAN")
            cmbLang.Items.Add("GERMAN")
            cmbLang.SelectedIndex = CInt(rs.GetValue(28))
            '   Cal. Reminder
            chkCalLimitDisp.Checked = CBool(rs.GetValue(11))
            '   Log Overwrite
            chkLogOverwirte.Checked = CBool(rs.GetValue(16))
            '   Auto Zero Calibrate
            chkAutoZero.Checked = CBool(rs.GetValue(29))
            '   Span Factor Display
            chkSpanFactorDisp.Checked = CBool(rs.GetValue(30))
            '   Enable Passwd.
            chkEnablePasswd.Checked = CBool(rs.GetValue(31))
            '   User Password
            If rs.GetValue(32) Is System.DBNull.Value Then
                ' A null password is shown as the four-digit default "0000".
                txtUserPasswd.Text = "0000"
            Else
                txtUserPasswd.Text = CStr(rs.GetValue(32))
            End If
            '   Backlight
            nudBacklight.Value = CDec(rs.GetValue(33))
            '   Relative Response
            chkRelativeResponse.Checked = CBool(rs.GetValue(34))
            '   Data & Log Clear
            chkLogaClear.Checked = CBool(rs.GetValue(35))
            '   Beep
            cmbBeep.Items.Clear()
            ' Position 36 indexes this list; stored 3, for example, shows LIGHT & BEEP.
            cmbBeep.Items.Add("OFF")
            cmbBeep.Items.Add("LIGHT ONLY")
            cmbBeep.Items.Add("BEEP ONLY")
            cmbBeep.Items.Add("LIGHT & BEEP")
            cmbBeep.SelectedIndex = CInt(rs.GetValue(36))
            '   Contrast
            nudContrast.Value = CDec(rs.GetValue(37))
            '  Date/Time Format
            cmbDateTime.Items.Clear()

            ' Stored 0 shows month-first and 1 shows day-first format.
            cmbDateTime.Items.Add("MM/DD/YYYY")
            cmbDateTime.Items.Add("DD/MM/YYYY")
            cmbDateTime.SelectedIndex = CInt(rs.GetValue(38))
            '   LB Mode
            cmbLBmode.Items.Clear()
            ' Position 39 selects one of these four modes by index 0 to 3.
            cmbLBmode.Items.Add("OFF")
            cmbLBmode.Items.Add("LEAK CHECK ONLY")
            cmbLBmode.Items.Add("BAR HOLE ONLY")
            cmbLBmode.Items.Add("BH & LC")
            cmbLBmode.SelectedIndex = CInt(rs.GetValue(39))
            '   Bar Hole Check Timer
            Select Case rs.GetValue(40)
                ' The stored code maps to seconds: 0 to 30, 1 to 45 and 2 to 60. Other codes leave
                ' nudBhTime unchanged.
                Case 0
                    nudBhTime.Value = 30
                Case 1
                    nudBhTime.Value = 45
                Case 2
                    nudBhTime.Value = 60
            End Select
            'キャビネットは、WB/BH設定できない
            Dim dev As BaseDevice
            ' dev is Nothing when the serial number is not found in g_Cradles, and then no control
            ' is disabled. Controls disabled here are not re-enabled anywhere in this method.
            dev = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            If Not (dev Is Nothing) Then
                If dev.invalidWB Then
                    cmbLBmode.Enabled = False       ' WB、BH
                    nudBhTime.Enabled = False       ' BH Timer
                End If
            End If

            '   Battery
            cmbBattery.Items.Clear()
            ' Stored 0 shows ALKALINE and 1 shows Ni-MH.
            cmbBattery.Items.Add("ALKALINE")
            cmbBattery.Items.Add("Ni-MH")
            cmbBattery.SelectedIndex = CInt(rs.GetValue(41))
            '   Cat. Unit
            cmbCatUnit.Items.Clear()
            ' The index comes from position 42, the second HC_MODE column.
            cmbCatUnit.Items.Add("ppm ONLY")
            cmbCatUnit.Items.Add("%LEL ONLY")
            cmbCatUnit.Items.Add("vol% ONLY")
            cmbCatUnit.Items.Add("CHANGE OK")
            cmbCatUnit.SelectedIndex = CInt(rs.GetValue(42))

            If Not (dev Is Nothing) Then
                ' When the device sets invalidLP, the selection is still loaded but cannot be
                ' changed.
                If dev.invalidLP Then
                    cmbCatUnit.Enabled = False
                End If
            End If

            '   Leak Buzzer
            chkLeakBuzzer.Checked = CBool(rs.GetValue(43))

            '------O2 Reverse Disp Cat Unit追加----------------------------------------
            cmbCatDispUnit.Items.Clear()

            ' Position 44, the CAT_UNIT column, indexes this list: 0 is %LEL, 1 is vol% and 2 is
            ' ppm.
            cmbCatDispUnit.Items.Add("%LEL")
            cmbCatDispUnit.Items.Add("vol%")
            cmbCatDispUnit.Items.Add("ppm")
            cmbCatDispUnit.SelectedIndex = CInt(rs.GetValue(44))

            '------Default Measurement追加----------------------------------------
            '１つ前の状態を保存
            Dim stat As Boolean
            ' The flag is raised around setting chkME and then restored to its earlier value
            ' rather than to False, so a caller that had already raised it keeps it raised.
            stat = m_DoNotExec
            m_DoNotExec = True

            chkME.Checked = CBool(rs.GetValue(45))

            '状態も戻す
            m_DoNotExec = stat

            ' The first reader is closed before rs is reused for the second query on the same
            ' connection.
            rs.Close()


            ' Calibration History (IDS)
            Dim strID As String = ""
            Dim strNote As String = ""

            ' Every IDS record with this serial number comes back, newest LOAD_DATE first, and
            ' only the first is read. Its memo and operator replace the values from the m_ID
            ' record only when they are not null. For example, an older m_ID record with note A
            ' and a newest record with a null note keeps A.
            SQL = "SELECT ID, [NOTE], OPERATOR"
            SQL += " FROM IDS "
            ' The serial number is text, so it goes through cls.Val2SqlStr, unlike the numeric ID
            ' in the first query.
            SQL += " WHERE SERIALNO = " & cls.Val2SqlStr(txtHeaderSerialNo.Text)
            SQL += " ORDER BY LOAD_DATE DESC "
            rs = cls.SelectSql(SQL)
            If rs.Read() Then
                If Not (rs.GetValue(1) Is System.DBNull.Value) Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(1))
                End If
                If Not (rs.GetValue(2) Is System.DBNull.Value) Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(2))
                End If
            End If
            rs.Close()

            ' Records the memo as finally shown, after any override from the newest record.
            m_OrgMemo = txtMemo.Text

            'serial No "16文字以上はFF表示"
            txtSerialNo.MaxLength = 20


            rs.Close()

        Finally
            ' cls is still Nothing if the OleDbCon constructor itself threw, which is why it is
            ' checked before Disconnect.
            If Not (cls Is Nothing) Then
                cls.Disconnect()
            End If
        End Try

        'vuChecker
        m_IsModify = False
        ' Both flags are reset after the load completes. This line is not reached when an
        ' exception escaped the Try.
        m_IsModifyComment = False

    End Sub

    ''' <summary>
    ''' Fills the station and user grids and combo boxes from two CRLF-terminated texts. Each line's
    ''' second tab field becomes the name, and the No column is renumbered from 1 instead of copying
    ''' the first field. For example, "1&lt;tab&gt;A", CRLF, "2&lt;tab&gt;B", CRLF gives rows 1 A
    ''' and 2 B. Text after the last CRLF is ignored, and a line without a tab has no index 1, so it
    ''' throws.
    ''' </summary>
    Private Sub initStationUser(ByVal StationTsv As String, ByVal UserTsv As String)

        ' Tsv to Station Table
        Dim buf As String
        Dim tsvPos As Integer
        Dim i As Integer

        Dim wstrData(1) As String
        Dim tsvRow() As String
        Dim TAB As String

        TAB = Chr(9)

        With dgvStation

            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            ' ColumnCount must be set before Columns(i) is touched, since setting it creates the
            ' columns.
            .ColumnCount = 2
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            .Columns(0).Name = "No"
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(0).ReadOnly = True
            .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            .Columns(1).Name = "Station"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(1).ReadOnly = False
        End With

        ' Only the combo box is cleared. Grid rows are not cleared here, so a second call appends
        ' to the existing rows.
        cmbStationID.Items.Clear()

        'Station Table
        i = 0
        Do
            ' InStr is 1-based and returns 0 when no CRLF remains. Mid up to pos-1 drops the line
            ' break, and Mid from pos+2 skips both of its characters. For example, "A<tab>B",
            ' CRLF, "C" gives line "A<tab>B" and leaves "C", which ends the loop.
            tsvPos = InStr(StationTsv, vbCrLf)
            If tsvPos = 0 Then
                Exit Do
            End If

            buf = Mid(StationTsv, 1, tsvPos - 1)

            tsvRow = buf.Split(TAB)

            wstrData(0) = CStr(i + 1)
            wstrData(1) = tsvRow(1)
            dgvStation.Rows.Add(wstrData)

            cmbStationID.Items.Add(tsvRow(1))

            i = i + 1
            StationTsv = Mid(StationTsv, tsvPos + 2)
        Loop

        ' The user grid gets the same two-column layout as the station grid.
        With dgvUser

            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            .ColumnCount = 2
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            .Columns(0).Name = "No"
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(0).ReadOnly = True
            .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            .Columns(1).Name = "User"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(1).ReadOnly = False

        End With

        cmbUserID.Items.Clear()

        'User Table
        i = 0
        ' Parsed exactly like the station loop: the second field becomes the name, and the row
        ' number is counted locally.
        Do
            tsvPos = InStr(UserTsv, vbCrLf)
            If tsvPos = 0 Then
                Exit Do
            End If

            buf = Mid(UserTsv, 1, tsvPos - 1)

            tsvRow = buf.Split(TAB)

            wstrData(0) = CStr(i + 1)
            wstrData(1) = tsvRow(1)
            dgvUser.Rows.Add(wstrData)

            cmbUserID.Items.Add(tsvRow(1))

            i = i + 1
            UserTsv = Mid(UserTsv, tsvPos + 2)
        Loop

    End Sub

    ''' <summary>
    ''' Sets the available count and configures two eight-column grids. CRLF-terminated lines are
    ''' split on tabs and added whole. The first five go to the user-defined grid and the rest to
    ''' the predefined grid, with fields in column order: No, Name, Long Name, Factor, 1st, 2nd,
    ''' Ratio, Volt.
    ''' </summary>
    Private Sub initConversion(ByVal ConversionTsv As String, ByVal ConversionCnt As Integer)

        Dim i As Integer

        Dim buf As String
        Dim tsvPos As Integer
        Dim tsvRow() As String
        Dim TAB As String

        Dim color As Color

        TAB = Chr(9)

        ' The value must lie within nudAvail's Minimum and Maximum, or NumericUpDown throws.
        nudAvail.Value = ConversionCnt


        'Conversion Grid-pre
        With dgvPredefine

            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            .ColumnCount = 8
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(i).ReadOnly = True
            Next

            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            color = dgvPredefine.DefaultCellStyle.BackColor
            ' Every predefined cell takes the row-header background. Columns 4 and 5 are the only
            ' ones whose column ReadOnly is cleared, while the grid itself stays ReadOnly.
            dgvPredefine.DefaultCellStyle.BackColor = dgvPredefine.RowHeadersDefaultCellStyle.BackColor

        End With

        dgvPredefine.Columns(0).Name = "No"
        dgvPredefine.Columns(1).Name = "Name"
        dgvPredefine.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvPredefine.Columns(2).Name = "Long Name"
        dgvPredefine.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvPredefine.Columns(3).Name = "Factor"
        dgvPredefine.Columns(4).Name = "1st"
        dgvPredefine.Columns(4).ReadOnly = False
        dgvPredefine.Columns(5).Name = "2nd"
        dgvPredefine.Columns(5).ReadOnly = False
        dgvPredefine.Columns(6).Name = "Ratio"
        dgvPredefine.Columns(7).Name = "Volt"
        dgvPredefine.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        'Conversion Grid-User
        With dgvUserdefine

            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            .ColumnCount = 8
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(i).ReadOnly = False
            Next

            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(0).Name = "No"
            .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
            .Columns(0).ReadOnly = True
            .Columns(1).Name = "Name"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(2).Name = "Long Name"
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(3).Name = "Factor"
            .Columns(4).Name = "1st"
            .Columns(5).Name = "2nd"
            .Columns(6).Name = "Ratio"
            .Columns(7).Name = "Volt"
            .Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        End With

        i = 0
        Do
            tsvPos = InStr(ConversionTsv, vbCrLf)
            If tsvPos = 0 Then
                Exit Do
            End If

            buf = Mid(ConversionTsv, 1, tsvPos - 1)

            tsvRow = buf.Split(TAB)
            If (i < 5) Then
                dgvUserdefine.Rows.Add(tsvRow)
            Else
                dgvPredefine.Rows.Add(tsvRow)
            End If

            i = i + 1
            ConversionTsv = Mid(ConversionTsv, tsvPos + 2)
        Loop

    End Sub


    ''' <summary>
    ''' Configures two identical 13-column PID grids, with columns 0 to 6 locked and 7 to 12
    ''' unlocked at column level. Each CRLF-terminated line is copied as one row of tab fields. Row
    ''' index 16 of each grid then gets back the grid's original cell background. Each text
    ''' therefore needs at least 17 lines, or Rows(16) throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub initPID(ByVal PIDHighTsv As String, ByVal PIDLowTsv As String)

        Dim buf As String
        Dim i As Integer
        Dim tsvPos As Integer
        Dim tsvRow() As String
        Dim TAB As String

        Dim color As Color

        Dim j As Integer

        TAB = Chr(9)


        With dgvHighRange
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            .ColumnCount = 13
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            dgvHighRange.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' The original default background is captured before being replaced, so it can be
            ' reapplied to row 16 after the rows exist.
            color = .DefaultCellStyle.BackColor
            .DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            For i = 0 To 6
                .Columns(i).ReadOnly = True
            Next

            .Columns(0).Name = "No"
            .Columns(1).Name = "Name"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(2).Name = "Long Name"
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(3).Name = "FullScale"
            .Columns(4).Name = "Point"
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(5).Name = "Unit"
            .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            .Columns(6).Name = "Digit"
            For i = 7 To 12
                .Columns(i).ReadOnly = False
            Next

            .Columns(7).Name = "1st"
            .Columns(8).Name = "2nd"
            .Columns(9).Name = "STEL"
            .Columns(10).Name = "TWA"
            .Columns(11).Name = "AutoCal"
            .Columns(12).Name = "Factor"
        End With

        'PID High Range Grid
        i = 0
        Do
            tsvPos = InStr(PIDHighTsv, vbCrLf)
            If tsvPos = 0 Then
                Exit Do
            End If

            ' PID HR
            buf = Mid(PIDHighTsv, 1, tsvPos - 1)
            tsvRow = buf.Split(TAB)
            dgvHighRange.Rows.Add(tsvRow)

            i = i + 1
            PIDHighTsv = Mid(PIDHighTsv, tsvPos + 2)
        Loop


        ' Only the 17th row regains the original background, which sets it apart from the
        ' header-coloured rows around it.
        For i = 0 To dgvHighRange.ColumnCount - 1
            dgvHighRange.Rows(16).Cells(i).Style.BackColor = color
        Next


        'PID Low Range Grid
        With dgvLowRange
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .ReadOnly = True

            .ColumnCount = 13
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            dgvLowRange.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' color is captured again because the low-range grid may start with its own default
            ' background.
            color = .DefaultCellStyle.BackColor
            .DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            For i = 0 To 6
                .Columns(i).ReadOnly = True
            Next

            .Columns(0).Name = "No"
            .Columns(1).Name = "Name"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(2).Name = "Long Name"
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(3).Name = "FullScale"
            .Columns(4).Name = "Point"
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(5).Name = "Unit"
            .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(6).Name = "Digit"

            For i = 7 To 12
                .Columns(i).ReadOnly = False
            Next

            .Columns(7).Name = "1st"
            .Columns(8).Name = "2nd"
            .Columns(9).Name = "STEL"
            .Columns(10).Name = "TWA"
            .Columns(11).Name = "AutoCal"
            .Columns(12).Name = "Factor"
        End With

        'PID Low
        i = 0
        Do
            tsvPos = InStr(PIDLowTsv, vbCrLf)
            If tsvPos = 0 Then
                Exit Do
            End If

            buf = Mid(PIDLowTsv, 1, tsvPos - 1)
            tsvRow = buf.Split(TAB)
            dgvLowRange.Rows.Add(tsvRow)

            i = i + 1
            PIDLowTsv = Mid(PIDLowTsv, tsvPos + 2)
        Loop

        ' Same treatment as the high-range grid, using j as the column counter.
        For j = 0 To dgvLowRange.ColumnCount - 1
            dgvLowRange.Rows(16).Cells(j).Style.BackColor = color
        Next

    End Sub

    ''' <summary>
    ''' Enables editing as far as the global settings allow, and always enables btnOK; ReloadDevice
    ''' reads btnOK to restore this mode. The device's invalidLJ, invalidLI and invalidLO flags
    ''' decide each import pair. A restricted device has both import and export disabled, while an
    ''' unrestricted one has only import enabled and export left as it was.
    ''' </summary>
    Public Sub ToEditMode()

        Dim dev As BaseDevice
        ' dev is Nothing for a serial number not in g_Cradles, and is then treated as
        ' unrestricted.
        dev = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
        If g_Setting.CanDeviceParameterSetting = True Then

            If Not (dev Is Nothing) AndAlso dev.invalidLJ Then
                btnPIDHighExport.Enabled = False
                btnPIDHighImport.Enabled = False
            Else
                btnPIDHighImport.Enabled = True
            End If

            If Not (dev Is Nothing) AndAlso dev.invalidLI Then
                btnPIDLowExport.Enabled = False
                btnPIDLowImport.Enabled = False
            Else
                btnPIDLowImport.Enabled = True
            End If

            If Not (dev Is Nothing) AndAlso dev.invalidLO Then
                btnConvExport.Enabled = False
                btnConvImport.Enabled = False
            Else
                btnConvImport.Enabled = True
            End If

            btnStationImport.Enabled = True
            btnUserImport.Enabled = True

            pnlParameterSetting1.Enabled = True
            pnlParameterSetting2.Enabled = True

            pnlOption1.Enabled = True

            pnlOption2.Enabled = True

            txtMemo.ReadOnly = False

            dgvSensor.ReadOnly = False

        End If

        ' The sensor choice grids depend on a separate setting, so they can be editable even when
        ' parameter setting is off.
        If g_Setting.CanDeviceSensorChoice = True Then
            dgvChannel.ReadOnly = False
            dgvChannelOther.ReadOnly = False
            dgvGasName.ReadOnly = False
            dgvGasNameOther.ReadOnly = False
        End If

        ' The ROM panel is only ever shown here, never hidden.
        If g_Setting.VisibleManagementCode = True Then
            pnlROM.Visible = True
        End If

        ' 編集中はOKボタン使用可能に
        btnOK.Enabled = True

    End Sub

End Class
