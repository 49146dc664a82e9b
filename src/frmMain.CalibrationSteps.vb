' Calibration and bump step helpers for the main form that walk every cradle in g_Cradles and act
' on devices chosen by status and by the per-cylinder flag string read through the device's
' default indexer. After a run, getCalResult reads calibration, flash and bump records from each
' device whose Did is True and stores them through the given OleDbCon. setProcErrorLog moves
' faulted devices to an error status and clears Application on solenoid rows that no healthy
' device flags. Solenoid indicators on pnlSolenoidSignal are switched through SolenoidSignal,
' which marshals to the UI thread when needed, while the waits here block their calling thread
' with Thread.Sleep.
Imports DockingE2.General
Imports DockingE2.BaseCommunication
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows ƒtƒH[ƒ€ ƒfƒUƒCƒ i‚Å¶¬‚³‚ê‚½ƒR[ƒh "

#End Region

#Region "CommandProcess"

    ''' <summary>
    ''' Returns True when at least one device in the given status has no "1" in its flag string for
    ''' this cylinder (InStr gives 0) and BalvePomp.Read is 1. When none qualifies, it turns
    ''' solenoid 1 off. cylinderCnt is 1-based, hence the -1 on the indexer.
    ''' </summary>
    Private Function RemainAirRefresh(ByVal cylinderCnt As Integer, ByVal Status As EnumStatus) As Boolean
        Dim cradle As BaseCradle
        Dim device As BaseDevice
        Dim bRet As Boolean = False

        For Each cradle In g_Cradles
            device = cradle.Device
            If device IsNot Nothing Then
                ' The last operator is And rather than AndAlso, so BalvePomp.Read is evaluated for
                ' every non-null device even after the status or flag test has failed.
                If (device.Status = Status AndAlso InStr(device(cylinderCnt - 1), "1") = 0) And device.BalvePomp.Read = 1 Then
                    bRet = True
                End If
            End If
        Next

        If bRet = False Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Blocks until booleanTmp is cleared on every EAGLE2 device in the given status whose flag
    ''' string for this cylinder starts with "1" (InStr = 1). Other models, and devices whose
    ''' booleanTmp is already False, are never waited for.
    ''' </summary>
    Private Sub WarmUpWait(ByVal cylinderCnt As Integer, ByVal Status As EnumStatus)
        Dim iCnt As Integer = 0
        Dim dtSpan As TimeSpan
        Dim device As BaseDevice
        Dim cradle As BaseCradle

        For Each cradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                If device.Model = "EAGLE2" Then
                    If device.Status = Status AndAlso (InStr(device(cylinderCnt - 1), "1") = 1) Then
                        If device.booleanTmp = True Then
                            iCnt += 1
                        End If
                    End If
                End If
            End If
            ' The sleep is per cradle, so each pass takes about 10 ms times the cradle count, e.g.
            ' roughly 80 ms with eight cradles.
            Thread.Sleep(10)
        Next

        ' Passes repeat until no device is left waiting. A device's booleanTmp is cleared only if at least 3000 ms have passed
        ' since its datetimeTmp. For example, a device stamped 2.5 s ago is waited for about 0.5 s more.
        ' Each pass counts again only the devices still waiting, so one that left meanwhile does not hold the wait.
        Do While iCnt > 0
        iCnt = 0
        For Each cradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                If device.Model = "EAGLE2" Then
                    If device.Status = Status AndAlso (InStr(device(cylinderCnt - 1), "1") = 1) Then
                        If device.booleanTmp = True Then
                            dtSpan = Now.Subtract(device.datetimeTmp)
                            If dtSpan.TotalMilliseconds >= 3000 Then
                                device.booleanTmp = False
                            Else
                                iCnt += 1
                            End If
                        End If
                    End If
                End If
            End If
            Thread.Sleep(10)
        Next
        Loop



    End Sub

    ''' <summary>
    ''' For each device whose Did is True, reads its last calibration, logger pointer, flash record
    ''' and last bump, and writes history, port calibration and bump data through logOleDB. Each
    ''' device has its own Try, so a failure on one cradle does not stop the others.
    ''' </summary>
    Private Sub getCalResult(ByVal calDatePc As DateTime, ByVal logOleDB As OleDbCon)
        Const ERRMSG = "5501:getCalResult() "
        Dim device As BaseDevice
        Dim cradle As BaseCradle
        Dim errMessage As String
        Dim iRTN As Integer
        Dim lCnt As Integer = 0
        Dim strEtc As String = ""
        Dim strFileName As String

        lCnt = 0
        For Each cradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                Try
                    If device.Did = True Then
                        device.booleanTmp = True
                        lCnt += 1
                    Else
                        device.booleanTmp = False
                    End If
                Catch ex As Exception
                    If Err.Number <> vbObjectError + 513 Then
                        device.err = BaseDevice.EnumErr.CradleFault
                        device.ErrDescription = ERRMSG & ex.Message
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    End If
                End Try
            End If
        Next

        Dim calResults() As StructureCal = Nothing
        For Each cradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                Try
                    If device.Did = True Then
                        iRTN = device.LastCalibrationRead
                        ' On a nonzero return the message goes to the log list, err is set to
                        ' ERR_CONNECTION_OTHER, and Err.Raise jumps to the Catch. This skips the
                        ' database writes for that device.
                        If iRTN <> 0 Then
                            errMessage = g_ClsAppMessage.GetMessage("Message061")
                            Me.WriteLogList(1, errMessage)
                            device.err = ERR_CONNECTION_OTHER
                            Err.Raise(vbObjectError + 513, , errMessage)
                        End If
                        device.InsertLastCalHist(logOleDB)
                        device.UpdatePortCal(logOleDB)

                        iRTN = device.LoggerPointerRead

                        'Calibrationrecord‚ğMainteUtility—p‚Éƒtƒ@ƒ¤ƒ‹‚É•ÛŽ‚·‚é
                        strFileName = System.Windows.Forms.Application.StartupPath & "\log\" & ValideName(device.SerialNo) & "_" & device.Model & ".DAT"
                        ' The flash record is written to the log folder under the startup path,
                        ' named from ValideName(serial) and the model, together with the cradle
                        ' serial number and calDatePc.
                        With device
                            iRTN = .FlashMemoryPartRead(strFileName, .Cradle.SerialNumber.Read, calDatePc)
                        End With
                        ' The current LastBump values are copied element by element into separate
                        ' arrays before LastBumpRead refreshes LastBump, so each sensor's earlier
                        ' bump values can be put back.
                        Dim tmpBF As StructureCommandResponse19
                        ReDim tmpBF.Read.Before(device.SensorCmdCount - 1)
                        ReDim tmpBF.Read.After(device.SensorCmdCount - 1)
                        ReDim tmpBF.Read.CalDate(device.SensorCmdCount - 1)
                        For i As Integer = 1 To device.SensorCmdCount
                            tmpBF.Read.CalDate(i - 1) = device.LastBump.Read.CalDate(i - 1)
                            tmpBF.Read.Before(i - 1) = device.LastBump.Read.Before(i - 1)
                            tmpBF.Read.After(i - 1) = device.LastBump.Read.After(i - 1)
                        Next i
                        'BumpRecord‚ğMainteUtility—p‚Éƒtƒ@ƒ¤ƒ‹‚É•ÛŽ‚·‚é
                        iRTN = device.LastBumpRead()
                        If iRTN <> 0 Then
                            errMessage = g_ClsAppMessage.GetMessage("Message061")
                            Me.WriteLogList(1, errMessage)
                            device.err = ERR_CONNECTION_OTHER
                            Err.Raise(vbObjectError + 513, , errMessage)
                        End If
                        ' A sensor keeps the freshly read bump record only when its date equals
                        ' that sensor's last calibration date. For example, if sensor 2's new bump
                        ' date differs from its calibration date, sensor 2 gets its snapshot back
                        ' while matching sensors keep the new data.
                        For i As Integer = 1 To device.SensorCmdCount
                            If device.LastCalibration.Read.CalDate(i - 1) <> device.LastBump.Read.CalDate(i - 1) Then
                                device.LastBump.Read.CalDate(i - 1) = tmpBF.Read.CalDate(i - 1)
                                device.LastBump.Read.Before(i - 1) = tmpBF.Read.Before(i - 1)
                                device.LastBump.Read.After(i - 1) = tmpBF.Read.After(i - 1)
                            End If
                        Next

                        device.UpdatePortBump(logOleDB)
                    End If
                Catch ex As Exception
                    ' Filtering out vbObjectError + 513 keeps the ERR_CONNECTION_OTHER set before
                    ' the raise, instead of overwriting it with CradleFault.
                    If Err.Number <> vbObjectError + 513 Then
                        device.err = BaseDevice.EnumErr.CradleFault
                        device.ErrDescription = "5155:ExecuteCalibration() " + ex.Message
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    End If
                Finally

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Devices still in status sts with a nonzero err move to CalibrationError or BumpError; other
    ''' sts values change no status. The result is 0 when at least one device in sts has err 0,
    ''' otherwise -1.
    ''' </summary>
    Private Function setProcErrorLog(ByVal logDate As DateTime, ByVal sts As BaseDevice.EnumStatus, _
                                    ByVal logOleDB As OleDbCon, ByVal calDatePc As DateTime, ByVal cylinderCnt As Integer) As Integer
        Dim cradle As BaseCradle
        Dim device As BaseDevice
        Dim bNormal As Boolean = False
        Dim drSolenoid As DataRow

        Dim lCH As Integer

        Dim bFlg As Boolean

        Try
            For Each cradle In g_Cradles
                device = cradle.Device
                If device IsNot Nothing Then
                    If device.Status = sts And device.err <> 0 Then
                        If sts = BaseDevice.EnumStatus.Calibration Then
                            device.Status = BaseDevice.EnumStatus.CalibrationError
                        ElseIf sts = BaseDevice.EnumStatus.Bump Then
                            device.Status = BaseDevice.EnumStatus.BumpError
                        End If
                    ElseIf device.Status = sts And device.err = 0 Then
                        bNormal = True
                    End If
                End If
            Next

            ' lCH is the 1-based row number in dtbSolenoidAndGas, and rows up to cylinderCnt are
            ' left alone. With cylinderCnt = 2, rows 1 and 2 are skipped and row 3 is tested
            ' against each device's flag string at index 2.
            lCH = 1
            drSolenoid = Nothing
            For Each drSolenoid In dtbSolenoidAndGas.Rows
                If lCH > cylinderCnt Then
                    If drSolenoid("Application") > 0 Then
                        bFlg = False
                        For Each cradle In g_Cradles
                            device = cradle.Device
                            If Not device Is Nothing Then
                                Try
                                    ' Faulted devices already left status sts in the first loop,
                                    ' so only error-free devices can keep a row in use. Exceptions
                                    ' from a single device are ignored.
                                    If device.Status = sts AndAlso device.err = 0 AndAlso InStr(device(lCH - 1), "1") <> 0 Then
                                        bNormal = True
                                        bFlg = True
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                        If bFlg = False Then
                            drSolenoid("Application") = 0
                        End If
                    End If
                End If
                lCH += 1
            Next

        Catch ex As Exception
            ' An exception ends both loops early, and the return value then reflects only the
            ' devices examined before it.
            If Err.Number <> vbObjectError + 513 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End If
        Finally

        End Try

        If bNormal = False Then
            Return -1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Lights the named solenoid GREEN and turns the other two of sigSolenoid1 to sigSolenoid3 OFF.
    ''' Any other name changes only its own indicator.
    ''' </summary>
    Public Sub ExclusiveSolenoid(ByVal Name As String)
        SolenoidSignal(Name, Signal.EnumSignal.GREEN)
        If Name = "sigSolenoid1" Then
            SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
        ElseIf Name = "sigSolenoid2" Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
        ElseIf Name = "sigSolenoid3" Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
        End If
    End Sub

    Private Delegate Function DelegateSolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
    ''' <summary>
    ''' When called from a thread other than the form's, this goes through Invoke, so the indicator
    ''' changes on the UI thread. The caller waits and receives the previous signal.
    ''' </summary>
    Private Function SolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        If InvokeRequired() Then
            Return Invoke(New DelegateSolenoidSignal(AddressOf SolenoidSignal_), New Object() {Name, sig})
        Else
            Return SolenoidSignal_(Name, sig)
        End If
    End Function

    Private Function SolenoidSignal_(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        Dim SolenoidSignal As Signal
        ' The indicator is looked up by name among pnlSolenoidSignal's controls. The old signal is
        ' read before the new one is set, and that old value is returned.
        SolenoidSignal = g_ClsOther.GetControlByName(pnlSolenoidSignal.Controls, Name)
        Dim sigOld As Signal.EnumSignal = SolenoidSignal.Signal
        SolenoidSignal.Signal = sig
        Return sigOld
    End Function

    ''' <summary>
    ''' Keeps reading AD values from devices in Calibration or Bump status for about sec seconds,
    ''' ignoring read exceptions. cradle is declared As Object, so .Device is resolved late-bound.
    ''' </summary>
    Public Sub stabirizeWait(ByVal sec As Integer)
        Dim cradle As Object
        Dim device As BaseDevice = Nothing
        Dim lRTN As Integer
        Dim dtEnd As DateTime = Now.AddSeconds(sec)

        ' The deadline is checked only between full sweeps, and every cradle adds a 1 s sleep even
        ' when it is empty. With sec = 5 and four cradles, the first sweep ends near 4 s and the
        ' second near 8 s.
        Do While Now < dtEnd
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    Try
                        If device.Status = BaseDevice.EnumStatus.Calibration Or device.Status = BaseDevice.EnumStatus.Bump Then
                            lRTN = device.ADValueRead
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Thread.Sleep(1000)
            Next
        Loop

    End Sub
#End Region

End Class
