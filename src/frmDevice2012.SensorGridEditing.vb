' Handles editing on the device form: it shows how many leading spaces a text box or grid cell
' holds, validates and normalizes typed sensor-grid values, and places a sensor-choice combo box
' over column 0 of the sensor grid. It also turns setup, factory and other option controls into
' integer codes. EditingControlShowing must run before dgvSensor_Validating, because it saves the
' cell's original text in m_dgvSensorOrgStr and attaches the validator to the editing TextBox. The
' flag m_DoNotExec is shared to stop the validator from running again while it writes to cells.
' m_IsModify is set on accepted edits and after each edit ends.
Imports System.Management
Imports DockingE2.BaseCommunication

Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

#Region "スペースカウント"
    '====================================================================================
    '
    '   機能：GXヘッダー部のファイル名テキストボックスへ入力した文字数の表示
    '  引数： なし
    ' 戻り値：なし
    '
    '====================================================================================
    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is late-bound, so any control with a text property works. The count is the
        ' 1-based position of the trimmed text inside the original, minus 1. For example, "  AB "
        ' trims to "AB", InStr gives 3, and the label shows "(Left space 2)".
        If sender.text <> "" Then
            If Trim(sender.text) <> "" Then
                lblSpaceCount.Text = "(Left space " & InStr(sender.text, Trim(sender.text)) - 1 & ")"
            Else
                ' Text made only of spaces trims to empty, so its whole length is counted as
                ' leading space. For example, "   " shows "(Left space 3)".
                lblSpaceCount.Text = "(Left space " & Len(sender.text) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    '====================================================================================
    '
    '   機能：dgvセル変更時の処理
    '  引数： sender ユーザーコントロール
    '       ：e      イベント発生時の e
    ' 戻り値：なし
    '
    '====================================================================================
    Private Sub dgv_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvUser.SelectionChanged, dgvStation.SelectionChanged
        ' When the grid has no current cell, the label is cleared rather than showing a count, and
        ' no cell value is read.
        If sender.CurrentCell Is Nothing Then
            lblSpaceCount.Text = ""
            Exit Sub
        End If
        ' Applies to the current cell's value the same leading-space rule that lblSpaceCountUpdate
        ' applies to text box text.
        If sender.CurrentCell.Value <> "" Then
            If Trim(sender.CurrentCell.Value) <> "" Then
                lblSpaceCount.Text = "(Left space " & InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1 & ")"
            Else
                lblSpaceCount.Text = "(Left space " & Len(sender.CurrentCell.Value) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    '====================================================================================
    '
    '   機能：dgvセル変更時の処理
    '  引数： sender ユーザーコントロール
    '       ：e      イベント発生時の e
    ' 戻り値：なし
    '
    '====================================================================================
    Private Sub dgv_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvUser.CurrentCellChanged, dgvStation.CurrentCellChanged
        ' Only clears the label when the current cell goes away; the count itself comes from the
        ' SelectionChanged handler.
        If sender.CurrentCell Is Nothing Then
            lblSpaceCount.Text = ""
        End If
    End Sub

#End Region

#Region "dgvセンサーグリッド処理"

#Region "dgvセンサーセル処理"

