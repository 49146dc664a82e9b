' Builds and fills the detail grids of the device form from one device record, selected by m_ID,
' in an OleDb database. initDetails opens one connection and runs four queries in turn. SETUP
' fills dgvSetup, a join of FACTORY, SETUP and CAT_ALARM fills dgvFactory, OTHER fills dgvOther,
' and INTERNAL is split across dgvME and dgvZeroSpan. Before each grid is filled, one of the three
' setup methods fixes its columns, so names such as H2 exist when rows are added. Labels come from
' g_ClsAppMessage keys, and any failure is logged and shown before the connection is closed.
Imports DockingE2.General


Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

#Region "Variable"

#End Region


#Region "Method"

    ''' <summary>
    ''' Lays out dgvME as four fixed columns named Item, Normal, ME and H2. initDetails later finds
    ''' the H2 cell by this name, so renaming the column breaks the styling there. Only the value
    ''' columns are editable, and Item is locked and coloured like a row header so it reads as a
    ''' label.
    ''' </summary>
    Private Sub DetailMESetup()
        With dgvME
            ' Adjust grid
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False

            ' Disable auto function for current row
            .AllowUserToAddRows = False
            ' With adding turned off there is no blank new-row at the end, so initDetails can
            ' treat Rows.Count - 1 as the row it has just added.
            .AllowUserToDeleteRows = False

            ' Adjust header
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            ' Adjust column
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            ' Specify format of column
            .ColumnCount = 4
            ' All values align right, and then column 0 is switched back to left for the labels.
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Adjust header of column
            For intIndex As Integer = 0 To .ColumnCount - 1
                ' With sorting off, rows stay in the order initDetails adds them, which its
                ' per-row read-only and colour rules depend on.
                .Columns(intIndex).SortMode = DataGridViewColumnSortMode.NotSortable
            Next intIndex

            ' Adjust cell of column
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            ' Label cells take the row-header colour because the row headers themselves are
            ' hidden.
            .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
            .Columns(0).ReadOnly = True
            ' Adjust cell of column
            .Columns(1).Name = "Normal"
            .Columns(1).ReadOnly = False
            ' Adjust cell of column
            .Columns(2).Name = "ME"
            .Columns(2).ReadOnly = False
            ' Adjust cell of column
            .Columns(3).Name = "H2"
            .Columns(3).ReadOnly = False
        End With
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' show parameter calibration
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Private Sub DetailZeroSpanSetup()
        ' Lays out dgvZeroSpan as three columns named Item, ZERO and SPAN. Unlike dgvME, the whole
        ' grid is read-only and every cell takes the row-header colour, so it only displays the
        ' OXY, H2S and CO pairs that initDetails adds.
        With dgvZeroSpan
            ' Adjust grid
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False

            ' Disable auto function for current row
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            ' Adjust header
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .ReadOnly = True

            ' Adjust column
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            ' Duplicate colour of row header to cell
            .DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            ' Specify format of column
            .ColumnCount = 3
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Adjust header of column
            For intIndex As Integer = 0 To .ColumnCount - 1
                .Columns(intIndex).SortMode = DataGridViewColumnSortMode.NotSortable
            Next intIndex

            ' Adjust cell of column
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            ' Adjust cell of column
            .Columns(1).Name = "ZERO"
            ' Adjust cell of column
            .Columns(2).Name = "SPAN"
        End With
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' show parameter setup
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Private Sub DetailSetup(ByVal dgv As DataGridView)
        ' Shared layout for dgvSetup, dgvFactory and dgvOther: three columns named Item, Value and
        ' Comb, with headers hidden and columns filling the width. Item and Comb are read-only and
        ' Comb is hidden, so Value is the only column a user can type into. Unlike the other two
        ' grids, these allow column resizing.
        With dgv
            ' Adjust grid
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = True

            ' Disable auto function for current row
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            ' Adjust header
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            ' Adjust column
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Specify format of column
            .ColumnCount = 3

            ' Adjust header of column
            For intIndex As Integer = 0 To .ColumnCount - 1
                .Columns(intIndex).SortMode = DataGridViewColumnSortMode.NotSortable
            Next intIndex

            ' Specify format of column
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Adjust cell of column
            .Columns(0).Name = "Item"
            .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
            .Columns(0).ReadOnly = True
            ' Adjust cell of column
            .Columns(1).Name = "Value"
            .Columns(1).ReadOnly = False
            ' Adjust cell of column
            .Columns(2).Name = "Comb"
            .Columns(2).ReadOnly = True
            ' Comb exists in every grid built here but is never shown.
            .Columns(2).Visible = False
        End With
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' show initialized parameter
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Private Sub initDetails()
        Dim rd As OleDb.OleDbDataReader
        ' Starts as Nothing so that Finally can tell whether a connection was ever created.
        Dim cn As OleDbCon = Nothing
        Dim strMessage As String
        Dim strSQL As String
        Dim strCell() As String

        Try
            ' One connection serves all four queries and is released only in Finally.
            cn = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            ' Setup
            strSQL = "SELECT "
            ' The order of this column list sets the GetValue indices below. DATE_FORMAT is 0 and
            ' LANGUAGE is 23, so inserting or moving a column shifts every later grid row.
            strSQL = strSQL + "DATE_FORMAT,"
            strSQL = strSQL + "BATTERY,"
            strSQL = strSQL + "HC_MODE,"
            strSQL = strSQL + "CONVERSION,"
            strSQL = strSQL + "OXY_ALARM_TYPE,"
            strSQL = strSQL + "ALARM_PATTERN,"
            strSQL = strSQL + "ALARM_SILENCE,"
            strSQL = strSQL + "ID_DISP,"
            strSQL = strSQL + "BACKLIGHT_TIME,"
            strSQL = strSQL + "AUTO_ZERO, "
            strSQL = strSQL + "OVERWRITE,"
            strSQL = strSQL + "DATA_LOG_CLEAR,"
            strSQL = strSQL + "CONTRAST,"
            strSQL = strSQL + "CAL_REMINDER,"
            strSQL = strSQL + "CAL_PAST_DUE_ACT,"
            strSQL = strSQL + "CAL_LIMIT,"
            strSQL = strSQL + "LBMODE, "
            strSQL = strSQL + "BARHOLE_TIME, "
            strSQL = strSQL + "CONFIRMATION_BEEP,"
            strSQL = strSQL + "PASSWORD_ONOFF,"
            ' PASSWORD and LANGUAGE are bracketed so the database reads them as column names
            ' rather than reserved words.
            strSQL = strSQL + "[PASSWORD],"
            strSQL = strSQL + "LUNCH_BREAK,"
            strSQL = strSQL + "SPAN_FACTOR,"
            strSQL = strSQL + "[LANGUAGE]"
            strSQL = strSQL + " FROM SETUP"
            strSQL = strSQL + "  WHERE ID = " & CStr(m_ID)

            rd = cn.SelectSql(strSQL)

            ' Only the first row is read. If no record matches, Read returns False and the
            ' GetValue calls below throw, which the Catch reports as a database error.
            rd.Read()

            ' The layout is applied before any rows are set, so the named columns exist for
            ' setRow.
            DetailSetup(dgvSetup)

            ' Grid row numbers start at 1 while reader columns start at 0, so row n shows
            ' GetValue(n - 1) with label key SetupNNcmb. For example, row 9 takes BACKLIGHT_TIME
            ' at index 8 with key Setup09cmb.
            setRow(dgvSetup, 1, rd.GetValue(0), g_ClsAppMessage.GetMessage("Setup01cmb"))
            setRow(dgvSetup, 2, rd.GetValue(1), g_ClsAppMessage.GetMessage("Setup02cmb"))
            setRow(dgvSetup, 3, rd.GetValue(2), g_ClsAppMessage.GetMessage("Setup03cmb"))
            setRow(dgvSetup, 4, rd.GetValue(3), g_ClsAppMessage.GetMessage("Setup04cmb"))
            setRow(dgvSetup, 5, rd.GetValue(4), g_ClsAppMessage.GetMessage("Setup05cmb"))
            setRow(dgvSetup, 6, rd.GetValue(5), g_ClsAppMessage.GetMessage("Setup06cmb"))
            setRow(dgvSetup, 7, rd.GetValue(6), g_ClsAppMessage.GetMessage("Setup07cmb"))
            setRow(dgvSetup, 8, rd.GetValue(7), g_ClsAppMessage.GetMessage("Setup08cmb"))
            setRow(dgvSetup, 9, rd.GetValue(8), g_ClsAppMessage.GetMessage("Setup09cmb"))
            setRow(dgvSetup, 10, rd.GetValue(9), g_ClsAppMessage.GetMessage("Setup10cmb"))
            setRow(dgvSetup, 11, rd.GetValue(10), g_ClsAppMessage.GetMessage("Setup11cmb"))
            setRow(dgvSetup, 12, rd.GetValue(11), g_ClsAppMessage.GetMessage("Setup12cmb"))
            setRow(dgvSetup, 13, rd.GetValue(12), g_ClsAppMessage.GetMessage("Setup13cmb"))
            setRow(dgvSetup, 14, rd.GetValue(13), g_ClsAppMessage.GetMessage("Setup14cmb"))
            setRow(dgvSetup, 15, rd.GetValue(14), g_ClsAppMessage.GetMessage("Setup15cmb"))
            setRow(dgvSetup, 16, rd.GetValue(15), g_ClsAppMessage.GetMessage("Setup16cmb"))
            setRow(dgvSetup, 17, rd.GetValue(16), g_ClsAppMessage.GetMessage("Setup17cmb"))
            setRow(dgvSetup, 18, rd.GetValue(17), g_ClsAppMessage.GetMessage("Setup18cmb"))
            setRow(dgvSetup, 19, rd.GetValue(18), g_ClsAppMessage.GetMessage("Setup19cmb"))
            setRow(dgvSetup, 20, rd.GetValue(19), g_ClsAppMessage.GetMessage("Setup20cmb"))
            setRow(dgvSetup, 21, rd.GetValue(20), g_ClsAppMessage.GetMessage("Setup21cmb"))
            setRow(dgvSetup, 22, rd.GetValue(21), g_ClsAppMessage.GetMessage("Setup22cmb"))
            setRow(dgvSetup, 23, rd.GetValue(22), g_ClsAppMessage.GetMessage("Setup23cmb"))
            setRow(dgvSetup, 24, rd.GetValue(23), g_ClsAppMessage.GetMessage("Setup24cmb"))

            ' The reader must be closed before rd is reassigned to the next query on the same
            ' connection.
            rd.Close()

            ' Factory
            strSQL = "SELECT "
            strSQL = strSQL + "IR_AUTO_RANGE,"
            strSQL = strSQL + "LOGO_DISP,"
            strSQL = strSQL + "USER_LOGO,"
            strSQL = strSQL + "DEMAND_ZERO,"
            ' Qualified with SETUP because of the join. The same field also appears as row 23 of
            ' dgvSetup.
            strSQL = strSQL + "SETUP.SPAN_FACTOR,"
            strSQL = strSQL + "ME_MARK_DISP,"
            strSQL = strSQL + "ALIVE_MARK_DISP,"
            strSQL = strSQL + "LOG_REMAIN_DISP,"
            strSQL = strSQL + "GAS_NAME_DISP,"
            strSQL = strSQL + "ALARM_SETTING_DISP,"
            strSQL = strSQL + "CAT_ALARM.OXY_INERT"
            ' The three tables are joined on ID, so a device missing from any one of them yields
            ' no row for Read.
            strSQL = strSQL + " FROM FACTORY, SETUP, CAT_ALARM"
            strSQL = strSQL + "  WHERE FACTORY.ID = " & CStr(m_ID)
            strSQL = strSQL + "  AND FACTORY.ID = SETUP.ID"
            strSQL = strSQL + "  AND FACTORY.ID = CAT_ALARM.ID"

            rd = cn.SelectSql(strSQL)

            rd.Read()

            DetailSetup(dgvFactory)

            ' The same offset applies here: row 5 shows SETUP.SPAN_FACTOR (index 4) and row 11
            ' shows CAT_ALARM.OXY_INERT (index 10).
            setRow(dgvFactory, 1, rd.GetValue(0), g_ClsAppMessage.GetMessage("Factory01cmb"))
            setRow(dgvFactory, 2, rd.GetValue(1), g_ClsAppMessage.GetMessage("Factory02cmb"))
            setRow(dgvFactory, 3, rd.GetValue(2), g_ClsAppMessage.GetMessage("Factory03cmb"))
            setRow(dgvFactory, 4, rd.GetValue(3), g_ClsAppMessage.GetMessage("Factory04cmb"))
            setRow(dgvFactory, 5, rd.GetValue(4), g_ClsAppMessage.GetMessage("Factory05cmb"))
            setRow(dgvFactory, 6, rd.GetValue(5), g_ClsAppMessage.GetMessage("Factory06cmb"))
            setRow(dgvFactory, 7, rd.GetValue(6), g_ClsAppMessage.GetMessage("Factory07cmb"))
            setRow(dgvFactory, 8, rd.GetValue(7), g_ClsAppMessage.GetMessage("Factory08cmb"))
            setRow(dgvFactory, 9, rd.GetValue(8), g_ClsAppMessage.GetMessage("Factory09cmb"))
            setRow(dgvFactory, 10, rd.GetValue(9), g_ClsAppMessage.GetMessage("Factory10cmb"))
            setRow(dgvFactory, 11, rd.GetValue(10), g_ClsAppMessage.GetMessage("Factory11cmb"))

            ' Closed before the OTHER query reuses rd.
            rd.Close()

            'Other
            strSQL = "SELECT "
            strSQL = strSQL + "FACTORY_SERIAL,"
            strSQL = strSQL + "CAT_UNIT,"
            strSQL = strSQL + "LEAK_BUZZER,"
            strSQL = strSQL + "OTHER_EV"
            strSQL = strSQL + " FROM OTHER"
            strSQL = strSQL + "  WHERE ID = " & CStr(m_ID)

            rd = cn.SelectSql(strSQL)

            rd.Read()

            DetailSetup(dgvOther)

            ' Four rows: FACTORY_SERIAL through OTHER_EV at indices 0 to 3.
            setRow(dgvOther, 1, rd.GetValue(0), g_ClsAppMessage.GetMessage("Other01cmb"))
            setRow(dgvOther, 2, rd.GetValue(1), g_ClsAppMessage.GetMessage("Other02cmb"))
            setRow(dgvOther, 3, rd.GetValue(2), g_ClsAppMessage.GetMessage("Other03cmb"))
            setRow(dgvOther, 4, rd.GetValue(3), g_ClsAppMessage.GetMessage("Other04cmb"))

            rd.Close()


            ' Internal
            strSQL = "SELECT "
            ' Indices 0 to 20 of this list are copied by position into dgvME and dgvZeroSpan
            ' below, so the list order must stay in step with those GetValue calls.
            strSQL = strSQL + "NORMAL_EV,"
            strSQL = strSQL + "ME_EV,"
            strSQL = strSQL + "NORMAL_DA,"
            strSQL = strSQL + "ME_DA,"
            strSQL = strSQL + "H2_DA,"
            strSQL = strSQL + "NORMAL_ZERO_DA,"
            strSQL = strSQL + "ME_ZERO_DA,"
            strSQL = strSQL + "CAT_ZERO_L,"
            strSQL = strSQL + "ME_ZERO_L,"
            strSQL = strSQL + "CAT_ZERO_M,"
            strSQL = strSQL + "ME_ZERO_M,"
            strSQL = strSQL + "CAT_ZERO_H,"
            strSQL = strSQL + "ME_ZERO_H,"
            strSQL = strSQL + "CAT_SPAN,"
            strSQL = strSQL + "ME_SPAN,"
            strSQL = strSQL + "OXY_ZERO,"
            strSQL = strSQL + "OXY_SPAN,"
            strSQL = strSQL + "H2S_ZERO,"
            strSQL = strSQL + "H2S_SPAN,"
            strSQL = strSQL + "CO_ZERO,"
            strSQL = strSQL + "CO_SPAN,"
            strSQL = strSQL + "OP1_ZERO,"
            strSQL = strSQL + "OP2_ZERO,"
            strSQL = strSQL + "OP3_ZERO,"
            strSQL = strSQL + "OP1_SPAN,"
            strSQL = strSQL + "OP2_SPAN,"
            strSQL = strSQL + "OP3_SPAN"
            strSQL = strSQL + " FROM INTERNAL"
            strSQL = strSQL + "  WHERE ID = " & CStr(m_ID)

            rd = cn.SelectSql(strSQL)

            rd.Read()

            DetailMESetup()

            ' strCell is sized from the grid just laid out: four slots for Item, Normal, ME and
            ' H2.
            ReDim strCell(dgvME.Columns.Count - 1)

            strCell(0) = "EV VALUE"
            ' CStr on a database null throws, so an empty field here ends the fill in the Catch.
            strCell(1) = CStr(rd.GetValue(0))
            strCell(2) = CStr(rd.GetValue(1))

            ' strCell(3) has not been set yet, so this first row's H2 cell is empty. It is then
            ' locked and shaded, since this row carries no H2 value.
            dgvME.Rows.Add(strCell)
            dgvME.Rows(dgvME.Rows.Count - 1).Cells("H2").ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).Cells("H2").Style.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            strCell(0) = "EV D/A"
            strCell(1) = CStr(rd.GetValue(2))
            strCell(2) = CStr(rd.GetValue(3))
            ' EV D/A is the only row with a value in all three columns, and it stays fully
            ' editable.
            strCell(3) = CStr(rd.GetValue(4))
            dgvME.Rows.Add(strCell)

            strCell(0) = "CAT ZERO D/A"
            strCell(1) = CStr(rd.GetValue(5))
            strCell(2) = CStr(rd.GetValue(6))
            ' Cleared so the H2 value from the previous row does not carry over. The ZERO L to
            ' SPAN rows that follow never touch slot 3, so they also show it blank.
            strCell(3) = ""
            dgvME.Rows.Add(strCell)
            ' From this row on, whole rows are locked and shaded, which leaves only EV VALUE and
            ' EV D/A editable.
            dgvME.Rows(dgvME.Rows.Count - 1).ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).DefaultCellStyle.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            strCell(0) = "ZERO L"
            strCell(1) = CStr(rd.GetValue(7))
            ' Each zero row pairs the CAT value (Normal column) with the ME value at the next
            ' index: 7 and 8 here, then 9 and 10, then 11 and 12.
            strCell(2) = CStr(rd.GetValue(8))
            dgvME.Rows.Add(strCell)
            dgvME.Rows(dgvME.Rows.Count - 1).ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).DefaultCellStyle.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            strCell(0) = "ZERO M"
            strCell(1) = CStr(rd.GetValue(9))
            strCell(2) = CStr(rd.GetValue(10))
            dgvME.Rows.Add(strCell)
            dgvME.Rows(dgvME.Rows.Count - 1).ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).DefaultCellStyle.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            strCell(0) = "ZERO H"
            strCell(1) = CStr(rd.GetValue(11))
            strCell(2) = CStr(rd.GetValue(12))
            dgvME.Rows.Add(strCell)
            dgvME.Rows(dgvME.Rows.Count - 1).ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).DefaultCellStyle.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            strCell(0) = "SPAN"
            strCell(1) = CStr(rd.GetValue(13))
            strCell(2) = CStr(rd.GetValue(14))
            dgvME.Rows.Add(strCell)
            dgvME.Rows(dgvME.Rows.Count - 1).ReadOnly = True
            dgvME.Rows(dgvME.Rows.Count - 1).DefaultCellStyle.BackColor = dgvME.RowHeadersDefaultCellStyle.BackColor

            ' The zero/span grid is set up only after the ME rows are in. The same array is reused,
            ' cut to the grid's columns, and its slots are overwritten for each gas.
            DetailZeroSpanSetup()
            ReDim Preserve strCell(dgvZeroSpan.Columns.Count - 1)
            strCell(0) = "OXY"
            ' The three gases take consecutive zero/span pairs: OXY 15 and 16, H2S 17 and 18, CO
            ' 19 and 20.
            strCell(1) = CStr(rd.GetValue(15))
            strCell(2) = CStr(rd.GetValue(16))
            dgvZeroSpan.Rows.Add(strCell)

            strCell(0) = "H2S"
            strCell(1) = CStr(rd.GetValue(17))
            strCell(2) = CStr(rd.GetValue(18))
            dgvZeroSpan.Rows.Add(strCell)

            strCell(0) = "CO"
            strCell(1) = CStr(rd.GetValue(19))
            strCell(2) = CStr(rd.GetValue(20))
            dgvZeroSpan.Rows.Add(strCell)
            ' The last reader is closed here on success. After an error the code relies on
            ' Disconnect in Finally.
            rd.Close()
        Catch ex As Exception
            ' The full message and stack trace go to the log, while the user sees only the generic
            ' text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            ' Message000 is shown for any exception in the block, not only database ones. Grids
            ' filled before the failure keep their rows.
            strMessage = g_ClsAppMessage.GetMessage("Message000") ' DB error
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after both success and failure, so the connection is released even when a query
            ' or conversion throws.
            If Not cn Is Nothing Then
                cn.Disconnect()
                cn = Nothing
            End If
        End Try
    End Sub

#End Region

End Class
