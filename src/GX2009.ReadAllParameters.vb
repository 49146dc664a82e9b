' Reads a docked instrument's whole parameter set over the cradle, stores a fresh record for it in
' the local database, and downloads its logs when they are due. Prepare_read runs first: it marks
' the device as downloading, blinks both cradle LEDs orange, reads the identifiers, and uses
' getLastLoadDate to set the class-level intTmp to 1 when logs are due or 2 when they are not.
' getAllParameter then reads every setting in a fixed order and rewrites the instrument clock. In
' one transaction it replaces the stored rows for the device ID. It calls DownloadLogs only when
' intTmp is 1. The class-level datetimeTmp carries timing between these steps.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DockingE2.General
Imports DockingE2.General.RegKey
Imports System.Threading


Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Each read returns 0 on success. On a failure, readFailed is set and
    ''' Cradle.DeviceConnectionConfirmRead decides what happens next. The sequence continues only if
    ''' that check returns 0 and its value is not "NOTUSED". So a single failed read from an
    ''' instrument that is still docked does not stop the download. It only marks the cradle as
    ''' failed at the end.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        ' Starts at the failure code so that every Exit Try from a lost cradle returns -9 without
        ' further assignment.
        Dim result As Integer = -9
        ' Gathers failures from every read without stopping the sequence. The database transaction
        ' still commits when it is True; the value only decides whether STS_FAILURE and Message598
        ' are reported.
        Dim readFailed As Boolean = False
        Dim iResult As Integer = 0
        Dim message As String
        Dim dateDownload As Date
        Try
            iResult = StationIDRead()
            If iResult <> 0 Then
                readFailed = True
                'Check the response, if cradle error then abort this function
                iResult = Cradle.DeviceConnectionConfirmRead
                ' Exit Try here leaves result at its initial failure value. It also skips the
                ' database update and the log download.
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' Every read below follows the same pattern as StationIDRead: record the failure,
            ' confirm the cradle, and leave only if the cradle is gone.
            iResult = UserIDRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' AllGasDataRead fills the AllGasData.Read arrays that the loop below turns into
            ' sensor labels.
            iResult = AllGasDataRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            'AllSensor
            For intIndex As Integer = 0 To Me.SensorCount - 1
                ' Each label is the gas name followed by its unit in parentheses, so "CO" with
                ' "ppm" gives "CO(ppm)". A slot with an empty gas name gets an empty label. The
                ' loop also runs after a failed AllGasDataRead if the cradle check passed, and
                ' then uses whatever AllGasData.Read already holds.
                If Me.AllGasData.Read.GasName(intIndex) <> "" Then
                    Me.Sensor(intIndex) = Me.AllGasData.Read.GasName(intIndex) & "(" & Me.AllGasData.Read.Unit(intIndex) & ")"
                Else
                    Me.Sensor(intIndex) = ""
                End If
            Next

            'RomNumber
            iResult = RomNumberRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            'SUMValue
            iResult = SUMValueRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            'ADValue
            iResult = ADValueRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            Else
                ' Runs only when ADValueRead succeeded.
                Me.BaseFlow = Me.ADValue.Read.Ch(0)
            End If

            iResult = AlarmPatternRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = CalibrationIntervalRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = CalibrationReminderRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = CalibrationPeriodCheckMethodRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = IntervalTrendCycleRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = DataLogOverwriteOnOffRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = LCDBacklightTimeRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = OxyAlarmTypeRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = DemandZeroSpanFCDispRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = PasswordSetRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = AutoZeroRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = LanguageRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' The bump settings are read only when BumpFuncRead succeeds. A BumpFuncRead failure
            ' neither sets readFailed nor checks the cradle.
            iResult = BumpFuncRead()
            If iResult = 0 Then
                ' The four bump reads below use the same failure handling as the reads above.
                iResult = BumpCondRead()
                If iResult <> 0 Then
                    readFailed = True

                    iResult = Cradle.DeviceConnectionConfirmRead
                    If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If

                iResult = BumpReminderRead()
                If iResult <> 0 Then
                    readFailed = True

                    iResult = Cradle.DeviceConnectionConfirmRead
                    If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If

                iResult = BumpIntervalRead()
                If iResult <> 0 Then
                    readFailed = True

                    iResult = Cradle.DeviceConnectionConfirmRead
                    If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If

                iResult = BumpPeriodCheckMethodRead()
                If iResult <> 0 Then
                    readFailed = True

                    iResult = Cradle.DeviceConnectionConfirmRead
                    If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            End If

            iResult = DateTimeRead()
            If iResult <> 0 Then
                readFailed = True
                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Taken after DateTimeRead whether or not it succeeded. This timestamp is later passed
            ' to InsertDeviceLog as the download time.
            dateDownload = System.DateTime.Now()

            iResult = FirstAlarmRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = SecondAlarmRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = STELAlarmRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = TWAAlarmRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = AutoCALDensityRead()
            If iResult <> 0 Then
                readFailed = True
                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iResult = LastCalibrationRead()
            If iResult <> 0 Then
                readFailed = True
                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' The return value is overwritten by the next call, so a LastBumpRead failure neither
            ' sets readFailed nor checks the cradle.
            iResult = LastBumpRead()

            iResult = SerialNumberRead()
            If iResult <> 0 Then
                readFailed = True

                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' A serial number that differs from the one already held marks the download as failed,
            ' but the sequence continues.
            If Me.SerialNo <> Me.SerialNumber.Read Then
                readFailed = True
            End If

            ' The instrument clock is set to the PC clock only after all reads, so DateTimeRead
            ' above captured the instrument's time before this sync.
            iResult = DateTimeWrite(Now)
            If iResult <> 0 Then
                readFailed = True
                iResult = Cradle.DeviceConnectionConfirmRead
                If iResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            'エラーデータ削除
            Dim tmpDBCon As OleDbCon = Nothing
            ' The three DELETEs, InsertDeviceLog and the status messages share one transaction on
            ' tmpDBCon. Any exception in them rolls the whole set back, so no partial replacement
            ' of the device's rows is committed.
            Try
                tmpDBCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
                Dim strSQL As String

                tmpDBCon.BeginTrans()
                Try
                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM IDS"
                    ' All three tables are cleared by the same device ID before InsertDeviceLog
                    ' runs in the same transaction.
                    strSQL = strSQL & " WHERE ID = " & Me.ID
                    tmpDBCon.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM SETUP2012"
                    strSQL = strSQL & " WHERE ID = " & Me.ID
                    tmpDBCon.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM FACTORY2012"
                    strSQL = strSQL & " WHERE ID = " & Me.ID
                    tmpDBCon.ExecuteSql(strSQL)

                    ' Takes the open connection so that its writes join the transaction above.
                    ' dateDownload is the time captured right after DateTimeRead.
                    InsertDeviceLog(0, Me.ID, tmpDBCon, dateDownload)

                    ' A failed read only changes the cradle status and adds Message598; the
                    ' success message Message100 and the commit follow in both cases.
                    If readFailed = True Then
                        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                        message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(Me.SerialNo), "", "")
                        g_MainForm.WriteLogList(1, message)
                    End If

                    message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(Me.SerialNo), "", "")
                    g_MainForm.WriteLogList(1, message)
                    tmpDBCon.CommitTrans()
                Catch eThead As ThreadAbortException
                Catch ex As Exception
                    Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    tmpDBCon.RollbackTrans()
                    message = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, message)
                    ' Returning here still runs the Finally below, so the connection is
                    ' disconnected before the caller sees -9.
                    result = -9
                    Return result
                End Try
            Finally
                ' Runs on every exit from the database block, including the early Return and an
                ' exception, so the connection never outlives this method.
                If tmpDBCon Is Nothing = False Then
                    tmpDBCon.Disconnect()
                    tmpDBCon = Nothing
                End If
            End Try

            ' intTmp was set by Prepare_read: 1 means the log interval has passed. Any other value
            ' skips DownloadLogs and its timing entries.
            If intTmp = 1 Then
                ' datetimeTmp is reset here so the elapsed time covers only DownloadLogs, not the
                ' parameter reads.
                datetimeTmp = System.DateTime.Now
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & System.DateTime.Now)
                iResult = DownloadLogs()
                Dim timeElapsed As TimeSpan = System.DateTime.Now().Subtract(datetimeTmp)
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & System.DateTime.Now)
                ' Whole minutes, hours included, and seconds are shown. For example, 1 h 2 min 5 s
                ' prints "62:05".
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.INFO_L2, "Download DM->PC (" & Trim(Me.SerialNo) & ") " & Format(Int(timeElapsed.TotalMinutes), "00") & ":" & Format(timeElapsed.Seconds, "00"))
            End If
            ' Reached even when readFailed is True or DownloadLogs returned nonzero. Those
            ' outcomes show only in the cradle status and the log list, not in the return value.
            result = 0

        Catch ex As ThreadAbortException
            ' In the .NET Framework a ThreadAbortException is raised again at the end of any Catch
            ' that handles it. An abort inside the database block therefore also ends up here,
            ' after its Finally has disconnected.
            message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, message)
            result = -9
            Exit Try
        Catch ex As Exception
            ' Any other unexpected exception is logged with its stack trace and returned as -10,
            ' so callers can tell it apart from the -9 failures.
            Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            message = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, message)
            result = -10
            Exit Try
        End Try
        ' Returns 0 on success. Returns -9 when a failed read finds the cradle gone, on a
        ' database error or a thread abort, and -10 on any other exception.
        Return result
    End Function

    ''' <summary>
    ''' Every failed step here logs Message573 with the cradle address and carries on; nothing in
    ''' this method aborts. At the end the cradle is set back to STS_NORMAL with an error count of
    ''' 0, whatever failed above.
    ''' </summary>
    Friend Overrides Sub Prepare_read()

        ' The status is set before RefreshDeviceList so the device list shows the device as
        ' downloading while the reads below run.
        Status = EnumStatus.Download
        Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()
        g_MainForm.RefreshDeviceList()

        Dim Message As String
        Dim iResult As Integer
        'Blink the calibration nozzle
        iResult = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        End If

        'Blink the bump nozzel
        iResult = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        End If

        ' These reads come before the getLastLoadDate lookup, which keys on SerialNo, Station and
        ' User.
        iResult = StationIDRead()
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        End If

        iResult = UserIDRead()
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        End If

        iResult = ManufactureNumberRead()
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        Else
            ' Set only when ManufactureNumberRead succeeds. getAllParameter resets this value
            ' before it times DownloadLogs.
            datetimeTmp = System.DateTime.Now()
        End If

        ' Logs are due when the last load plus DownLoadInterval days is already past. For example,
        ' with an interval of 7 days and a last load 10 days ago, the deadline was 3 days ago, so
        ' intTmp becomes 1. A device with no LOG_HEAD rows gets DateTime.MinValue plus 7 days,
        ' which is also in the past.
        If g_Setting.MustReadLogs Then
            Dim lastLoadDate As Date = getLastLoadDate(SerialNo, Station, User)
            If lastLoadDate.AddDays(g_Setting.DownLoadInterval) < System.DateTime.Now Then
                intTmp = 1
            Else
                intTmp = 2
            End If
        Else
            intTmp = 2
        End If
        'insert in the IO_DATALOG which datalog operation will do
        iResult = PreInserDeviceLog(Me)
        If iResult <> 0 Then
            Debug.WriteLine("???")
        End If

        iResult = FlowValueThresholdRead()
        If iResult <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Message)
        End If

        ' Resetting the error count here means failures in the preparation reads above do not
        ' count against the cradle.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()
        Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(Me.SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, Message)

    End Sub

    ''' <summary>
    ''' Returns the latest LAST value from LOG_HEAD for this serial number, station and user. When
    ''' no row matches, MAX yields NULL and the result is DateTime.MinValue. On an exception the
    ''' function value is never assigned, so it returns the default Date, which also equals
    ''' DateTime.MinValue. In both cases Prepare_read treats the logs as due.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        ' This local hides the class-level datetimeTmp, so the lookup never changes the shared
        ' timing value used by Prepare_read and getAllParameter.
        Dim datetimeTmp As Date
        Dim db As OleDbCon = Nothing
        datetimeTmp = Nothing

        Try
            db = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim strSQL As String
            Dim objTmp As Object
            strSQL = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            strSQL += " FROM LOG_HEAD"
            strSQL = strSQL & " WHERE SERIALNO = " & db.Val2SqlStr(SerialNo)
            strSQL = strSQL & " AND STATIONID = " & db.Val2SqlStr(StationID)
            strSQL = strSQL & " AND USERID = " & db.Val2SqlStr(UserID)
            objTmp = db.SelectSqlScalar(strSQL)
            ' SelectSqlScalar's result is compared with DBNull before CDate, because CDate cannot
            ' convert a database NULL.
            If objTmp Is System.DBNull.Value Then
                datetimeTmp = System.DateTime.MinValue
            Else
                datetimeTmp = CDate(objTmp)
            End If

            getLastLoadDate = datetimeTmp
        Catch ex As Exception
            Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMessage)
            Exit Try
        Finally
            ' Disconnects on success and on failure alike, so each lookup opens and closes its own
            ' connection.
            If db Is Nothing = False Then
                db.Disconnect()
                db = Nothing
            End If
        End Try
    End Function


End Class