#Region "センサーグリッド内セルチェック処理"
    ' *****************************************************************
    '   機能：センサーグリッドコントロールのセルの値が変更された場合処理
    '  引数：sender ユーザーコントロール
    '      ：e      発生イベントeventargs
    ' 戻り値：なし
    ' *****************************************************************
    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Runs as the Validating handler of the grid's editing TextBox, not of the grid itself.
        ' Setting e.Cancel keeps the user in the editor, and the cell is put back to its pre-edit
        ' text.
        Dim Col As Short
        Dim Row As Short
        Dim flg As Boolean
        Dim Den As Single
        Dim CurrentContent As String

        ' Writing to cells and to sender.text below can raise validation again, so a set flag
        ' makes nested calls return at once.
        If m_DoNotExec = True Then
            Return
        End If

        Col = dgvSensor.CurrentCellAddress.X
        Row = dgvSensor.CurrentCellAddress.Y

        ' A row whose column 0 shows "---(---)" has no sensor fitted. Any edited cell in that row
        ' is forced to "*****" with no range checks.
        If dgvSensor.Item(0, Row).Value = "---(---)" Then
            m_DoNotExec = True
            dgvSensor.Item(Col, Row).Value = "*****"
            m_DoNotExec = False
            Exit Sub
        End If

        ' The flag stays set from here until the last line, and no exit lies between, so the reset
        ' there is always reached.
        m_DoNotExec = True
        CurrentContent = sender.text
        If Len(Trim(CurrentContent)) > 0 Then
            If IsNumeric(CurrentContent) = True Then
                ' Col - 1 selects the rule, so column 1 is case 0 and column 5 is case 4. Cases 0
                ' and 1 check 0..FULL_SCALE and then CheckMaxMin. Cases 2 and 3 run only
                ' CheckMaxMin. Case 4 checks 0..FULL_SCALE and then CheckAutoCalRange on the raw
                ' input. Numeric input in other columns is kept as typed.
                Select Case Col - 1 'Col 0は空白なのでColは１から開始
                    Case 0
                        ' With FULL_SCALE 100, input "120" fails this check and the edit is
                        ' cancelled. Negative values are also rejected here.
                        flg = CSng(CurrentContent) >= 0 And CSng(CurrentContent) <= dgvSensor.Item("FULL_SCALE", Row).Value
                        If flg = True Then
                            ' The typed figure is converted with the row's DIGIT value before
                            ' CheckMaxMin, so limits are compared against the converted value, not
                            ' the raw text.
                            Den = g_ClsOther.CreateDenstSend(CSng(CurrentContent), CSng(dgvSensor.Item("DIGIT", Row).Value))
                            flg = CheckMaxMin(Row, Den, Col)
                            If flg = False Then
                                e.Cancel = True
                            Else
                                ' Replaces the typed text with the converted value formatted to
                                ' the row's POINT decimals, so the cell stores the normalized
                                ' figure.
                                sender.text = g_ClsOther.GasValueAtFormat(Den, CInt(dgvSensor.Item("POINT", Row).Value))
                            End If
                        Else
                            e.Cancel = True
                        End If
                    Case 1
                        flg = CSng(CurrentContent) >= 0 And CSng(CurrentContent) <= dgvSensor.Item("FULL_SCALE", Row).Value
                        If flg = True Then
                            Den = g_ClsOther.CreateDenstSend(CSng(CurrentContent), CSng(dgvSensor.Item("DIGIT", Row).Value))
                            flg = CheckMaxMin(Row, Den, Col)
                            If flg = False Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(Den, CInt(dgvSensor.Item("POINT", Row).Value))
                            End If
                        Else
                            e.Cancel = True
                        End If
                    Case 2
                        ' This column has no full-scale check; CheckMaxMin alone decides whether
                        ' the value is accepted.
                        Den = g_ClsOther.CreateDenstSend(CSng(CurrentContent), CSng(dgvSensor.Item("DIGIT", Row).Value))
                        flg = CheckMaxMin(Row, Den, Col)
                        If flg = True Then
                            sender.text = g_ClsOther.GasValueAtFormat(Den, CInt(dgvSensor.Item("POINT", Row).Value))
                        Else
                            e.Cancel = True
                        End If
                    Case 3
                        Den = g_ClsOther.CreateDenstSend(CSng(CurrentContent), CSng(dgvSensor.Item("DIGIT", Row).Value))
                        flg = CheckMaxMin(Row, Den, Col)
                        If flg = True Then
                            sender.text = g_ClsOther.GasValueAtFormat(Den, CInt(dgvSensor.Item("POINT", Row).Value))
                        Else
                            e.Cancel = True
                        End If
                    Case 4
                        flg = CSng(CurrentContent) >= 0 And CSng(CurrentContent) <= dgvSensor.Item("FULL_SCALE", Row).Value
                        If flg = True Then
                            ' Auto-calibration range is checked on the raw input before
                            ' conversion, and CheckMaxMin is not applied to this column.
                            flg = CheckAutoCalRange(Row, CSng(CurrentContent))
                            If flg = True Then
                                Den = g_ClsOther.CreateDenstSend(CSng(CurrentContent), CSng(dgvSensor.Item("DIGIT", Row).Value))
                                sender.text = g_ClsOther.GasValueAtFormat(Den, CInt(dgvSensor.Item("POINT", Row).Value))
                            Else
                                e.Cancel = True
                            End If
                        Else
                            e.Cancel = True
                        End If
                End Select
            Else
                ' Non-numeric input is accepted only if it contains "*****" (case-sensitive binary
                ' compare), and it is then reduced to exactly "*****". For example, "ab*****"
                ' becomes "*****".
                flg = InStr(CurrentContent, "*****", vbBinaryCompare) <> 0
                If flg = True Then
                    sender.text = "*****"
                Else
                    e.Cancel = True
                End If
            End If
        Else
            ' Empty or all-space input is stored as "*****".
            sender.text = "*****"
        End If
        '入力文字列の確認
        'OKだった場合、
        If e.Cancel <> True Then
            ' The value is written to the cell directly because the flag blocks re-entry, and the
            ' form is marked modified.
            dgvSensor.Item(Col, Row).Value = sender.text
            m_IsModify = True
        Else
            ' On rejection, the text saved when the editor opened is restored.
            dgvSensor.Item(Col, Row).Value = m_dgvSensorOrgStr
        End If
        m_DoNotExec = False
    End Sub
