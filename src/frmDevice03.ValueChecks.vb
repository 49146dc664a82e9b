' Converts the settings on this form's checkboxes, radio buttons, numeric up-downs and combo box
' into the integer codes that each setting row uses. It also validates the sensor grid
' `dgvSensor`, colouring cells red or white by checking warning/alarm order, auto-calibration
' level and measuring range. Event handlers snap entered values to allowed steps and fill default
' sensor values when a sensor is picked. Most edits raise the shared `m_IsModify` flag. Bulk grid
' writes are wrapped in `m_DoNotExec` set True then False. `AlarmCheck` is the entry point that
' walks the grid and calls `CheckWarnAlarm` and `CheckAutoCalRange` for each used row.
Option Strict Off
Option Explicit On
Imports System.Management
Imports JRO
Imports VB = Microsoft.VisualBasic
Imports DockingE2.Device.ClsSerialPort
Imports DockingE2.General
Imports Microsoft.Win32

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

    '設定レジスタの番号
    Private Enum OtherEnums
        ''' <summary>
        ''' Implicit values run 0 to 5. `CheckOtherValue` subtracts 2 from its row, so
        ''' `enumBumpFunction` (2) through `enumTWAtype` (5) land on its cases 0 to 3, while
        ''' `enumSpecNo` and `enumDummySerial` reach its Case Else and return -1.
        ''' </summary>
        enumSpecNo = 0
        enumDummySerial                     'ダミーシリアルNO
        enumBumpFunction                    'バンプ機能
        enumOXYPattern                      'レベル
        enumSpecType                        '仕様
        enumTWAtype                         'TWA/Stel/C
    End Enum

    ''' <summary>
    ''' Implicit values are 0, 1 and 2, and `CheckFactoryValue` compares its row against them
    ''' directly with no offset.
    ''' </summary>
    Private Enum FactoryEnums
        enumHcPattern = 0       'HCパターン
        enumAlarmPattern        'AL動作
        enumAlarmPattern2nd
    End Enum

    ''' <summary>
    ''' Returns the code for one setup row. Checkboxes give 1 or 0, radio groups give 0, 1 or 2 in
    ''' enable/disable/none order, and numeric up-downs give the position of their value in a fixed
    ''' list. Case 20 returns the raw value. When a listed control holds a value that matches no
    ''' inner case, no Return runs and the function yields Integer's default 0.
    ''' </summary>
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        '------------------------------------------------------
        '連動設定のチェックボックス状態取得
        '------------------------------------------------------
        Dim Ret As Integer
        ' Worked example: Row 3 gives offset 2, the bump time case. With `nudBumpTime` at 45 the
        ' result is 1.
        Select Case Row - 1  '1行目ヘッダーなので

            ' The values 30, 45 and 60 map to 0, 1 and 2. A value of 90, which
            ' `nudBumpTime_ValueChanged` can produce, matches none of them and the function yields
            ' 0.
            Case 2
                Select Case CInt(nudBumpTime.Value)
                    Case 30
                        Return 0
                    Case 45
                        Return 1
                    Case 60
                        Return 2
                End Select

            Case 3
                ' Thresholds step by 10, so the code equals value / 10 - 1. For example, 30 gives
                ' 2.
                Select Case CDec(nudBumpThreshold.Value)
                    Case 10
                        Return 0
                    Case 20
                        Return 1
                    Case 30
                        Return 2
                    Case 40
                        Return 3
                    Case 50
                        Return 4
                End Select
            Case 5
                ' `IIf` returns an Object, which is converted to Integer implicitly because Option
                ' Strict is Off.
                Return IIf(chkCalAfterBump.Checked, 1, 0)

            Case 4
                ' Only 90 and 120 are mapped, to 0 and 1.
                Select Case CDec(nudCalAfterBump.Value)
                    Case 90
                        Return 0
                    Case 120
                        Return 1
                End Select

            Case 0  'バンプ再開
                Return (IIf(chkBumpRemainder.Checked, 1, 0))

            Case 1
                ' If none of the three radios is checked, no Return runs here and the result is 0.
                If rdoBumpLimitTypeEnable.Checked = True Then
                    Return 0
                ElseIf rdoBumpLimitTypeDisable.Checked = True Then
                    Return 1
                ElseIf rdoBumpLimitTypeNone.Checked = True Then
                    Return 2
                End If

            Case 6
                Return IIf(chkBeep.Checked, 1, 0)

            Case 7
                Return IIf(chkLogOverwirte.Checked, 1, 0)

            Case 9
                Return IIf(chkCalLimitDisp.Checked, 1, 0)

            Case 10
                If rdoCalLimitTypeEnable.Checked = True Then
                    Return 0
                ElseIf rdoCalLimitTypeDisable.Checked = True Then
                    Return 1
                ElseIf rdoCalLimitTypeNone.Checked = True Then
                    Return 2
                End If

            ' `CInt` rounds the Decimal to the nearest integer, with halves going to the even
            ' number.
            Case 20
                Return CInt(nudCalTime.Value)

            Case 19
                Return IIf(chkDispMaxSpan.Checked, 1, 0)

            Case 12
                Return IIf(chkAutoZero.Checked, 1, 0)

            Case 13
                Return IIf(chkDemanZero.Checked, 1, 0)

            Case 14
                Return IIf(chkEnablePasswd.Checked, 1, 0)

            Case 16
                Return IIf(chkTrurnOffProtection.Checked, 1, 0)

            Case 17
                Return IIf(chkAutoWakeup.Checked, 1, 0)

            Case 18
                Return IIf(chkBuzzerSelect.Checked, 1, 0)

            ' Offsets with no case, such as 8, 11, 15 or anything above 20, are logged at DEBUG
            ' level and give -1 so callers can tell the row is unmapped.
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & Row)
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Gives 1 or 0 from the first or second alarm latching checkbox. Any other row is logged and
    ''' returns -1.
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        ' Row matches FactoryEnums directly. enumHcPattern (0) has no case here and
        ' returns -1.
        Select Case Row

            Case FactoryEnums.enumAlarmPattern

                Return IIf(chkAlarmLatching.Checked, 1, 0)
            Case FactoryEnums.enumAlarmPattern2nd

                Return IIf(chkAlarmLatching2nd.Checked, 1, 0)

            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & Row)
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Worked example: Row 3 gives offset 1, the level case. With `rdoL_LL` checked the result is
    ''' 1. Offsets outside 0 to 3 are logged and return -1.
    ''' </summary>
    Private Function CheckOtherValue(ByVal Row As Integer) As Integer
        '------------------------------------------------------
        '連動設定のチェックボックス状態取得
        '------------------------------------------------------
        Select Case Row - 2  '1行目ヘッダーなので

            Case 0  'バンプ機能

                Return (IIf(chkBumpFunction.Checked, 1, 0))

            ' The radios are tested in order, so the first checked one wins. If none is checked,
            ' the function falls out of the Select and returns 0.
            Case 1  'レベル
                If rdoL_H.Checked Then Return 0
                If rdoL_LL.Checked Then Return 1
                If rdoH_HH.Checked Then Return 2

            ' `SelectedIndex` is -1 when nothing is selected, which is the same value as the
            ' not-found code.
            Case 2
                '設定→OTHER
                Return cmbDestination.SelectedIndex

            Case 3
                'TWA/STE/C
                Return (IIf(chkTWApattern.Checked, 1, 0))
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & Row)
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Cancelling keeps focus in the box until the text is exactly four characters long and
    ''' `IsNumeric` accepts it. The two checks are independent, so failing either one is enough to
    ''' cancel.
    ''' </summary>
    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPasswd.Validating
        ' "123" fails on length alone, and "12a4" passes the length check but fails `IsNumeric`.
        If txtUserPasswd.TextLength <> 4 Then

            e.Cancel = True
        End If
        If IsNumeric(txtUserPasswd.Text) = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns whether an auto-calibration value is acceptable for sensor row `GasNo`. Negative
    ''' values skip every check and return True. For an oxygen sensor the value must not exceed the
    ''' limit; for any other sensor it must be at least the limit. The limit is the row's numeric
    ''' Warning cell, or else the per-row fallback `WarnRange`.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        Dim WarnRange As Single
        Dim ret As Boolean = True

        '未入力
        If Values >= 0 Then
            ' Only rows 0 to 3 set a fallback. Rows 4 to 6, which `AlarmCheck` also passes in,
            ' keep `WarnRange` at 0.
            Select Case GasNo
                Case 0
                    WarnRange = 10
                Case 1
                    WarnRange = 19.5
                Case 2
                    WarnRange = 10
                Case 3
                    WarnRange = 25
            End Select
            Try
                ' The cell Object is compared with the enum value through late binding, which
                ' Option Strict Off allows.
                If dgvSensor.Item("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                    ' In the `rdoH_HH` mode an oxygen value is checked only against the fallback
                    ' and ignores the Warning cell. For example, row 1 with 20 gives False because
                    ' 20 > 19.5.
                    If rdoH_HH.Checked = True Then
                        If Values <= WarnRange Then
                            ret = True
                        Else
                            ret = False
                        End If
                    Else
                        '設定値を超えている？
                        If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) Then
                            If Values <= dgvSensor.Item("Warning", GasNo).Value Then
                                ret = True
                            Else
                                ret = False
                            End If
                        Else
                            If Values <= WarnRange Then
                                ret = True
                            Else
                                ret = False
                            End If
                        End If
                    End If
                Else
                    '設定値を超えている？
                    If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) Then
                        ' Worked example: for a non-oxygen row with Warning "50", a value of 40
                        ' gives False and 55 gives True.
                        If Values >= dgvSensor.Item("Warning", GasNo).Value Then
                            ret = True
                        Else
                            ret = False
                        End If
                    Else
                        If Values >= WarnRange Then
                            ret = True
                        Else
                            ret = False
                        End If
                    End If
                End If
            Catch ex As Exception
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Walks grid rows 0 to 8 and colours cells: columns 1 and 2 red when the warning/alarm order
    ''' is wrong, and column 5 red when the auto-cal value is out of range. Each cell is reset to
    ''' white when it passes. The single Try wraps the whole loop, so one exception stops checking
    ''' for all later rows.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim cnt As Integer
        Dim ret As Boolean = False
        Try
            For cnt = 0 To 8
                ' Rows showing the placeholder text "---(---)" are treated as unused and are not
                ' checked.
                If dgvSensor.Rows(cnt).Cells(0).Value <> "---(---)" Then
                    '警報値大小チェック
                    If dgvSensor.Rows(cnt).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And _
                      dgvSensor.Rows(cnt).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If CheckWarnAlarm(cnt) = False Then
                            dgvSensor.Rows(cnt).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(cnt).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(cnt).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(cnt).Cells(2).Style.BackColor = Color.White
                        End If
                    End If
                    ' Auto-cal is checked only for rows 0 to 6.
                    If cnt <= 6 Then
                        ' The cell value is converted implicitly to Single. Text such as "*****"
                        ' cannot convert, so it throws and ends the loop through the outer Catch.
                        If CheckAutoCalRange(cnt, dgvSensor.Item("AUTO_CAL", cnt).Value) = False Then
                            dgvSensor.Rows(cnt).Cells(5).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(cnt).Cells(5).Style.BackColor = Color.White
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the Warning and Alarm values are correctly ordered. If either value is not
    ''' numeric, the result is True. If an exception occurs, `ret` keeps its default False.
    ''' </summary>
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean
        Dim ret As Boolean
        Try
            If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) And IsNumeric(dgvSensor.Item("Alarm", GasNo).Value) Then

                ' The normal rule applies unless the row is an oxygen sensor in the `rdoL_LL`
                ' mode. For example, Warning 10 and Alarm 50 give True, while 60 and 50 give
                ' False.
                If dgvSensor.Item("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or rdoL_LL.Checked = False Then
                    If CSng(dgvSensor.Item("Warning", GasNo).Value) > CSng(dgvSensor.Item("Alarm", GasNo).Value) Then
                        ret = False
                    Else
                        ret = True
                    End If
                Else
                    ' Here the order is reversed: Warning 19.5 and Alarm 18, the defaults that
                    ' `rdoOXYCheckedChanged` writes for this mode, give True.
                    If CSng(dgvSensor.Item("Warning", GasNo).Value) >= CSng(dgvSensor.Item("Alarm", GasNo).Value) Then
                        ret = True
                    Else
                        ret = False
                    End If
                End If
            Else
                ret = True
            End If
        Catch ex As Exception
            Debug.Print(" CheckWarnAlarm err ")
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Replaces intermediate values with allowed ones: 40 and 50 become 45, 55 and 80 become 60, 70
    ''' becomes 90, and 35 becomes 30. Setting `sender.Value` raises this handler again, but the new
    ''' value matches no case, so it stops after one more pass.
    ''' </summary>
    Private Sub nudBumpTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudBumpTime.ValueChanged
        ' `sender` is an Object, so `.Value` is resolved through late binding.
        Select Case CInt(sender.Value)
            Case 40, 50
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Range check keyed by the model text in `txtHeaderModel`. `Typ` selects 1 zero, 2 span, 3
    ''' high alarm or 4 low alarm. An unknown model, or a `Typ` value a model does not list, leaves
    ''' the result False.
    ''' </summary>
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean
        '測定範囲チェック
        Dim ret As Boolean = False
        Select Case txtHeaderModel.Text
            Case "GP-03"
                Select Case Typ
                    Case 1          'check the value of zero
                        If dat >= 0 Then
                            ret = True
                        End If
                    Case 2          'check the value of span
                        ' The span limit is 60% of the row's `FULL_SCALE`. For example, a full
                        ' scale of 100 accepts up to 60.
                        If dat <= dgvSensor.Rows(Gas).Cells("FULL_SCALE").Value * 0.6 Then
                            ret = True
                        End If
                End Select
            Case "OX-03"
                ' This model's range depends on the level radio: 18 to 25, 18 to 20.9, or 0 to 40.
                ' If none of the radios is checked, the result is False.
                If rdoL_H.Checked Then
                    Select Case Typ
                        Case 1          'check the value of zero
                            If dat >= 18 And dat <= 25 Then
                                ret = True
                            End If
                        Case 2          'check the value of span
                            If dat >= 18 And dat <= 25 Then
                                ret = True
                            End If
                    End Select
                ElseIf rdoL_LL.Checked Then
                    Select Case Typ
                        Case 1          'check the value of zero
                            If dat >= 18 And dat <= 20.9 Then
                                ret = True
                            End If
                        Case 2          'check the value of span
                            If dat >= 18 And dat <= 20.9 Then
                                ret = True
                            End If
                    End Select
                ElseIf rdoH_HH.Checked Then
                    Select Case Typ
                        Case 1          'check the value of zero
                            If dat >= 0 And dat <= 40 Then
                                ret = True
                            End If
                        Case 2          'check the value of span
                            If dat >= 0 And dat <= 40 Then
                                ret = True
                            End If
                    End Select
                End If
            Case "HS-03"
                Select Case Typ
                    Case 1          'check the value of zero
                        If dat >= 0 And dat <= 30 Then
                            ret = True
                        End If
                    Case 2          'check the value of span
                        If dat >= 0 And dat <= 30 Then
                            ret = True
                        End If
                    Case 3          'check the value of High Alarm
                        If dat >= 0 And dat <= 30 Then
                            ret = True
                        End If
                    Case 4          'check the value of Low Alarm
                        If dat >= 0 And dat <= 30 Then
                            ret = True
                        End If
                End Select
            Case "CO-03"
                Select Case Typ
                    Case 1          'check the value of zero
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 2          'check the value of span
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 3          'check the value of High Alarm
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 4          'check the value of Low Alarm
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                End Select
        End Select

        Return ret

    End Function

    ''' <summary>
    ''' Copies the combo text into the edited cell at `mCol`, `mRow` only when it differs, then
    ''' rewrites that row's defaults for the current model. The combo is hidden on every exit,
    ''' including when nothing changed.
    ''' </summary>
    Private Sub cmbSensor_Leave(sender As Object, e As EventArgs) Handles cmbSensor.Leave
        Dim cnt As Integer
        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            '入力した値を反映
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text
            If cmbSensor.Text = "---(---)" Then
                ' The flag stays True only while the five placeholder cells are written.
                m_DoNotExec = True
                For cnt = 1 To 5

                    dgvSensor.Item(cnt, mRow).Value = "*****"
                Next
                m_DoNotExec = False
            Else
                ' `mSensorIndex` keeps the chosen entry so the model branches below can pick a
                ' default set.
                mSensorIndex = cmbSensor.SelectedIndex
                Select Case txtHeaderModel.Text
                    Case "GP-03"
                        '警報項目を未使用
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"

                        ' Entry 3 gets a 5.0 full scale with two decimals, so 0.5 is formatted
                        ' with two decimal places. Every other entry gets a whole-number scale of
                        ' 100.
                        If mSensorIndex = 3 Then
                            dgvSensor.Item("UNIT", mRow).Value = 0
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 5.0
                            dgvSensor.Item("DIGIT", mRow).Value = 0.05
                            dgvSensor.Item("POINT", mRow).Value = 2
                            ' The second argument of `GasValueAtFormat` matches the POINT value
                            ' written just above, so the defaults display with that many decimals.
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(0.5, 2)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2)
                        Else
                            dgvSensor.Item("UNIT", mRow).Value = 1
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100
                            dgvSensor.Item("DIGIT", mRow).Value = 1
                            dgvSensor.Item("POINT", mRow).Value = 0
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        End If

                    Case "HS-03"
                        ' The two branches differ only in `FULL_SCALE`, 30.0 against 100.0. All
                        ' the other defaults are the same.
                        If mSensorIndex = 0 Then
                            dgvSensor.Item("GASNAME", mRow).Value = "H2S"
                            dgvSensor.Item("UNIT", mRow).Value = 2
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 30.0
                            dgvSensor.Item("DIGIT", mRow).Value = 0.5
                            dgvSensor.Item("POINT", mRow).Value = 1
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1)
                            dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(15, 1)
                            dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1)
                        Else
                            dgvSensor.Item("GASNAME", mRow).Value = "H2S"
                            dgvSensor.Item("UNIT", mRow).Value = 2
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100.0
                            dgvSensor.Item("DIGIT", mRow).Value = 0.5
                            dgvSensor.Item("POINT", mRow).Value = 1
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1)
                            dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(15, 1)
                            dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1)
                        End If
                    Case "CO-03"
                        ' This model writes a single default set whatever entry is chosen.
                        dgvSensor.Item("GASNAME", mRow).Value = "CO "
                        dgvSensor.Item("UNIT", mRow).Value = 2
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 500
                        dgvSensor.Item("DIGIT", mRow).Value = 1
                        dgvSensor.Item("POINT", mRow).Value = 0
                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                    Case "OX-03"
                        ' Only entry 0 writes defaults. Any other entry leaves the rest of the row
                        ' as it was, apart from the name cell updated above.
                        If mSensorIndex = 0 Then
                            dgvSensor.Item("GASNAME", mRow).Value = "O2 "
                            dgvSensor.Item("UNIT", mRow).Value = 0
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 40.0
                            dgvSensor.Item("DIGIT", mRow).Value = 0.1
                            dgvSensor.Item("POINT", mRow).Value = 1
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(23.5, 1)
                            '警報項目を未使用
                            dgvSensor.Item(3, mRow).Value = "*****"
                            dgvSensor.Item(4, mRow).Value = "*****"
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1)
                        End If

                End Select
            End If
        End If
        cmbSensor.Visible = False

    End Sub

    ''' <summary>
    ''' Rewrites the Warning and Alarm defaults of row 0 only, for the level mode now checked: 19.5
    ''' and 23.5, 19.5 and 18, or 5 and 10. It uses row 0's POINT as the decimal count. Because
    ''' several radios change state in one click, this may run more than once; each run writes the
    ''' values for whichever radio is checked at that moment.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(sender As Object, e As EventArgs) Handles rdoL_LL.CheckedChanged, rdoL_H.CheckedChanged, rdoH_HH.CheckedChanged
        Dim i As Integer = 0

        ' Events raised while the form is still loading are ignored, so the defaults are not
        ' written before the grid is filled.
        If m_DoneFormLoad = False Then Exit Sub

        If dgvSensor.Item("SensorFullName", i).Value = "---(---)" Then
            Exit Sub
        End If
        m_DoNotExec = True
        If rdoL_H.Checked = True Then

            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", i).Value)
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor.Item("POINT", i).Value)
        ElseIf rdoL_LL.Checked = True Then

            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", i).Value)
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor.Item("POINT", i).Value)
        ElseIf rdoH_HH.Checked = True Then

            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(5, dgvSensor.Item("POINT", i).Value)
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(10, dgvSensor.Item("POINT", i).Value)
        End If
        m_DoNotExec = False
    End Sub

    ''' <summary>
    ''' The date picker is disabled while the daily option is selected and enabled whenever it is
    ''' not.
    ''' </summary>
    Private Sub rdoDaily_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDaily.CheckedChanged
        If rdoDaily.Checked Then
            dtpDate.Enabled = False
        Else
            dtpDate.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the cell's value before editing into `m_dgvSensorOrgStr` and attaches
    ''' `dgvSensor_Validating` to the editing TextBox.
    ''' </summary>
    Private Sub dgvSensor_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        Dim col As Short
        Dim row As Short
        If Not e.Control Is Nothing Then
            col = dgvSensor.CurrentCellAddress.X
            row = dgvSensor.CurrentCellAddress.Y
            m_dgvSensorOrgStr = dgvSensor.Item(col, row).Value
            ' `CType` throws if the editing control is not a TextBox.
            Dim tb As TextBox = CType(e.Control, TextBox)
            ' The grid reuses its editing control from one edit to the next. Removing the handler
            ' before adding it keeps exactly one subscription, so validation runs once per edit.
            RemoveHandler tb.Validating, AddressOf Me.dgvSensor_Validating
            AddHandler tb.Validating, AddressOf Me.dgvSensor_Validating
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the bump function also unchecks and disables the bump-remainder option. Checking
    ''' it again only re-enables that option and leaves it unchecked.
    ''' </summary>
    Private Sub chkBumpFunction_CheckedChanged(sender As Object, e As EventArgs) Handles chkBumpFunction.CheckedChanged
        If chkBumpFunction.Checked = False Then
            chkBumpRemainder.Checked = False
            chkBumpRemainder.Enabled = False
        Else
            chkBumpRemainder.Enabled = True
        End If
        m_IsModify = True
    End Sub

End Class
