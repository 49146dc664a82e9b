''' <summary>
''' Asked before a manual calibration or bump test that zeroes with dry gas (g_SHisDryGasZero set
''' for a CH4 or i-C4H10 ppm gas) when the last cylinder used (g_Setting.LastGas) was CH4 in vol%:
''' the line still holds that high concentration and has to be purged first. OK goes on; Abort
''' stops the run. The callers use the default instance with ShowDialog.
''' </summary>
Public Class frmGas2Purge

    Private Sub frmGas2Purge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        Me.Text = Application.ProductName
        lblMessage.Text = "The gas line still holds " & g_Setting.LastGas & " from the last run." & vbNewLine & vbNewLine & _
            "Purge the line of the CH4 vol% gas before the ppm gas is applied, then press OK." & vbNewLine & _
            "Press Abort to stop."
    End Sub

End Class
