' Builds a separated text log from the trend form's header fields and two list views, and prints
' either that text as paginated table pages or the graph with a title and report header.
' MakeLogStream writes the text into a memory stream and rewinds the stream to its start.
' pdcList_Print reads lines from the shared reader m_SRforPrint and prints one page per call. It
' uses m_CountPage to detect the first page, where it counts total pages, rewinds the reader and
' caches the title and the column header line for later pages. pdcGraph_Print draws the graph
' sized to the printable area, then draws the title and report header from the same reader.
#Region " Imports "


#End Region

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region " Variable Declarations "

    ' Variables

#End Region

#Region " Private Functions "

#Region " Make Stream "

    ' Make Stream
    ' First, set the ListView's items and their subitems into the MemoryStream,
    ' then from the MemoryStream into the StreamWriter
    ' Lastly, returns the filled MemoryStream
    Private Function MakeLogStream(ByVal sep As String) As IO.MemoryStream

        ' Create the memory stream
        Dim mstMemory As New IO.MemoryStream()

        ' Set the stream writer.
        Dim swWriter As New IO.StreamWriter(mstMemory)

        ' Loop variables.
        Dim idxItem, idxSubItem As Integer

        ' Write the column headers' text.
        Dim header As System.Windows.Forms.ColumnHeader

        ' Write the ListViewItems' text.
        Dim item As System.Windows.Forms.ListViewItem

        ' fieldSep is empty before the first field of each line and becomes sep after it, so
        ' separators go only between fields and no line gets a leading or trailing separator.
        Dim fieldSep As String
        Dim strType As String
        ' The first line is the model text followed by the log-type label: NORMAL selects
        ' String131, and any other type selects String132.
        If m_LogType = EnumLogType.NORMAL Then
            strType = g_ClsAppMessage.GetMessage("String131")
        Else
            strType = g_ClsAppMessage.GetMessage("String132")
        End If
        swWriter.Write(m_LogModel & " " & strType)
        swWriter.Write(ControlChars.NewLine)

        ' The second line joins two message strings with sep. Each following block writes one
        ' header label and its value, joined by sep, one pair per line.
        swWriter.Write(g_ClsAppMessage.GetMessage("String141"))
        swWriter.Write(sep)
        swWriter.Write(g_ClsAppMessage.GetMessage("String142"))
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblDateTime.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtDateTime.Text)
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblSerialNo.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtSerialNo.Text)
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblStationID.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtStationID.Text)
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblUserID.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtUserID.Text)
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblSampleCount.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtSampleCount.Text)
        swWriter.Write(ControlChars.NewLine)

        swWriter.Write(lhdHeader.lblSampleInterval.Text)
        swWriter.Write(sep)
        swWriter.Write(lhdHeader.txtSampleInterval.Text)
        swWriter.Write(ControlChars.NewLine)


        ' The sensor table is one line of column header texts, then one line per item.
        fieldSep = ""
        For Each header In lhdHeader.lvwSensor.Columns
            swWriter.Write(fieldSep)
            swWriter.Write(header.Text)
            fieldSep = sep
        Next
        swWriter.Write(ControlChars.NewLine)

        For Each item In lhdHeader.lvwSensor.Items

            ' No separator before the first subitem.
            fieldSep = ""

            ' Loop over the SubItems.
            For idxItem = 0 To lhdHeader.lvwSensor.Columns.Count - 1

                ' Add the subitem to the file.
                swWriter.Write(fieldSep)
                ' One subitem is read per column, so each item needs at least as many subitems as
                ' the list has columns, or the SubItems indexer throws.
                swWriter.Write(item.SubItems.Item(idxItem).Text)

                ' Put a separator between the subitems.
                fieldSep = sep

            Next

            ' End the line, to go to the next item.
            swWriter.Write(ControlChars.NewLine)

        Next
        ' An empty line separates the sensor table from the log table.
        swWriter.Write(ControlChars.NewLine)

        ' The log table uses the same header-then-rows layout, taken from lvwLogList.
        fieldSep = ""
        For Each header In lvwLogList.Columns
            swWriter.Write(fieldSep)
            swWriter.Write(header.Text)
            fieldSep = sep
        Next
        swWriter.Write(ControlChars.NewLine)

        For Each item In lvwLogList.Items

            ' No separator before the first subitem.
            fieldSep = ""

            ' Loop over the SubItems.
            For idxSubItem = 0 To lvwLogList.Columns.Count - 1

                ' Add the subitem to the file.
                swWriter.Write(fieldSep)
                swWriter.Write(item.SubItems.Item(idxSubItem).Text)

                ' Put a separator between the subitems.
                fieldSep = sep

            Next

            ' End the line, to go to the next item.
            swWriter.Write(ControlChars.NewLine)

        Next


        ' Write the data to the stream.
        swWriter.Flush()

        ' Reset the stream to the beginning.
        mstMemory.Seek(0, IO.SeekOrigin.Begin)

        ' Return the MemoryStream for further manipulation.
        Return mstMemory

    End Function

