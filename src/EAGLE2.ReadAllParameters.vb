' Reads a full set of parameters from an instrument in a cradle by calling one read method after
' another; the values used later in this method come from properties such as AllGasData.Read,
' m_InertOnoff.Read and SerialNumber.Read. A failed read marks the session as failed, but reading
' continues as long as the cradle still reports the instrument. If the cradle stops reporting it,
' control jumps to the end and skips all remaining steps. After the reads, the instrument clock is
' set to the PC time. Then, in one transaction, the rows stored under this device's ID are deleted
' and a device log entry is inserted, and the cradle status is set to failure if any step failed.
' Logs may then be downloaded, with the download time logged.
Imports System.threading
Imports System.IO.Ports
Imports System.math
Imports DockingE2.General.RijndaelSimple

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 both after a full run and after a cancel, because nothing assigns the return value
    ''' on those paths and an Integer defaults to 0. A database error returns -9, a thread abort in
    ''' the database step or elsewhere leads to -9, and any other exception returns -10. Failed
    ''' reads on a completed run show up only in Cradle.CradleStatus and the log list, and a
    ''' cancelled run sets neither of these here.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer

        Dim lRet As Integer
        ' Set by any failed read, a failed clock write or a serial number mismatch, and never
        ' cleared. One failure anywhere therefore makes the whole session report STS_FAILURE in
        ' the database step.
        Dim lFailed As Boolean = False
        Dim sMsg As String
        Dim i As Integer
        Dim indxGAS As Integer
        ' PC time taken right after the instrument clock is read, and later passed to
        ' InsertDeviceLog as the time of the log entry.
        Dim dtmDateTime As DateTime
        Dim connDB As General.OleDbCon
        ' PC time that is written to the instrument clock after all reads.
        Dim dtmNow As DateTime
        Dim sSql As String
        Try

            ' Every step below follows one pattern. A nonzero result marks the session as failed,
            ' then the cradle is asked whether the instrument is still connected. Reading goes on
            ' unless that check fails or reports "NOTUSED". In that case the jump skips everything
            ' left, including the clock write and the database update. An instrument removed
            ' between two successful reads is only noticed at the next failed read.
            lRet = GasNameRead()
            If lRet <> 0 Then
                lFailed = True
                ' lRet is overwritten by the result of the confirmation, so the error code of the
                ' failed read is lost and no later code sees it.
                lRet = Cradle.DeviceConnectionConfirmRead()
                ' This cancels when the confirmation itself fails, or when it succeeds but reports
                ' "NOTUSED". Only a successful check that returns any other value lets reading
                ' continue. For example, lRet = 0 with "NOTUSED" jumps, and a nonzero lRet jumps
                ' whatever the value is.
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    ' The label is outside the Try blocks and there is no Finally at this level,
                    ' so the jump leaves the method without running any handler or cleanup code.
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasPointRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasFullScaleRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasDigitRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasUnitRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasSensorTypeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasRatioRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = GasCombinationRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            ' AllGasDataRead fills AllGasData.Read, which the loop below uses to build the Sensor
            ' labels. If this read fails but the instrument is still connected, the loop uses
            ' whatever AllGasData already holds.
            lRet = AllGasDataRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            ' One label is built for each sensor slot, from index 0 to SensorCount - 1, replacing
            ' whatever Sensor held before.
            For indxGAS = 0 To SensorCount - 1
                With AllGasData
                    If .Read.GasName(indxGAS) <> "" Then
                        ' The gas name and unit are joined with the unit in brackets, so name "X"
                        ' with unit "ppm" gives "X(ppm)". An empty gas name gives an empty label,
                        ' even if a unit is present.
                        Sensor(indxGAS) = AllGasData.Read.GasName(indxGAS) & "(" & AllGasData.Read.Unit(indxGAS) & ")"
                    Else
                        Sensor(indxGAS) = ""
                    End If
                End With
            Next indxGAS

            lRet = RomNumberRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = SUMValueRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = FlowValueThresholdRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = ADValueRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = SubADValueRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = FlammablePatternRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = AlarmPatternRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = CalibrationIntervalRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = CalibrationReminderRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = CalibrationPeriodCheckMethodRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = IntervalTrendCycleRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = IDVisibleOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LaunchBreakOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = AlarmSilenceOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = ConfirmationBeepRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = DataLogOverwriteOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LCDBacklightTimeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LCDContrastRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = ZeroSuppressRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = ZeroFollowerRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = MEZeroSpanRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = OxyAlarmTypeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = DemandZeroSpanFCDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = MEDispAliveDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = CatMeEVRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = CatMeH2DARead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = CatMeZeroDARead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LBModeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = ConversionOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = AlrRangeOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = PasswordOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' The password is read whatever value PasswordOnOffRead returned just before. The only
            ' reads in this method that depend on an earlier value are the two inert reads further
            ' down.
            lRet = PasswordRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = IRAutoRangeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If


            ' Six long-name entries, indexes 0 to 5. If one index fails while the instrument is
            ' still connected, the loop goes on to the next index, so it can finish with some
            ' entries unread and lFailed set.
            For i = 0 To 5
                lRet = LongNameRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i


            lRet = CATAlarmRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LoggerPointerRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' Five user conversion entries, indexes 0 to 4, each read separately under the same
            ' cancel rule as the single reads.
            For i = 0 To 4
                lRet = UserConvRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i

            ' Thirty predefined conversion entries, indexes 0 to 29. A failure at one index does
            ' not stop the others unless the cradle check also fails.
            For i = 0 To 29
                lRet = PreDefConvRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i

            ' Conversion info is read for a fixed range of 35 indexes, 0 to 34. The bound does not
            ' depend on the count that ConvCntRead fetches right after.
            For i = 0 To 34
                lRet = ConvInfoRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i

            ' The count is read after all conversion info entries, so it plays no part in how many
            ' entries were read above.
            lRet = ConvCntRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' PID names, highs and lows are read in three separate passes over indexes 0 to 16.
            ' All 17 names are read before any high value, so a cancel in a later pass leaves the
            ' earlier passes complete.
            For i = 0 To 16
                lRet = PIDNameRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i
            For i = 0 To 16

                lRet = PIDHighRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i

            For i = 0 To 16

                lRet = PIDLowRead(i)
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            Next i

            lRet = AutoZeroRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LanguageRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = BatteryRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = OtherEVRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LogoDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LogaRemainDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = AlarmPointDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = GasNameDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = DateTimeDispRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = UserLogoRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            ' This only reads the instrument clock. The clock is not changed until DateTimeWrite
            ' near the end, so this value is the instrument's own time.
            lRet = DateTimeRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            ' Taken right after DateTimeRead, so the device log entry carries the PC time of the
            ' clock reading. It does not carry the later time of the clock write, and it does not
            ' include the time spent on the alarm and calibration reads that follow.
            dtmDateTime = Now

            lRet = FirstAlarmRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = SecondAlarmRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = STELAlarmRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            lRet = TWAAlarmRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = AutoCALDensityRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = LastCalibrationRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = catOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = DataLogClearRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            lRet = InertOnOffRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' The two inert reads run only when the value from InertOnOffRead is not -1. If
            ' InertOnOffRead failed but the instrument is still connected, this test uses whatever
            ' m_InertOnoff.Read held before.
            If m_InertOnoff.Read <> -1 Then
                lRet = Inert1stRead()
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
                lRet = Inert2ndRead()
                If lRet <> 0 Then
                    lFailed = True
                    lRet = Cradle.DeviceConnectionConfirmRead()
                    If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        GoTo GetAllParameter_ReadingCancel
                    End If
                End If
            End If

            lRet = isCATOtherRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' SerialNumber.Read must be filled here before the comparison with SerialNo that
            ' follows.
            lRet = SerialNumberRead()
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If

            ' A serial number that differs from SerialNo counts as a failure even when every read
            ' succeeded.
            If SerialNo <> SerialNumber.Read Then
                lFailed = True
            End If
            ' The clock is written only after every read has finished, so the earlier clock
            ' reading is never affected by this write. A failed write follows the same cancel rule
            ' as the reads, so a missing instrument here also skips the database step.
            dtmNow = Now
            lRet = DateTimeWrite(dtmNow)
            If lRet <> 0 Then
                lFailed = True
                lRet = Cradle.DeviceConnectionConfirmRead()
                If Not (lRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                    GoTo GetAllParameter_ReadingCancel
                End If
            End If
            ' Cleared before the lock so the Finally block can tell whether the constructor
            ' returned a connection. If the constructor throws, connDB stays Nothing and
            ' Disconnect is not called.
            connDB = Nothing

            ' All database work runs inside this lock, so it never overlaps with other code that
            ' locks the same literal. String literals are interned in .NET, so the same text
            ' anywhere in the program refers to the same lock object.
            SyncLock "<DB_PASSWORD>"
                Try
                    ' The connection and the transaction are created inside the Try that has only
                    ' a Finally. If either fails, the inner Catch is skipped: Finally runs, and
                    ' the outer handler logs Message000 and returns -10.
                    connDB = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
                    ' The three deletions and the device log insert all belong to this
                    ' transaction, so they are committed together or rolled back together.
                    connDB.BeginTrans()
                    Try

                        ' DELETE DATA AS THEY WILL BE DOWNLOAD INTO SYSTEM AFTER
                        sSql = "DELETE"
                        ' ID is joined into the statement as text, so an ID of 12 gives "DELETE
                        ' FROM IDS WHERE ID = 12".
                        sSql = sSql & " FROM IDS"
                        sSql = sSql & " WHERE ID = " & ID
                        connDB.ExecuteSql(sSql)

                        ' The same delete is repeated for SETUP and then for FACTORY. If a later
                        ' delete throws, the rows already deleted are restored by the rollback in
                        ' the Catch.
                        sSql = "DELETE"
                        sSql = sSql & " FROM SETUP"
                        sSql = sSql & " WHERE ID = " & ID
                        connDB.ExecuteSql(sSql)

                        sSql = "DELETE"
                        sSql = sSql & " FROM FACTORY"
                        sSql = sSql & " WHERE ID = " & ID
                        connDB.ExecuteSql(sSql)
                        ' The log row is inserted on this same connection and transaction, with 0
                        ' as the first argument and dtmDateTime as its time, so it is only kept if
                        ' the deletions commit.
                        InsertDeviceLog(0, ID, connDB, dtmDateTime)
                        ' The session is committed even when lFailed is set; only the status and
                        ' the extra Message598 differ.
                        If lFailed Then
                            ' The status is set before the commit. If the commit then throws, the
                            ' status stays STS_FAILURE while the rollback runs and -9 is returned.
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, sMsg)
                        End If


                        ' Message100 is logged before CommitTrans, so a failed commit leaves this
                        ' message in the log list followed by Message568.
                        sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, sMsg)
                        ' If a thread abort arrives in this block, the empty handler below neither
                        ' rolls back nor commits. The runtime raises the abort again at the end of
                        ' that handler, so Finally still disconnects and the outer abort handler
                        ' takes over.
                        connDB.CommitTrans()

                    Catch ex As Threading.ThreadAbortException
                    Catch ex As Exception
                        ' Any other error writes its message and stack trace to the application
                        ' log, rolls back the deletions and the insert, and returns -9. The
                        ' Finally below still runs before the return completes.
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                        connDB.RollbackTrans()
                        sMsg = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, sMsg)
                        Return -9
                    End Try
                Finally
                    ' Runs on every way out of the block, including the -9 return and an abort
                    ' raised again, so the connection is closed before the lock is released.
                    If connDB IsNot Nothing Then
                        connDB.Disconnect()
                        connDB = Nothing
                    End If
                End Try
            End SyncLock

            ' The log download runs only when intTmp is 1. It happens after the lock is released
            ' and the connection is closed, so it never holds the database lock, and its result in
            ' lRet is not checked.
            If intTmp = 1 Then
                datetimeTmp = Now
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "S " & Now)
                lRet = DownloadLogs()
                ' Elapsed time is measured from datetimeTmp, which is set just before the
                ' download, so the DEBUG start and end lines cover the same interval that is
                ' logged.
                Dim toOK As TimeSpan = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "E " & Now)
                ' Whole minutes, hours included, and seconds are shown, e.g. a download of 2 min 7 s
                ' logs "02:07" and one of 1 h 2 min 5 s logs "62:05".
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.INFO, "Download DM->PC (" & Trim(SerialNo) & ") " & Format(Int(toOK.TotalMinutes), "00") & ":" & Format(toOK.Seconds, "00"))
            End If
        Catch ex As Threading.ThreadAbortException
            ' A thread abort during the reads, the clock write, the database step or the download
            ' ends here. It is reported as Message571 formatted with String171, followed by -9.
            sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, sMsg)
            Return -9
        Catch ex As Exception
            ' Exceptions from the reads, the clock write, the connection setup, Disconnect or the
            ' download are logged with their stack trace and give -10. Errors inside the
            ' transaction never reach this handler, because they return -9 first.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            sMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, sMsg)
            Return -10
        End Try

' Cancelled runs end here without logging a message or changing the cradle status in this method.
GetAllParameter_ReadingCancel:
    End Function


End Class
