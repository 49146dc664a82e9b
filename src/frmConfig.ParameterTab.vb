Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Parameter tab "
    ''' <summary>
    ''' Copies a Parameter-tab control into the setting of m_SettingForInput that PrepareParam
    ''' filled it from, and marks the form as changed so that OK saves it.
    ''' </summary>
    Private Sub Param_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            chkManualBump.CheckedChanged, chkAutoBump.CheckedChanged, chkFastBump.CheckedChanged, _
            rdoBump4gas.CheckedChanged, cmbBumpTime.SelectedIndexChanged, chkManualCal.CheckedChanged, _
            chkAutoCal.CheckedChanged, rdoCal4gas.CheckedChanged, chkEveryTime.CheckedChanged, _
            chkDownLoad.CheckedChanged, chkClaerLog.CheckedChanged, chkChangePara.CheckedChanged, _
            chkInitOrder.CheckedChanged, _
            nudAutoBumpInterval.ValueChanged, nudThreshold.ValueChanged, nudAutoCalInterval.ValueChanged, _
            nudWaitTime.ValueChanged, nudDownLoadInterval.ValueChanged, nudAutoOffTime.ValueChanged, _
            nudExpireNotice.ValueChanged
        If TypeOf sender Is NumericUpDown Then
            SetParam(sender, sender.Value)
        Else
            SetParam(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A number being typed. Reading Value here would parse the text and rewrite it while the
    ''' user types, so the typed number is taken, held to the control's range.
    ''' </summary>
    Private Sub nudParam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            nudAutoBumpInterval.TextChanged, nudThreshold.TextChanged, nudAutoCalInterval.TextChanged, _
            nudWaitTime.TextChanged, nudDownLoadInterval.TextChanged, nudAutoOffTime.TextChanged, _
            nudExpireNotice.TextChanged
        Dim Value As Decimal
        If Decimal.TryParse(sender.Text, Value) Then
            SetParam(sender, Math.Min(Math.Max(Value, sender.Minimum), sender.Maximum))
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while PrepareParam fills the controls (m_DoNotExec2). num is the value of a
    ''' NumericUpDown.
    ''' </summary>
    Private Sub SetParam(ByVal ctl As Object, ByVal num As Object)
        If m_DoNotExec2 = True Then Return

        With m_SettingForInput
            Select Case True
                Case ctl Is chkManualBump : .CanBumpTest = chkManualBump.Checked
                Case ctl Is chkAutoBump : .AutoBumpTest = chkAutoBump.Checked
                Case ctl Is chkFastBump : .FastBump = chkFastBump.Checked
                Case ctl Is rdoBump4gas : .AutoBumpAllGas = Not rdoBump4gas.Checked
                Case ctl Is cmbBumpTime
                    ' Clearing the list leaves no item; the setting then keeps its value.
                    If cmbBumpTime.SelectedItem Is Nothing Then Return
                    .ValveOpenTimeBumpTest = CStr(cmbBumpTime.SelectedItem)
                Case ctl Is chkManualCal : .CanCalibration = chkManualCal.Checked
                Case ctl Is chkAutoCal : .AutoCalibration = chkAutoCal.Checked
                Case ctl Is rdoCal4gas : .AutoCalAllGas = Not rdoCal4gas.Checked
                Case ctl Is chkEveryTime : .AutoCalibrationEveryTime = chkEveryTime.Checked
                Case ctl Is chkDownLoad : .MustReadLogs = chkDownLoad.Checked
                Case ctl Is chkClaerLog : .ClearLogAfterStored = chkClaerLog.Checked
                ' This setter also sets CanDeviceSensorSetting: one box stands for both rights.
                Case ctl Is chkChangePara : .CanDeviceParameterSetting = chkChangePara.Checked
                Case ctl Is chkInitOrder : .InitializeDisplayOrder = chkInitOrder.Checked
                Case ctl Is nudAutoBumpInterval : .BumpTestInterval = num
                Case ctl Is nudThreshold : .BumpTestThreshold = num
                Case ctl Is nudAutoCalInterval : .CalibrationInterval = num
                Case ctl Is nudWaitTime : .WaitingTimeForAutoProcess = num
                Case ctl Is nudDownLoadInterval : .DownLoadInterval = num
                Case ctl Is nudAutoOffTime : .WaitingTimeForAutoPowerOff = num
                Case ctl Is nudExpireNotice : .CylinderWillExpireNotice = num
            End Select
        End With
        m_IsModify = True
    End Sub
#End Region

End Class
