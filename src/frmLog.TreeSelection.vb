' Shows the log history tree selection in the list beside it, and rebuilds the tree when the
' filter check boxes or the grouping radio button change. tvwHistory_AfterSelect lists a node's
' children, or for a leaf node calls RefreshHistoryList, then enables the buttons according to the
' node's image index. The change handlers set m_DoNotExec while they call RefreshHistoryTree, so
' selection and radio events raised during that work return at once. When the form was opened from
' MAIN, the handlers store the new choice in g_Setting.
Option Explicit On 

Imports System
Imports DockingE2.General


Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Variables and Nested Types"

    '/*------------------------------------------------------------------------------------------*\
    '  Module Parameters
    '\*------------------------------------------------------------------------------------------*/

#End Region

    '*******************************************************************************
    '  Module Name: tvwHistory_AfterSelect
    '  Function   : Display log data into lvwHistory
    '  Parameters : 
    '  Returns    : 
    '*******************************************************************************
    Private Sub tvwHistory_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwHistory.AfterSelect
        ' m_DoNotExec is true while the change handlers below rebuild the tree, so selections
        ' raised during the rebuild do not fill the list.
        If m_DoNotExec Then
            Exit Sub
        End If

        Dim strMsg As String

        Try
            Dim ni As TreeNode
            Dim li As ListViewItem

            ' ListView.Clear removes columns as well as items, so each branch below must add its
            ' own column header again.
            lvwHistory.Clear()
            ClearHistoryDetail()

            If e.Node.GetNodeCount(False) > 0 Then
                lvwHistory.Clear()
                Dim Text As String = e.Node.FirstNode.Text
                ' Only the first child's text is tested. If it matches one of these messages, the
                ' children keep their tree order with no sorter and get the String141 header;
                ' otherwise they are sorted as strings under String071.
                If Text = g_ClsAppMessage.GetMessage("String061") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String062") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String063") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String064") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String065") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String066") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String069") OrElse _
                    Text = g_ClsAppMessage.GetMessage("String070") Then
                    lvwHistory.ListViewItemSorter = Nothing
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String141"), 200, HorizontalAlignment.Left)
                Else
                    m_Comp.ColType = Comparer.SortType.ByString
                    lvwHistory.ListViewItemSorter = m_Comp

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String071"), 200, HorizontalAlignment.Left)
                End If

                ' Each child becomes one list item with the child's text and image index.
                For Each ni In e.Node.Nodes
                    li = lvwHistory.Items.Add(ni.Text, ni.ImageIndex)
                Next

                ' A node with children has no single record, so the button panel is disabled. With
                ' 3 children, m_lastSelectedIndex becomes 3; CShort throws above 32767, which ends
                ' in the Catch block.
                pnlButton.Enabled = False
                m_lastSelectedIndex = CShort(lvwHistory.Items.Count)
            Else
                ' A leaf node: RefreshHistoryList fills the sorted list and the button panel is
                ' enabled.
                m_Comp.ColType = Comparer.SortType.ByString
                lvwHistory.ListViewItemSorter = m_Comp

                RefreshHistoryList()
                pnlButton.Enabled = True
            End If

            ' The report button is enabled for record kinds; a DAY node keeps it only when it is
            ' top level or its parent is an ORGANIZATION or STATION node.
            Select Case tvwHistory.SelectedNode.ImageIndex
                Case Bitmaps.LOG.ORG_INITIAL, Bitmaps.LOG.INITIAL, Bitmaps.LOG.CHECKED, Bitmaps.LOG.EXECUTE
                    btnReport.Enabled = True

                Case Bitmaps.LOG.DAY
                    btnReport.Enabled = True
                    ' A top-level DAY node has no parent, so it is recorded here and the method
                    ' leaves before the parent's image index is read.
                    If tvwHistory.SelectedNode.Parent Is Nothing Then
                        m_lastSelectedTree = e.Node
                        Exit Sub
                    End If
                    Select Case tvwHistory.SelectedNode.Parent.ImageIndex
                        Case Bitmaps.LOG.ORGANIZATION
                            'nop

                        Case Bitmaps.LOG.STATION
                            'nop

                        Case Else
                            btnReport.Enabled = False

                    End Select

                Case Else
                    btnReport.Enabled = False

            End Select

            ' m_lastSelectedTree is kept only after a successful pass; on an exception it keeps
            ' the previous node.
            m_lastSelectedTree = e.Node

        Catch ex As Exception
            ' Any failure is logged with its stack trace, and the user sees only the generic
            ' Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    '*******************************************************************************
    '  Module Name: ClearHistoryDetail
    '  Function   : Clear all fields of the panel right side resided in tab2
    '  Parameters : 
    '  Returns    : 
    '*******************************************************************************
    Private Sub ClearHistoryDetail()
        ' Empties every header field so no data from the previous record stays on screen until a
        ' record is loaded again.
        lhdHeader.txtSerialNo.Clear()
        lhdHeader.txtStationID.Clear()
        lhdHeader.txtUserID.Clear()
        lhdHeader.txtDateTime.Clear()
        lhdHeader.txtSampleCount.Clear()
        lhdHeader.txtSampleInterval.Clear()
        ' Clear on this ListView also removes its columns.
        lhdHeader.lvwSensor.Clear()
        lhdHeader.txtOperator.Clear()
        ' Print and certificate stay disabled until a record is loaded again.
        lhdHeader.btnPrint.Enabled = False
        lhdHeader.btnCertificate.Enabled = False

        ' The eight menu captions are blanked along with the fields.
        MenuItem1.Text = ""
        MenuItem2.Text = ""
        MenuItem4.Text = ""
        MenuItem5.Text = ""
        MenuItem6.Text = ""
        MenuItem7.Text = ""
        MenuItem8.Text = ""
        MenuItem9.Text = ""
    End Sub

    '*******************************************************************************
    '  Module Name: chk_CheckedChanged
    '  Function   : Main routine to refresh the tree.
    '  Parameters : 
    '  Returns    : 
    '*******************************************************************************
    Private Sub chk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        chkSerialNo.CheckedChanged, _
        chkStationID.CheckedChanged, _
        chkUserID.CheckedChanged

        If m_DoNotExec Then Exit Sub

        Dim strMsg As String

        Try
            ' The flag is set first because setting rdbDate or rdbType below raises
            ' rdb_CheckedChanged, which then exits early, so the tree is rebuilt only once.
            m_DoNotExec = True

            tvwHistory.SelectedNode = Nothing
            lvwHistory.Clear()
            pnlButton.Enabled = False

            btnReport.Enabled = False

            'GroupBox Control
            If Not chkSerialNo.Checked And Not chkStationID.Checked And Not chkUserID.Checked Then
                grpBase.Visible = True
                rdbDate.Checked = True
            Else
                grpBase.Visible = False
                rdbType.Checked = True
            End If

            RefreshHistoryTree()

            'In case of "where from : MAIN", store setting data into database
            If m_whereFrom = enumWhereFrom.MAIN Then
                ' Only the box that raised the event is saved, so the other two stored settings
                ' stay unchanged.
                If sender Is chkSerialNo Then
                    g_Setting.frmLog_chkSerialNo = chkSerialNo.Checked
                ElseIf sender Is chkStationID Then
                    g_Setting.frmLog_chkStationID = chkStationID.Checked
                ElseIf sender Is chkUserID Then
                    g_Setting.frmLog_chkUserID = chkUserID.Checked
                End If
            End If

            ' The flag is also cleared in the Catch block, so one failure does not leave every
            ' later event ignored.
            m_DoNotExec = False

        Catch ex As Exception
            m_DoNotExec = False
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    '*******************************************************************************
    '  Module Name: rdb_CheckedChanged
    '  Function   : Main routine to refresh the tree.
    '  Parameters : 
    '  Returns    : 
    '*******************************************************************************
    Private Sub rdb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        rdbType.CheckedChanged

        ' Returns at once when chk_CheckedChanged changes rdbType itself.
        If m_DoNotExec Then Exit Sub

        Dim strMsg As String

        Try
            tvwHistory.SelectedNode = Nothing
            lvwHistory.Clear()
            pnlButton.Enabled = False

            btnReport.Enabled = False

            ' Here the flag covers only the rebuild, after the selection and list have been
            ' cleared.
            m_DoNotExec = True

            RefreshHistoryTree()

            m_DoNotExec = False

            'In case of "where from : MAIN", store setting data into database
            If m_whereFrom = enumWhereFrom.MAIN Then
                ' Only rdbType is handled, so choosing rdbDate also arrives here with
                ' rdbType.Checked False, and that value is what gets stored.
                g_Setting.frmLog_rdbType = rdbType.Checked
            End If

        Catch ex As Exception
            m_DoNotExec = False
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
