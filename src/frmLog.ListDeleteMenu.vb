' Lets the user delete entries from the history list through its context menu. The popup handler
' enables the delete item only when the item last clicked is the same object as the one last
' selected, the main form is in standby or polling stopped, no device is downloading, and neither
' the selected list row, the selected tree node nor that node's parent is a Message entry. The
' click handler pauses polling, checks the selection again, then asks for a password and a
' confirmation before it calls deleteHistoryList.
#Region "Imports"

Imports DockingE2.General.AppLog.EnumLogMode
Imports DockingE2.LogDatabase.BusinessLogic.LogTable
Imports DockingE2.LogDatabase.BusinessEntity.LogTable
Imports DockingE2.General
Imports DockingE2.Controller.CAMS
Imports DockingE2.General.Mail
Imports DockingE2.General.SQL

#End Region

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "Member"

#End Region

#Region "Event Listener"

    Private Sub mnuList_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList.Popup
        ' Compared by reference, so a right-click on a different item than the selected one keeps
        ' delete disabled.
        If m_lastSelectedListItem IsNot m_lastClickListItem Then
            Me.mniDeleteList.Enabled = False
            Exit Sub
        End If

        '---- Check Status
        If g_MainForm.Status <> frmMain.EnumStatus.STANDBY And g_MainForm.Status <> frmMain.EnumStatus.POLLING_STOPPED Then
            Me.mniDeleteList.Enabled = False
            Exit Sub
        End If

        '------ Check Status Device
        If g_MainForm.checkStatus(BaseDevice.EnumStatus.Download) Then
            Me.mniDeleteList.Enabled = False
            Exit Sub
        End If

        '------ Check Header of List
        If tvwHistory.SelectedNode Is Nothing Or lvwHistory.Items.Count - 1 < m_lastSelectedIndex Then
            ' Also reached when the stored index is past the last row, e.g. index 5 with 5 items
            ' gives Count - 1 = 4 < 5, so Items.Item is never read out of range.
            Me.mniDeleteList.Enabled = False
            Exit Sub
        ElseIf tvwHistory.SelectedNode.ImageIndex = enumTreeIndex.Message Then
            Me.mniDeleteList.Enabled = False
            Exit Sub
        ElseIf lvwHistory.Items.Item(m_lastSelectedIndex).ImageIndex = enumTreeIndex.Message Then
            Me.mniDeleteList.Enabled = False
            Exit Sub
        End If

        ' Top-level nodes have no parent and always allow delete, while child nodes are blocked
        ' under a Message parent.
        Dim l_treeNode As TreeNode = tvwHistory.SelectedNode.Parent

        If l_treeNode Is Nothing Then
            Me.mniDeleteList.Enabled = True
        Else
            If l_treeNode.ImageIndex = enumTreeIndex.Message Then
                Me.mniDeleteList.Enabled = False
            Else
                Me.mniDeleteList.Enabled = True
            End If
        End If
    End Sub

    Private Sub mniDeleteList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mniDeleteList.Click
        ' A nonzero result returns before the Try, so the Finally that turns polling back on does
        ' not run on this path.
        If g_MainForm.PollingEnable(False) <> 0 Then
            Exit Sub
        End If

        Try
            '------ Check Header of List
            If tvwHistory.SelectedNode Is Nothing Or lvwHistory.Items.Count - 1 < m_lastSelectedIndex Then
                Exit Sub
            ElseIf tvwHistory.SelectedNode.ImageIndex = enumTreeIndex.Message Then
                Exit Sub
            ElseIf lvwHistory.Items.Item(m_lastSelectedIndex).ImageIndex = enumTreeIndex.Message Then
                Exit Sub
            End If

            ' The selection checks are repeated without the status and download checks, so the
            ' selection is validated again at delete time.
            Dim l_treeNode As TreeNode = tvwHistory.SelectedNode.Parent
            If l_treeNode IsNot Nothing Then
                If l_treeNode.ImageIndex = enumTreeIndex.Message Then Exit Sub
            End If

            Try
                Dim l_Password As New frmPassword

                Dim l_Result As DialogResult = l_Password.ShowDialog()
                ' Cancel aborts. The dialog is disposed on both the cancel and the continue paths.
                If l_Result = Windows.Forms.DialogResult.Cancel Then
                    l_Password.Dispose()
                    Exit Sub
                End If
                Dim ReloadHistory As Boolean
                If l_Result = Windows.Forms.DialogResult.Yes Then
                    ReloadHistory = True
                Else
                    ReloadHistory = False
                End If

                l_Password.Dispose()

                Dim l_Message As String = g_ClsAppMessage.GetMessage("Message014")
                ' Exiting here still passes through the outer Finally, so polling is turned back
                ' on.
                If MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                    Exit Sub
                End If

                deleteHistoryList()
            Catch ex As Exception
                ' Failures are logged with their stack trace and shown to the user as a generic
                ' error message.
                g_AppLog.WriteLine(RELEASE, ex.Message & vbCrLf & ex.StackTrace)

                Dim l_Message As String = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            g_MainForm.PollingEnable(True)
        End Try
    End Sub

#End Region

End Class