#End Region

#Region "セルの編集を許可するか否か"
    ' *****************************************************************
    '   機能：カレントセルの値変更可能の状態を決める
    '  引数：sender ユーザーコントロール
    '      ：e      発生イベントeventargs
    '  戻値：なし
    ' *****************************************************************
    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        ' A cell painted with the row-header back color counts as locked. Background color alone
        ' decides editability, so recoloring a cell elsewhere also changes whether it can be
        ' edited.
        If dgvSensor.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the cell's current value so that a cancelled validation can restore it, then wires the
    ''' validator to the editing control.
    ''' </summary>
    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        Dim col As Short
        Dim row As Short
        Dim tb As TextBox
        If e.Control Is Nothing Then Exit Sub
        col = dgvSensor.CurrentCellAddress.X
        row = dgvSensor.CurrentCellAddress.Y
        m_dgvSensorOrgStr = dgvSensor.Item(col, row).Value 'cancelの時にもどすため
        tb = CType(e.Control, TextBox)
        ' The grid reuses the same editing control across edits. Removing before adding keeps
        ' exactly one subscription, so validation runs once per edit. RemoveHandler on a handler
        ' that is not attached does nothing.
        RemoveHandler tb.Validating, AddressOf dgvSensor_Validating
        AddHandler tb.Validating, AddressOf dgvSensor_Validating

    End Sub

    ''' <summary>
    ''' Runs AlarmCheck and marks the form modified after every edit that ends, including one whose
    ''' value was restored.
    ''' </summary>
    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        AlarmCheck()
        m_IsModify = True
    End Sub

    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged
        'センサー数変更の場合
        Dim gxDevice As GX2012
        ' The device is looked up from the serial number in the header text box. A Nothing result
        ' only removes the HC-table entries from row 0's list.
        gxDevice = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX2012)
        ' The combo box is offered only for column 0; moving to any other column hides it.
        If sender.CurrentCell IsNot Nothing AndAlso sender.CurrentCell.ColumnIndex = 0 Then
            mCol = dgvSensor.CurrentCell.ColumnIndex
            mRow = dgvSensor.CurrentCell.RowIndex

            ' The display rectangle is relative to the grid, so adding the grid's Left and Top
            ' places the combo box in the grid's parent coordinates. It stays hidden while its
            ' list is rebuilt.
            Dim r As Rectangle = dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)
            Dim dgvCombobox As ComboBox
            dgvCombobox = cmbSensor
            dgvCombobox.Visible = False
            dgvCombobox.Width = r.Width
            dgvCombobox.Height = r.Height
            dgvCombobox.Left = sender.left + r.Left
            dgvCombobox.Top = sender.top + r.Top
            dgvCombobox.Items.Clear()
            Dim i As Integer
            Dim p As Integer
            ' The row picks the sensor slot. Row 0 lists the device's HC table, and rows 1 to 4
            ' offer fixed gas entries. Every row also offers "---(---)", which marks no sensor.
            Select Case mRow
                Case 0
                    dgvCombobox.Items.Add("---(---)")
                    If gxDevice IsNot Nothing Then
                        For i = 0 To gxDevice.HcTable.Read.Length - 1
                            ' p becomes the number of decimals in Digit(0). For example, "0.05"
                            ' has its point at position 2 and a length of 4, giving p = 2. Without
                            ' a point p stays 0. Each entry reads as name, then full scale and
                            ' unit in brackets, then " - " and the ratio.
                            p = InStr(CStr(gxDevice.HcTable.Read(i).Digit(0)), ".") 'Digitを使って小数点第二位を表示する
                            If p <> 0 Then
                                p = Len(CStr(gxDevice.HcTable.Read(i).Digit(0))) - p
                            End If
                            dgvCombobox.Items.Add(gxDevice.HcTable.Read(i).Name(0).Trim() & "(" _
                                                  & g_ClsOther.GasValueAtFormat(gxDevice.HcTable.Read(i).FullScale(0), p, gxDevice.HcTable.Read(i).FullScale(0)) _
                                                  & gxDevice.HcTable.Read(i).Unit(0) & ") - " _
                                                  & CStr(gxDevice.HcTable.Read(i).Ratio(0)))
                        Next
                    End If
                Case 1
                    dgvCombobox.Items.Add("---(---)")
                    dgvCombobox.Items.Add("O2(40.0vol%)")
                Case 2
                    dgvCombobox.Items.Add("---(---)")
                    dgvCombobox.Items.Add("CO(500ppm)")
                Case 3
                    dgvCombobox.Items.Add("---(---)")
                    ' Row 3 depends on the header model text and, for that model, on the gas name
                    ' shown in row 0.
                    If txtHeaderModel.Text = "Gas Tracer" Then
                        If dgvSensor.Item("GASNAME", 0).Value = "CH4" Then
                            dgvCombobox.Items.Add("CH4(5000ppm)")
                        Else
                            dgvCombobox.Items.Add("i-C4H10(2000ppm)")
                        End If
                    Else
                        dgvCombobox.Items.Add("H2S(100.0ppm)")
                    End If
                Case 4
                    dgvCombobox.Items.Add("---(---)")
                    ' Row 4 offers a second choice only when row 0 holds CH4; otherwise only
                    ' "---(---)" is listed.
                    If dgvSensor.Item("GASNAME", 0).Value = "CH4" Then
                        dgvCombobox.Items.Add("CH4(100vol%)")
                    End If
            End Select

            dgvCombobox.ResetText()
            ' Preselects the text that the cell already holds.
            dgvCombobox.Text = sender.CurrentCell.Value
            dgvCombobox.BringToFront()
            ' In a locked row the combo box is positioned but left hidden.
            If dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                dgvCombobox.Visible = True
            End If
            ' Only drops the local reference; cmbSensor itself stays as set up.
            dgvCombobox = Nothing

        Else
            If cmbSensor.Visible = True Then cmbSensor.Visible = False
        End If
    End Sub
