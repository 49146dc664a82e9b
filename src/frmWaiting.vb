''' <summary>
''' On load, applies the shared font, sets the product name as the title and shows a localized
''' waiting message.
''' </summary>
Public Class frmWaiting

    Private Sub frmWaiting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Language Okay
        Me.Font = g_Setting.Font
        Me.Text = Application.ProductName
        Me.lblMsg.Text = g_ClsAppMessage.GetMessage("Message612")
    End Sub

End Class
