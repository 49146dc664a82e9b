' Builds the device detail form for one record, keyed by m_ID. On load it sets up the sensor grid,
' fills one row per sensor slot from the PORT table, then adds the station, the user and an
' optional suffix on the first sensor's name from TABLE_DATA2012. initSensor calls SensorSetup to
' create the 14 grid columns before it adds rows, and initTableData must follow initSensor because
' it edits row 0. Each database routine opens its own connection, disconnects it in Finally, and
' on any failure logs it and shows one error message instead of throwing. On close, unsaved
' changes are confirmed and the device's cradle polling is switched back on.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Record key used by both queries below; it is never assigned in this file.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag stays False for the whole load and becomes True only at the last line, so it is
        ' still False if any earlier step throws.
        m_DoneFormLoad = False

        Cursor.Current = Cursors.WaitCursor
        ' The size the form opens with becomes its minimum, so the user can enlarge the form but
        ' not shrink it below the designed layout.
        MinimumSize = New Size(Width, Height)

        Font = g_Setting.Font

        ' The image is read from the bmp folder under the startup directory; if the file is
        ' missing, File.OpenRead throws out of this handler.
        btnViewLogs.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\MainLog.gif"))

        ' Clearing the tabs and adding them back fixes the tab set and order to these three pages,
        ' whatever the designer holds.
        tabInstrument.TabPages.Clear()
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)
        tabInstrument.TabPages.Add(tpgStationUser)

        ' initSensor must run first, because initTableData edits row 0.
        Call initSensor()
        Call initTableData()

        RefreshDevice()

        ' This runs again after RefreshDevice. SensorSetup can only hide this column, but this
        ' line can also show it. Both lines are skipped when initSensor failed before adding the
        ' columns or rows; indexing them would throw.
        If dgvSensor.Columns.Count > 13 Then dgvSensor.Columns(13).Visible = chkBumpFunction.Checked

        ' Selects the Warning cell of the first sensor row, because column 0 holds the read-only
        ' sensor name.
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)

        ' Only this model text swaps the window icon; every other model keeps the default icon.
        If txtHeaderModel.Text = "GX-2012" Then Icon = New Icon(Application.StartupPath & "\bmp\GX2012.ico")


        ' The serial number from the header becomes the window title.
        Text = txtHeaderSerialNo.Text

        Cursor.Current = Cursors.Default

        m_DoneFormLoad = True
    End Sub

    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Only a form with unsaved edits gets the prompt; an unmodified form closes without
        ' touching polling.
        If m_IsModify Or m_IsModifyComment Then
            Dim strMsg = g_ClsAppMessage.GetMessage("Message056")
            Dim res As DialogResult = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.Cancel Then
                ' Cancel keeps the form open with its edits.
                e.Cancel = True
            Else
                ' The device is looked up by the serial number shown in the header; if none
                ' matches, the form closes without re-enabling anything.
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
                If Not dev Is Nothing Then
                    dev.Cradle.EnablePolling = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the station, user and HC fields of record m_ID from TABLE_DATA2012, passes station and
    ''' user to initStationUser, and stores HC_NO in mHcTableNo. A missing row, an HC_NO past the
    ''' end of the HC list, or an HC line with too few fields each raise an exception, which the
    ''' Catch logs and reports while the form stays open.
    ''' </summary>
    Private Sub initTableData()
        Dim m_conn As OleDbCon = Nothing
        Dim dbRead As OleDb.OleDbDataReader

        Try
            m_conn = New OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)
            Dim strReadDB As String = "SELECT "
            strReadDB = strReadDB & "[USER],"
            strReadDB = strReadDB & "STATION,"
            strReadDB = strReadDB & "HC_NO,"
            strReadDB = strReadDB & "HC_LIST"
            strReadDB = strReadDB & " FROM TABLE_DATA2012"
            strReadDB = strReadDB & " WHERE "
            strReadDB = strReadDB & " ID = " & m_ID

            dbRead = m_conn.SelectSql(strReadDB)
            ' The result of Read is not checked; if no row exists for m_ID, the first GetValue
            ' throws into the Catch.
            dbRead.Read()

            Dim mUser As String = dbRead.GetValue(0)
            Dim mStation As String = dbRead.GetValue(1)
            mHcTableNo = dbRead.GetValue(2)
            Dim mHCList As String = dbRead.GetValue(3)

            dbRead.Close()

            ' Station and user are applied before the HC step, so they still show if parsing the
            ' HC list fails.
            initStationUser(mStation, mUser)

            If mHcTableNo > 0 Then
                ' HC_NO is a 1-based index into the CR-separated HC_LIST, and each entry holds
                ' tab-separated fields. For example, HC_NO = 2 picks arr(1), the second line, and
                ' val(5) is its sixth field.
                Dim arr() As String = mHCList.Split(vbCr)
                Dim hcdata As String = arr(mHcTableNo - 1)
                Dim val() As String = hcdata.Split(vbTab)
                ' An empty slot keeps its "---(---)" text; otherwise the field is appended, so
                ' "A(B)" becomes "A(B) - F", where F is val(5).
                If dgvSensor.Rows(0).Cells("SensorFullName").Value <> "---(---)" Then
                    dgvSensor.Rows(0).Cells("SensorFullName").Value = dgvSensor.Rows(0).Cells("SensorFullName").Value & " - " & val(5)
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not m_conn Is Nothing Then
                m_conn.Disconnect()
                m_conn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads five sensor slots from one PORT row into dgvSensor, one grid row per slot in slot
    ''' order, then marks which cells are locked and greyed. Rows are added only after SensorSetup
    ''' has built the columns. The row order is what the row-index rules below and the row 0 edit in
    ''' initTableData rely on.
    ''' </summary>
    Private Sub initSensor()
        Dim m_conn As OleDbCon = Nothing
        Dim dbRead As OleDb.OleDbDataReader

        Try
            m_conn = New OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)
            Dim strReadDB As String = "SELECT "
            ' Each pass appends the same 14 fields with the slot number as a suffix, so the query
            ' returns 70 columns; only the last field of slot 5 leaves out the comma before FROM.
            For idx As Integer = 1 To 5
                strReadDB = strReadDB & "GASNAME" & idx & ","
                strReadDB = strReadDB & "FULL_SCALE" & idx & ","
                strReadDB = strReadDB & "POINT" & idx & ","
                strReadDB = strReadDB & "DIGIT" & idx & ","
                strReadDB = strReadDB & "UNIT" & idx & ","
                strReadDB = strReadDB & "WARNING" & idx & ","
                strReadDB = strReadDB & "ALARM" & idx & ","
                strReadDB = strReadDB & "STEL" & idx & ","
                strReadDB = strReadDB & "TWA" & idx & ","
                strReadDB = strReadDB & "AUTO_CAL" & idx & ","
                strReadDB = strReadDB & "CAL_DATE" & idx & ","
                strReadDB = strReadDB & "SENSOR_TYPE" & idx & ","
                strReadDB = strReadDB & "BUMP_DATE" & idx & ","
                strReadDB = strReadDB & "CHANNEL_MAP" & idx & IIf(idx = 5, "", ",")
            Next
            strReadDB = strReadDB & " FROM PORT"
            strReadDB = strReadDB & "  WHERE ID = " & m_ID

            dbRead = m_conn.SelectSql(strReadDB)
            dbRead.Read()

            ' The columns must exist before ln is sized from their count below.
            Call SensorSetup()

            ' This is the stride between slots in the reader: field k of slot n is at n * 14 + k,
            ' in the order the loop above selects them. For slot 2, WARNING (k = 5) is column 33
            ' and CAL_DATE (k = 10) is column 38. Reordering the SELECT shifts every offset.
            Dim colCount As Integer = 14
            Dim ln(dgvSensor.Columns.Count - 1) As String

            For sensorIdx As Integer = 0 To 4
                ' A gas name of "---" marks an empty slot.
                If dbRead.GetValue(sensorIdx * colCount) = "---" Then
                    ln(0) = "---(---)"
                Else
                    ' Builds "name(full scale unit)", formatting the full scale with the slot's
                    ' POINT value, the same value passed for the four thresholds below.
                    ln(0) = dbRead.GetValue(sensorIdx * colCount) & "(" & _
                    g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 1)), _
                                                CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & _
                                                g_ClsOther.CodeUnitStr(CInt(dbRead.GetValue(sensorIdx * colCount + 4))) & ")"
                End If
                ' Columns 1 to 4 get WARNING, ALARM, STEL and TWA, each formatted with the same
                ' POINT value.
                ln(1) = g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 5)), _
                                                    CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                    enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                ln(2) = g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 6)), _
                                                    CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                    enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                ln(3) = g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 7)), _
                                                    CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                    enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                ln(4) = g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 8)), _
                                                    CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                    enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                If dbRead.GetValue(sensorIdx * colCount) = "---" Then
                    ' Empty slots show the NODATA rendering in Auto Cal. and Last Calibration
                    ' instead of their stored values.
                    ln(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, CInt(dbRead.GetValue(sensorIdx * colCount + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    ln(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, CInt(dbRead.GetValue(sensorIdx * colCount + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    ln(5) = g_ClsOther.GasValueAtFormat(CSng(dbRead.GetValue(sensorIdx * colCount + 9)), _
                                                        CInt(dbRead.GetValue(sensorIdx * colCount + 2)), _
                                                        enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    ln(6) = Format(dbRead.GetValue(sensorIdx * colCount + 10), "G")
                End If
                ' Hidden columns 7 to 12 keep the unformatted full scale, point, digit, unit code,
                ' sensor type and gas name as strings, so these values stay available from the
                ' grid by column name.
                ln(7) = CStr(dbRead.GetValue(sensorIdx * colCount + 1))
                ln(8) = CStr(dbRead.GetValue(sensorIdx * colCount + 2))
                ln(9) = CStr(dbRead.GetValue(sensorIdx * colCount + 3))
                ln(10) = CStr(dbRead.GetValue(sensorIdx * colCount + 4))
                ln(11) = CStr(dbRead.GetValue(sensorIdx * colCount + 11))
                ln(12) = CStr(dbRead.GetValue(sensorIdx * colCount + 0))
                ' Last Bump test follows the same empty-slot rule as the calibration columns.
                If dbRead.GetValue(sensorIdx * colCount) = "---" Then
                    ln(13) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, CInt(dbRead.GetValue(sensorIdx * colCount + 2)), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    ln(13) = Format(dbRead.GetValue(sensorIdx * colCount + 12), "G")
                End If
                ' All 14 entries of ln are overwritten on every pass, so reusing one array carries
                ' no value from one slot into the next row.
                dgvSensor.Rows.Add(ln)

            Next

            dbRead.Close()

            cmbSensor.Visible = False
            'Set first column all backcolor to DataGridView row header backcolor
            For rowIdx As Integer = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(rowIdx).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                ' Last Calibration is locked and greyed on every row.
                dgvSensor.Rows(rowIdx).Cells(6).ReadOnly = True
                dgvSensor.Rows(rowIdx).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                ' The row index equals the slot index, so only rows 2 and 3 keep STEL and TWA
                ' unlocked.
                If rowIdx <> 2 And rowIdx <> 3 Then 'Stel, Twa
                    dgvSensor.Rows(rowIdx).Cells(3).ReadOnly = True
                    dgvSensor.Rows(rowIdx).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                    dgvSensor.Rows(rowIdx).Cells(4).ReadOnly = True
                    dgvSensor.Rows(rowIdx).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If

                ' With five slots this is row 4, whose Warning and Alarm cells are also locked.
                If rowIdx = dgvSensor.Rows.Count - 1 Then
                    dgvSensor.Rows(rowIdx).Cells(1).ReadOnly = True
                    dgvSensor.Rows(rowIdx).Cells(1).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                    dgvSensor.Rows(rowIdx).Cells(2).ReadOnly = True
                    dgvSensor.Rows(rowIdx).Cells(2).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If

                ' A slot of type OTHER has all four threshold cells locked, whatever the rules
                ' above left open.
                If dgvSensor.Rows(rowIdx).Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOTHER Then
                    For Idx As Integer = 1 To 4
                        dgvSensor.Rows(rowIdx).Cells(Idx).ReadOnly = True
                        dgvSensor.Rows(rowIdx).Cells(Idx).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    Next
                End If

                ' Last Bump test is locked and greyed on every row.
                dgvSensor.Rows(rowIdx).Cells(13).ReadOnly = True
                dgvSensor.Rows(rowIdx).Cells(13).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not m_conn Is Nothing Then
                m_conn.Disconnect()
                m_conn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the fixed 14-column layout of dgvSensor that initSensor fills. The user cannot add,
    ''' delete or resize rows, and the grid starts read-only.
    ''' </summary>
    Private Sub SensorSetup()
        With dgvSensor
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

            ' Setting ColumnCount creates the columns that the names below and the ln array in
            ' initSensor depend on.
            .ColumnCount = 14

            .Columns(0).Name = "SensorFullName"
            .Columns(0).HeaderText = "Sensor"
            ' Only the sensor name column is left-aligned; every other cell uses the right
            ' alignment set above.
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
            .Columns(13).Name = "BUMP_DATE"
            .Columns(13).HeaderText = "Last Bump test"

            ' Hides columns 7 to 12, the raw values; column 13, Last Bump test, is handled by the
            ' checkbox on the next line.
            For colIdx As Integer = 7 To .Columns.Count - 2
                .Columns(colIdx).Visible = False
            Next
            If chkBumpFunction.Checked = False Then .Columns(13).Visible = False

            ' Sorting is disabled so rows stay in slot order, which the row-index rules in
            ' initSensor and the row 0 edit in initTableData depend on.
            For i As Integer = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End With
    End Sub
End Class
