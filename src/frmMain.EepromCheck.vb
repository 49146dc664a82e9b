' Waits for a device to report completion of a "DW" check and restores cradle devices after
' calibration. EEPROM_Check polls the device for up to one minute and records an error code and
' description on it when the check never completes or throws. CalResult walks every cradle in
' g_Cradles, restores each calibrating device's previous status and sets its CAL LED from the
' result. It then clears the error code, re-enables polling and restarts the auto power-off timer.
Imports System.IO.Ports
Imports DockingE2.Interfaces
Imports System.Drawing.Printing
Imports System.Drawing
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Function"

    Public Overloads Function EEPROM_Check(ByVal dev As BaseDevice, ByVal checkOnly As Boolean) As Boolean

        Dim Success As Boolean = False
        Dim InterruptMessage As String

        Try
            ' Polls about once a second until the deadline, so there are roughly 60 attempts;
            ' DoEvents keeps the form responsive during the wait.
            Dim WaitTo As Date = Now.AddMinutes(1)
            While Now < WaitTo
                Success = dev.CheckComplete("DW")
                If Success Then Exit While
                Threading.Thread.Sleep(1000)
                System.Windows.Forms.Application.DoEvents()
            End While
            If Not Success Then
                dev.err = -7
                InterruptMessage = g_ClsAppMessage.GetMessage("Message576")
                Err.Raise(vbObjectError + 513, , InterruptMessage)
            End If
            Return Success

        Catch ex As Exception
            ' The timeout error raised above skips this branch, so dev.err stays -7. Any other
            ' exception becomes CradleFault and is logged. Both paths leave the Try without a
            ' Return, so the function returns False.
            If Err.Number <> vbObjectError + 513 Then
                dev.err = BaseDevice.EnumErr.CradleFault
                dev.ErrDescription = "EEPROM_Check()" & ex.Message
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            End If
        End Try

    End Function


#End Region

#Region "Calibration State"

    Private Sub CalResult()

        Dim iRet As Integer
        Dim dev As BaseDevice
        Dim objCradle As Object
        For Each objCradle In g_Cradles

            dev = objCradle.Device
            If Not dev Is Nothing Then

                If dev.Status = BaseDevice.EnumStatus.Calibration Then

                    ' Puts back the status from before calibration.
                    dev.Status = dev.LastStatus
                    If dev.CalibrationIsFail Then
                        iRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.CAL)
                    Else
                        iRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.CAL)
                    End If

                    ' If the previous status was itself Calibration, the device falls back to
                    ' Standby and the CAL LED becomes orange, replacing the green or red.
                    If dev.Status = BaseDevice.EnumStatus.Calibration Then
                        dev.Status = BaseDevice.EnumStatus.Standby
                        iRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                    End If

                ElseIf (dev.Status = BaseDevice.EnumStatus.CalibrationError) And dev.err <> 0 Then

                    ' Low airflow blinks green; every other error code blinks red.
                    Select Case dev.err
                        Case EnumError.AirFlow_Low
                            iRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_GREEN, BaseCradle.EnumLEDPosition.CAL)
                        Case Else
                            iRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_RED, BaseCradle.EnumLEDPosition.CAL)
                    End Select
                End If

                ' Runs for every device that is present, whatever its status.
                dev.err = 0
                dev.Cradle.EnablePolling = True 'allow for polling 
                dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff) 'set time for auto power off.
            End If
        Next

    End Sub

#End Region

End Class
