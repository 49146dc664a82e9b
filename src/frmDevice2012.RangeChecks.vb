' Validates and fills in the per-gas rows of the dgvSensor grid on a device setup form. AlarmCheck
' walks the grid and paints the warning and alarm cells red when CheckWarnAlarm rejects their
' order, and the auto-zero cell red when CheckAutoCalRange rejects its value; CheckMaxMin is a
' separate per-row range test for entered numbers. When the sensor combo box loses focus,
' cmbSensor_Leave writes the choice into the grid and loads that row's default scale and set
' points, passing row 3 to setSH for some choices. The oxygen mode radio buttons set the oxygen
' row's default set points and also change how both checks compare them. Several edit handlers
' raise m_IsModify, and m_DoNotExec is raised around some bulk grid writes.
Imports Microsoft.Win32
Imports JRO
Imports System.Management

Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every member has an explicit value, running 0 to 20 with no gaps, so adding or reordering
    ''' members does not renumber the others.
    ''' </summary>
    Private Enum SetupEnums
        enumBumpLimit = 0
        enumBumpLimDisp = 1
        enumBumpLimCheck = 2
        enumBumpLimCheckGas = 3
        enumBumpTime = 4
        enumBumpThreshold = 5
        enumBumpFailCalTime = 6
        enumBumpFailAfter = 7
        enumConfirmation = 8
        enumLogOverWrite = 9
        enumCalLimit = 10
        enumCalLimDisp = 11
        enumCalLimCheck = 12
        enumCalLimCheckGas = 13
        enumIdDisplay = 14
        enumPumpOffDisplay = 15
        enumLcdBackLight = 16
        enumAutoZero = 17
        enumDemandZero = 18
        enumUseUserPassword = 19
        enumUserPassword = 20
    End Enum

    ''' <summary>
    ''' Explicit values run 0 to 9 with no gaps.
    ''' </summary>
    Private Enum OtherEnums
        enumSpecNo = 0
        enumDummySerial = 1
        enumIsCustom = 2
        enumBattery = 3
        enumBumpFunction = 4
        enumOXYPattern = 5
        enumAlarmOnOff = 6
        enumStelTwaOnOff = 7
        enumSpecType = 8
        enumPeakBarDisplay = 9
    End Enum

    ''' <summary>
    ''' Explicit values run 0 to 12 with no gaps.
    ''' </summary>
    Private Enum FactoryEnums
        enumHcPattern = 0
        enumAlarmPattern = 1
        enumLcBhMode = 2
        enumBhTime = 3
        enumLcBuzzer = 4
        enumLC_PpmAuto = 5
        enumTailZeroGas1 = 6
        enumTailZeroGas3 = 7
        enumTailZeroGas4 = 8
        enumTailZeroGas5 = 9
        enumAlarmSilence = 10
        enumLunchBreak = 11
        enumLogaClearDisplay = 12
    End Enum

#Region "자동영점 보정 체크"
    ''' <summary>
    ''' Tests a row's auto-zero value against that row's warning set point, or against a fixed
    ''' per-row limit when the warning cell is not a number. Oxygen rows pass at or below the
    ''' reference and all other rows pass at or above it.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        ' The result starts as True, so a negative value and any exception thrown during the
        ' comparisons both come back as a pass.
        CheckAutoCalRange = True
        Dim LimitVal As Single

        If Values >= 0 Then
            ' Only rows 0 to 3 get a fixed limit; for any other row LimitVal keeps its default of
            ' 0, so a non-negative value always passes the fallback test there.
            Select Case GasNo
                Case 0
                    LimitVal = 10
                Case 1
                    LimitVal = 19.5F
                Case 2
                    LimitVal = 10
                Case 3
                    LimitVal = 25
            End Select
            Try
                If dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                    ' In the H_HH oxygen mode the warning cell is ignored and the fixed limit
                    ' decides, for example 19.5 on row 1, so an auto-zero of 12 passes and 21
                    ' fails.
                    If rdoH_HH.Checked = True Then
                        If Values <= LimitVal Then
                            '경고발생을 없앻요
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    Else
                        ' Example: with the oxygen row's warning at 19.5 and auto-zero at 12, 12
                        ' <= 19.5 passes.
                        If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                            If Values <= dgvSensor("Warning", GasNo).Value Then
                                CheckAutoCalRange = True
                            Else
                                CheckAutoCalRange = False
                            End If
                        Else
                            If Values <= LimitVal Then
                                CheckAutoCalRange = True
                            Else
                                CheckAutoCalRange = False
                            End If
                        End If
                    End If
                Else
                    ' Example: with the CO row's warning at 25 and auto-zero at 50, 50 >= 25
                    ' passes; an auto-zero of 20 would fail.
                    If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                        If Values >= dgvSensor("Warning", GasNo).Value Then
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    Else
                        If Values >= LimitVal Then
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The error is only printed, so the function still returns True.
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If

    End Function
