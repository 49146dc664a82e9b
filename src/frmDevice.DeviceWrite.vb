Option Strict Off
Option Explicit On
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the settings shown on this window to the EAGLE2 detector, then inserts a device log
    ''' row from what the detector echoed. Returns 0 on success, -1 when the form holds a value the
    ''' detector cannot take or a read or write fails, -2 when the detector in the cradle has
    ''' another serial number, and -3 when the detector was written but the log row could not be
    ''' inserted. The serial number from txtSerialNo is written last.
    ''' </summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByVal dev As EAGLE2) As Integer
        Dim mConnection As General.OleDbCon = Nothing
        Dim mResult As Integer
        Dim mList() As String
        Dim mValue() As Single

        ' The form is checked before the detector is touched: the station and user lists must fit
        ' the detector's slots, and every alarm must lie between 0 and the sensor's full scale.
        If dgvStation.Rows.Count > dev.StationID.Read.List.Length OrElse dgvUser.Rows.Count > dev.UserID.Read.List.Length Then
            Return -1
        End If
        For mLoop As Integer = 0 To dev.SensorCmdCount - 1
            If Not AlarmValuesInRange(mLoop) Then
                Return -1
            End If
        Next

        mResult = dev.SerialNumberRead
        If mResult <> 0 Then
            Return -1
        End If
        If dev.SerialNo <> dev.SerialNumber.Read Then
            Return -2
        End If

        Try
            g_MainForm.WriteLogList(2, "Write to " & Trim(Me.txtSerialNo.Text) & " start")

            '---- Station / User lists and the entries in use
            mList = GridColumnText(dgvStation, 1)
            mResult = dev.StationIDWrite(mList)
            If mResult <> 0 Then Return -1

            mList = GridColumnText(dgvUser, 1)
            mResult = dev.UserIDWrite(mList)
            If mResult <> 0 Then Return -1

            ' The combo boxes list the entries in order, so the 1-based number is the index + 1.
            ' With nothing selected the detector keeps its entry.
            Dim mStation As Integer = dev.Station_User.Read.Station
            Dim mUser As Integer = dev.Station_User.Read.User
            If cmbStationID.SelectedIndex >= 0 Then mStation = cmbStationID.SelectedIndex + 1
            If cmbUserID.SelectedIndex >= 0 Then mUser = cmbUserID.SelectedIndex + 1
            mResult = dev.Station_UserWrite(mStation, mUser)
            If mResult <> 0 Then Return -1

            '---- Parameter setting
            mResult = dev.AlarmPatternWrite(CheckSetupValue(SetupEnums.enumAlarmPattern))
            If mResult <> 0 Then Return -1
            mResult = dev.IntervalTrendCycleWrite(CInt(nudSamInterval.Value))
            If mResult <> 0 Then Return -1
            mResult = dev.IDVisibleOnOffWrite(CheckSetupValue(SetupEnums.enumIdDisplay))
            If mResult <> 0 Then Return -1
            mResult = dev.CalibrationReminderWrite(CheckSetupValue(SetupEnums.enumCalLimDisp))
            If mResult <> 0 Then Return -1
            mResult = dev.CalibrationPeriodCheckMethodWrite(CheckSetupValue(SetupEnums.enumCalLimCheck))
            If mResult <> 0 Then Return -1
            mResult = dev.CalibrationIntervalWrite(CInt(nudCalInterval.Value))
            If mResult <> 0 Then Return -1
            mResult = dev.LaunchBreakOnOffWrite(CheckSetupValue(SetupEnums.enumLunchBreak))
            If mResult <> 0 Then Return -1
            mResult = dev.AlarmSilenceOnOffWrite(CheckSetupValue(SetupEnums.enumAlarmSilence))
            If mResult <> 0 Then Return -1
            mResult = dev.ConfirmationBeepWrite(CheckSetupValue(SetupEnums.enumConfermation))
            If mResult <> 0 Then Return -1
            mResult = dev.DataLogOverwriteOnOffWrite(CheckSetupValue(SetupEnums.enumLogOverWrite))
            If mResult <> 0 Then Return -1
            mResult = dev.LCDBacklightTimeWrite(CInt(nudBacklight.Value))
            If mResult <> 0 Then Return -1
            mResult = dev.LCDContrastWrite(CInt(nudContrast.Value))
            If mResult <> 0 Then Return -1
            mResult = dev.OxyAlarmTypeWrite(CheckSetupValue(SetupEnums.enumOXYPattern))
            If mResult <> 0 Then Return -1

            '---- Option
            mResult = dev.LanguageWrite(CheckSetupValue(SetupEnums.enumSpecType))
            If mResult <> 0 Then Return -1
            mResult = dev.AutoZeroWrite(CheckSetupValue(SetupEnums.enumAutoZero))
            If mResult <> 0 Then Return -1
            ' Demand zero is factory row 4; the span factor display is the option check box.
            mResult = dev.DemandZeroSpanFCDispWrite(CheckFactoryValue(FactoryEnums.enumDemandZero), CheckSetupValue(SetupEnums.enumDispSpanFcSetup))
            If mResult <> 0 Then Return -1
            mResult = dev.PasswordOnOffWrite(CheckSetupValue(SetupEnums.enumUsePasswd))
            If mResult <> 0 Then Return -1
            mResult = dev.PasswordWrite(txtUserPasswd.Text)
            If mResult <> 0 Then Return -1
            mResult = dev.ConversionOnOffWrite(CheckSetupValue(SetupEnums.enumConvFc))
            If mResult <> 0 Then Return -1
            mResult = dev.DataLogClearWrite(CheckSetupValue(SetupEnums.enumLogClear))
            If mResult <> 0 Then Return -1
            mResult = dev.DateTimeDispWrite(CheckSetupValue(SetupEnums.enumUWdateDisp))
            If mResult <> 0 Then Return -1
            ' LB mode, bar hole timer and leak buzzer go in one command (skipped by the detector
            ' class when it has no WB).
            mResult = dev.LBModeWrite(CheckSetupValue(SetupEnums.enumLBMode), CheckSetupValue(SetupEnums.enumBarHoleTime), CheckOtherValue(OtherEnums.enumLeakBeep))
            If mResult <> 0 Then Return -1
            mResult = dev.BatteryWrite(CheckSetupValue(SetupEnums.enumBattery))
            If mResult <> 0 Then Return -1
            ' HC mode (the catalytic unit choice) and the displayed catalytic unit.
            mResult = dev.FlammablePatternWrite(CheckSetupValue(SetupEnums.enumHcPattern), CheckOtherValue(OtherEnums.enumCATunit))
            If mResult <> 0 Then Return -1
            mResult = dev.OtherEVWrite(CheckOtherValue(OtherEnums.enumME))
            If mResult <> 0 Then Return -1

            '---- Factory
            mResult = dev.LogoDispWrite(CheckFactoryValue(FactoryEnums.enumLogoDisplay))
            If mResult <> 0 Then Return -1
            mResult = dev.UserLogoWrite(CStr(dgvFactory.Item(1, 2).Value))
            If mResult <> 0 Then Return -1
            mResult = dev.MEDispAliveDispWrite(CheckFactoryValue(FactoryEnums.enumMEDisplay), CheckFactoryValue(FactoryEnums.enumAliveDisplay))
            If mResult <> 0 Then Return -1
            mResult = dev.LogaRemainDispWrite(CheckFactoryValue(FactoryEnums.enumRemainTimeDisp))
            If mResult <> 0 Then Return -1
            mResult = dev.GasNameDispWrite(CheckFactoryValue(FactoryEnums.enumUIgasDisp))
            If mResult <> 0 Then Return -1
            mResult = dev.AlarmPointDispWrite(CheckFactoryValue(FactoryEnums.enumAFapDisp))
            If mResult <> 0 Then Return -1

            '---- EV values (rows EV VALUE and EV D/A of the ME grid)
            mResult = dev.CatMeEVWrite(CInt(dgvME.Item("Normal", 0).Value), CInt(dgvME.Item("ME", 0).Value))
            If mResult <> 0 Then Return -1
            mResult = dev.CatMeH2DAWrite(CInt(dgvME.Item("Normal", 1).Value), CInt(dgvME.Item("ME", 1).Value), CInt(dgvME.Item("H2", 1).Value))
            If mResult <> 0 Then Return -1

            '---- Gas names (sensor choice), in the order they are read; before the alarms, which
            ' must lie within the full scales
            ' GN takes the names in the detector's order: CAT, CAT other, rows 1 to 6, TC other.
            Dim mName(8) As String
            mName(0) = CStr(dgvGasName.Item("Name", 0).Value).PadRight(3)
            mName(1) = CStr(dgvGasNameOther.Item("Name", 0).Value).PadRight(3)
            For mLoop As Integer = 2 To 7
                mName(mLoop) = CStr(dgvGasName.Item("Name", mLoop - 1).Value).PadRight(3)
            Next
            mName(8) = CStr(dgvGasNameOther.Item("Name", 1).Value).PadRight(3)
            mResult = dev.GasNameWrite(mName)
            If mResult <> 0 Then Return -1
            ReDim mValue(dev.SensorCmdCount - 1)
            mResult = dev.GasFullScaleWrite(SensorColumnValues("FULL_SCALE", mValue))
            If mResult <> 0 Then Return -1
            ' A PID choice sets the resolution of option rows 4 to 6 on the gas name grid.
            SensorColumnValues("DIGIT", mValue)
            For mLoop As Integer = 4 To 6
                mValue(mLoop) = CellValue(dgvGasName.Item("DIGIT", mLoop).Value)
            Next
            mResult = dev.GasDigitWrite(mValue)
            If mResult <> 0 Then Return -1
            ' As the GASNAME row stores them: the CAT and CAT-other ratios in ppm, the TC-other
            ' range in tenths of vol% and the CAT factor in hundredths.
            mResult = dev.GasRatioWrite(New Integer() {CInt(CellValue(dgvGasName.Item(3, 0).Value)), CInt(CellValue(dgvGasNameOther.Item(3, 0).Value)), _
                                                       CInt(CellValue(dgvGasNameOther.Item(3, 1).Value) * 10), CInt(CellValue(dgvGasNameOther.Item(4, 0).Value) * 100)})
            If mResult <> 0 Then Return -1
            ' Long names 0 to 5: CAT, CAT other, option rows 4 to 6, TC other.
            mList = New String() {dgvGasName.Item("Long Name", 0).Value, dgvGasNameOther.Item("Long Name", 0).Value, dgvGasName.Item("Long Name", 4).Value, _
                                  dgvGasName.Item("Long Name", 5).Value, dgvGasName.Item("Long Name", 6).Value, dgvGasNameOther.Item("Long Name", 1).Value}
            For mLoop As Integer = 0 To 5
                mResult = dev.LongNameWrite(mLoop, mList(mLoop))
                If mResult <> 0 Then Return -1
            Next
            mResult = dev.isCATOtherWrite(IIf(m_CATOther, 1, 0))
            If mResult <> 0 Then Return -1

            '---- Sensor alarms (rows 0 to 6 are the channels)
            mResult = dev.FirstAlarmWrite(SensorColumnValues("Warning", mValue))
            If mResult <> 0 Then Return -1
            mResult = dev.SecondAlarmWrite(SensorColumnValues("Alarm", mValue))
            If mResult <> 0 Then Return -1
            mResult = dev.STELAlarmWrite(SensorColumnValues("STEL", mValue))
            If mResult <> 0 Then Return -1
            mResult = dev.TWAAlarmWrite(SensorColumnValues("TWA", mValue))
            If mResult <> 0 Then Return -1
            mResult = dev.AutoCALDensityWrite(SensorColumnValues("AUTO_CAL", mValue))
            If mResult <> 0 Then Return -1

            ' Rows 7 and 8 hold the catalytic warning and alarm in ppm and in vol%.
            Dim mCat(3) As Single
            mCat(0) = CellValue(dgvSensor.Item("Warning", 7).Value)
            mCat(1) = CellValue(dgvSensor.Item("Alarm", 7).Value)
            mCat(2) = CellValue(dgvSensor.Item("Warning", 8).Value)
            mCat(3) = CellValue(dgvSensor.Item("Alarm", 8).Value)
            mResult = dev.CATAlarmWrite(mCat)
            If mResult <> 0 Then Return -1

            ' Oxygen in inert gas: the switch is factory row 11; its levels are row 9 of the grid,
            ' which exists only while the switch is on.
            mResult = dev.InertOnOffWrite(CShort(CheckFactoryValue(FactoryEnums.enumInertOnOff)))
            If mResult <> 0 Then Return -1
            If dgvSensor.Rows.Count > 9 Then
                mResult = dev.Inert1stWrite(CellValue(dgvSensor.Item("Warning", 9).Value))
                If mResult <> 0 Then Return -1
                mResult = dev.Inert2ndWrite(CellValue(dgvSensor.Item("Alarm", 9).Value))
                If mResult <> 0 Then Return -1
            End If

            '---- Channel gas
            Dim mMap(dev.SensorCmdCount - 1) As Integer
            Dim mFollower(dev.SensorCmdCount - 1) As Integer
            Dim mSuppress(dev.SensorCmdCount - 1) As Integer
            Dim mAlternate As Integer = 0
            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                ' Column Ch(j+1) ticked sets bit j of the port's channel map.
                For j As Integer = 0 To 5
                    If CBool(dgvChannel.Item(j + 1, mLoop).Value) Then
                        mMap(mLoop) = mMap(mLoop) Or CInt(2 ^ j)
                    End If
                Next
                mFollower(mLoop) = IIf(CBool(dgvChannelOther.Item(2, mLoop).Value), 1, 0)
                If IsNumeric(dgvChannelOther.Item(3, mLoop).Value) Then
                    mSuppress(mLoop) = CInt(dgvChannelOther.Item(3, mLoop).Value)
                End If
                ' Alternate ranges exist on rows 1 to 3, as bit n of one value.
                If mLoop >= 1 AndAlso mLoop <= 3 AndAlso CBool(dgvChannelOther.Item(1, mLoop).Value) Then
                    mAlternate += CInt(2 ^ mLoop)
                End If
            Next
            mResult = dev.GasCombinationWrite(mMap)
            If mResult <> 0 Then Return -1
            mResult = dev.ZeroFollowerWrite(mFollower)
            If mResult <> 0 Then Return -1
            mResult = dev.ZeroSuppressWrite(mSuppress)
            If mResult <> 0 Then Return -1
            mResult = dev.AlrRangeOnOffWrite(mAlternate And 2, mAlternate And 4, mAlternate And 8)
            If mResult <> 0 Then Return -1

            '---- Conversion tables: 5 user entries (ConvInfo 30 to 34), then 30 predefined ones
            mResult = dev.ConvCntWrite(CInt(nudAvail.Value))
            If mResult <> 0 Then Return -1
            For mLoop As Integer = 0 To dgvUserdefine.Rows.Count - 1
                mResult = dev.UserConvWrite(mLoop, CStr(dgvUserdefine.Item(2, mLoop).Value), CStr(dgvUserdefine.Item(1, mLoop).Value), CellValue(dgvUserdefine.Item(3, mLoop).Value))
                If mResult <> 0 Then Return -1
                mResult = WriteConvInfo(dev, dgvUserdefine, mLoop, mLoop + 30)
                If mResult <> 0 Then Return -1
            Next
            For mLoop As Integer = 0 To dgvPredefine.Rows.Count - 1
                mResult = WriteConvInfo(dev, dgvPredefine, mLoop, mLoop)
                If mResult <> 0 Then Return -1
            Next

            '---- PID names (one per index, kept alike in both tables), high and low range tables
            For mLoop As Integer = 0 To dgvHighRange.Rows.Count - 1
                With dgvHighRange.Rows(mLoop)
                    mResult = dev.PIDNameWrite(mLoop, CStr(.Cells(2).Value), CStr(.Cells(1).Value))
                    If mResult <> 0 Then Return -1
                    mResult = dev.PIDHighWrite(mLoop, CellValue(.Cells(6).Value), PointOfResolution(.Cells(4).Value), g_ClsOther.StrUnitCode(CStr(.Cells(5).Value)), CellValue(.Cells(3).Value), _
                                               CellValue(.Cells(7).Value), CellValue(.Cells(8).Value), CellValue(.Cells(9).Value), CellValue(.Cells(10).Value), CellValue(.Cells(11).Value), CellValue(.Cells(12).Value))
                End With
                If mResult <> 0 Then Return -1
            Next
            For mLoop As Integer = 0 To dgvLowRange.Rows.Count - 1
                With dgvLowRange.Rows(mLoop)
                    mResult = dev.PIDLowWrite(mLoop, CellValue(.Cells(6).Value), PointOfResolution(.Cells(4).Value), g_ClsOther.StrUnitCode(CStr(.Cells(5).Value)), CellValue(.Cells(3).Value), _
                                              CellValue(.Cells(7).Value), CellValue(.Cells(8).Value), CellValue(.Cells(9).Value), CellValue(.Cells(10).Value), CellValue(.Cells(11).Value), CellValue(.Cells(12).Value))
                End With
                If mResult <> 0 Then Return -1
            Next

            mResult = dev.SerialNumberWrite(Me.txtSerialNo.Text)
            If mResult <> 0 Then Return -1

            ' The EAGLE2 keeps each setting as it is written; it has no EEPROM save command
            ' (EEPROMWrite does nothing), so there is no DW completion to wait for.

            '----Insert Device Log
            mConnection = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            Dim mDataLogID As Long = g_deviceID
            g_deviceID = g_deviceID + 1
            If dev.InsertDeviceLog(1, mDataLogID, mConnection, Now) <> 0 Then
                Return -3
            End If

            If dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                g_MainForm.RefreshDeviceList()
            End If

            g_MainForm.WriteLogList(2, "Write to " & Trim(Me.txtSerialNo.Text) & " end")

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If mConnection IsNot Nothing Then
                mConnection.Disconnect()
            End If
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' True when the numeric warning, alarm, STEL, TWA and auto-cal values of sensor row Row lie
    ''' between 0 and the row's full scale, the range the sensor grid accepts on edit. "*****"
    ''' (not set) and unused rows pass.
    ''' </summary>
    Private Function AlarmValuesInRange(ByVal Row As Integer) As Boolean
        If CStr(dgvSensor.Item("SensorFullName", Row).Value) = "---(---)" Then Return True
        Dim fullScale As Single = CSng(dgvSensor.Item("FULL_SCALE", Row).Value)
        For Each col As String In New String() {"Warning", "Alarm", "STEL", "TWA", "AUTO_CAL"}
            Dim v As Object = dgvSensor.Item(col, Row).Value
            If IsNumeric(v) Then
                If CSng(v) < 0 OrElse CSng(v) > fullScale Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The text of one column of every row of dgv, as the list the detector takes.
    ''' </summary>
    Private Function GridColumnText(ByVal dgv As DataGridView, ByVal col As Integer) As String()
        Dim ret(dgv.Rows.Count - 1) As String
        For i As Integer = 0 To dgv.Rows.Count - 1
            ret(i) = g_ClsStringHandler.DBNull2NullStr(dgv.Item(col, i).Value)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Fills values with one sensor grid column for the channel rows and returns it.
    ''' </summary>
    Private Function SensorColumnValues(ByVal col As String, ByVal values() As Single) As Single()
        For i As Integer = 0 To values.Length - 1
            values(i) = CellValue(dgvSensor.Item(col, i).Value)
        Next
        Return values
    End Function

    ''' <summary>
    ''' A numeric cell as a number; any other text ("*****", not set) as -121, the value the
    ''' detector takes for "not set".
    ''' </summary>
    Private Function CellValue(ByVal v As Object) As Single
        If IsNumeric(v) Then
            Return CSng(v)
        End If
        Return enumGasEventNODATA
    End Function

    ''' <summary>
    ''' The decimal places of a resolution text "1/1" to "1/1000".
    ''' </summary>
    Private Function PointOfResolution(ByVal v As Object) As Integer
        Select Case CStr(v)
            Case "1/10" : Return 1
            Case "1/100" : Return 2
            Case "1/1000" : Return 3
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Writes the warning, alarm, ratio and type ("ME" or "Normal") of one conversion table row
    ''' as entry No of the detector's conversion info.
    ''' </summary>
    Private Function WriteConvInfo(ByVal dev As EAGLE2, ByVal dgv As DataGridView, ByVal Row As Integer, ByVal No As Integer) As Integer
        Return dev.ConvInfoWrite(No, CellValue(dgv.Item(4, Row).Value), CellValue(dgv.Item(5, Row).Value), CellValue(dgv.Item(6, Row).Value), IIf(CStr(dgv.Item(7, Row).Value) = "ME", 1, 0))
    End Function

End Class