#End Region


#End Region

#Region " Private Methods "

#Region " Etc "

    ''' <summary>
    ''' Prints one page of the log table per call. It fills m_TotalPage, m_HeaderTitle and
    ''' m_LogColName on the first page and reuses them on later pages; the read position in
    ''' m_SRforPrint carries over between calls.
    ''' </summary>
    Private Sub pdcList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim boldTitle As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim bold11 As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim n8 As New Font(SystemInformation.MenuFont.Name, 8)
            Dim myBrush As New SolidBrush(Color.Black)
            Dim myPen As New Pen(Color.Black, 1)
            Dim myPenB As New Pen(Color.Black, 2)
            Dim sep As String = ControlChars.Tab
            Dim sf1 As New StringFormat
            sf1.Alignment = StringAlignment.Near
            Dim sf2 As New StringFormat
            sf2.Alignment = StringAlignment.Far

            Dim strHeader As String
            Dim printFont2 As System.Drawing.Font = n8
            Dim lineHeight As Integer
            ' Row height is the 8-point font height plus 2, as an integer. Each row position below
            ' is MarginBounds.Top plus the row index times this height.
            lineHeight = CType(printFont2.GetHeight(e.Graphics) + 2, Integer)
            Dim linesPerPage As Integer
            ' The division yields a Double, and CType rounds it to the nearest integer: a 900-unit
            ' margin height with 14-unit rows gives 64.29, so 64 rows per page.
            linesPerPage = CType(e.MarginBounds.Height / lineHeight, Integer)
            Dim i As Integer
            Dim j As Integer
            Dim yPos As Integer
            i = 0

            ' First-page pass: the whole stream is read once to count data lines and the rows
            ' taken by page headings, then the reader is rewound.
            If m_CountPage = 1 Then
                Dim lineCount As Integer
                Dim pageSeparator As Integer
                Dim strData As String
                strData = m_SRforPrint.ReadLine()
                m_TotalPage = 1
                lineCount = 0
                pageSeparator = 0

                pageSeparator += 3

                pageSeparator += 3 ' Title

                pageSeparator -= 1
                ' j is the row on the page being simulated; it starts after the 5 reserved heading
                ' rows held in pageSeparator.
                j = pageSeparator

                Do
                    strData = m_SRforPrint.ReadLine()
                    If strData Is Nothing Then Exit Do
                    lineCount += 1
                    j += 1

                    ' When the simulated page is full and more text remains, 4 more reserved rows
                    ' are counted for the next page's headings, and j restarts at 5.
                    If (j > linesPerPage - 1) And (m_SRforPrint.Peek > -1) Then
                        pageSeparator += 3
                        pageSeparator += 1
                        j = 5

                        m_TotalPage = m_TotalPage + 1

                    End If

                Loop
                ' Int rounds toward negative infinity, so negating before and after rounds up. For
                ' example, 100 data lines plus 9 reserved rows on 50-row pages gives 109/50 =
                ' 2.18, hence 3 pages. This value replaces the count kept in the loop.
                m_TotalPage = -Int(-((lineCount + pageSeparator) / linesPerPage))

                ' Rewinds so the first line can be read again as the title for every page. The
                ' print time is formatted once with the general "G" pattern, so all pages show the
                ' same time.
                m_SRforPrint.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                m_HeaderTitle = m_SRforPrint.ReadLine()
                m_HeaderDateTime = Format(Now, "G")

            End If

            ' Row 0 holds the title on the left and the print time right-aligned at the right
            ' margin; row 1 holds "page / total".
            yPos = e.MarginBounds.Top + (i * lineHeight)
            e.Graphics.DrawString(m_HeaderTitle, boldTitle, myBrush, e.MarginBounds.Left, yPos, sf1)
            e.Graphics.DrawString(m_HeaderDateTime, bold11, myBrush, e.MarginBounds.Right, yPos, sf2)

            i += 1

            yPos = e.MarginBounds.Top + (i * lineHeight)
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, bold11, myBrush, e.MarginBounds.Right, yPos, sf2)

            ' One row is left blank, so the following content starts at row 3.
            i = i + 2

            ' DrawReportHeader is called only on the first page.
            If m_CountPage = 1 Then
                DrawReportHeader(i, e, sep)
            End If

            ' Print Header
            If m_CountPage = 1 Then
                ' The column header line is read once and kept in m_LogColName, so every page
                ' repeats it.
                m_LogColName = m_SRforPrint.ReadLine()
            End If


            strHeader = m_LogColName
            yPos = e.MarginBounds.Top + (i * lineHeight)
            Dim cellText As String

            ' The first field is right-aligned to end 40 units from the left margin, and the
            ' second is left-aligned from 60. InStr returns 0 when no tab is left, which makes
            ' Left's length -1 and throws, so each line needs at least two tabs; the exception
            ' goes to the Catch below.
            cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
            strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)
            e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 40, yPos, sf2)

            cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
            strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)
            e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 60, yPos, sf1)


            ' Remaining fields are right-aligned at Left + 240 + 90 * j, so the third field ends
            ' at 330 and the fourth at 420. A line ending in a tab leaves an empty remainder that
            ' stops the loop, so no empty last cell is drawn.
            j = 1
            Do
                If InStr(strHeader, sep) > 0 Then
                    cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
                    strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)

                ElseIf strHeader = "" Then
                    Exit Do
                Else
                    cellText = strHeader
                    strHeader = ""
                End If

                e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 240 + (90 * j), yPos, sf2)

                j += 1
            Loop
            ' The rule under the header is drawn one font height below the header text, not a full
            ' row height.
            i += 1
            yPos = CInt(yPos + printFont2.GetHeight(e.Graphics))
            e.Graphics.DrawLine(myPen, e.MarginBounds.Left, yPos, e.MarginBounds.Right, yPos)
            ' Data rows fill the page until i reaches linesPerPage or ReadLine returns Nothing.
            ' Each row is split with the same field rules as the header.
            Do While (i < linesPerPage)
                strHeader = m_SRforPrint.ReadLine()

                If strHeader Is Nothing Then
                    Exit Do
                End If
                yPos = e.MarginBounds.Top + (i * lineHeight)
                cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
                strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)
                e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 40, yPos, sf2)

                cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
                strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)
                e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 60, yPos, sf1)

                j = 1
                Do
                    If InStr(strHeader, sep) > 0 Then
                        cellText = Microsoft.VisualBasic.Left(strHeader, InStr(strHeader, sep) - 1)
                        strHeader = Mid(strHeader, InStr(strHeader, sep) + 1)

                    ElseIf strHeader = "" Then
                        Exit Do
                    Else
                        cellText = strHeader
                        strHeader = ""
                    End If

                    e.Graphics.DrawString(cellText, n8, myBrush, e.MarginBounds.Left + 240 + (90 * j), yPos, sf2)

                    j += 1
                Loop
                i += 1

            Loop

            m_CountPage = m_CountPage + 1
            ' Another page follows only when the last ReadLine returned a line and Peek finds more
            ' characters. After a split, strHeader is "" rather than Nothing, so a full page still
            ' passes the first test.
            If (strHeader IsNot Nothing) And (m_SRforPrint.Peek > -1) Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The drawing objects are created per page and disposed here.
            boldTitle.Dispose()
            bold11.Dispose()
            n8.Dispose()
            myBrush.Dispose()
            myPen.Dispose()
            myPenB.Dispose()
            sf1.Dispose()
            sf2.Dispose()

        Catch ex As Exception
            ' The error is logged with its message and stack trace in RELEASE mode and shown to
            ' the user as Message000, with the product name as caption.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)

            Dim strMSG As String
            strMSG = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(strMSG, _
                                          Application.ProductName, MessageBoxButtons.OK, _
                                          MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Prints the graph as one page: HasMorePages is never set here, so it keeps its default of
    ''' False.
    ''' </summary>
    Private Sub pdcGraph_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' The graph's top margin is saved before anything can throw, so both the normal path and
        ' the Catch can restore it.
        Dim marginT As Integer = m_Graph.MarginTop
        Try
            m_Graph.Graphics = e.Graphics

            ' sender is late-bound and read as the print document. The graph size is the paper
            ' size minus the default page margins, both in the page settings' hundredths of an
            ' inch.
            m_Graph.Height = (sender.DefaultPageSettings.PaperSize.Height - (sender.DefaultPageSettings.Margins.Top + sender.DefaultPageSettings.Margins.Bottom))
            m_Graph.Width = (sender.DefaultPageSettings.PaperSize.Width - (sender.DefaultPageSettings.Margins.Left + sender.DefaultPageSettings.Margins.Right))

            ' Raised to 500 for the printed page and restored at the end, or in the Catch, so
            ' the on-screen graph keeps its own top margin.
            m_Graph.MarginTop = 500

            Dim sep As String = ControlChars.Tab

            ' ResetTransform runs after DrawGraph, so the title and header are drawn in page
            ' coordinates whatever transform the graph drawing left.
            DrawGraph(True)
            e.Graphics.ResetTransform()

            'Title For Print
            Dim boldTitle As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim bold11 As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim n11 As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
            Dim myBrush As New SolidBrush(Color.Black)
            Dim sf1 As StringFormat = New StringFormat
            sf1.Alignment = StringAlignment.Near
            Dim sf2 As StringFormat = New StringFormat
            sf2.Alignment = StringAlignment.Far

            Dim printFont2 As System.Drawing.Font = n11
            Dim lineHeight As Integer
            lineHeight = CType(printFont2.GetHeight(e.Graphics) + 2, Integer)
            Dim i As Integer
            Dim yPos As Integer
            i = 0

            ' The title is the next line read from m_SRforPrint, and the print time is taken now
            ' in the general "G" format.
            m_HeaderTitle = m_SRforPrint.ReadLine()
            m_HeaderDateTime = Format(Now, "G")

            yPos = e.MarginBounds.Top + (i * lineHeight)
            e.Graphics.DrawString(m_HeaderTitle, boldTitle, myBrush, e.MarginBounds.Left, yPos, sf1)
            e.Graphics.DrawString(m_HeaderDateTime, bold11, myBrush, e.MarginBounds.Right, yPos, sf2)

            ' The report header starts at row 4, leaving rows 1 to 3 blank below the title; rows
            ' here are the 11-point font height plus 2.
            i += 4

            'Info Header
            DrawReportHeader(i, e, sep)

            boldTitle.Dispose()
            bold11.Dispose()
            n11.Dispose()
            myBrush.Dispose()
            sf1.Dispose()
            sf2.Dispose()

            m_Graph.MarginTop = marginT

        Catch ex As Exception
            m_Graph.MarginTop = marginT
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)

            Dim strMSG As String
            strMSG = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(strMSG, _
                                          Application.ProductName, MessageBoxButtons.OK, _
                                          MessageBoxIcon.Error)

        End Try

    End Sub

#End Region


#End Region

End Class
