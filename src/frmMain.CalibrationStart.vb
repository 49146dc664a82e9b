#Region "Imports"

Imports System.Threading
Imports DockingE2.Vb2TcpIp
#End Region

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

#Region "Members"

#End Region

#Region "Function"

  ''' <summary>
  ''' Process executes manual calibration
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Private Sub ExecuteManualCalibration()
    Dim firstTimes As Boolean
    Dim msg As String
    Dim checkTime As DateTime = Now
    Dim dev As BaseDevice

    firstTimes = True

    Try
      Do While True
        ' checkTime starts at Now, so the first run starts at once. With an interval of 0, a run
        ' starts again after about one second.
        If Now >= checkTime Then
          firstTimes = True

          'Start Calibration
          StartCalibrationProcess()
          checkTime = Now.AddSeconds(g_LoadTestInterval)
        End If

        'End Origination Process
        If g_LoadTestInterval < 0 Then
          Exit Do
        End If

        ' Standby status and the list refresh happen once after each run, not on every one-second
        ' poll.
        If firstTimes Then
          firstTimes = False

          'Display Time
          For i As Integer = 1 To Me.m_selectedDeviceIDAry.Count
            dev = g_Cradles.DeviceBySerialNo(CStr(m_selectedDeviceIDAry(i - 1)))
            If dev Is Nothing = False Then
              dev.Status = BaseDevice.EnumStatus.CalibrationStandby
            End If
          Next i
          Me.RefreshDeviceListStatus()
        End If

        Thread.Sleep(1000)
      Loop

    Catch tae As ThreadAbortException
      'No process
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      msg = g_ClsAppMessage.GetMessage("Message000")
      Me.WriteLogList(1, msg)
      MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      'No process
    End Try
  End Sub   'Execute

  ''' <summary>
  ''' Process executes automatic calibration
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Private Sub ExecuteAutoCalibration()
    Dim msg As String

    Try
      'Start Calibration
      StartCalibrationProcess()

    Catch tae As ThreadAbortException
      'No process
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      msg = g_ClsAppMessage.GetMessage("Message000")
      Me.WriteLogList(1, msg)
    End Try

  End Sub   'Execute

  ''' <summary>
  ''' Manages Calibration process
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub StartCalibrationProcess()
    Dim basCradle As BaseCradle
    Dim basDev As BaseDevice
    Dim msg As String
    Dim f As Integer
    Dim shortArg As Short

    'Get lock for Background Process
    SyncLock m_LockBGProcess
      Try
        ' Turned off for the whole run and turned back on in Finally, even if calibration fails.
        g_EnableComCheck = False
        ' Status must be set before the Invoke, because BackProcess_ui picks its branch from
        ' Status.
        Status = EnumStatus.CALIBRATION
        shortArg = 1
        ' This method runs on a background thread, so control updates are marshalled to the UI
        ' thread.
        Me.Invoke(New DelegateShort(AddressOf Me.BackProcess_ui), New Object() {shortArg})
        StatusButtonText(1)     'Change REFRESH button text

        'Do Calibration and set status
        f = Me.ExecuteCalibration()
        ' Zero means success. Only devices that reached CalibrationSuccess get a power-off time,
        ' and a setting of 0 skips it. For example, a setting of 300 powers them off 5 minutes
        ' from now.
        If f = 0 Then
          'Set auto power OFF time according 'Auto_Power_OFF_Time' setting (Set to the time to save to memory)
          If g_Setting.WaitingTimeForAutoPowerOffAfterSuccess <> 0 Then
            For Each basCradle In g_Cradles
              basDev = basCradle.Device
              If basDev Is Nothing = False AndAlso basDev.Status = BaseDevice.EnumStatus.CalibrationSuccess Then
                basDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOffAfterSuccess)
              End If
            Next
          End If
        Else
          'Set error status for DUT being used for calibration when happened exception
          For Each basCradle In g_Cradles
            basDev = basCradle.Device
            If basDev Is Nothing = False Then
              ' Devices left mid-calibration become errors. Every docked device still gets the
              ' normal power-off delay.
              If basDev.Status = BaseDevice.EnumStatus.Calibration Then
                basDev.Status = BaseDevice.EnumStatus.CalibrationError
              End If
              'Set auto power OFF time according 'Auto_Power_OFF_Time' setting (Set to the time to save to memory)
              basDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
            End If
          Next
        End If

      Catch tae As ThreadAbortException
        'Thread calibration is aborted
        f = -2
      Catch ex As Exception
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        msg = g_ClsAppMessage.GetMessage("Message000")
        Me.WriteLogList(1, msg)
      Finally
        StatusButtonText(0)     'Change EXECUTE button text
        ' Set before the Invoke so BackProcess_ui re-enables commands and the menu.
        Status = EnumStatus.STANDBY
        shortArg = 0
        Me.Invoke(New DelegateShort(AddressOf Me.BackProcess_ui), New Object() {shortArg})
        g_EnableComCheck = True
      End Try
    End SyncLock

    Return
  End Sub   'StartCalibrationProcess

  ''' <summary>
  ''' Allows Background Process thread to update UI
  ''' </summary>
  ''' <param name="type"></param>
  ''' <remarks></remarks>
  Private Sub BackProcess_ui(ByVal type As Short)

    ' The type argument is used only in the standby branch.
    If Status <> EnumStatus.STANDBY Then
      'During Execute or Load
      CommandEnable(1)
      EnableMenu(False)

    Else
      'When Execute is finished and then Menu Load is started.
      CommandEnable(type)
      EnableMenu(True)
      rdoDetails.Checked = True
      Me.RefreshDeviceList()

    End If

  End Sub

#End Region

End Class
