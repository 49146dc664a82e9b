''' <summary>
''' Asked before stored data is deleted (frmMain.DeleteDevice, frmLog's tree and list deletes).
''' The configured password (g_Setting.Password, the M_RIGHTUSE "Password" row) closes it with
''' OK; USER_PASSWORD does the same while no password is configured. MAKER_PASSWORD closes it
''' with Yes, which the callers read as the administrator. Cancel closes it with Cancel. A wrong
''' password keeps the dialog open with a note.
''' </summary>
Public Class frmPassword

    Private Sub frmPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        lblMessage.Text = ""
        txtPassword.Text = ""
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strInput As String = txtPassword.Text
        If strInput = MAKER_PASSWORD Then
            Me.DialogResult = DialogResult.Yes
        ElseIf strInput <> "" AndAlso strInput = g_Setting.Password Then
            Me.DialogResult = DialogResult.OK
        ElseIf String.IsNullOrEmpty(g_Setting.Password) AndAlso strInput = USER_PASSWORD Then
            Me.DialogResult = DialogResult.OK
        Else
            lblMessage.Text = "The password is not correct."
            txtPassword.SelectAll()
            txtPassword.Focus()
        End If
    End Sub

End Class
