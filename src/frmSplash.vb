''' <summary>
''' When loaded, sets a wait cursor and fills the splash labels with fixed text and the
''' application's product version in parentheses.
''' </summary>
Public Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor.Current = Cursors.WaitCursor
        Me.Label1.Text = "SDM-E2 Docking Station PC Controller"
        Me.lblPno.Text = "Ver.06890"
        Me.lblBuyer.Text = "RALRINOR instruments, Inc."
        Me.lblVersion.Text = "( " + Application.ProductVersion + " )"

    End Sub

End Class
