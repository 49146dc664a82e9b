' Edits the T_CYLINDER table through a five-column grid of cylinder number, name, part number,
' expiration and an Active check box. Loading reads every record in CYLINDERNO order and pads the
' grid to at least twelve numbered rows. A combo box over the Name column and a date picker over
' the Expiration column share the mCol/mRow position and write back to the grid when focus leaves
' them. Every edit path sets m_IsModify, which makes OK save all rows in one transaction and makes
' closing ask before changes are dropped. m_DoNotExec keeps code-driven grid writes from counting
' as user edits.
Imports DockingE2.General.OleDbCon
Imports System.ComponentModel

Public Class frmCylinder
    ''' <summary>
    ''' Column and row of the cell the combo box or date picker was last placed over; the Leave
    ''' handlers write back to this cell, so both must be set before an overlay is shown.
    ''' </summary>
    Private mCol As Integer     'Grid Col(Last Click)
    Private mRow As Integer     'Grid Row(Last Click)
    ''' <summary>
    ''' True while the form fills the grid or while the Validating handler writes a cell, so
    ''' CellValueChanged and Validating ignore those writes.
    ''' </summary>
    Private m_DoNotExec As Boolean = False '重複実行防止 
    ''' <summary>
    ''' Cell value captured when a text editor opens, written back by the Validating handler when
    ''' validation is cancelled.
    ''' </summary>
    Private m_dgvOrgStr As Object   'dgvサブクラス処理退避用
    Private m_dgvOrgVal As Boolean  'dgvサブクラス処理退避用
    ''' <summary>
    ''' Set by every user edit path and cleared only after a successful save or a "No" answer on OK;
    ''' the Closing handler prompts while it is True.
    ''' </summary>
    Private m_IsModify As Boolean = False

    '******************************************************************************************************************************************************
    ' Procedure 	: 	frmCylinder_Load
    ' 
    ' Parameter	: 	ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    ' 
    ' Return	:	None
    '
    ' Comments	:	Display Processing
    '******************************************************************************************************************************************************
    Private Sub frmCylinder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The guard must be raised before initCylinder fills the grid, or each loaded cell would
        ' fire CellValueChanged and mark the form as modified.
        m_DoNotExec = True
        Me.dtpick.MinDate = "01/01/2012"
        initCylinder()
        m_DoNotExec = False
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure 	: 	initCylinder
    ' 
    ' Parameter	: 	None
    ' 
    ' Return	:	None
    '
    ' Comments	:	Display Processing
    '******************************************************************************************************************************************************
    Private Sub initCylinder()
        Dim dbcon As General.OleDbCon = Nothing
        Dim rs As OleDb.OleDbDataReader     'DataReader
        Dim query As String = ""            'Query
        Dim row As Integer                  'Row Count

        Try

            ' Columns and combo items must exist before any rows are added, since rows are filled
            ' by column index 0 to 4.
            Call SensorSetup()

            dbcon = New General.OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)
            query = "SELECT "
            query &= "CYLINDERNO,"
            query &= "NAME,"
            query &= "LOTNO,"
            query &= "EXPIRATION,"
            query &= "ACTIVE"
            query &= " FROM T_CYLINDER ORDER BY CYLINDERNO"
            ' Rows come back in CYLINDERNO order, and the grid row index is row - 1, so grid
            ' position follows that order.
            rs = dbcon.SelectSql(query)

            row = 1
            While rs.Read()
                '要素追加
                Me.dgvCylinder.Rows.Add("")

                '表示
                Me.dgvCylinder.Item(0, row - 1).Value = rs.GetValue(0)  'No
                Me.dgvCylinder.Item(1, row - 1).Value = rs.GetValue(1)  'Name
                Me.dgvCylinder.Item(2, row - 1).Value = rs.GetValue(2)  'Part No
                ' A null expiration is stored as DBNull so later checks can test for it. Otherwise
                ' it is stored as a short-date string, not a Date, and isExpiration and the save
                ' parse it back with IsDate/CDate.
                If rs.GetValue(3) Is DBNull.Value Then                  'Expiration
                    Me.dgvCylinder.Item(3, row - 1).Value = rs.GetValue(3)
                Else
                    Me.dgvCylinder.Item(3, row - 1).Value = Format(rs.GetValue(3), "Short Date")
                End If
                Me.dgvCylinder.Item(4, row - 1).Value = rs.GetValue(4)  'Check

                ' Colours the expiration cell as soon as it is loaded; white for DBNull, because
                ' IsDate fails on it.
                isExpiration(3, row - 1)    '有効期限チェック

                row = row + 1               '行加算

            End While
            rs.Close()
            ' The combo box is only shown when the Name column becomes current.
            Me.cmbCylinder.Visible = False

            ' Pads the grid to twelve rows, numbering each new row by position. Example: five
            ' loaded records give RowCount 5, so rows 5 to 11 are added with No 6 to 12. With
            ' twelve or more records the loop does not run. Columns 2 and 3 of these rows stay
            ' Nothing, which is why the save passes them through nothing2null.
            For row = Me.dgvCylinder.RowCount To 11
                '要素追加
                Me.dgvCylinder.Rows.Add("")
                '表示
                Me.dgvCylinder.Item(0, row).Value = row + 1     'No
                ' DBNull in Name marks the row as empty; the save and the trailing-row check both
                ' test for DBNull.
                Me.dgvCylinder.Item(1, row).Value = DBNull.Value  'Name
                Me.dgvCylinder.Item(4, row).Value = False
            Next

        Catch exp As Exception
            ' On any failure the error is logged and shown, and the grid keeps whatever rows were
            ' added before the failure.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            Dim message As String
            message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(message, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        Finally
            ' The Finally block disconnects on both the success and the error path.
            If dbcon IsNot Nothing Then
                'Close DB
                dbcon.Disconnect()
                dbcon = Nothing
            End If
        End Try

    End Sub

    '******************************************************************************************************************************************************
    ' Procedure  : SensorSetup
    ' 
    ' Parameter : None
    ' 
    ' Returns  : None
    ' 
    ' Purpose  : DataGrid Format
    '******************************************************************************************************************************************************
    Private Sub SensorSetup()
        Dim col As Integer          'For Counter
        Dim column1 As DataGridViewCheckBoxColumn   'DataGridViewCheckBox

        '**** Add Item CmbcBox *******
        Me.cmbCylinder.MaxLength = 128
        ' Clearing first keeps the list from growing if setup runs again. The item index matches
        ' the index of g_Setting.PartNo that cmbCylinder_Leave uses to fill the part number.
        Me.cmbCylinder.Items.Clear()
        For col = 0 To g_Setting.CylinderCount - 1
            Me.cmbCylinder.Items.Add(g_Setting.Cylinder(col))
        Next col

        '**** Display DataGrid *******
        With Me.dgvCylinder
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            ' Columns size to the cells currently on screen.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells   'Gridサイズ

            '行揃えと列位置指定(M) 
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Four text columns are created here and the check box column is added below, giving
            ' indexes 0 to 4 that the rest of the form uses by number.
            .ColumnCount = 4    'Static ColumnCount
            .Columns.Item(0).Name = "No "
            .Columns.Item(0).HeaderText = "No  "
            .Columns.Item(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
            ' The No column is read-only because its value is the CYLINDERNO key used in the
            ' save's WHERE clauses.
            .Columns.Item(0).ReadOnly = True
            .Columns.Item(1).Name = "                                   Name                                   "
            .Columns.Item(2).Name = "        Part No.      "
            .Columns.Item(3).Name = "        Expiration      "

            'DataGridViewCheckBoxColumn
            column1 = New DataGridViewCheckBoxColumn
            column1.HeaderText = "Active"   'Header Text
            ' Added after the four text columns, so the check box column takes index 4.
            .Columns.Add(column1)           'add DataGridView

            ' Columns 1 to 4 become unsortable and centred, which keeps grid row order equal to
            ' the CYLINDERNO order.
            For col = 1 To .ColumnCount - 1
                .Columns.Item(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns.Item(col).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            Next
            ' Overrides the centring from the loop so names align left.
            .Columns.Item(1).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure 	: 	frmConfig_Closing
    ' 
    ' Parameter	: 	ByVal sender As Object --- Object
    '               ByVal e As CancelEventArgs --- Events
    ' 
    ' Return	:	None
    '
    ' Comments	:	Processing to end 
    '******************************************************************************************************************************************************
    Private Sub frmConfig_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Dim message As String       'Array Message
        Dim result As DialogResult  'Result Dialog
        ' Nothing is asked when no edit was made, so the form closes directly.
        If m_IsModify Then
            message = g_ClsAppMessage.GetMessage("Message056")
            result = MessageBox.Show(message, _
                            Application.ProductName, _
                            MessageBoxButtons.OKCancel, _
                            MessageBoxIcon.Question)
            ' Cancel keeps the form open with the edits intact; OK lets it close without saving.
            If result = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure : btnCancel_Click
    ' 
    ' Parameter	: 	ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    ' 
    ' Return	:	None
    '
    ' Comments	:	Cancel Button Click Processing 
    '******************************************************************************************************************************************************
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Goes through the Closing handler, so unsaved changes still trigger the confirmation.
        Me.Close()
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure: btnOK_Click
    ' 
    ' Parameter	: 	ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    ' 
    ' Return	:	None
    '
    ' Comments	:	OK Button Click Processing 
    '******************************************************************************************************************************************************
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim row As Integer                  'For Counter I
        Dim cnt As Integer                  'For Counter I
        Dim message As String               'Array Message
        Dim result As DialogResult          'Result Dialog
        Dim dbcon As General.OleDbCon = Nothing  'OleDbCon Class
        Dim query As String                 'Query

        ' Without edits OK just closes, and no database connection is opened.
        If m_IsModify Then
            'Display Confirmation Message
            message = g_ClsAppMessage.GetMessage("Message005")
            result = MessageBox.Show(message, _
                                    Application.ProductName, _
                                    MessageBoxButtons.YesNoCancel, _
                                    MessageBoxIcon.Question)

            If result = Windows.Forms.DialogResult.Cancel Then
                ' Cancel leaves the form open and leaves m_IsModify set.
                Exit Sub    'キャンセル

            ElseIf result = Windows.Forms.DialogResult.No Then
                ' Clearing the flag before Close stops the Closing handler from asking a second
                ' time.
                m_IsModify = False
                Me.Close()  'Noなら終了
                Exit Sub

            End If
            'データを保存
            dbcon = Nothing
            Try
                dbcon = New General.OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)

                ' All row writes share one transaction, so a failure on any row rolls back every
                ' row.
                dbcon.BeginTrans()  '開始トランザクション

                Try
                    '行をRow毎に処理（見出しを除く）
                    For row = 0 To Me.dgvCylinder.RowCount - 1
                        ' A row with no name resets its record to empty and inactive. If no record
                        ' exists, a bare record with only the cylinder number is inserted, so each
                        ' grid number ends up with a record.
                        If Me.dgvCylinder.Item(1, row).Value Is DBNull.Value Then
                            'Name nullの場合はUPDATE,INSERT
                            query = "UPDATE T_CYLINDER"
                            query &= " SET"
                            query &= " NAME = NULL,"
                            query &= " LOTNO = NULL,"
                            query &= " EXPIRATION = NULL,"
                            query &= " ACTIVE = FALSE"
                            query &= " WHERE CYLINDERNO = " & CInt(Me.dgvCylinder.Item(0, row).Value)
                            cnt = dbcon.ExecuteSql(query)
                            ' ExecuteSql's return value is used as the affected-row count. Zero
                            ' means no record has this CYLINDERNO, so the UPDATE-then-INSERT pair
                            ' works as an upsert. Example: empty row No 9 with no record gives
                            ' UPDATE count 0 and then INSERT (9).
                            If cnt = 0 Then
                                query = "INSERT INTO T_CYLINDER (CYLINDERNO)"
                                query &= " VALUES("
                                query &= CInt(Me.dgvCylinder.Item(0, row).Value)
                                query &= ")"
                                dbcon.ExecuteSql(query)
                            End If

                        Else
                            'UPDATE
                            query = "UPDATE T_CYLINDER"
                            query &= " SET"
                            ' Name is known to be non-null here. Part number and expiration may
                            ' still be Nothing on padded rows, so they go through nothing2null
                            ' first.
                            query &= " NAME = " & dbcon.Val2SqlStr(Me.dgvCylinder.Item(1, row).Value) & ","
                            query &= " LOTNO = " & dbcon.Val2SqlStr(nothing2null(Me.dgvCylinder.Item(2, row).Value)) & ","

                            'expiration setting null case.
                            If nothing2null(Me.dgvCylinder.Item(3, row).Value) Is DBNull.Value Then
                                'Expiration is null
                                query &= " EXPIRATION = " & dbcon.Val2SqlStr(DBNull.Value) & ","
                            Else
                                ' The stored short-date string is parsed back with CDate and
                                ' reformatted with LocaleDateFormat inside # delimiters to form a
                                ' date literal in the SQL text.
                                query &= " EXPIRATION = #" & Format(CDate(Me.dgvCylinder.Item(3, row).Value), LocaleDateFormat) & "#,"
                            End If

                            ' The check box value is compared with False: an unchecked box writes
                            ' 0 and a checked box writes 1.
                            If Me.dgvCylinder.Item(4, row).Value = False Then
                                query &= " ACTIVE = 0"  '0=False
                            Else
                                query &= " ACTIVE = 1"
                            End If

                            query &= " WHERE CYLINDERNO = " & CInt(Me.dgvCylinder.Item(0, row).Value)
                            cnt = dbcon.ExecuteSql(query)
                            ' Same upsert rule as for empty rows: a named row with no record is
                            ' inserted with all five columns.
                            If cnt = 0 Then
                                query = "INSERT INTO T_CYLINDER (CYLINDERNO,NAME,LOTNO,EXPIRATION,ACTIVE)"
                                query &= " VALUES("
                                query &= CInt(Me.dgvCylinder.Item(0, row).Value) & ","
                                query &= dbcon.Val2SqlStr(Me.dgvCylinder.Item(1, row).Value) & ","
                                query &= dbcon.Val2SqlStr(nothing2null(Me.dgvCylinder.Item(2, row).Value)) & ","

                                'expiration setting null case.
                                If nothing2null(Me.dgvCylinder.Item(3, row).Value) Is DBNull.Value Then
                                    'Expiration is null
                                    query &= dbcon.Val2SqlStr(DBNull.Value) & ","
                                Else
                                    query &= "#" & Format(CDate(Me.dgvCylinder.Item(3, row).Value), LocaleDateFormat) & "#,"
                                End If

                                If Me.dgvCylinder.Item(4, row).Value = False Then
                                    query &= "0"
                                Else
                                    query &= "1"
                                End If
                                query &= ")"
                                dbcon.ExecuteSql(query)
                            End If
                        End If

                    Next row

                    'Commmit Transaction
                    dbcon.CommitTrans()
                    ' Cleared before Close so the Closing handler lets the form close without a
                    ' prompt.
                    m_IsModify = False
                    Me.Close()
                Catch exp As Exception
                    ' The rollback undoes every row written earlier in this save.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
                    ' An error message is shown here. m_IsModify stays True, so closing afterwards still
                    ' asks about unsaved changes.
                    dbcon.RollbackTrans()
                    MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), _
                                    Application.ProductName, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error)
                End Try
            Finally
                ' The connection is released whether the save committed or rolled back.
                If dbcon IsNot Nothing Then
                    dbcon.Disconnect()
                End If
            End Try

        Else
            ' Nothing was changed, so the form closes without a prompt or a database write.
            Me.Close()
        End If

    End Sub

    '******************************************************************************************************************************************************
    ' Procedure : dgvcylinder_CellValueChanged
    '
    ' Parameter : ByVal sender As System.Object --- Object
    '               ByVal e As System.Windows.Forms.DataGridViewCellEventArgs –Events 
    ' 
    ' Return	: None
    '
    ' Comments : DateGridView Change Process
    '******************************************************************************************************************************************************
    Private Sub dgvCylinder_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCylinder.CellValueChanged
        ' Skips writes made while the form loads or while the Validating handler restores or
        ' copies a value. Any other cell change marks the form modified.
        If m_DoNotExec Then Exit Sub    '画面Load中は通さない
        m_IsModify = True

    End Sub

    '******************************************************************************************************************************************************
    ' Procedure: dgvCylinder_CurrentCellChanged
    ' 
    ' Parameter	: 	ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    ' 
    ' Return	:	None
    '
    ' Comments	:	Change Cell Processing 
    '******************************************************************************************************************************************************
    Private Sub dgvCylinder_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvCylinder.CurrentCellChanged

        ' sender is the grid, reached late-bound. Name cells get the combo box overlay and
        ' Expiration cells get the date picker; any other column hides both.
        If sender.CurrentCell.ColumnIndex = 1 Then  'Name
            '*** CmbcBox Control Display *************************************
            Me.dtpick.Visible = False
            ' The position is stored so cmbCylinder_Leave knows which cell to write back to.
            mCol = Me.dgvCylinder.CurrentCell.ColumnIndex   'Click Grid Column Set
            mRow = Me.dgvCylinder.CurrentCell.RowIndex      'Click Grid Row Set
            Dim rect As Rectangle   'Rectangle
            ' Passing True clips the rectangle to the visible part of the cell. The rectangle is
            ' relative to the grid, so the grid's Left/Top are added to place the combo box in the
            ' grid's parent coordinates.
            rect = Me.dgvCylinder.GetCellDisplayRectangle(mCol, mRow, True)
            With Me.cmbCylinder
                .Visible = False    'Display
                .Width = rect.Width     'Grid Width
                .Height = rect.Height   'Grid Height
                .Left = (sender.left) + rect.Left   'Grid Left
                .Top = (sender.top) + rect.Top      'Grid Top
                .ResetText()    'Reset
                ' A DBNull name shows as an empty combo text; cmbCylinder_Leave compares against
                ' the same empty-string mapping.
                .Text = IIf(sender.CurrentCell.Value Is DBNull.Value, "", sender.CurrentCell.Value)
                .BringToFront() 'Last Display
                .Visible = True
            End With
            '*****************************************************************
        Else
            ' Moving off the Name column hides the combo box without writing it back; the write
            ' happens only in its Leave handler.
            If Me.cmbCylinder.Visible Then Me.cmbCylinder.Visible = False
            If sender.CurrentCell.ColumnIndex = 3 Then
                '*** Date Control Display ****************************************
                mCol = Me.dgvCylinder.CurrentCell.ColumnIndex   'Click Grid Column Set
                mRow = Me.dgvCylinder.CurrentCell.RowIndex      'Click Grid Row Set
                Dim rect As Rectangle   'Rectangle
                rect = Me.dgvCylinder.GetCellDisplayRectangle(mCol, mRow, True)
                With Me.dtpick
                    .Visible = False
                    .Width = (rect.Width)
                    .Height = (rect.Height)
                    .Left = (sender.left) + rect.Left
                    .Top = (sender.top) + rect.Top
                    ' Seeds the picker with the cell's short-date text. An empty cell gives an
                    ' empty text.
                    .Text = IIf(sender.CurrentCell.Value Is DBNull.Value, "", sender.CurrentCell.Value)
                    .BringToFront()
                    .Visible = True
                End With
                '*****************************************************************
            Else
                If Me.dtpick.Visible Then Me.dtpick.Visible = False
                '*** Control Hidden **********************************************
            End If
        End If
        ' Keeps a spare empty row at the bottom. A row is appended only when the last row's Name
        ' is neither DBNull nor empty. Example: with 12 rows and "ABC" in row 12, row 13 is added
        ' with No 13, an empty Name and an unchecked Active box.
        If Not (Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value Is DBNull.Value _
        OrElse Not Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value <> "") Then
            '要素追加
            Me.dgvCylinder.Rows.Add("")
            '表示
            Me.dgvCylinder.Item(0, Me.dgvCylinder.RowCount - 1).Value = Me.dgvCylinder.RowCount 'No
            Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value = DBNull.Value  'Name
            Me.dgvCylinder.Item(4, Me.dgvCylinder.RowCount - 1).Value = False
        End If
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure	: dgvCylinder_EditingControlShowing
    '
    ' Parameter	: ByVal sender As System.Object --- Object
    '               ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs --- Events
    '
    ' Note : For data grid edited
    '******************************************************************************************************************************************************
    Private Sub dgvCylinder_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvCylinder.EditingControlShowing

        ' Only the text columns hook validation; column 1 is edited through the combo box and
        ' column 4 is a check box.
        If e.Control Is Nothing = False Then
            Dim GridY, GridX As Short
            GridX = Me.dgvCylinder.CurrentCellAddress.X
            GridY = Me.dgvCylinder.CurrentCellAddress.Y

            If GridX <> 1 And GridX <> 4 Then
                ' Keeps the value before the edit so the Validating handler can put it back on
                ' cancel.
                m_dgvOrgStr = Me.dgvCylinder.Item(GridX, GridY).Value
                Dim ctrl As TextBox = CType(e.Control, TextBox)
                ' The grid reuses its editing TextBox, so the handler is removed before it is
                ' added again to keep one subscription.
                RemoveHandler ctrl.Validating, AddressOf dgvCylinder_Validating
                AddHandler ctrl.Validating, AddressOf dgvCylinder_Validating
            End If
        End If

    End Sub

    '******************************************************************************************************************************************************
    ' Procedure	: dgvCylinder_Validating
    '
    ' Parameter	: ByVal sender As System.Object --- Object
    '               ByVal e As System.ComponentModel.CancelEventArgs --- Events
    '
    ' Note : For data grid edited
    '******************************************************************************************************************************************************
    Private Sub dgvCylinder_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim gridY, gridX As Short

        ' Skips validation fired while the form loads or while this handler is already writing.
        If m_DoNotExec Then Exit Sub

        GridX = Me.dgvCylinder.CurrentCellAddress.X
        GridY = Me.dgvCylinder.CurrentCellAddress.Y
        ' Raised so the cell write below is not handled again as a change or a nested validation.
        m_DoNotExec = True
        If Not e.Cancel Then
            m_IsModify = True
            ' Copies the editor's text into the cell as soon as the editor is validated.
            Me.dgvCylinder.Item(GridX, GridY).Value = sender.text
        Else
            Me.dgvCylinder.Item(GridX, GridY).Value = m_dgvOrgStr
        End If

        m_DoNotExec = False

    End Sub

    '******************************************************************************************************************************************************
    ' Procedure	: cmbCylinder_Leave
    '
    ' Parameter	: ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    '
    ' Note	: Event occurred ComboBox Leave
    '******************************************************************************************************************************************************
    Private Sub cmbCylinder_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCylinder.Leave

        ' Compares the cell, with DBNull read as "", against the combo text so that leaving
        ' without a change neither marks the form modified nor overwrites the cell.
        If IIf(Me.dgvCylinder.Item(mCol, mRow).Value Is DBNull.Value, "", Me.dgvCylinder.Item(mCol, mRow).Value) <> Me.cmbCylinder.Text Then
            m_IsModify = True
            ' An empty combo text is stored as DBNull, which makes the row count as empty in the
            ' save and in the trailing-row check.
            Me.dgvCylinder.Item(mCol, mRow).Value = IIf(Me.cmbCylinder.Text = "", DBNull.Value, Me.cmbCylinder.Text)

            If Me.cmbCylinder.Text <> "" Then
                ' A newly named row without an expiration gets today's date, coloured right away.
                If nothing2null(Me.dgvCylinder.Item(3, mRow).Value) Is DBNull.Value Then
                    Me.dgvCylinder.Item(3, mRow).Value = Format(Today, "Short Date")
                    isExpiration(3, mRow)   '有効期限チェック

                End If
            Else
                ' Clearing the name also clears the expiration colour and the Active box, so the
                ' row saves as an empty, inactive record.
                Me.dgvCylinder.Item(3, mRow).Value = DBNull.Value
                isExpiration(3, mRow)   '有効期限チェック
                Me.dgvCylinder.Item(4, mRow).Value = False      'Active
            End If
        End If

        ' The part number follows the combo selection by list index. Typed text that is not in the
        ' list gives index -1 and clears the part number. This runs even when the name did not
        ' change.
        If Me.cmbCylinder.SelectedIndex <> -1 Then
            Me.dgvCylinder.Item(2, mRow).Value = g_Setting.PartNo(Me.cmbCylinder.SelectedIndex)
        Else
            Me.dgvCylinder.Item(2, mRow).Value = DBNull.Value
        End If
        ' Hidden after the write-back so the grid cell shows the new value.
        Me.cmbCylinder.Visible = False
        ' Same trailing empty-row rule as in dgvCylinder_CurrentCellChanged, so naming the last
        ' row adds a new spare row.
        If Not (Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value Is DBNull.Value _
        OrElse Not Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value <> "") Then
            '要素追加
            Me.dgvCylinder.Rows.Add("")
            '表示
            Me.dgvCylinder.Item(0, Me.dgvCylinder.RowCount - 1).Value = Me.dgvCylinder.RowCount 'No
            Me.dgvCylinder.Item(1, Me.dgvCylinder.RowCount - 1).Value = DBNull.Value  'Name
            Me.dgvCylinder.Item(4, Me.dgvCylinder.RowCount - 1).Value = False
        End If
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure	: dtpick_Leave
    '
    ' Parameter	: ByVal sender As System.Object --- Object
    '               ByVal e As System.EventArgs --- Events
    '
    ' Note	: Event occurred DateTimePikcer Leave
    '******************************************************************************************************************************************************
    Private Sub dtpick_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpick.Leave
        ' Leaving the picker always counts as an edit, even if the date was not changed.
        m_IsModify = True
        ' The picked date is stored as a short-date string, the same form used when loading.
        Me.dgvCylinder.Item(mCol, mRow).Value = Format(Me.dtpick.Value, "Short Date")
        isExpiration(mCol, mRow)    '有効期限チェック
        ' Rewrites the row's number as its position plus one.
        Me.dgvCylinder.Item(0, mRow).Value = mRow + 1
        ' Gives a new bottom row an unchecked Active box if its check cell has never been set.
        If Me.dgvCylinder.Item(4, Me.dgvCylinder.RowCount - 1).Value Is Nothing Then
            'New Add Line
            Me.dgvCylinder.Item(4, Me.dgvCylinder.RowCount - 1).Value = False      'Active
        End If
    End Sub

    '******************************************************************************************************************************************************
    ' Procedure: isExpiration
    ' 
    ' Parameter	: 	Col As Integer
    '               Row As Integer
    ' 
    ' Return	:	None
    '
    ' Comments	:	Check Expiration
    '******************************************************************************************************************************************************
    Private Sub isExpiration(ByVal Col As Integer, ByVal Row As Integer)
        ' Red means the date is already past. Non-date values, including DBNull and empty text,
        ' fail IsDate and fall through to white.
        If IsDate(Me.dgvCylinder.Item(Col, Row).Value) AndAlso Now > CDate(Me.dgvCylinder.Item(Col, Row).Value) Then
            'Expiration
            Me.dgvCylinder.Item(Col, Row).Style.BackColor = Color.Red
        Else
            ' Orange means the date is within g_Setting.ReCalibrationNotice days ahead, since the
            ' value is passed to AddDays. Example: expiration 10 days away with a notice of 30
            ' gives Now > expiration minus 30 days, so the cell turns orange.
            If IsDate(Me.dgvCylinder.Item(Col, Row).Value) AndAlso Now > CDate(Me.dgvCylinder.Item(Col, Row).Value).AddDays(-g_Setting.ReCalibrationNotice) Then
                'within ReCalibrationNoticeMonth from Expiration
                Me.dgvCylinder.Item(Col, Row).Style.BackColor = Color.Orange
            Else
                Me.dgvCylinder.Item(Col, Row).Style.BackColor = Color.White
            End If
        End If

    End Sub

    '******************************************************************************************************************************************************
    ' Name : Setting nothing to null
    ' 
    ' Parameter : object 
    ' 
    ' Returns  : DbNull.Value
    ' 
    ' Purpose  : nothing to null
    '******************************************************************************************************************************************************
    Private Function nothing2null(ByVal val As Object) As Object
        ' Grid cells that were never set hold Nothing instead of DBNull. This maps them to DBNull
        ' so the save's DBNull tests and the Val2SqlStr calls handle both kinds of empty the same
        ' way.
        If val Is Nothing Then
            nothing2null = DBNull.Value     'null(Nothing=Error)
        Else
            nothing2null = val              'Original value
        End If
    End Function
End Class
