' Turns the device settings form's controls into integer setting codes and checks the gas-sensor
' grid dgvSensor. CheckSetupValue, CheckFactoryValue and CheckOtherValue take a row number from
' one of the three enums and return the code of the matching control, or -1 with a debug log line
' when the row is not handled. AlarmCheck walks the grid and paints Warning/Alarm and auto-cal
' cells red or white from the results of CheckWarnAlarm and CheckAutoCalRange. The event handlers
' keep the controls consistent: they snap the bump time, fill a grid row with defaults when a
' sensor is chosen in the floating cmbSensor at cell (mCol, mRow), and reset the OXY warning and
' alarm when the rdoL_H/rdoL_LL mode changes. Shared form state ties these together: m_IsModify is
' raised by edits, m_DoNotExec is held True while some grid cells are rewritten, and the OXY mode
' radios are read by several of the checks.
Partial Public Class frmDevice2009
    Inherits System.Windows.Forms.Form

#Region "ENUM"
    ''' <summary>
    ''' Row numbers for CheckSetupValue. Members are numbered implicitly from 0, so enumBumpLimDisp
    ''' is 1, enumBumpTime is 3 and enumUseUserPassword is 16; inserting a member shifts every later
    ''' value and changes which row each caller's number selects.
    ''' </summary>
    Private Enum SetupEnums
        enumBumpLimit
        enumBumpLimDisp
        enumBumpLimCheck 'bump-limit
        enumBumpTime
        enumBumpThreshold
        enumBumpFailCalTime
        enumBumpFailAfter
        enumConfirmation
        enumLogOverWrite
        enumCalLimit
        enumCalLimDisp
        enumCalLimCheck
        enumIdDisplay
        enumLcdBackLight
        enumAutoZero
        enumDemandZero
        enumUseUserPassword
        enumUserPassword
    End Enum

    ''' <summary>
    ''' Row numbers for CheckFactoryValue, implicitly numbered from 0, so enumAlarmPattern, the only
    ''' member that function handles, is 1.
    ''' </summary>
    Private Enum FactoryEnums
        enumHcPattern
        enumAlarmPattern
        enumLcBhMode
        enumBhTime
        enumLcBuzzer
        enumLC_PpmAuto
        enumTailZeroGas1
        enumTailZeroGas3
        enumTailZeroGas4
        enumTailZeroGas5
        enumAlarmSilence
        enumLunchBreak
        enumLogaClearDisplay
    End Enum

    ''' <summary>
    ''' Row numbers for CheckOtherValue, numbered from 0: enumBumpFunction is 4, enumOXYPattern is 5
    ''' and enumSpecType is 8.
    ''' </summary>
    Private Enum OtherEnums
        enumSpecNo = 0
        enumDummySerial
        enumIsCustom
        enumBattery
        enumBumpFunction
        enumOXYPattern
        enumAlarmOnOff
        enumStelTwaOnOff
        enumSpecType
        enumPeakBarDisplay
    End Enum
#End Region
    ''' <summary>
    ''' Setup画面の設定データ
    ''' </summary>
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        ' Values not listed in an inner Select leave result at 0, the same code as the first
        ' listed value.
        Dim result As Integer
        ' The Integer Row is matched against the enum members' numeric values, so a caller passing
        ' 3 reaches the enumBumpTime case.
        Select Case Row
            Case SetupEnums.enumBumpTime
                Dim bt As Integer
                ' The ValueChanged handler below snaps 35, 40, 50, 55, 70 and 80 onto 30, 45, 60
                ' or 90, so the control normally holds one of the four listed values.
                bt = nudBumpTime.Value
                ' Bump time maps 30/45/60/90 seconds to codes 0/1/2/3.
                Select Case bt
                    Case 30
                        result = 0
                    Case 45
                        result = 1
                    Case 60
                        result = 2
                    Case 90
                        result = 3
                End Select
            Case SetupEnums.enumBumpThreshold
                Dim bt As Decimal
                bt = nudBumpThreshold.Value
                ' Thresholds 10 to 50 in steps of 10 map to codes 0 to 4; for example 30 gives 2.
                Select Case bt
                    Case 10
                        result = 0
                    Case 20
                        result = 1
                    Case 30
                        result = 2
                    Case 40
                        result = 3
                    Case 50
                        result = 4
                End Select
            Case SetupEnums.enumBumpFailAfter
                ' IIf returns an Object that is converted back to Integer on assignment, so a
                ' checked box gives 1 and a cleared one gives 0.
                result = IIf(chkCalAfterBump.Checked, 1, 0)
            Case SetupEnums.enumBumpFailCalTime
                Dim at As Decimal
                at = nudCalAfterBump.Value
                ' A 90 second calibration-after-bump time gives 0 and 120 seconds gives 1.
                Select Case at
                    Case 90
                        result = 0
                    Case 120
                        result = 1
                End Select
            Case SetupEnums.enumBumpLimDisp
                result = IIf(chkBumpRemainder.Checked, 1, 0)
            Case SetupEnums.enumBumpLimCheck
                ' The three radios give 0, 1 or 2; if none of them is checked, result stays 0, the
                ' same code as Enable.
                If rdoBumpLimitTypeEnable.Checked Then
                    result = 0
                ElseIf rdoBumpLimitTypeDisable.Checked Then
                    result = 1
                ElseIf rdoBumpLimitTypeNone.Checked Then
                    result = 2
                End If

            Case SetupEnums.enumLogOverWrite
                result = IIf(chkLogOverwirte.Checked, 1, 0)

            Case SetupEnums.enumCalLimDisp
                result = IIf(chkCalLimitDisp.Checked, 1, 0)


            Case SetupEnums.enumCalLimCheck
                ' The same three-way mapping as the bump limit type: Enable 0, Disable 1, None 2.
                If rdoCalLimitTypeEnable.Checked Then
                    result = 0
                ElseIf rdoCalLimitTypeDisable.Checked Then
                    result = 1
                ElseIf rdoCalLimitTypeNone.Checked Then
                    result = 2
                End If
            Case SetupEnums.enumAutoZero
                result = IIf(chkAutoZero.Checked, 1, 0)
            Case SetupEnums.enumDemandZero
                result = IIf(chkDemanZero.Checked, 1, 0)
            Case SetupEnums.enumUseUserPassword
                result = IIf(chkEnablePasswd.Checked, 1, 0)
            ' Rows with no case here (enumBumpLimit, enumConfirmation, enumCalLimit,
            ' enumIdDisplay, enumLcdBackLight and enumUserPassword) are logged at DEBUG level and
            ' return -1, which lies outside the 0-based codes that the handled rows produce.
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & Row)
                result = -1
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Factory
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        Dim result As Integer
        ' Only enumAlarmPattern (row 1) is handled; the latching check box gives 1 when checked,
        ' and every other row is logged and gives -1.
        Select Case Row
            Case FactoryEnums.enumAlarmPattern
                result = IIf(chkAlarmLatching.Checked, 1, 0)
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & Row)
                result = -1
        End Select
        Return result
    End Function
    ''' <summary>
    ''' ばんぷ
    ''' </summary>
    Private Function CheckOtherValue(ByVal Row As Integer) As Integer
        Dim result As Integer
        Select Case Row
            Case OtherEnums.enumBumpFunction
                result = IIf(chkBumpFunction.Checked, 1, 0)
            Case OtherEnums.enumOXYPattern
                ' L-H mode gives 0 and L-LL mode gives 1; with neither radio checked the result
                ' stays 0.
                If rdoL_H.Checked Then
                    result = 0
                ElseIf rdoL_LL.Checked Then
                    result = 1
                End If

            Case OtherEnums.enumSpecType
                ' The combo's position is returned as the code, so the order of its items defines
                ' the codes; with nothing selected SelectedIndex is -1, the same value as the
                ' not-found result.
                result = cmbDestination.SelectedIndex
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & Row)
                result = -1
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Cancelling Validating keeps focus in the box, so the user cannot leave it until it holds
    ''' exactly four characters; an empty box is cancelled as well.
    ''' </summary>
    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, _
                            ByVal e As System.ComponentModel.CancelEventArgs _
                            ) Handles txtUserPasswd.Validating
        'cancel unless the password is exactly 4 characters
        If Not txtUserPasswd.TextLength = 4 Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Returns True when an auto-cal value is acceptable for grid row GasNo. For an OXY sensor the
    ''' value must be at or below the row's Warning value; for other sensors it must be at or above
    ''' it. The per-gas default limits below are used only when the Warning cell is not numeric.
    ''' </summary>
    Private Function CheckAutoCalRange(GasNo As Integer, Values As Single) As Boolean
        Dim l_AutoCal_Max As Single
        Dim result As Boolean = True
        ' A negative value skips every check and returns True, because result starts as True.
        If Values >= 0 Then
            ' Rows outside 0 to 3 leave l_AutoCal_Max at 0, so for a non-OXY sensor with a
            ' non-numeric Warning cell any value of 0 or more passes.
            Select Case GasNo
                Case 0
                    l_AutoCal_Max = 10
                Case 1
                    l_AutoCal_Max = 19.5
                Case 2
                    l_AutoCal_Max = 10
                Case 3
                    l_AutoCal_Max = 25
            End Select
            Try
                ' With the OXY defaults from cmbSensor_Leave (Warning 19.5, auto-cal 12), the
                ' check is 12 <= 19.5, so the result is True.
                If dgvSensor.Item("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                    If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) Then
                        If Values <= dgvSensor.Item("Warning", GasNo).Value Then
                            result = True
                        Else
                            result = False
                        End If
                    Else
                        If Values <= l_AutoCal_Max Then
                            result = True
                        Else
                            result = False
                        End If
                    End If
                Else

                    ' With the CH4 100%LEL defaults (Warning 10, auto-cal 50), the check is 50 >=
                    ' 10, so the result is True.
                    If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) Then
                        If Values >= dgvSensor.Item("Warning", GasNo).Value Then
                            result = True
                        Else
                            result = False
                        End If
                    Else
                        If Values >= l_AutoCal_Max Then
                            result = True
                        Else
                            result = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Every assignment to result comes after the comparisons that could throw, so on
                ' an error result stays True.
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Recolours the grid after edits: rows whose sensor is "---(---)" are skipped, and each other
    ''' row has its Warning/Alarm pair and its auto-cal cell painted red when they fail their checks
    ''' and white when they pass.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim n As Integer
        Dim IsWarn As Boolean = False

        Try
            ' Rows 0 to 8 are read, so the grid must have at least nine rows. The Try wraps the
            ' whole loop, so an exception in one row stops the checks for every later row.
            For n = 0 To 8
                If dgvSensor.Rows(n).Cells(0).Value <> "---(---)" Then
                    ' The pair is repainted only when neither cell has the row-header background
                    ' colour; cells shown in that colour keep it.
                    If dgvSensor.Rows(n).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And _
                        dgvSensor.Rows(n).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If CheckWarnAlarm(n) = False Then
                            dgvSensor.Rows(n).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(n).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(n).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(n).Cells(2).Style.BackColor = Color.White
                        End If
                    End If
                    ' Column 5 is the auto-cal cell. It is checked only for rows 0 to 6, and a blank
                    ' auto-cal cell ("*****") is skipped, since converting it would throw.
                    If n <= 6 AndAlso IsNumeric(dgvSensor.Item("AUTO_CAL", n).Value) Then
                        If Not CheckAutoCalRange(n, dgvSensor.Item("AUTO_CAL", n).Value) Then
                            dgvSensor.Rows(n).Cells(5).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(n).Cells(5).Style.BackColor = Color.White
                        End If

                    End If

                End If
            Next
        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a row's Warning and Alarm values are in the right order for its sensor
    ''' type and OXY mode, and also when either value is not numeric.
    ''' </summary>
    Private Function CheckWarnAlarm(GasNo As Integer) As Boolean
        Dim l_Result As Boolean
        Try
            ' A cell holding "*****" is not numeric, so a row with either value blank counts as
            ' passing. And evaluates both IsNumeric calls.
            If IsNumeric(dgvSensor.Item("Warning", GasNo).Value) And IsNumeric(dgvSensor.Item("Alarm", GasNo).Value) Then
                'OXY
                If dgvSensor.Item("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or Not rdoL_LL.Checked Then
                    ' Non-OXY sensors, and OXY in L-H mode, need Warning <= Alarm: 10 against 50
                    ' passes, while 60 against 50 fails.
                    If CSng(dgvSensor.Item("Warning", GasNo).Value) > CSng(dgvSensor.Item("Alarm", GasNo).Value) Then
                        l_Result = False
                    Else
                        l_Result = True
                    End If
                Else
                    ' OXY in L-LL mode falls as the gas level drops, so it needs Warning >= Alarm:
                    ' the defaults 19.5 against 18 pass.
                    If CSng(dgvSensor.Item("Warning", GasNo).Value) >= CSng(dgvSensor.Item("Alarm", GasNo).Value) Then
                        l_Result = True
                    Else
                        l_Result = False
                    End If
                End If
            Else
                l_Result = True
            End If
        Catch ex As Exception
            ' If a cell cannot be converted, l_Result keeps its default of False and the row is
            ' painted red.
            Debug.Print(" CheckWarnAlarm err ")
        End Try

        Return l_Result
    End Function

    Private Sub nudBumpTime_ValueChanged(ByVal sender As System.Object, _
                       ByVal e As System.EventArgs _
                       ) Handles nudBumpTime.ValueChanged
        ' Snaps intermediate steps onto the four supported bump times 30, 45, 60 and 90, which
        ' CheckSetupValue turns into codes 0 to 3.
        Dim mVal As Integer = sender.Value
        Select Case mVal
            Case 40, 50
                ' Writing Value raises ValueChanged again with 45, 60, 90 or 30, which match no
                ' case, so the handler re-enters only once.
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select
        ' Set on every change, including the re-entered call caused by the snap.
        m_IsModify = True
    End Sub


    ''' <summary>
    ''' Range check for a value of kind Typ (1 is auto-cal, 2 is warning) on grid row Gas. Any Gas
    ''' or Typ with no case returns False.
    ''' </summary>
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, Typ As Integer) As Boolean
        Dim result As Boolean = False
        Select Case Gas
            Case 0
                Select Case Typ
                    Case 1 'auto
                        If dat >= 0 Then
                            result = True
                        End If
                    Case 2 ' Warning
                        ' The warning limit is 60% of the row's full scale; for a CAT sensor with
                        ' full scale 100, values up to 60 pass.
                        If dat <= dgvSensor.Rows(Gas).Cells("FULL_SCALE").Value * 0.6 Then
                            result = True
                        End If
                End Select
            Case 1
                ' In L-H mode both kinds must lie in 18 to 25; otherwise they must lie in 18 to
                ' 20.9, so 21 passes only in L-H mode.
                If rdoL_H.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 18 And dat <= 25 Then
                                result = True
                            End If
                        Case 2
                            If dat >= 18 And dat <= 25 Then
                                result = True
                            End If
                    End Select
                Else
                    Select Case Typ
                        Case 1
                            If dat >= 18 And dat <= 20.9 Then
                                result = True
                            End If
                        Case 2
                            If dat >= 18 And dat <= 20.9 Then
                                result = True
                            End If
                    End Select
                End If
            Case 2
                Select Case Typ
                    Case 1
                        ' Row 2 accepts 0 to 30 for kinds 1 to 4, and row 3 below accepts 0 to
                        ' 200. And evaluates both comparisons.
                        If dat >= 0 And dat <= 30 Then
                            result = True
                        End If
                    Case 2
                        If dat >= 0 And dat <= 30 Then
                            result = True
                        End If
                    Case 3
                        If dat >= 0 And dat <= 30 Then
                            result = True
                        End If
                    Case 4
                        If dat >= 0 And dat <= 30 Then
                            result = True
                        End If
                End Select
            Case 3
                Select Case Typ
                    Case 1
                        If dat >= 0 And dat <= 200 Then
                            result = True
                        End If
                    Case 2
                        If dat >= 0 And dat <= 200 Then
                            result = True
                        End If
                    Case 3
                        If dat >= 0 And dat <= 200 Then
                            result = True
                        End If
                    Case 4
                        If dat >= 0 And dat <= 200 Then
                            result = True
                        End If
                End Select
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Commits the floating sensor combo to cell (mCol, mRow) when it loses focus and, if the
    ''' choice changed, fills the rest of that row with the defaults for the chosen sensor.
    ''' </summary>
    Private Sub cmbSensor_Leave(ByVal sender As Object, _
                           ByVal e As System.EventArgs _
                           ) Handles cmbSensor.Leave
        Dim n As Integer
        ' Nothing is rewritten and m_IsModify stays as it was when the text matches the cell, so
        ' leaving the combo without a change keeps any values the user edited.
        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text
            ' Choosing no sensor blanks columns 1 to 5 with "*****", which AlarmCheck and
            ' CheckWarnAlarm treat as non-numeric.
            If cmbSensor.Text = "---(---)" Then
                m_DoNotExec = True
                For n = 1 To 5
                    dgvSensor.Item(n, mRow).Value = "*****"
                Next
                m_DoNotExec = False
            Else
                ' Only rows 0 to 3 get defaults; for any other row just the name cell is written.
                Select Case mRow
                    Case 0 'CAT
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorCAT
                        ' A CAT sensor has no columns 3 and 4. If the text matches none of the
                        ' three names below, only the sensor type and these two cells change.
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"
                        ' POINT is the number of decimals passed to GasValueAtFormat: 100%LEL
                        ' sensors use 0 with Warning 10, Alarm 50 and auto-cal 50, while the
                        ' 5.00vol% sensor uses 2 with 0.5, 2.5 and 2.5.
                        If cmbSensor.Text = "CH4(100%LEL)" Then
                            dgvSensor.Item("GASNAME", mRow).Value = "CH4"
                            dgvSensor.Item("UNIT", mRow).Value = 1
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100
                            dgvSensor.Item("DIGIT", mRow).Value = 1
                            dgvSensor.Item("POINT", mRow).Value = 0
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        ElseIf cmbSensor.Text = "HC(100%LEL)" Then
                            ' The name is padded with a space to three characters, like "CO "
                            ' below.
                            dgvSensor.Item("GASNAME", mRow).Value = "HC "
                            dgvSensor.Item("UNIT", mRow).Value = 1
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100
                            dgvSensor.Item("DIGIT", mRow).Value = 1
                            dgvSensor.Item("POINT", mRow).Value = 0
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        ElseIf cmbSensor.Text = "CH4(5.00vol%)" Then
                            dgvSensor.Item("GASNAME", mRow).Value = "CH4"
                            dgvSensor.Item("UNIT", mRow).Value = 0
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 5.0
                            dgvSensor.Item("DIGIT", mRow).Value = 0.05
                            dgvSensor.Item("POINT", mRow).Value = 2
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(0.5, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        End If
                    Case 1 'OXY
                        dgvSensor.Item("GASNAME", mRow).Value = "OXY"
                        dgvSensor.Item("UNIT", mRow).Value = 0
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 40.0
                        dgvSensor.Item("DIGIT", mRow).Value = 0.1
                        dgvSensor.Item("POINT", mRow).Value = 1
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorOXY
                        ' These defaults are Warning 19.5 and Alarm 23.5, which is the L-H order;
                        ' rdoOXYCheckedChanged rewrites them when the mode changes.
                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(23.5, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    Case 2 'H2S
                        ' Only the exact text "H2S(100.0ppm)" keeps the H2S name; any other sensor
                        ' in this row is named "TOX".
                        If cmbSensor.Text = "H2S(100.0ppm)" Then
                            dgvSensor.Item("GASNAME", mRow).Value = "H2S"
                        Else
                            dgvSensor.Item("GASNAME", mRow).Value = "TOX"
                        End If

                        dgvSensor.Item("UNIT", mRow).Value = 2
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 100.0
                        dgvSensor.Item("DIGIT", mRow).Value = 0.5
                        dgvSensor.Item("POINT", mRow).Value = 1
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX
                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(15, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    ' Only "CO(500ppm)" gives the "CO " name. Columns 1 to 5 default to 25, 50,
                    ' 200, 25 and 50 with no decimals.
                    Case 3 'CO
                        If cmbSensor.Text = "CO(500ppm)" Then
                            dgvSensor.Item("GASNAME", mRow).Value = "CO "
                        Else
                            dgvSensor.Item("GASNAME", mRow).Value = "TOX"
                        End If

                        dgvSensor.Item("UNIT", mRow).Value = 2
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 500
                        dgvSensor.Item("DIGIT", mRow).Value = 1
                        dgvSensor.Item("POINT", mRow).Value = 0
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX
                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                End Select
            End If
        End If
        ' The combo is hidden on every exit, whether or not the cell changed.
        cmbSensor.Visible = False
    End Sub

    ''' <summary>
    ''' Resets the OXY row's Warning and Alarm for the selected mode. Both radios raise
    ''' CheckedChanged on a switch, but each run reads the radio that is checked now, so both runs
    ''' write the same values.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs _
                           ) Handles rdoL_LL.CheckedChanged, rdoL_H.CheckedChanged
        Dim GasNo As Integer = 1
        ' Skipped until the form has loaded, and skipped when the OXY row has no sensor, so
        ' "*****" cells are never overwritten.
        If Not m_DoneFormLoad Then Exit Sub
        If dgvSensor.Item("SensorFullName", GasNo).Value = "---(---)" Then Exit Sub
        m_DoNotExec = True
        If rdoL_H.Checked = True Then
            ' L-H mode gives Warning 19.5 and Alarm 23.5, which is Warning <= Alarm as
            ' CheckWarnAlarm requires for this mode.
            dgvSensor.Item("Warning", GasNo).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", GasNo).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            dgvSensor.Item("Alarm", GasNo).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor.Item("POINT", GasNo).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
        ElseIf rdoL_LL.Checked = True Then
            ' L-LL mode keeps Warning 19.5 and lowers Alarm to 18, so Warning >= Alarm as
            ' CheckWarnAlarm requires for L-LL.
            dgvSensor.Item("Warning", GasNo).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", GasNo).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            dgvSensor.Item("Alarm", GasNo).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor.Item("POINT", GasNo).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
        End If
        m_DoNotExec = False
    End Sub

    ''' <summary>
    ''' The bump remainder display can only be set while the bump function is on.
    ''' </summary>
    Private Sub chkBumpFunction_CheckedChanged(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs _
                                         ) Handles chkBumpFunction.CheckedChanged
        If chkBumpFunction.Checked = False Then
            ' Turning the function off also clears the remainder box, so CheckSetupValue reports 0
            ' for enumBumpLimDisp. Turning it back on only enables the box and leaves it cleared.
            chkBumpRemainder.Checked = False
            chkBumpRemainder.Enabled = False
        Else
            chkBumpRemainder.Enabled = True
        End If
        m_IsModify = True
    End Sub
End Class
