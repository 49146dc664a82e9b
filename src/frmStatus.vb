''' <summary>
''' The result window of a calibration or bump test run. frmMain.ShowResult_ opens it as an owned,
''' modeless window (or reuses the open one), StatusButtonText_ relabels btnOK while a run goes on,
''' and CloseResult_ closes it before an automatic run starts.
''' </summary>
Public Class frmStatus

    Private Const RESULT_PASS As String = "PASS"
    Private Const RESULT_FAIL As String = "FAIL"
    Private Const RESULT_ERROR As String = "ERROR"
    Private Const RESULT_NONE As String = "-"

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
    End Sub

    ''' <summary>
    ''' Lists every docked device that holds a bump or calibration result. Value 0 titles the
    ''' window as a bump test result, any other value as a calibration result. A device that
    ''' failed its bump and was calibrated on the same gas (BumpToCal) shows both results.
    ''' </summary>
    Public Sub RefreshResult(ByVal Value As Short)
        If Value = 0 Then
            Me.Text = "Bump Test Result"
        Else
            Me.Text = "Calibration Result"
        End If

        lvwResult.BeginUpdate()
        lvwResult.Items.Clear()
        For Each cradle As BaseCradle In g_Cradles
            Dim dev As BaseDevice = cradle.Device
            If Not dev Is Nothing Then
                Dim strBump As String = RESULT_NONE
                Dim strCal As String = RESULT_NONE
                Select Case dev.Status
                    Case BaseDevice.EnumStatus.BumpSuccess
                        strBump = RESULT_PASS
                    Case BaseDevice.EnumStatus.BumpFail
                        strBump = RESULT_FAIL
                    Case BaseDevice.EnumStatus.BumpError
                        strBump = RESULT_ERROR
                    Case BaseDevice.EnumStatus.CalibrationSuccess
                        strCal = RESULT_PASS
                    Case BaseDevice.EnumStatus.CalibrationFail
                        strCal = RESULT_FAIL
                    Case BaseDevice.EnumStatus.CalibrationError
                        strCal = RESULT_ERROR
                End Select
                If strCal <> RESULT_NONE AndAlso dev.BumpToCal Then
                    strBump = RESULT_FAIL
                End If

                If strBump <> RESULT_NONE Or strCal <> RESULT_NONE Then
                    Dim item As New ListViewItem("[" & CStr(cradle.Address).PadLeft(2, " "c) & "]")
                    item.SubItems.Add(dev.SerialNo)
                    item.SubItems.Add(dev.Model)
                    item.SubItems.Add(strBump)
                    item.SubItems.Add(strCal)
                    If strBump = RESULT_PASS Or strCal = RESULT_PASS Then
                        item.BackColor = Color.LightGreen
                    End If
                    If strBump = RESULT_FAIL Or strCal = RESULT_FAIL Or strBump = RESULT_ERROR Or strCal = RESULT_ERROR Then
                        item.BackColor = Color.LightPink
                    End If
                    lvwResult.Items.Add(item)
                End If
            End If
        Next
        lvwResult.EndUpdate()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Closes the window. Public because frmMain.CloseResult_ calls it directly.
    ''' </summary>
    Public Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' ShowResult_ disabled the owner's commands and its minimize box; both come back here unless
    ''' a run is still going on (its own end enables the commands again).
    ''' </summary>
    Private Sub frmStatus_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Dim owner As frmMain = TryCast(Me.Owner, frmMain)
        If Not owner Is Nothing Then
            owner.MinimizeBox = True
            If owner.Status = frmMain.EnumStatus.STANDBY Then
                owner.CommandEnable(0)
            End If
        End If
    End Sub

End Class
