''' <summary>
''' Dialog that saves the load-test interval and alternation choice to globals, tints the main
''' form's command and cancel panels light pink, re-enables main-form polling and closes; Cancel
''' only re-enables polling and closes.
''' </summary>
Public Class frmDebug

  Public Sub New()
    MyBase.New()

    InitializeComponent()
  End Sub

  Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
    btnStart.Enabled = False

    ' CInt rounds the control's Decimal value to the nearest integer, with halves going to the
    ' even neighbour.
    g_LoadTestInterval = CInt(nudInterval.Value)
    g_LoadTestAlternately = chkAlternately.Checked

    g_MainForm.pnlCommand.BackColor = Color.LightPink
    g_MainForm.pnlCancel.BackColor = Color.LightPink

    g_MainForm.PollingEnable(True)
    Me.Close()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    ' Both buttons re-enable polling, so it resumes whichever way this dialog is left.
    g_MainForm.PollingEnable(True)
    Me.Close()
  End Sub
End Class
