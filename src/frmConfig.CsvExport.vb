' Exports stored data for the devices selected in lvwDevice, either to an MDB file or to a set of
' CSV files, and also finishes an MDB import when m_import is set. btnExport_Click checks the
' selection and the target path, stores the path in m_fileName, shows an owned waiting form and
' arms tmrWait. tmrWait_Tick does the actual work in a later tick, choosing import or export from
' m_import, and always disposes the waiting form at the end. For CSV, ExportDataToCSV runs one
' query per table, filtered by the selected serial numbers, and DataReaderToCSV writes each result
' to its own file named after that table. CheckDuplicate is a separate lookup that finds an
' existing Log_Head row for a device, user, station and header type.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the SEQNO of a Log_Head row matching the serial number, user, station and
    ''' type-specific filter, or -1 when no row matches. SerialNo goes through g_ClsOther.ChkNulls
    ''' with length 20, and UserID and StationID go through ChkNullsQuotes with length 16, before
    ''' each is wrapped in single quotes.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As General.OleDbCon, _
        ByVal typ As HeaderTypeEnums, ByVal SerialNo As String, ByVal UserID As String, ByVal StationID As String, ByVal Dates As Date) As Long

        Dim oleReader As OleDb.OleDbDataReader
        Dim strSQL As String
        Dim seqNo As Long = 0
        strSQL = "Select SEQNO From Log_Head Where "
        strSQL = strSQL & " SerialNo='" & g_ClsOther.ChkNulls(SerialNo, 20) & "'"
        strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(UserID, 16) & "'"
        strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(StationID, 16) & "'"
        ' Some header types match on Types alone, while others also require the same Dates value.
        ' A type not listed here adds no Types or Dates condition at all, so any Log_Head row for
        ' that serial, user and station counts as a match.
        Select Case typ
            Case HeaderTypeEnums.ADJUST_LAMP_SC_CURVE_CD
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_SC_CURVE_CD) & ";"
            Case HeaderTypeEnums.ADJUST_LAMP_SC_SINGLE_CD, _
                HeaderTypeEnums.ADJUST_LAMP_SC_SINGLE_GAIN
                ' Dates is formatted with "G" and wrapped in # delimiters, which is the Access
                ' date-literal form. Single CD and single gain records are looked up together, so
                ' a record of either type with the same timestamp is reported as a duplicate.
                strSQL = strSQL & " And Dates=#" & Format(Dates, "G") & "#"
                strSQL = strSQL & " And (Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_SC_SINGLE_CD) & _
                    " OR Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_SC_SINGLE_GAIN) & ");"
            Case HeaderTypeEnums.ADJUST_LAMP_CC_FULL_CD
                strSQL = strSQL & " And Dates=#" & Format(Dates, "G") & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_CC_FULL_CD) & ";"

            Case HeaderTypeEnums.ADJUST_LAMP_CC_SINGLE_CD
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_CC_SINGLE_CD) & ";"
            Case HeaderTypeEnums.ADJUST_LAMP_SC_GAIN_ALL_SET
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.ADJUST_LAMP_SC_GAIN_ALL_SET) & ";"

            Case HeaderTypeEnums.SC_GC_SINGLE_RATIO
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.SC_GC_SINGLE_RATIO) & ";"
            Case HeaderTypeEnums.SC_GC_SINGLE_ABSOLUTE
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.SC_GC_SINGLE_ABSOLUTE) & ";"

            Case HeaderTypeEnums.OutPutCD
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.OutPutCD) & ";"
            Case HeaderTypeEnums.OutPutSC
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.OutPutSC) & ";"

            Case HeaderTypeEnums.OutPutCC
                strSQL = strSQL & " And Dates=#" & Format(Dates, "G") & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.OutPutCC) & ";"
            Case HeaderTypeEnums.LampOnTimeCheck
                strSQL = strSQL & " And Dates=#" & Format(Dates, "G") & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.LampOnTimeCheck) & ";"
            Case HeaderTypeEnums.AUTOZERO
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.AUTOZERO) & ";"

        End Select
        ' Only the first row is read. There is no ORDER BY, so when several rows match, the SEQNO
        ' returned depends on the order the database yields them.
        oleReader = logOleDB.SelectSql(strSQL)
        If (oleReader.Read) Then
            seqNo = CType(oleReader.GetValue(0), Long)
        Else
            seqNo = -1
        End If
        ' The reader is closed before returning on both the found and the not-found paths.
        oleReader.Close()
        Return seqNo

    End Function

    ''' <summary>
    ''' Only enables chkRemove and leaves it unchecked. After switching back from CSV, the user has
    ''' to tick it again.
    ''' </summary>
    Private Sub rboMDB_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rboMDB.CheckedChanged
        If eventSender.Checked = True Then
            chkRemove.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears and disables chkRemove, so removing devices after an export is only possible with MDB
    ''' output. tmrWait_Tick reads chkRemove only in its MDB branch.
    ''' </summary>
    Private Sub rboCSV_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rboCSV.CheckedChanged
        If eventSender.Checked = True Then
            chkRemove.Checked = False
            chkRemove.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs only the checks and the dialog, then hands the long-running export to tmrWait_Tick
    ''' through m_fileName, m_import and the waiting form.
    ''' </summary>
    Private Sub btnExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnExport.Click
        Dim msg As String
        Dim fileType As String
        Dim sf As SaveFileDialog
        Dim lvw As ListViewItem

        Try
            If lvwDevice.SelectedItems.Count = 0 Then
                msg = g_ClsAppMessage.GetMessage("Message044")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' When removal is requested, the export is refused if any selected serial number is
            ' currently returned by g_Cradles.DeviceBySerialNo. One such device blocks the whole
            ' export.
            If chkRemove.Checked = True Then

                For Each lvw In lvwDevice.SelectedItems
                    If g_Cradles.DeviceBySerialNo(lvw.Text) IsNot Nothing Then
                        msg = g_ClsAppMessage.GetMessage("Message053")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            End If

            ' If neither radio button is checked, fileType stays empty, no filter or overwrite
            ' setting is applied, and tmrWait_Tick later exports nothing but still shows the
            ' completion message.
            fileType = ""
            If rboMDB.Checked = True Then
                fileType = "MDB"
            ElseIf rboCSV.Checked = True Then
                fileType = "CSV"
            End If
            sf = New SaveFileDialog
            sf.FileName = ""
            Select Case fileType
                Case "MDB"
                    sf.OverwritePrompt = True
                    sf.Filter = "Data files (*.mdb)|*.mdb"
                Case "CSV"
                    ' No overwrite prompt for CSV, because the chosen name is only a base. The
                    ' files actually written carry table suffixes such as _IDS, and
                    ' DataReaderToCSV creates them with FileMode.Create, replacing any existing
                    ' file of that name.
                    sf.OverwritePrompt = False

                    sf.Filter = "CSV files (*.csv)|*.csv"

            End Select
            If sf.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            m_fileName = sf.FileName
            ' Refuses a target equal to g_Setting.DataLocation, which is the database every export
            ' reads from and which removal later compacts.
            If m_fileName = g_Setting.DataLocation Then
                msg = g_ClsAppMessage.GetMessage("Message099")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The waiting form is owned by this form so it stays on top of it. tmrWait_Tick
            ' removes, closes and disposes it.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            ' m_import must be False before the timer fires, so that the tick takes the export
            ' branch instead of the import branch.
            m_import = False
            tmrWait.Enabled = True
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the pending import or export once and reports the result. It relies on m_fmWaiting
    ''' having been created by whoever armed tmrWait, because the Finally block closes it
    ''' unconditionally.
    ''' </summary>
    Private Sub tmrWait_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrWait.Tick
        Dim msg As String
        Dim chk As Integer
        Dim separator As String
        Dim fileType As String
        Dim lvw As ListViewItem
        Dim serialNoList As String
        Try
            ' Disabling the timer first makes each arming produce exactly one run, even though the
            ' work below may take longer than the timer interval.
            tmrWait.Enabled = False
            If m_import = True Then
                ' ImportDataFromMDB returns 0 on success. Only -1 shows Message054 here; any other
                ' nonzero value exits without a message from this method.
                chk = ImportDataFromMDB(m_fileName)
                If chk <> 0 Then
                    If chk = -1 Then
                        msg = g_ClsAppMessage.GetMessage("Message054")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' Exit Sub inside Try still runs the Finally block, so the waiting form is
                    ' closed on this path as well.
                    Exit Sub
                End If
                RefreshDeviceListForExport()
                g_MainForm.RefreshDeviceList()
                msg = g_ClsAppMessage.GetMessage("Message046")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                serialNoList = ""
                separator = ""
                For Each lvw In lvwDevice.SelectedItems
                    ' Builds the SQL IN list with every serial quoted and embedded quotes doubled.
                    ' For example, selected items A1 and B'2 give 'A1','B''2'. separator starts
                    ' empty and becomes the comma separator after the first item.
                    serialNoList = serialNoList & separator & "'" & lvw.Text.Replace("'", "''") & "'"
                    separator = ","
                Next

                ' The output type is read again from the radio buttons rather than passed from
                ' btnExport_Click. It reflects their state at tick time.
                fileType = ""
                If rboMDB.Checked = True Then
                    fileType = "MDB"
                ElseIf rboCSV.Checked = True Then
                    fileType = "CSV"
                End If
                Select Case fileType
                    Case "MDB"
                        ' The export finishes before anything is removed, so the removed devices'
                        ' data is already in the output file. After removal, both device lists are
                        ' refreshed and the source database is compacted.
                        ExportDataToMDB(serialNoList, m_fileName)
                        If chkRemove.Checked = True Then
                            RemoveDevice(serialNoList)
                            RefreshDeviceListForExport()
                            g_MainForm.RefreshDeviceList()
                            g_ClsOther.CompactMDB(g_Setting.DataLocation, "")
                        End If
                    Case "CSV"
                        ExportDataToCSV(serialNoList, m_fileName)

                End Select
                ' The same completion message is shown for MDB and CSV. The import branch shows
                ' its own message above.
                msg = g_ClsAppMessage.GetMessage("Message047")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success, on early exit and after an error, so the waiting form never
            ' outlives the operation.
            Me.RemoveOwnedForm(Me.m_fmWaiting)
            m_fmWaiting.Close()
            m_fmWaiting.Dispose()
            m_fmWaiting = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes one CSV file per table for the given serial list, using a single connection for all
    ''' queries. serialNoStr must already be a quoted, comma-separated list, as built in
    ''' tmrWait_Tick. Each output name is GetMainFileName(fileName), then an underscore and the
    ''' table name, a dot, and GetFileExtension(fileName). If those helpers return C:\out\data and
    ''' csv, the IDS rows go to C:\out\data_IDS.csv.
    ''' </summary>
    Private Sub ExportDataToCSV(ByVal serialNoStr As String, ByVal fileName As String)
        Dim strFileName As String
        Dim oleRead As OleDb.OleDbDataReader
        Dim oleDB As General.OleDbCon = Nothing
        Dim strSQL As String


        Try
            oleDB = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            ' IDS is the only device table filtered directly by SERIALNO. The device tables that
            ' follow select their rows through the IDs found in IDS.
            strSQL = "SELECT * FROM IDS WHERE"
            strSQL = strSQL & " SERIALNO IN (" & serialNoStr & ")"
            strSQL = strSQL & " ORDER BY ID"
            ' Each reader is closed inside DataReaderToCSV before the next SelectSql call, so only
            ' one reader is open on the connection at a time.
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_IDS." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            ' Same pattern for every device table: rows whose ID belongs to one of the selected
            ' serials, ordered by ID.
            strSQL = "SELECT * FROM PORT WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_PORT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM SETUP WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_SETUP." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM FACTORY WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_FACTORY." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM OTHER WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_OTHER." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM OPT WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_OPT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM INTERNAL WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_INTERNAL." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM GASNAME WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_GASNAME." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM CAT_ALARM WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_CAT_ALARM." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM TABLE_DATA WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_TABLE_DATA." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)


            'New Version

            strSQL = "SELECT * FROM SETUP2012 WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_SETUP2012." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM FACTORY2012 WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_FACTORY2012." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM OTHER2012 WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"

            oleRead = oleDB.SelectSql(strSQL)
            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_OTHER2012." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)


            strSQL = "SELECT * FROM INTERNAL2012 WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_INTERNAL2012." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM TABLE_DATA2012 WHERE"
            strSQL = strSQL & " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY ID"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_TABLE_DATA2012." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            ' Log records are keyed differently from device tables. LOG_HEAD is filtered by
            ' SERIALNO and ordered by SEQNO, and its SEQNO values are what the event tables below
            ' reference.
            strSQL = "SELECT * FROM LOG_HEAD WHERE"
            strSQL = strSQL & " SERIALNO IN (" & serialNoStr & ")"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_LOG_HEAD." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)
            ' Event tables link to their log header through RELNO, which is matched against the
            ' LOG_HEAD SEQNO values of the selected serials.
            strSQL = "SELECT * FROM INTERVAL_EVENT WHERE"

            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_INTERVAL_EVENT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM CHISTORY WHERE"

            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_CHISTORY." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)


            strSQL = "SELECT * FROM BUMP WHERE"

            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_BUMP." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            ' CLATESTHIST, like CLATESTBUMPHIST below, carries SERIALNO itself, so it is filtered
            ' directly instead of through LOG_HEAD.
            strSQL = "SELECT * FROM CLATESTHIST WHERE"

            strSQL = strSQL & " SERIALNO IN (" & serialNoStr & ")"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_CLATESTHIST." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM ALARM_EVENT WHERE"

            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_ALARM_EVENT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM TROUBLE_EVENT WHERE"

            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_TROUBLE_EVENT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM POWER_EVENT WHERE"
            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_POWER_EVENT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM SNAPSHOT WHERE"
            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_SNAPSHOT." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

            strSQL = "SELECT * FROM LEAK WHERE"
            strSQL = strSQL & " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_LEAK." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)


            strSQL = "SELECT * FROM CLATESTBUMPHIST WHERE"

            strSQL = strSQL & " SERIALNO IN (" & serialNoStr & ")"
            strSQL = strSQL & " ORDER BY SEQNO"
            oleRead = oleDB.SelectSql(strSQL)

            strFileName = g_ClsStringHandler.GetMainFileName(fileName) & "_CLATESTBUMPHIST." & _
                g_ClsStringHandler.GetFileExtension(fileName)
            Me.DataReaderToCSV(oleRead, strFileName)

        Finally
            ' The connection is disconnected even when a query or a file write throws. Files
            ' written before the failure remain on disk, and the exception goes on to
            ' tmrWait_Tick.
            If oleDB IsNot Nothing Then
                oleDB.Disconnect()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Writes a header line of quoted column names, then one line per row, and closes both the
    ''' reader and the file. The separator s is empty before the first field and a comma after it,
    ''' so no line starts or ends with a comma.
    ''' </summary>
    Private Sub DataReaderToCSV(ByVal datReader As OleDb.OleDbDataReader, ByVal fileName As String)
        Dim wrtFile As StreamWriter
        Dim s As String
        Dim i As Integer
        Dim filesOut As FileStream
        ' FileMode.Create replaces an existing file of the same name. The StreamWriter takes over
        ' the stream and closes it when it is closed itself.
        filesOut = New FileStream(fileName, FileMode.Create)
        ' Encoding.Default writes text in the system's ANSI code page, not UTF-8.
        wrtFile = New StreamWriter(filesOut, Encoding.Default)

        s = ""
        For i = 0 To datReader.FieldCount - 1
            wrtFile.Write(s)
            wrtFile.Write(Chr(34) & datReader.GetName(i) & Chr(34))
            s = ","
        Next
        ' vbNewLine is CR LF, which ends the header line and each data line.
        wrtFile.Write(vbNewLine)
        While datReader.Read()
            s = ""
            For i = 0 To datReader.FieldCount - 1
                wrtFile.Write(s)
                ' Null values become an empty quoted field, so they cannot be told apart from
                ' empty strings in the output.
                If datReader.IsDBNull(i) = True Then
                    wrtFile.Write(Chr(34) & Chr(34))
                Else
                    ' String values are quoted, with embedded double quotes doubled. For example,
                    ' the text He said "hi" is written as "He said ""hi""".
                    If datReader.GetFieldType(i).FullName = "System.String" Then
                        wrtFile.Write(Chr(34) & CStr(datReader.GetValue(i)).Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                    Else
                        ' Dates use the sortable "s" pattern with its T separator replaced by a
                        ' space, which gives yyyy-MM-dd HH:mm:ss. The result is written without
                        ' quotes.
                        If datReader.GetFieldType(i).FullName = "System.DateTime" Then
                            wrtFile.Write(Format(datReader.GetValue(i), "s").Replace("T", " "))
                        Else

                            ' All other types, such as numbers and booleans, are converted to
                            ' String and written without quotes.
                            wrtFile.Write(CType(datReader.GetValue(i), String))
                        End If

                    End If
                End If
                s = ","
            Next
            wrtFile.Write(vbNewLine)
        End While
        ' The reader is closed first, then the writer. Closing the writer flushes the buffered
        ' text and closes the file stream.
        datReader.Close()
        wrtFile.Close()
    End Sub

End Class
