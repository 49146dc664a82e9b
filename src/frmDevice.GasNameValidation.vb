' Checks and normalizes what users type into two gas-setting grids on the device form, and handles
' the ME mode check box and the CAT unit selector. When a cell in the other-gas grid starts
' editing, its current value is saved and handlers are attached to the editing TextBox. On
' validation, the text is checked against rules for its column; if it fails, the saved value is
' put back and the edit is cancelled, so focus stays in the cell. Accepted numeric input is
' rewritten in rounded form, and the form is marked as modified.
Imports System.Math
Imports System.ComponentModel

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    '//*******************************************************************
    '//（１）ガス設定入力チェック
    '//*******************************************************************
    Private Sub dgvGasName_Validating(ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs)

        Dim ColCurrent, RowCurrent As Integer
        ' The sender is the editing control, not the cell, so the text is read late-bound and
        ' captured once before any check rewrites it.
        Dim str As String = sender.Text

        ' カレント位置を記録
        ColCurrent = dgvGasName.CurrentCell.ColumnIndex
        ' The row and column come from the grid's current cell, because the editing control does
        ' not carry them.
        RowCurrent = dgvGasName.CurrentCell.RowIndex

        ' 読み込み専用セルは除外
        If dgvGasName.Item(ColCurrent, RowCurrent).ReadOnly Then Exit Sub

        '//  ------------------------------------------------------------------
        '//　　１）現在の列位置に応じた入力チェックを行う
        '//  ------------------------------------------------------------------
        Select Case ColCurrent
            ' The two checks run one after the other; if both fail, the same restore and cancel
            ' simply happen twice.
            Case 2  'GAS NAME

                '// ------ 使用可能文字チェック ------
                If g_ClsOther.checkE2string(str, True, True) = False Then
                    ' Putting back the saved text and setting Cancel keeps focus in the cell until
                    ' a valid value is entered.
                    sender.text = m_dgvGasNameOrgStr
                    e.Cancel = True
                End If

                '// ------ 桁数をチェック ------
                If Len(str) > 20 Then
                    sender.text = m_dgvGasNameOrgStr
                    e.Cancel = True
                End If

        End Select
    End Sub

    ''' <summary>
    ''' DataGridView reuses the same editing TextBox across edits, so each handler is removed before
    ''' it is added again; without this, handlers would stack up and fire several times per event.
    ''' </summary>
    Private Sub dgvGasNameOther_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvGasNameOther.EditingControlShowing
        '//  ------------------------------------------------------------------
        '//　　１）その他ガス用の入力コントロールを配置
        '//  ------------------------------------------------------------------

        If e.Control Is Nothing Then Exit Sub

        Dim cst_Col, cst_Row As Short
        cst_Col = dgvGasNameOther.CurrentCellAddress.X
        cst_Row = dgvGasNameOther.CurrentCellAddress.Y
        ' The value before editing is stored here so that dgvGasNameOther_Validating can put it
        ' back when input is rejected.
        m_dgvGasNameOtherOrgStr = dgvGasNameOther.Item(cst_Col, cst_Row).Value

        ' The cast requires this grid's editing controls to be TextBoxes; any other control type
        ' makes CType throw.
        Dim itemText As TextBox = CType(e.Control, TextBox)
        ' イベントハンドラ設定
        RemoveHandler itemText.Validating, AddressOf dgvGasNameOther_Validating
        AddHandler itemText.Validating, AddressOf dgvGasNameOther_Validating
        ' テキスト数変更
        RemoveHandler itemText.TextChanged, AddressOf txt_TextChanged
        AddHandler itemText.TextChanged, AddressOf txt_TextChanged
        ' ＧＯＴＦＯＣＵＳイベント時にメッセージ表示
        RemoveHandler itemText.GotFocus, AddressOf txt_TextChanged
        ' The GotFocus event reuses the text-changed handler, so the message appears as soon as
        ' the box gets focus.
        AddHandler itemText.GotFocus, AddressOf txt_TextChanged
        ' ＬＯＳＴＦＯＣＵＳ時にメッセージを消す
        RemoveHandler itemText.LostFocus, AddressOf txt_LostFocus
        AddHandler itemText.LostFocus, AddressOf txt_LostFocus
    End Sub
    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears the message shown by the text-changed and focus handlers when the box loses
        ' focus.
        lblSpaceCountClear(sender, e)
    End Sub

    '//*******************************************************************
    '//（２）ガス設定その他入力チェック
    '//*******************************************************************
    Private Sub dgvGasNameOther_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim ColCurrent, RowCurrent As Integer
        Dim str As String = sender.Text

        ' カレント位置を記録
        ColCurrent = dgvGasNameOther.CurrentCell.ColumnIndex
        RowCurrent = dgvGasNameOther.CurrentCell.RowIndex

        ' 読み込み専用セルは除外
        If dgvGasNameOther.Item(ColCurrent, RowCurrent).ReadOnly Then Exit Sub

        '//  ------------------------------------------------------------------
        '//　　１）現在の列位置に応じた入力チェックを行う
        '//  ------------------------------------------------------------------
        Select Case ColCurrent
            ' Here checkE2string is called with False as its second argument, unlike the gas-name
            ' checks, and names are limited to 3 characters.
            Case 1  'CH NAME

                '// ------ 使用可能文字チェック ------
                If g_ClsOther.checkE2string(str, False, True) = False Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                End If

                '// ------ 桁数をチェック ------
                If Len(str) > 3 Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                End If

            Case 2  'GAS NAME

                '// ------ 使用可能文字チェック ------
                If g_ClsOther.checkE2string(str, True, True) = False Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                End If

                '// ------ 桁数をチェック ------
                If Len(str) > 20 Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                End If


            ' The value must be numeric and at most 6 characters long. Row 0 must lie in
            ' 10000–150000, and each other row in 10–100, before it is rounded.
            Case 3  'CAT RANGE
                '// ------ 数値チェック & 桁数チェック ------
                If (IsNumeric(str) = False) Or (Len(str) > 6) Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                Else
                    '// ------ 値チェック ------
                    If RowCurrent = 0 Then  'VOL% or %LEL

                        '//(1)範囲 ： 10000〜150000
                        If (CLng(str) > 150000) Or (CLng(str) < 10000) Then
                            sender.text = m_dgvGasNameOtherOrgStr
                            e.Cancel = True
                        Else
                            '//(2)１０００単位丸め
                            If CLng(str) < 50000 Then
                                ' CLng rounds half to even, so 23456 gives 23.456, then 23, then
                                ' 23000; 125000 on the 10000 step gives 12.5, then 12, then
                                ' 120000.
                                sender.Text() = CLng(CDbl(str) / 1000) * 1000
                                '//(3)１００００単位丸め
                            Else
                                sender.Text() = CLng(CDbl(str) / 10000) * 10000
                            End If
                        End If
                    Else
                        '//(1)範囲 ： 10.0〜100.0
                        If (CSng(str) > 100) Or (CSng(str) < 10) Then
                            sender.text = m_dgvGasNameOtherOrgStr
                            e.Cancel = True
                        Else
                            ' The value is rounded to tens and shown with one decimal place: 47
                            ' gives 4.7, then 5, then "50.0"; 25 gives 2.5, which rounds to 2, so
                            ' "20.0".
                            sender.Text() = Format(CLng(CDbl(str) / 10) * 10, "0.0")
                        End If
                    End If
                End If

            ' The response must be numeric and within 0–25; it is then rewritten with two
            ' decimals, so 3.456 becomes "3.46".
            Case 4  'CAT RESP
                '// ------ 数値チェック ------
                If (IsNumeric(str) = False) Then
                    sender.text = m_dgvGasNameOtherOrgStr
                    e.Cancel = True
                Else
                    '//範囲 ： 0.00〜25.00
                    If (CSng(str) > 25) Or (CSng(str) < 0) Then
                        sender.text = m_dgvGasNameOtherOrgStr
                        e.Cancel = True
                    Else
                        '//小数第２位で丸め
                        sender.Text() = Format(CSng(str), "0.00")
                    End If
                End If
            Case 5 'Panel Type
                ' The panel type in row 0 is copied unchecked into row 3, column 1 of dgvOther,
                ' keeping the two grids in step.
                If RowCurrent = 0 And ColCurrent = 5 Then dgvOther.Item(1, 3).Value = str
        End Select
        ' This runs for every cell that is not read-only, including after a rejected entry and for
        ' columns with no checks.
        m_IsModify = True
    End Sub
    '///********************************************************
    '///   ME Mode変更
    '///********************************************************
    Private Sub chkME_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkME.CheckedChanged
        ' The modified flag is set before the re-entry guard, so even changes made while the guard
        ' is active mark the form as changed.
        m_IsModify = True
        'チェック中二重呼び出し禁止
        If m_DoNotExec Then Exit Sub
        If chkME.Checked Then
            ' Row 0 of the CAT EV column mirrors the check box as the text "ME" or "Normal".
            dgvGasNameOther.Item("CAT EV", 0).Value = "ME"
        Else
            dgvGasNameOther.Item("CAT EV", 0).Value = "Normal"
        End If
    End Sub

    '///********************************************************
    '///   Catユニット検知ゼロチェック
    '///********************************************************
    Private Sub cmbCatUnit_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCatUnit.SelectedValueChanged
        ' "CHANGE OK" lets the user pick the display unit. Any other item fixes the unit from the
        ' text it contains, tested in the order %LEL, vol%, then ppm as the fallback, and locks
        ' the combo box.
        If cmbCatUnit.SelectedItem = "CHANGE OK" Then
            cmbCatDispUnit.Enabled = True
        Else
            If InStr(cmbCatUnit.SelectedItem, "%LEL") Then
                cmbCatDispUnit.Text = "%LEL"
            ElseIf InStr(cmbCatUnit.SelectedItem, "vol%") Then
                cmbCatDispUnit.Text = "vol%"
            Else
                cmbCatDispUnit.Text = "ppm"
            End If
            cmbCatDispUnit.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Eleven consecutive codes, 0 through 10, for factory settings.
    ''' </summary>
    Private Enum FactoryEnums As Integer
        enumIRRange = 0
        enumLogoDisplay = 1
        enumBNuserLogoName = 2
        enumDemandZero = 3
        enumDispSpanFc = 4
        enumMEDisplay = 5
        enumAliveDisplay = 6
        enumRemainTimeDisp = 7
        enumUIgasDisp = 8
        enumAFapDisp = 9
        enumInertOnOff = 10
    End Enum

    ''' <summary>
    ''' Four codes, 0 through 3, for other settings.
    ''' </summary>
    Private Enum OtherEnums As Integer
        enumDummySerial = 0
        enumCATunit = 1
        enumLeakBeep = 2
        enumME = 3
    End Enum

    ''' <summary>
    ''' Twenty-four codes, 0 through 23, for setup settings.
    ''' </summary>
    Private Enum SetupEnums As Integer
        enumUWdateDisp = 0
        enumBattery = 1
        enumHcPattern = 2
        enumConvFc = 3
        enumOXYPattern = 4
        enumAlarmPattern = 5
        enumAlarmSilence = 6
        enumIdDisplay = 7
        enumLcdBackLight = 8
        enumAutoZero = 9
        enumLogOverWrite = 10
        enumLogClear = 11
        enumLcdConstrast = 12
        enumCalLimDisp = 13
        enumCalLimCheck = 14
        enumCalLimit = 15
        enumLBMode = 16
        enumBarHoleTime = 17
        enumConfermation = 18
        enumUsePasswd = 19
        enumPassword = 20
        enumLunchBreak = 21
        enumDispSpanFcSetup = 22
        enumSpecType = 23
    End Enum
End Class
