' Shows a device's history log as a tree (tvwHistory) and a list (lvwHistory), sets up the filter
' checkboxes and selection for where the form was opened from, and exports the listed rows.
' Printing, CSV saving and the clipboard all get their text from MakeHistoryStream, which puts a
' path built from the selected tree node in front of the list contents. For printing,
' btnPrint_Click fills m_PrintAttr with one width and alignment per column, stores a reader in
' m_SRforPrint and sets m_CountPage to 1. pdcHistory_Print then runs once per page and reads that
' reader in order. The first page counts the rows and rewinds before drawing. Closing a form
' opened from MAIN saves its current values.
Imports System.IO
Imports System.Drawing.Printing
Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Public Sub SelectDevice(ByVal sno As String, ByVal refresh As Boolean)
        Dim tn As TreeNode

        ' The serial-number filter is forced on before the tree is rebuilt. These checkbox changes
        ' happen while m_DoNotExec is still False.
        chkSerialNo.Checked = True
        chkStationID.Checked = False
        chkUserID.Checked = False

        If refresh = True Then
            m_DoNotExec = True
            RefreshHistoryTree()
            m_DoNotExec = False
        End If

        ' Only top-level nodes are searched, and text must match exactly. Every matching node is
        ' expanded, and the last match stays selected.
        For Each tn In tvwHistory.Nodes
            If tn.Text = sno Then
                tvwHistory.SelectedNode = tn
                tn.Expand()
            End If
        Next

    End Sub

    Public Sub initialView()
        m_DoNotExec = True

        ' MAIN restores the saved checkbox states. DEVICE turns on only the serial filter, so it
        ' always takes the Else branch below. RESULT clears all three, so it always takes the
        ' grpBase branch.
        If m_whereFrom = enumWhereFrom.MAIN Then
            chkSerialNo.Checked = g_Setting.frmLog_chkSerialNo
            chkStationID.Checked = g_Setting.frmLog_chkStationID
            chkUserID.Checked = g_Setting.frmLog_chkUserID
        ElseIf m_whereFrom = enumWhereFrom.DEVICE Then
            chkSerialNo.Checked = True
            chkStationID.Checked = False
            chkUserID.Checked = False
        ElseIf m_whereFrom = enumWhereFrom.RESULT Then
            chkSerialNo.Checked = False
            chkStationID.Checked = False
            chkUserID.Checked = False
        End If

        If chkSerialNo.Checked = False And chkStationID.Checked = False And chkUserID.Checked = False Then
            grpBase.Visible = True

            ' rdbDate is the default. Only MAIN may replace it with the saved rdbType state.
            rdbDate.Checked = True
            If m_whereFrom = enumWhereFrom.MAIN Then
                rdbType.Checked = g_Setting.frmLog_rdbType
            End If
        Else
            grpBase.Visible = False
            rdbType.Checked = True
        End If

        RefreshHistoryTree()

        m_DoNotExec = False
    End Sub

    Public Sub SelectCalTestLog(ByVal serialNo As String, ByVal nodeName As String, ByVal dt As Date)
        Dim tn, tn2 As TreeNode
        Dim itm As ListViewItem
        Dim yyyyMM As String

        ' The "/" in the pattern is the culture's date separator, so month nodes must be labelled
        ' with the same format for the match below to work.
        yyyyMM = Format(dt, "yyyy/MM")

        chkSerialNo.Checked = False
        chkStationID.Checked = False
        chkUserID.Checked = False

        rdbType.Checked = True

        ' If the named node has no child for that month, the top-level node stays selected.
        For Each tn In tvwHistory.Nodes
            If tn.Text = nodeName Then
                tvwHistory.SelectedNode = tn
                For Each tn2 In tn.Nodes
                    If tn2.Text = yyyyMM Then
                        tvwHistory.SelectedNode = tn2
                        Exit For
                    End If
                Next
                Exit For
            End If
        Next

        With lvwHistory
            .BeginUpdate()
            .ListViewItemSorter = m_Comp.Sorter(5, Comparer.SortOrder.Descending, Comparer.SortType.ByDateTime)
            .Sort()
            .EndUpdate()
        End With

        ' And does not short-circuit, so CDate runs on column 5 of every row. It parses with the
        ' current culture and raises an error on text that is not a date. Every row with an equal
        ' serial and time is added to the selection without clearing earlier selections.
        For Each itm In lvwHistory.Items
            If itm.SubItems(1).Text = serialNo And CDate(itm.SubItems(5).Text) = dt Then
                itm.Selected = True
            End If
        Next

    End Sub

    Private Sub lvwHistory_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
        Handles lvwHistory.ColumnClick
        Dim tmpType As Comparer.SortType
        Dim msg As String

        Try
            ' When the first header holds the String141 message text, the list has no real
            ' columns, so clicking does not sort.
            If sender.Columns(0).Text = g_ClsAppMessage.GetMessage("String141") Then
                Exit Sub
            End If

            sender.BeginUpdate()

            ' Column 0 sorts as a number only when the list has several columns. Column 5 holds
            ' date-times, and every other column sorts as text.
            If lvwHistory.Columns.Count > 1 AndAlso e.Column = 0 Then
                tmpType = Comparer.SortType.ByDecimal
            ElseIf e.Column = 5 Then
                tmpType = Comparer.SortType.ByDateTime
            Else
                tmpType = Comparer.SortType.ByString
            End If

            ' The direction is the reverse of what the current sorter reports for this column, so
            ' repeated clicks alternate. This needs a sorter exposing colAsc to be set already;
            ' otherwise the late-bound call fails and the Catch shows the error.
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not sender.ListViewItemSorter.colAsc(e.Column), tmpType)
            sender.Sort()

            sender.EndUpdate()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnClose.Click

        ' This pairs with initialView, which reads the g_Setting.frmLog_* values only in the MAIN
        ' case.
        If m_whereFrom = enumWhereFrom.MAIN Then
            WriteCurrentValue()
        End If

        Close()
    End Sub

    Private Sub frmLog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Closed
        ' The form detaches from its owner and disposes itself, then the main form's device list
        ' is refreshed.
        Owner.RemoveOwnedForm(Me)
        Me.Dispose()
        g_MainForm.RefreshDeviceList()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim msg As String
        Dim fntRatio As Single
        Dim i As Int16
        Dim strm As MemoryStream
        Dim pd As PrintDocument
        Dim strPrinterName As String
        Dim stfC, stfRight, stfLeft As StringFormat

        Try
            msg = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            ' An empty name leaves PrinterSettings on the system default printer, because
            ' PrinterName is assigned only when it is non-empty.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                strPrinterName = g_Setting.Printer
            Else
                strPrinterName = ""
            End If

            stfLeft = New StringFormat
            stfLeft.Alignment = StringAlignment.Near
            stfRight = New StringFormat
            stfRight.Alignment = StringAlignment.Far
            stfC = New StringFormat
            stfC.Alignment = StringAlignment.Center

            'Me.Font.Size と　m_fntNormals は同じものが入っているはずなのに、なぜか異なっている場合がある。
            '異なった状態でのプリントアウト結果は欄幅（桁位置）が印字されている文字列とずれる
            'ため、以下のようにコーディングする
            fntRatio = m_fntNormalSize / Me.Font.Size

            ' There is one entry per list column. pdcHistory_Print uses m_PrintAttr(i - 1) for the
            ' i-th tab-separated field, so fields map onto columns in order.
            ReDim m_PrintAttr(lvwHistory.Columns.Count - 1)
            For i = 0 To lvwHistory.Columns.Count - 1
                m_PrintAttr(i).Width = lvwHistory.Columns(i).Width * fntRatio
                ' stfLeft holds Near and is used for left-aligned columns, while stfRight holds Far and
                ' is used for right-aligned columns.
                Select Case lvwHistory.Columns(i).TextAlign
                    Case HorizontalAlignment.Center
                        m_PrintAttr(i).StrFormat = stfC
                    Case HorizontalAlignment.Left
                        m_PrintAttr(i).StrFormat = stfLeft
                    Case HorizontalAlignment.Right
                        m_PrintAttr(i).StrFormat = stfRight
                End Select
            Next

            ' The separator must be a tab, because pdcHistory_Print splits each line on vbTab.
            strm = MakeHistoryStream(vbTab)

            m_SRforPrint = New StreamReader(strm)

            pd = New PrintDocument()
            If strPrinterName <> "" Then
                pd.PrinterSettings.PrinterName = strPrinterName
            End If
            ' The margins are in hundredths of an inch, the PrintDocument page unit.
            pd.DefaultPageSettings.Margins.Left = 10
            pd.DefaultPageSettings.Margins.Right = 40
            pd.DefaultPageSettings.Margins.Top = 40
            pd.DefaultPageSettings.Margins.Bottom = 80
            pd.DefaultPageSettings.Landscape = False
            ' Page count 1 makes the first PrintPage call do the one-time setup: counting pages,
            ' reading the title and column names, and stamping the time.
            m_CountPage = 1
            pd.DocumentName = Application.ProductName
            AddHandler pd.PrintPage, AddressOf pdcHistory_Print

            Try
                pd.Print()
            Catch ex2 As System.ComponentModel.Win32Exception
                ' A Win32Exception from Print goes only to debug output, while any other error
                ' reaches the outer message box.
                Debug.WriteLine(ex2.ErrorCode)
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim msg As String


        Try
            Dim sfd As New SaveFileDialog()
            Dim strHist As String, sw As StreamWriter
            Dim strm As MemoryStream
            Dim sr As StreamReader
            Dim fs As FileStream

            sfd.FileName = "Sample.csv"
            sfd.OverwritePrompt = True
            sfd.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
            If sfd.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            ' The separator comes from separater() here, unlike the tab used for print and
            ' clipboard.
            strm = MakeHistoryStream(separater())
            sr = New StreamReader(strm)
            strHist = sr.ReadToEnd()
            sr.Close()

            ' FileMode.Create truncates an existing file; OverwritePrompt has already asked the
            ' user. Encoding.Default writes in the system's default code page.
            fs = New FileStream(sfd.FileName, FileMode.Create)
            sw = New StreamWriter(fs, System.Text.Encoding.Default)
            sw.Write(strHist)
            sw.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClipBoard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim msg As String

        Try
            Dim strm As MemoryStream
            Dim sr As StreamReader
            Dim sHist As String

            strm = MakeHistoryStream(vbTab)
            sr = New StreamReader(strm)
            sHist = sr.ReadToEnd()
            sr.Close()

            ' Passing True keeps the text on the clipboard after the application exits.
            Clipboard.SetDataObject(sHist, True)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Walks from the selected node to the root, putting each ancestor's text in front with three
    ''' spaces between. Child "B" under root "A" yields "A   B". With no selection the path is
    ''' empty.
    ''' </summary>
    Private Function MakeHistoryStream(ByVal sep As String) As MemoryStream
        Dim historyTreeNode As TreeNode
        Dim indent As String
        Dim sHistoryPath As String

        sHistoryPath = ""
        historyTreeNode = tvwHistory.SelectedNode
        indent = ""
        Do
            If historyTreeNode Is Nothing Then
                Exit Do
            End If
            sHistoryPath = historyTreeNode.Text & indent & sHistoryPath
            historyTreeNode = historyTreeNode.Parent
            indent = "   "
        Loop

        ' pdcHistory_Print reads this stream's first line as the page title and its second line as
        ' the column names.
        Return g_ClsOther.ListView2Stream(lvwHistory, sHistoryPath, sep)
    End Function

    Private Sub pdcHistory_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim fntHeaderTitle, fntHeaderDate, fntBody As Font
        Dim BR As SolidBrush
        Dim i, j As Integer
        Dim lineHeightBody As Integer
        Dim linesPerPage As Integer
        Dim maxLines As Integer
        Dim BorderPen, LinePen As Pen
        Dim s, tabSep, bodyLine, wCol As String
        Dim stf, stf2 As StringFormat
        Dim columnText, columnLeft, tw As String
        Dim lineNo, posLeft, posTop As Integer
        Dim marginOfColumn As Int16
        Dim msg As String

        Try
            fntHeaderTitle = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            fntHeaderDate = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            fntBody = New Font(Me.Font.Name, m_fntNormalSize, FontStyle.Regular)

            BR = New SolidBrush(Color.Black)

            BorderPen = New Pen(Color.Black, 1)
            LinePen = New Pen(Color.Black, 2)

            tabSep = vbTab

            stf = New StringFormat()
            stf.Alignment = StringAlignment.Near
            stf2 = New StringFormat()
            stf2.Alignment = StringAlignment.Far

            ' The body line height is the font height plus 2, rounded to Integer. linesPerPage is
            ' the margin height divided by that value and rounded.
            lineHeightBody = fntBody.GetHeight(e.Graphics) + 2

            linesPerPage = e.MarginBounds.Height / lineHeightBody

            lineNo = 0

            ' Half the font height is added after each column's width as padding between columns.
            marginOfColumn = CShort(fntBody.Height / 2)

            s = ""

            If m_CountPage = 1 Then
                '最初の１行は無視
                bodyLine = m_SRforPrint.ReadLine()
                ' The two skipped lines are the title and the column names, so the count j below
                ' covers only data rows.
                bodyLine = m_SRforPrint.ReadLine()

                '何枚プリントするのかを計算する
                m_TotalPage = 1
                j = 0

                'headerに必要な行数
                Dim reservingLines As Integer = 0

                ' Each page reserves 3 lines for the title, the page number and a gap, plus 1 for
                ' the column header.
                reservingLines += 3

                ' Space and Header
                reservingLines += 1

                i = reservingLines
                Do
                    bodyLine = m_SRforPrint.ReadLine()
                    If bodyLine Is Nothing Then
                        Exit Do
                    End If
                    j = j + 1
                    i = i + 1
                    ' When a page fills and rows remain, 4 more lines are reserved for the next
                    ' header, and counting restarts at 5, past the header.
                    If i > linesPerPage - 1 And m_SRforPrint.Peek() > -1 Then
                        reservingLines += 3
                        reservingLines += 1    ' Space and Header
                        i = 5 ' header以降
                        m_TotalPage = m_TotalPage + 1
                    End If
                Loop
                ' -Int(-x) rounds up. Example: 100 rows and 50 lines per page reserve 12 lines,
                ' giving ceiling(112/50) = 3 pages. That matches printing 46 + 46 + 8 rows.
                m_TotalPage = CInt(-Int(-(j + reservingLines) / linesPerPage)) '小数点以下を切り上げる

                ' The stream is rewound so it can be read again from the title line.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)
                m_HeaderTitle = m_SRforPrint.ReadLine()
                ' The time is fixed once, so every page shows the same print time.
                m_HeaderDateTime = Format(Now, "G")
            End If

            posTop = e.MarginBounds.Top + lineNo * lineHeightBody

            e.Graphics.DrawString(m_HeaderTitle, fntHeaderTitle, BR, e.MarginBounds.Left, posTop, stf)
            e.Graphics.DrawString(m_HeaderDateTime, fntHeaderDate, BR, e.MarginBounds.Right, posTop, stf2)

            lineNo = lineNo + 1

            posTop = e.MarginBounds.Top + lineNo * lineHeightBody
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, fntHeaderDate, BR, e.MarginBounds.Right, posTop, stf2)

            lineNo = lineNo + 2

            If m_CountPage = 1 Then
                ' The column names are read only once and kept in m_LogColName, so each page
                ' redraws the same header.
                m_LogColName = m_SRforPrint.ReadLine()
            End If

            bodyLine = m_LogColName

            posTop = e.MarginBounds.Top + lineNo * lineHeightBody
            i = 1
            posLeft = 0
            Do
                ' InStr is 1-based. For "a<tab>b" the field is "a" and the rest is "b", which the
                ' Else branch then takes whole. A trailing tab leaves "", which ends the loop
                ' without drawing an empty last field.
                If InStr(bodyLine, tabSep) > 0 Then
                    columnText = Strings.Left(bodyLine, InStr(bodyLine, tabSep) - 1)
                    bodyLine = Mid(bodyLine, InStr(bodyLine, tabSep) + 1)
                ElseIf bodyLine = "" Then
                    Exit Do
                Else
                    columnText = bodyLine
                    bodyLine = ""
                End If

                e.Graphics.DrawString(columnText, fntBody, BR, New RectangleF(e.MarginBounds.Left + posLeft, posTop, m_PrintAttr(i - 1).Width + marginOfColumn, fntBody.GetHeight(e.Graphics)), m_PrintAttr(i - 1).StrFormat)

                posLeft = CInt(posLeft + m_PrintAttr(i - 1).Width + marginOfColumn)
                i = i + 1
            Loop

            lineNo = lineNo + 1

            posTop = CInt(posTop + fntBody.GetHeight(e.Graphics))
            ' The rule under the column header spans the full margin width.
            e.Graphics.DrawLine(BorderPen, e.MarginBounds.Left, posTop, e.MarginBounds.Right, posTop)

            ' Rows are drawn until the page's line budget is used or the reader returns Nothing at
            ' the end of the stream.
            Do While lineNo < linesPerPage
                bodyLine = m_SRforPrint.ReadLine()
                If bodyLine Is Nothing Then
                    Exit Do
                End If

                posTop = e.MarginBounds.Top + lineNo * lineHeightBody
                i = 1
                posLeft = 0
                Do
                    If InStr(bodyLine, tabSep) > 0 Then
                        columnText = Strings.Left(bodyLine, InStr(bodyLine, tabSep) - 1)
                        bodyLine = Mid(bodyLine, InStr(bodyLine, tabSep) + 1)
                    ElseIf bodyLine = "" Then
                        Exit Do
                    Else
                        columnText = bodyLine
                        bodyLine = ""
                    End If

                    e.Graphics.DrawString(columnText, fntBody, BR, New RectangleF(e.MarginBounds.Left + posLeft, posTop, m_PrintAttr(i - 1).Width + marginOfColumn, fntBody.GetHeight(e.Graphics)), m_PrintAttr(i - 1).StrFormat)

                    posLeft = CInt(posLeft + m_PrintAttr(i - 1).Width + marginOfColumn)
                    i = i + 1
                Loop

                lineNo = lineNo + 1
            Loop

            m_CountPage = m_CountPage + 1

            ' bodyLine is Nothing only if the stream ran out on this page. Otherwise Peek tells
            ' whether any rows remain for another page.
            If Not (bodyLine Is Nothing) And m_SRforPrint.Peek() > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The locals start as Nothing, so only objects that were actually created are
            ' disposed.
            If fntHeaderTitle IsNot Nothing Then fntHeaderTitle.Dispose()
            If fntHeaderDate IsNot Nothing Then fntHeaderDate.Dispose()
            If fntBody IsNot Nothing Then fntBody.Dispose()
            If BR IsNot Nothing Then BR.Dispose()
            If BorderPen IsNot Nothing Then BorderPen.Dispose()
            If LinePen IsNot Nothing Then LinePen.Dispose()
            If stf IsNot Nothing Then stf.Dispose()
            If stf2 IsNot Nothing Then stf2.Dispose()
        End Try

    End Sub
End Class