#End Region

#Region "Alarm Check"
    ''' <summary>
    ''' Recolours the grid from its current values. Rows whose sensor column shows "---(---)" are
    ''' left untouched.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim I As Integer
        Dim ret As Boolean = False

        ' The Try wraps the whole loop, so an exception on one row stops the checks for every row
        ' after it.
        Try
            ' Rows 0 to 8 are read, so the grid must have at least nine rows.
            For I = 0 To 8

                ' Rows with no sensor keep whatever colours they already have.
                If dgvSensor.Rows(I).Cells(0).Value <> "---(---)" Then
                    'get rid of alarm
                    If dgvSensor.Rows(I).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And _
                        dgvSensor.Rows(I).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then

                        'Warning, Alarm Check
                        If CheckWarnAlarm(I) = False Then
                            ' Both cells are painted together because the fault is in how they
                            ' relate, not in either value alone.
                            dgvSensor.Rows(I).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(I).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(I).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(I).Cells(2).Style.BackColor = Color.White
                        End If
                    End If

                    '자동영점보정 체크
                    If I <= 6 AndAlso IsNumeric(dgvSensor.Item("AUTO_CAL", I).Value) Then
                        ' Only rows 0 to 6 get an auto-zero check. Column 5 holds the auto-zero
                        ' value; a blank one ("*****") is skipped, since CType of it would throw.
                        If Me.CheckAutoCalRange(I, CType(dgvSensor.Item("AUTO_CAL", I).Value, Single)) = False Then
                            ' Column 5 is painted, which relies on AUTO_CAL being column 5 as
                            ' noted above.
                            dgvSensor.Rows(I).Cells(5).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(I).Cells(5).Style.BackColor = Color.White
                        End If
                    End If

                End If

            Next
        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try

    End Sub
#End Region

#Region "CheckWarnAlar"
    ''' <summary>
    ''' Returns True when a row's warning and alarm set points are in an accepted order. Rising
    ''' alarms need warning &lt;= alarm. An oxygen row in the L_LL mode falls toward danger, so it
    ''' needs warning &gt;= alarm instead.
    ''' </summary>
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean


        Try
            ' If either set point is not a number (for example "*****"), the row is treated as
            ' valid.
            If IsNumeric(dgvSensor("Warning", GasNo).Value) And IsNumeric(dgvSensor("Alarm", GasNo).Value) Then
                ' The reversed comparison applies only when the row is oxygen and L_LL is checked;
                ' every other combination takes the first branch.
                If dgvSensor("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or rdoL_LL.Checked = False Then
                    ' Example: CO with warning 25 and alarm 50 passes; oxygen in L_H mode with
                    ' 19.5 and 23.5 also passes here.
                    If (CSng(dgvSensor("Warning", GasNo).Value) > CSng(dgvSensor("Alarm", GasNo).Value)) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' Example: oxygen in L_LL mode with warning 19.5 and alarm 18 passes, matching
                    ' the defaults that rdoOXYCheckedChanged writes for that mode.
                    If CSng(dgvSensor("Warning", GasNo).Value) >= CSng(dgvSensor("Alarm", GasNo).Value) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            ' After the catch the function ends without a Return, so it yields False and
            ' AlarmCheck paints both cells red.
            Debug.Print(" CheckWarnAlarm err ")
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Snaps the bump time to allowed values: 40 and 50 become 45, 55 and 80 become 60, 70 becomes
    ''' 90, and 35 becomes 30.
    ''' </summary>
    Private Sub nudBumpTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudBumpTime.ValueChanged
        Select Case CInt(sender.Value)
            Case 40, 50
                ' Setting Value raises ValueChanged again. The new values 45, 60, 90 and 30 match
                ' no case, so the second call only sets m_IsModify and does not loop.
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select
        ' This runs for every change, including one the handler makes itself.
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Tests whether dat is inside the allowed range for grid row Gas and item Typ. Any row or Typ
    ''' that is not listed returns False.
    ''' </summary>
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean
        Dim RegVal As Boolean
        RegVal = False

        Select Case Gas
            Case 0
                Select Case Typ
                Case 1
                    If dat >= 0 Then
                        RegVal = True
                    End If
                Case 2
                    ' Row 0's upper bound is 60% of its full scale, for example 60 when the full
                    ' scale is 100, or 3.0 when it is 5.0.
                    If dat <= dgvSensor.Rows(Gas).Cells("FULL_SCALE").Value * 0.6 Then
                        RegVal = True
                    End If
                End Select
            Case 1

                ' The oxygen ranges depend on the mode radio: L_H 18–25, L_LL 18–20.9, H_HH 0–40.
                ' If none is checked, nothing passes.
                If rdoL_H.Checked Then
                    Select Case Typ
                    Case 1
                        If dat >= 18 And dat <= 25 Then
                            RegVal = True
                        End If
                    Case 2
                        If dat >= 18 And dat <= 25 Then
                            RegVal = True
                        End If
                    End Select
                ElseIf rdoL_LL.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 18 And dat <= 20.9 Then
                                RegVal = True
                            End If
                        Case 2
                            If dat >= 18 And dat <= 20.9 Then
                                RegVal = True
                            End If
                    End Select
                ElseIf rdoH_HH.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 0 And dat <= 40 Then
                                RegVal = True
                            End If
                        Case 2
                            If dat >= 0 And dat <= 40 Then
                                RegVal = True
                            End If
                    End Select
                End If

            ' Row 2 accepts 0–200 for Typ 1 to 4.
            Case 2
                Select Case Typ
                    Case 1
                        If dat >= 0 And dat <= 200 Then
                            RegVal = True
                        End If
                    Case 2
                        If dat >= 0 And dat <= 200 Then
                            RegVal = True
                        End If
                    Case 3
                        If dat >= 0 And dat <= 200 Then
                            RegVal = True
                        End If
                    Case 4
                        If dat >= 0 And dat <= 200 Then
                            RegVal = True
                        End If
                End Select
            Case 3
                ' Row 3 accepts 0–30 unless chkCustom is checked, in which case any value and any
                ' Typ pass.
                If Not chkCustom.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 0 And dat <= 30 Then
                                RegVal = True
                            End If
                        Case 2
                            If dat >= 0 And dat <= 30 Then
                                RegVal = True
                            End If
                        Case 3
                            If dat >= 0 And dat <= 30 Then
                                RegVal = True
                            End If
                        Case 4
                            If dat >= 0 And dat <= 30 Then
                                RegVal = True
                            End If
                    End Select
                Else
                    RegVal = True
                End If


        End Select
        ' RegVal stays False unless a branch above accepted dat.
        Return RegVal
    End Function



    ''' <summary>
    ''' Commits the combo box choice to the grid cell at mCol and mRow, then loads the row's default
    ''' units, scale, step, decimals and set points. The combo is hidden at the end whether or not
    ''' anything changed.
    ''' </summary>
    Private Sub cmbSensor_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSensor.Leave
        Dim g As Integer
        Dim st As String
        ' When the text is unchanged, nothing is written and m_IsModify is not raised.
        If dgvSensor(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor(mCol, mRow).Value = cmbSensor.Text
            ' Choosing "---(---)" clears columns 1 to 5 to "*****". m_DoNotExec is held True only
            ' around this clearing loop.
            If cmbSensor.Text = "---(---)" Then
                m_DoNotExec = True
                For g = 1 To 5
                    dgvSensor(g, mRow).Value = "*****"
                Next g
                m_DoNotExec = False
            Else
                Select Case mRow
                    Case 0   'CH4
                        ' The list position is kept in mHcTableNo and selects the scale set below.
                        ' Index 0 and any index above 4 leave units and scale unchanged.
                        mHcTableNo = cmbSensor.SelectedIndex
                        ' Takes the text before the first "(": InStr returns its 1-based position,
                        ' so "CH4(100% LEL)" gives position 4 and Mid returns the first 3
                        ' characters, "CH4".
                        st = Mid(cmbSensor.Text, 1, InStr(cmbSensor.Text, "(") - 1)


                        ' Pads the gas name to at least three characters, matching fixed names
                        ' such as "O2 " and "CO ".
                        dgvSensor("GASNAME", mRow).Value = st.PadRight(3, " "c)
                        dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorCAT
                        dgvSensor(3, mRow).Value = "*****"
                        dgvSensor(4, mRow).Value = "*****"

                        ' Indexes 1, 2 and 3 load the same 0–100 scale, with whole-number steps,
                        ' warning 10, alarm 50 and auto-zero 50.
                        If mHcTableNo = 1 Then
                            ' "CH4(100% LEL)", "CH4(100% GAS)"
                            dgvSensor("UNIT", mRow).Value = 1
                            dgvSensor("FULL_SCALE", mRow).Value = 100
                            dgvSensor("DIGIT", mRow).Value = 1
                            dgvSensor("POINT", mRow).Value = 0
                            dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        ElseIf mHcTableNo = 2 Then
                            ' "CH4(100% LEL)", "CH4(100% GAS)"
                            dgvSensor("UNIT", mRow).Value = 1
                            dgvSensor("FULL_SCALE", mRow).Value = 100
                            dgvSensor("DIGIT", mRow).Value = 1
                            dgvSensor("POINT", mRow).Value = 0
                            dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)

                        ElseIf mHcTableNo = 3 Then
                            ' "CH4(100% LEL)", "CH4(100% GAS)"
                            dgvSensor("UNIT", mRow).Value = 1
                            dgvSensor("FULL_SCALE", mRow).Value = 100
                            dgvSensor("DIGIT", mRow).Value = 1
                            dgvSensor("POINT", mRow).Value = 0
                            dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)

                        ElseIf mHcTableNo = 4 Then
                            ' "CH4(5% VOL)"
                            dgvSensor("UNIT", mRow).Value = 0
                            dgvSensor("FULL_SCALE", mRow).Value = 5.0
                            dgvSensor("DIGIT", mRow).Value = 0.05
                            dgvSensor("POINT", mRow).Value = 2
                            dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(0.5, 2)
                            dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2)
                            dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(2.5, 2)
                        End If

                        ' For this header model, the row-0 gas name also reconfigures row 3
                        ' through setSH.
                        If txtHeaderModel.Text = "Gas Tracer" Then setSH(CType(dgvSensor("GASNAME", mRow).Value, String))

                        ' Any row-0 gas other than CH4 clears row 4 to the empty "---(---)" state.
                        If st <> "CH4" Then
                            dgvSensor(0, 4).Value = "---(---)"
                            For g = 1 To 5
                                dgvSensor(g, 4).Value = "*****"
                            Next g
                        End If
                    Case 1   'OXY
                        ' The oxygen defaults are fixed at warning 19.5 and alarm 23.5 whatever
                        ' the mode radio shows; only rdoOXYCheckedChanged applies the
                        ' mode-specific values.
                        dgvSensor("GASNAME", mRow).Value = "O2 "
                        dgvSensor("UNIT", mRow).Value = 0
                        dgvSensor("FULL_SCALE", mRow).Value = 40.0
                        dgvSensor("DIGIT", mRow).Value = 0.1
                        dgvSensor("POINT", mRow).Value = 1
                        dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorOXY
                        dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                        dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(23.5, 1)
                        dgvSensor(3, mRow).Value = "*****"
                        dgvSensor(4, mRow).Value = "*****"
                        dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1)
                    Case 2   'CO

                        ' CO defaults: 0–500 whole-number scale, warning 25, alarm 50, columns 3
                        ' and 4 set to 200 and 25, and auto-zero 50.
                        dgvSensor("GASNAME", mRow).Value = "CO "

                        dgvSensor("UNIT", mRow).Value = 2
                        dgvSensor("FULL_SCALE", mRow).Value = 500
                        dgvSensor("DIGIT", mRow).Value = 1
                        dgvSensor("POINT", mRow).Value = 0
                        dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX
                        dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                    Case 3  'H2S
                        ' Only this exact text gets the H2S defaults (100.0 full scale, 0.5 steps,
                        ' 1 decimal). Any other choice for row 3 is passed to setSH by the name
                        ' before its "(".
                        If cmbSensor.Text = "H2S(100.0ppm)" Then

                            dgvSensor("GASNAME", mRow).Value = "H2S"
                            dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX
                            dgvSensor("UNIT", mRow).Value = 2
                            dgvSensor("FULL_SCALE", mRow).Value = 100.0
                            dgvSensor("DIGIT", mRow).Value = 0.5
                            dgvSensor("POINT", mRow).Value = 1
                            dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1)
                            dgvSensor(3, mRow).Value = g_ClsOther.GasValueAtFormat(15, 1)
                            dgvSensor(4, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1)
                        Else
                            setSH(Mid(cmbSensor.Text, 1, InStr(cmbSensor.Text, "(") - 1))
                        End If

                    Case 4  'Custom
                        ' Row 4 always becomes a TC-type CH4 entry with a 0–100 scale, no set
                        ' points and auto-zero 50. POINT is not written here, so it keeps its
                        ' earlier value.
                        dgvSensor("GASNAME", mRow).Value = "CH4"
                        dgvSensor("UNIT", mRow).Value = 0
                        dgvSensor("FULL_SCALE", mRow).Value = 100
                        dgvSensor("DIGIT", mRow).Value = 1
                        dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTC
                        dgvSensor(1, mRow).Value = "*****"
                        dgvSensor(2, mRow).Value = "*****"
                        dgvSensor(3, mRow).Value = "*****"
                        dgvSensor(4, mRow).Value = "*****"
                        dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                End Select
            End If
        End If
        ' Hidden on every exit path, including when the text was unchanged.
        cmbSensor.Visible = False
    End Sub
#Region "집진기 H2S"
    ''' <summary>
    ''' Always reconfigures grid row 3, whichever row triggered the call. "CH4" gives a 0–5000
    ''' scale; any other name gives i-C4H10 with a 0–2000 scale. Both use unit code 2, steps of 10
    ''' and no decimals.
    ''' </summary>
    Private Sub setSH(ByVal gasname As String)
        Dim row As Integer = 3
        If gasname = "CH4" Then
            dgvSensor("GASNAME", row).Value = "CH4"
            dgvSensor("SENSOR_TYPE", row).Value = SensorTypeEnum.enumSensorOTHER
            dgvSensor("UNIT", row).Value = 2
            dgvSensor("FULL_SCALE", row).Value = 5000
            dgvSensor("DIGIT", row).Value = 10
            dgvSensor("POINT", row).Value = 0
        Else
            dgvSensor("GASNAME", row).Value = "i-C4H10"
            dgvSensor("SENSOR_TYPE", row).Value = SensorTypeEnum.enumSensorOTHER
            dgvSensor("UNIT", row).Value = 2
            dgvSensor("FULL_SCALE", row).Value = 2000
            dgvSensor("DIGIT", row).Value = 10
            dgvSensor("POINT", row).Value = 0
        End If
        ' Set points are cleared to "*****", so CheckWarnAlarm treats the row as valid and
        ' AlarmCheck does not test column 5 on it.
        dgvSensor(1, row).Value = "*****"
        dgvSensor(2, row).Value = "*****"
        dgvSensor(3, row).Value = "*****"
        dgvSensor(4, row).Value = "*****"
        dgvSensor(5, row).Value = g_ClsOther.GasValueAtFormat(250, 0)
        ' Rebuilds the row's display name from its gas name, formatted full scale and unit string.
        ' This overwrites column 0 of row 3, including any text cmbSensor_Leave had just written
        ' there.
        dgvSensor(0, 3).Value = dgvSensor("GASNAME", row).Value & "(" & g_ClsOther.GasValueAtFormat(CSng(dgvSensor("FULL_SCALE", row).Value), CInt(dgvSensor("POINT", row).Value), CSng(dgvSensor("FULL_SCALE", row).Value)) & g_ClsOther.CodeUnitStr(CInt(dgvSensor("UNIT", row).Value)) & ")"

    End Sub
#End Region

    ''' <summary>
    ''' One handler serves all three oxygen mode radios. It reads which radio is checked rather than
    ''' the sender, so each event for the same switch writes the same values.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoL_LL.CheckedChanged, rdoL_H.CheckedChanged, rdoH_HH.CheckedChanged
        Dim row As Integer = 1
        ' Events raised while the form is still loading are ignored, so loaded set points are not
        ' replaced with defaults.
        If Not m_DoneFormLoad Then Return
        ' If no oxygen sensor is configured, its "*****" cells are left as they are.
        If dgvSensor("SensorFullName", row).Value = "---(---)" Then Return
        ' m_DoNotExec is held True while the warning and alarm cells are rewritten and lowered
        ' afterward. m_IsModify is not raised here.
        m_DoNotExec = True
        ' Values are formatted to the row's POINT decimals. L_H gives 19.5/23.5, and L_LL gives
        ' 19.5/18 with warning above alarm, which CheckWarnAlarm accepts only in that mode.
        If rdoL_H.Checked Then
            dgvSensor("Warning", row).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", row).Value)
            dgvSensor("Alarm", row).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor("POINT", row).Value)
        ElseIf rdoL_LL.Checked Then
            dgvSensor("Warning", row).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", row).Value)
            dgvSensor("Alarm", row).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor("POINT", row).Value)
        ElseIf rdoH_HH.Checked Then
            ' H_HH gives warning 5 and alarm 10, both inside the 0–40 range that CheckMaxMin
            ' allows for this mode.
            dgvSensor("Warning", row).Value = g_ClsOther.GasValueAtFormat(5, dgvSensor("POINT", row).Value)
            dgvSensor("Alarm", row).Value = g_ClsOther.GasValueAtFormat(10, dgvSensor("POINT", row).Value)
        End If
        m_DoNotExec = False
    End Sub


    ''' <summary>
    ''' The bump remainder option depends on the bump function. Turning the function off clears and
    ''' locks the remainder option.
    ''' </summary>
    Private Sub chkBumpFunction_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBumpFunction.CheckedChanged
        If Not chkBumpFunction.Checked Then
            chkBumpRemainder.Checked = False
            chkBumpRemainder.Enabled = False
        Else
            ' Re-enabling does not restore the remainder's earlier checked state; it stays
            ' unchecked until set again.
            chkBumpRemainder.Enabled = True
        End If
        m_IsModify = True
    End Sub

End Class
