' Handles editing for the device form's grids, mainly the high-range grid. EditingControlShowing
' attaches per-column handlers to the grid's TextBox editor. Those handlers filter keys, show a
' leading-space count in lblSpaceCount and validate the text on Validating. CellEndEdit detaches
' them and passes the edited cell to PIDTableAfterEdit. Combo box commits write into the current
' cell with m_DoNotExec raised and then set m_IsModify. Option Strict Off lets the handlers read
' sender members such as CurrentCell and Text through late binding.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.Math

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows how many spaces lead the selected cell's text in dgvUser or dgvStation.
    ''' </summary>
    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvUser.SelectionChanged, dgvStation.SelectionChanged

        If sender.CurrentCell Is Nothing Then Exit Sub

        If sender.CurrentCell.Value <> "" Then
            If Trim(sender.CurrentCell.Value) <> "" Then
                ' InStr gives the 1-based position of the trimmed text inside the original, so one
                ' less is the count of leading spaces; for "  AB " Trim gives "AB", InStr returns
                ' 3 and the label reads 2.
                lblSpaceCount.Text = "(Left space " & InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1 & ")"
            Else
                ' A value made only of spaces trims to "", so the whole length counts as leading
                ' space.
                lblSpaceCount.Text = "(Left space " & Len(sender.CurrentCell.Value) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If

    End Sub

    Private Sub dgv_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvUserdefine.CurrentCellChanged, dgvUser.CurrentCellChanged, dgvStation.CurrentCellChanged

        ' Only clears the label when the grid has lost its current cell; a cell that is still
        ' current keeps the last count.
        If sender.CurrentCell Is Nothing Then lblSpaceCount.Text = ""

    End Sub


    Private Sub dgvUserdefine_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvUserdefine.CurrentCellChanged

    End Sub
    Private Sub cmbUserDefined_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUserDefined.SelectionChangeCommitted
        Try

            m_DoNotExec = True

            ' A Nothing CurrentCell raises here and falls into the Catch, which logs and shows the
            ' generic error message.
            dgvUserdefine.CurrentCell.Value = sender.text


            m_IsModify = True
            m_DoNotExec = False
        Catch ex As Exception
            ' The log gets the message and stack trace, while the user only sees the text for
            ' Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        End Try

    End Sub


    Private Sub dgvHighRange_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvHighRange.EditingControlShowing


        If Not e.Control Is Nothing Then

            ' The grid reuses one editor across edits, so this cast yields the same TextBox each
            ' time and handlers from earlier edits may still be on it.
            Dim edit As TextBox = CType(e.Control, TextBox)
            ' CellEndEdit finds no editing control (EditingControl is Nothing there), so the handlers
            ' of the previous edit are removed here before any are added.
            RemoveHandler edit.Validating, AddressOf dgvHighRange_Validating
            RemoveHandler edit.KeyPress, AddressOf GasNameChrCheck
            RemoveHandler edit.KeyPress, AddressOf LongGasNameChrCheck
            RemoveHandler edit.Click, AddressOf lblSpaceCountUpdate
            RemoveHandler edit.TextChanged, AddressOf lblSpaceCountUpdate
            RemoveHandler edit.LostFocus, AddressOf lblSpaceCountClear

            ' Column 3 gets no handlers at all and only hides cmbHighRange through the
            ' CurrentCellChanged handler.
            If sender.CurrentCell.ColumnIndex <> 3 Then

                ' The grid reuses its editing control, so each handler added here is removed above
                ' on the next edit or it would fire more than once on later edits.
                AddHandler edit.Validating, AddressOf dgvHighRange_Validating

                ' Column 1 gets the 3-character key filter; column 2 gets the 20-character filter
                ' and keeps lblSpaceCount updated as text changes or is clicked.
                If sender.CurrentCell.ColumnIndex = 1 Then

                    AddHandler edit.KeyPress, AddressOf GasNameChrCheck

                ElseIf sender.CurrentCell.ColumnIndex = 2 Then

                    AddHandler edit.KeyPress, AddressOf LongGasNameChrCheck
                    AddHandler edit.Click, AddressOf lblSpaceCountUpdate
                    AddHandler edit.TextChanged, AddressOf lblSpaceCountUpdate

                End If

                ' Every column except 3 clears the space label when the editor loses focus.
                AddHandler edit.LostFocus, AddressOf lblSpaceCountClear


            Else
                dgvHighRange_CurrentCellChanged(sender, e)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Key filter for short names: characters CheckE2Chr rejects are dropped with a beep, and once
    ''' the text holds 3 characters only backspace (code 8) gets through. For "AB" the key "C" is
    ''' accepted; the next key sees length 3 and is dropped. The check ignores any selection, so
    ''' typing over selected text in a full box is refused too.
    ''' </summary>
    Private Sub GasNameChrCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), False, True) Then
            If Len(sender.text) > 2 And Asc(e.KeyChar) <> 8 Then
                e.KeyChar = Chr(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = Chr(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    ''' <summary>
    ''' Same filter as GasNameChrCheck with a 20-character limit and True as CheckE2Chr's second
    ''' argument.
    ''' </summary>
    Private Sub LongGasNameChrCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), True, True) Then
            If Len(sender.text) > 19 And Asc(e.KeyChar) <> 8 Then
                e.KeyChar = Chr(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = Chr(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    ''' <summary>
    ''' Checks the editor's text against the rules for the current column. It sets e.Cancel to keep
    ''' the user in the cell, colours the cell and writes the possibly reformatted text back into
    ''' it.
    ''' </summary>
    Private Sub dgvHighRange_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim sngtmp As Single
        Dim pid_range As Integer = 0
        Dim cur_col As Integer
        Dim cur_row As Integer
        Dim fcmax, fcmin As Single
        Dim decpoint As Integer
        Dim trimflag As Boolean

        cur_col = dgvHighRange.CurrentCell.ColumnIndex
        cur_row = dgvHighRange.CurrentCell.RowIndex

        ' Read-only cells are neither checked nor coloured.
        If dgvHighRange.Item(cur_col, cur_row).ReadOnly Then
            Exit Sub
        End If

        ' Set while this handler writes column 12 itself, so no check runs during that write.
        If InternalFlag Then Exit Sub

        Dim stVal As String = sender.Text

        ' trimflag is False only for the grid's last row, and only the column 1 check receives it.
        If (cur_row = dgvHighRange.Rows.Count - 1) Then
            trimflag = False
        Else
            trimflag = True
        End If

        ' Any runtime error, such as CLng overflowing on a huge number, jumps to
        ' LocalexceptionError and only cancels, without colouring the cell or writing it back.
        On Error GoTo LocalexceptionError

        If Not stVal = "" Then

            Select Case cur_col

                Case 1

                    If Len(stVal) > 3 Then
                        e.Cancel = True
                    Else
                        If Not g_ClsOther.checkE2string(stVal, trimflag, True) Then
                            e.Cancel = True
                        End If
                    End If

                Case 2
                    ' Space1stOK is held True only while the column 2 text is checked.
                    Space1stOK = True
                    If Len(stVal) > 20 Then
                        e.Cancel = True
                    Else
                        If Not g_ClsOther.checkE2string(stVal, True, True) Then
                            e.Cancel = True
                        End If
                    End If
                    Space1stOK = False

                Case 3

                    If Not IsNumeric(stVal) Then
                        e.Cancel = True
                    Else
                        If CLng(stVal) > 50000 Or CLng(stVal) < 1 Then
                            e.Cancel = True
                        End If

                    End If

                    ' The text is rewritten as a whole number even when cancelled, so "0100"
                    ' becomes "100" and "12.6" becomes "13". A non-numeric text makes CLng raise
                    ' and ends in LocalexceptionError.
                    sender.Text = CLng(stVal)


                    ' A new column 3 value sets column 12 to the lower limit from getFcMaxMin,
                    ' written with two decimals.
                    getFcMaxMin(pid_range, sender.Text, fcmin, fcmax)

                    InternalFlag = True
                    dgvHighRange.Item(12, cur_row).Value = Format(fcmin, "0.00")
                    InternalFlag = False


                Case 4


                    If Not IsNumeric(stVal) Then
                        e.Cancel = True
                    End If

                Case 5

                Case 6

                    If Not IsNumeric(stVal) Then
                        e.Cancel = True
                    Else
                        ' decpoint counts the characters of column 4 after its first two, less
                        ' one. A 5-character column 4 text gives decpoint 2.
                        decpoint = Len(Mid(dgvHighRange.Item(4, cur_row).Value, 3)) - 1
                        ' The value must lie between one step and 250 steps, with a step of
                        ' 0.1^decpoint. With decpoint 2 the step is 0.01, so 0.01 to 2.5 passes
                        ' and 2.51 is refused.
                        If CSng(stVal) / CSng(0.1 ^ decpoint) > 250 Or CSng(stVal) < CSng(0.1 ^ decpoint) Then
                            e.Cancel = True
                        End If
                    End If

                Case 12
                    ' pid_range is always 0 here, and the limits come from the column 3 value of
                    ' this row.
                    getFcMaxMin(pid_range, dgvHighRange.Item(3, cur_row).Value, fcmin, fcmax)

                    If IsNumeric(stVal) Then
                        ' Accepted only when fcmin <= value <= fcmax, and it is then stored with
                        ' two decimals.
                        If CSng(stVal) >= fcmin And CSng(stVal) <= fcmax Then
                            sender.Text = Format(CSng(stVal), "0.00")

                        Else
                            e.Cancel = True
                        End If
                    Else
                        e.Cancel = True
                    End If

                Case Else

                    If IsNumeric(stVal) Then

                        ' Columns 7 to 11 and above 12 accept 0 up to this row's column 3 value;
                        ' the comparison with the cell object is late-bound.
                        If CSng(stVal) >= 0 And CSng(stVal) <= dgvHighRange.Item(3, cur_row).Value Then

                            'Gas Value Check
                            sngtmp = g_ClsOther.CreateDenstSend(CSng(stVal), dgvHighRange.Item(6, cur_row).Value)
                            decpoint = Len(Mid(dgvHighRange.Item(4, cur_row).Value, 3)) - 1 '-1 means without"e"

                            ' The value is passed with column 6 through CreateDenstSend, then
                            ' formatted to decpoint decimals before the range checks below compare
                            ' it.
                            sender.Text = g_ClsOther.GasValueAtFormat(sngtmp, decpoint, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

                            'Gas Range check

                            If cur_col = 7 Then
                                If IsNumeric(dgvHighRange.Item(8, cur_row).Value) Then
                                    If CSng(sender.Text) > CSng(dgvHighRange.Item(8, cur_row).Value) Then
                                        e.Cancel = True
                                    End If

                                End If
                            ElseIf cur_col = 8 Then

                                If IsNumeric(dgvHighRange.Item(7, cur_row).Value) Then
                                    If CSng(sender.Text) < CSng(dgvHighRange.Item(7, cur_row).Value) Then
                                        e.Cancel = True
                                    End If

                                End If

                            End If
                        Else

                            e.Cancel = True

                        End If
                    Else
                        ' Non-numeric text in these columns is replaced by "*****" and accepted.
                        sender.Text = "*****"
                    End If

            End Select

        Else

            ' An empty column 2 is allowed, empty columns 1 and 3 to 6 are refused, and empty
            ' later columns become "*****".
            If cur_col = 2 Then

            ElseIf cur_col <= 6 Then
                e.Cancel = True

            Else
                sender.Text = "*****"

            End If

        End If

        ' The cell takes the text even when cancelled (next step), so a refused entry stays
        ' visible in red.
        If e.Cancel Then
            dgvHighRange.Item(cur_col, cur_row).Style.BackColor = Color.Red
        Else
            dgvHighRange.Item(cur_col, cur_row).Style.BackColor = Color.White
        End If

        dgvHighRange.Item(cur_col, cur_row).Value = sender.Text

        Exit Sub

LocalexceptionError:
        ' Reached only through a runtime error; the cell keeps its colour and value and the edit
        ' is held.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Detaches the per-column handlers when an editor is still present, then lets
    ''' PIDTableAfterEdit react to the edited row and column.
    ''' </summary>
    Private Sub dgvHighRange_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvHighRange.CellEndEdit

        Dim edit As TextBox = sender.EditingControl

        If Not edit Is Nothing Then

            If sender.CurrentCell.ColumnIndex <> 3 Then

                RemoveHandler edit.Validating, AddressOf dgvHighRange_Validating

                If sender.CurrentCell.ColumnIndex = 1 Then

                    RemoveHandler edit.KeyPress, AddressOf GasNameChrCheck

                ElseIf sender.CurrentCell.ColumnIndex = 2 Then

                    RemoveHandler edit.KeyPress, AddressOf LongGasNameChrCheck
                    RemoveHandler edit.Click, AddressOf lblSpaceCountUpdate
                    RemoveHandler edit.TextChanged, AddressOf lblSpaceCountUpdate

                End If

                RemoveHandler edit.LostFocus, AddressOf lblSpaceCountClear

            End If

        End If


        ' The 0 here matches the pid_range value Validating passes to getFcMaxMin.
        PIDTableAfterEdit(0, e.RowIndex, e.ColumnIndex)

    End Sub

    ''' <summary>
    ''' Any move of the current cell hides cmbHighRange, and column 3 edits call this too.
    ''' </summary>
    Private Sub dgvHighRange_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvHighRange.CurrentCellChanged

        cmbHighRange.Visible = False

    End Sub

    Private Sub cmbHighRange_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbHighRange.SelectionChangeCommitted
        Try

            m_DoNotExec = True

            ' The selected item is written directly, and PIDTableAfterEdit is then called just as
            ' CellEndEdit calls it after typed edits.
            dgvHighRange.CurrentCell.Value = cmbHighRange.SelectedItem


            PIDTableAfterEdit(0, dgvHighRange.CurrentCell.RowIndex, dgvHighRange.CurrentCell.ColumnIndex)


            m_IsModify = True
            m_DoNotExec = False
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Same handler setup as the high-range grid, but Validating goes to dgvLowRange_Validating and
    ''' the column 3 test reads dgvLowRange directly.
    ''' </summary>
    Private Sub dgvLowRange_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvLowRange.EditingControlShowing

        If Not e.Control Is Nothing Then

            Dim edit As TextBox = CType(e.Control, TextBox)
            ' The handlers of the previous edit are removed first, as in the high-range grid.
            RemoveHandler edit.Validating, AddressOf dgvLowRange_Validating
            RemoveHandler edit.KeyPress, AddressOf GasNameChrCheck
            RemoveHandler edit.KeyPress, AddressOf LongGasNameChrCheck
            RemoveHandler edit.Click, AddressOf lblSpaceCountUpdate
            RemoveHandler edit.TextChanged, AddressOf lblSpaceCountUpdate
            RemoveHandler edit.LostFocus, AddressOf lblSpaceCountClear
            If Not dgvLowRange.CurrentCell.ColumnIndex = 3 Then

                AddHandler edit.Validating, AddressOf dgvLowRange_Validating


                If sender.CurrentCell.ColumnIndex = 1 Then

                    AddHandler edit.KeyPress, AddressOf GasNameChrCheck

                ElseIf sender.CurrentCell.ColumnIndex = 2 Then

                    AddHandler edit.KeyPress, AddressOf LongGasNameChrCheck
                    AddHandler edit.Click, AddressOf lblSpaceCountUpdate
                    AddHandler edit.TextChanged, AddressOf lblSpaceCountUpdate


                End If

                AddHandler edit.LostFocus, AddressOf lblSpaceCountClear

            Else
                ' Column 3 only runs the low-range CurrentCellChanged handler and gets no editor
                ' handlers.
                dgvLowRange_CurrentCellChanged(sender, e)
            End If

        End If

    End Sub

End Class