#End Region

#End Region

#End Region


#Region "読み込み値と設定ファイル間の設定値サブルーティン"
    ' *****************************************************************
    '   機能：設定値をファイル保管と共通にする 主にset up関係
    '  引数：Row 行数(設定の行により異なる)　InColとcmbの状況によって違う
    ' 戻り値：設定の読み込み値(基本的にMAIN_SETUPのファイル構成順に　一部違うのもあります)
    ' *****************************************************************
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        ' Turns the setup control picked by Row into the integer code used for that setting. A
        ' control value outside the listed ones leaves ret at 0, the same code as the first
        ' option. For example, a bump time of 50 returns 0.
        Dim ret As Integer
        Dim tmp As Integer
        Dim tmpD As Decimal
        Select Case Row
            Case SetupEnums.enumBumpTime
                tmp = CInt(nudBumpTime.Value)
                ' 30/45/60/90 map to 0/1/2/3, as GX2012.BumpCondWrite sends them.
                If tmp = 30 Then
                    ret = 0
                ElseIf tmp = 45 Then
                    ret = 1
                ElseIf tmp = 60 Then
                    ret = 2
                ElseIf tmp = 90 Then
                    ret = 3
                End If
            Case SetupEnums.enumBumpThreshold
                ' Thresholds 10 to 50 in steps of 10 map to 0 to 4. For example, 40 returns 3.
                tmpD = nudBumpThreshold.Value
                If tmpD = 10 Then
                    ret = 0
                ElseIf tmpD = 20 Then
                    ret = 1
                ElseIf tmpD = 30 Then
                    ret = 2
                ElseIf tmpD = 40 Then
                    ret = 3
                ElseIf tmpD = 50 Then
                    ret = 4
                End If
            Case SetupEnums.enumBumpFailAfter
                ' IIf returns Object, so CInt turns the checkbox state into 1 or 0.
                ret = CInt(IIf(chkCalAfterBump.Checked, 1, 0))
            Case SetupEnums.enumBumpFailCalTime
                tmpD = nudCalAfterBump.Value
                If tmpD = 90 Then
                    ret = 0
                ElseIf tmpD = 120 Then
                    ret = 1
                End If
            Case SetupEnums.enumBumpLimDisp
                ret = CInt(IIf(chkBumpRemainder.Checked, 1, 0))
            Case SetupEnums.enumBumpLimCheck
                ' Enable, Disable and None map to 0, 1 and 2. If no radio button is checked, 0 is
                ' returned.
                If rdoBumpLimitTypeEnable.Checked Then
                    ret = 0
                ElseIf rdoBumpLimitTypeDisable.Checked Then
                    ret = 1
                ElseIf rdoBumpLimitTypeNone.Checked Then
                    ret = 2
                End If
            Case SetupEnums.enumBumpLimCheckGas
                ' When nothing is selected, SelectedIndex is -1, the same value returned for an
                ' unknown row.
                ret = cmbBmpChk.SelectedIndex
            Case SetupEnums.enumConfirmation
                ret = CInt(IIf(chkBeep.Checked, 1, 0))
            Case SetupEnums.enumLogOverWrite
                ret = CInt(IIf(chkLogOverwirte.Checked, 1, 0))
            Case SetupEnums.enumCalLimDisp
                ret = CInt(IIf(chkCalLimitDisp.Checked, 1, 0))

            Case SetupEnums.enumCalLimCheck
                If rdoCalLimitTypeEnable.Checked Then
                    ret = 0
                ElseIf rdoCalLimitTypeDisable.Checked Then
                    ret = 1
                ElseIf rdoCalLimitTypeNone.Checked Then
                    ret = 2
                End If
            Case SetupEnums.enumCalLimCheckGas
                ret = cmbCalChk.SelectedIndex
            Case SetupEnums.enumIdDisplay
                ret = CInt(IIf(chkIDDisp.Checked, 1, 0))
            Case SetupEnums.enumPumpOffDisplay
                ret = CInt(IIf(chkPumpDisp.Checked, 1, 0))
            Case SetupEnums.enumAutoZero
                ret = CInt(IIf(chkAutoZero.Checked, 1, 0))
            Case SetupEnums.enumDemandZero
                ret = CInt(IIf(chkDemanZero.Checked, 1, 0))
            Case SetupEnums.enumUseUserPassword
                ret = CInt(IIf(chkEnablePasswd.Checked, 1, 0))
            ' An unknown Row is logged at DEBUG level and returns -1.
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & Row)
                ret = -1
        End Select
        Return ret
    End Function

    ' *****************************************************************
    '   機能：設定値をファイル保管と共通にする 主にFactory関係
    '  引数：Row 行数(設定の行により異なる)　InColとcmbの状況によって違う
    ' 戻り値：設定の読み込み値(基本的にMAIN_SETUPのファイル構成順に　一部違うのもあります)
    ' *****************************************************************
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        ' Same pattern as CheckSetupValue, for the factory controls, with -1 for an unknown Row.
        Dim ret As Integer
        Dim tmp As Integer
        Select Case Row
            Case FactoryEnums.enumHcPattern
                ret = cmbHcPattern.SelectedIndex
            Case FactoryEnums.enumAlarmPattern
                ret = CInt(IIf(chkAlarmLatching.Checked, 1, 0))
            Case FactoryEnums.enumLcBhMode
                ret = cmbLBmode.SelectedIndex
            Case FactoryEnums.enumBhTime
                ' Times 30, 45 and 60 map to 0, 1 and 2; any other time returns 0.
                tmp = CInt(nudBhTime.Value)
                If tmp = 30 Then
                    ret = 0
                ElseIf tmp = 45 Then
                    ret = 1
                ElseIf tmp = 60 Then
                    ret = 2
                End If
            Case FactoryEnums.enumLcBuzzer
                ret = CInt(IIf(chkLeakBuzzer.Checked, 1, 0))
            Case FactoryEnums.enumLC_PpmAuto
                ret = CInt(IIf(chkAutoPpm.Checked, 1, 0))
            Case FactoryEnums.enumAlarmSilence
                ret = CInt(IIf(chkAlarmSilence.Checked, 1, 0))
            Case FactoryEnums.enumLunchBreak
                ret = CInt(IIf(chkLunchBreak.Checked, 1, 0))
            Case FactoryEnums.enumLogaClearDisplay
                ret = CInt(IIf(chkLogaClear.Checked, 1, 0))
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & Row)
                ret = -1
        End Select
        Return ret
    End Function

    ' *****************************************************************
    '   機能：設定値をファイル保管と共通にする 主にOther関係
    '  引数：Row 行数(設定の行により異なる)　InColとcmbの状況によって違う
    ' 戻り値：設定の読み込み値(基本的にMAIN_SETUPのファイル構造順に　一部違うのもあります)
    ' *****************************************************************
    Private Function CheckOtherValue(ByVal Row As Integer) As Integer
        ' Same pattern again, for the remaining option controls.
        Dim ret As Integer
        Select Case Row
            Case OtherEnums.enumBattery
                ret = cmbBattery.SelectedIndex
            Case OtherEnums.enumBumpFunction
                ret = CInt(IIf(chkBumpFunction.Checked, 1, 0))
            Case OtherEnums.enumOXYPattern
                ' Radio buttons L_H, L_LL and H_HH map to 0, 1 and 2. If none is checked, 0 is
                ' returned.
                If rdoL_H.Checked = True Then
                    ret = 0
                ElseIf rdoL_LL.Checked = True Then
                    ret = 1
                ElseIf rdoH_HH.Checked = True Then
                    ret = 2
                End If
            Case OtherEnums.enumAlarmOnOff
                ret = CInt(IIf(chkAlarm.Checked, 1, 0))
            Case OtherEnums.enumStelTwaOnOff
                ret = CInt(IIf(chkStelTwa.Checked, 1, 0))
            Case OtherEnums.enumSpecType
                ret = cmbDestination.SelectedIndex
            Case OtherEnums.enumPeakBarDisplay
                ret = CInt(IIf(chkPeakBar.Checked, 1, 0))

            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & Row)
                ret = -1
        End Select
        Return ret
    End Function

    ' 4桁
    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPasswd.Validating
        ' Only the character count is checked, so any four characters pass. Cancelling keeps focus
        ' in the password box until the length is 4.
        Dim lenPass As Integer
        lenPass = txtUserPasswd.TextLength
        If lenPass <> 4 Then
            e.Cancel = True
        End If
    End Sub

#End Region

End Class
