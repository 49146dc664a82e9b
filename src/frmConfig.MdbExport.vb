' Copies, removes and lists detector records in the station database, and loads the form's setting
' controls from m_SettingForInput. ExportDataToMDB and RemoveDevice both take serialNoStr, which
' must already be a comma-separated list of SQL literals, because both paste it into IN ( ... )
' clauses. Both also reach the station database at g_Setting.DataLocation and a per-serial trend
' folder beside it. Export writes a new file from an embedded resource, builds its schema, then
' copies rows table by table through DataReaderToOleDb. Remove deletes the same tables inside one
' transaction and then deletes the trend folders.
Imports DockingE2.General

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Fields "
#End Region
#Region " Controls "
#End Region
#Region " Properties "
#End Region
#Region " Private Methods "
    ''' <summary>
    ''' Copies every record of the given detectors from the station database into the file at
    ''' fileName, then copies their trend folders. serialNoStr is pasted inside IN ( ... ), so it
    ''' must already be a comma-separated list of SQL literals. An empty string produces "IN ()",
    ''' which fails at the first query. Any exception is logged and rethrown, so the caller keeps
    ''' the detectors; rows copied before the failure stay in the export file.
    ''' </summary>
    Private Sub ExportDataToMDB(ByVal serialNoStr As String, ByVal fileName As String)
        ' Both connections start as Nothing so the Finally block can tell which ones were actually
        ' opened before a failure.
        Dim ExportOleDB As OleDbCon = Nothing
        Dim StationOleDB As OleDbCon = Nothing
        ' This runs before the Try, so if the resource copy fails the exception propagates without
        ' the log line, and no connection has been opened yet.
        g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", fileName)

        ExportOleDB = Nothing

        Try

            ' The schema steps act on the file just written from the resource, so they must follow
            ' that copy and come before any insert into ExportOleDB.
            Call mdlCalibrationStation.CreateConfigDb(fileName)
            Call mdlCalibrationStation.CreateLoggerDb(fileName)
            Call mdlCalibrationStation.AlterLoggerDb(fileName)

            ' ExportOleDB is opened on the new export file and receives the rows,
            ' while StationOleDB is opened on the station's own database at g_Setting.DataLocation and
            ' is only read from.
            ExportOleDB = New OleDbCon(fileName, "<db-password>", 1000, 10)
            StationOleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            Dim sqlStr As String
            Dim datReader As OleDb.OleDbDataReader

            '*** Config ***
            sqlStr = "SELECT * FROM IDS WHERE"
            ' IDS is filtered on SERIALNO directly; every other configuration table below is
            ' reached through the IDs that these IDS rows hold.
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("IDS", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM PORT WHERE"
            ' The ID subquery runs on the station database through StationOleDB, so it does not
            ' depend on which rows have already been inserted into the export file. ORDER BY ID
            ' makes the rows arrive in ascending ID order.
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("PORT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM SETUP WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("SETUP", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM FACTORY WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("FACTORY", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM OTHER WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("OTHER", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM OPT WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("OPT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM INTERNAL WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("INTERNAL", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM GASNAME WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("GASNAME", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM CAT_ALARM WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("CAT_ALARM", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM TABLE_DATA WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("TABLE_DATA", datReader, ExportOleDB)

            '=== GX2012 ==
            sqlStr = "SELECT * FROM SETUP2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("SETUP2012", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM FACTORY2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("FACTORY2012", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM OTHER2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("OTHER2012", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM INTERNAL2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("INTERNAL2012", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM TABLE_DATA2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY ID"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("TABLE_DATA2012", datReader, ExportOleDB)

            '*** User Logs ***
            sqlStr = "SELECT * FROM LOG_HEAD WHERE"
            ' LOG_HEAD is the parent of the log tables: the RELNO subqueries that follow select
            ' the children whose RELNO equals a SEQNO of this detector's LOG_HEAD rows.
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("LOG_HEAD", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM INTERVAL_DATA WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("INTERVAL_DATA", datReader, ExportOleDB)

            '*** System Logs ***
            sqlStr = "SELECT * FROM INTERVAL_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("INTERVAL_EVENT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM ALARM_DATA WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("ALARM_DATA", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM CHISTORY WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("CHISTORY", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM BUMP WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("BUMP", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM CLATESTHIST WHERE"
            ' CLATESTHIST, CLATESTBUMPHIST, SNAPSHOT and LEAK carry SERIALNO themselves, so they
            ' are filtered directly rather than through LOG_HEAD.
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("CLATESTHIST", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM ALARM_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("ALARM_EVENT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM TROUBLE_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("TROUBLE_EVENT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM POWER_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("POWER_EVENT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM CLATESTBUMPHIST WHERE"
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("CLATESTBUMPHIST", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM SNAPSHOT WHERE"
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("SNAPSHOT", datReader, ExportOleDB)

            sqlStr = "SELECT * FROM LEAK WHERE"
            sqlStr += " SERIALNO IN (" & serialNoStr & ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = StationOleDB.SelectSql(sqlStr)
            Call DataReaderToOleDb("LEAK", datReader, ExportOleDB)


            ' The folder step runs only when at least one LOG_HEAD row for these serials has a
            ' FOLDERID other than '-----'. With a count of zero, no _Trend folder is created
            ' beside the export file.
            If StationOleDB.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ") > 0 Then

                ' The source and target folder names are both derived the same way, from the
                ' database path with "_Trend" appended, so each serial's subfolder keeps the same
                ' relative place in the export.
                Dim dataFolderPath As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"
                Dim trendFolderPath As String = g_ClsStringHandler.GetMainFileName(fileName) & "_Trend"

                If Not System.IO.Directory.Exists(trendFolderPath) Then System.IO.Directory.CreateDirectory(trendFolderPath)
                ' DISTINCT covers FOLDERID, NAMES and SERIALNO together, so one serial can appear
                ' on several rows. Only column 2, SERIALNO, is used below, and a repeated serial
                ' copies the same folder again.
                datReader = StationOleDB.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ")

                Do While datReader.Read()
                    ' Dir returns an empty string when the serial's folder is absent; in that case
                    ' the serial is skipped and the export continues.
                    If Dir(dataFolderPath & "\" & datReader.GetValue(2), vbDirectory) = "" Then 'not exist data folder
                        'no data
                    Else
                        ' The True argument overwrites files that already exist, so a serial read
                        ' twice from the DISTINCT result, or an existing target folder, does not
                        ' raise an error.
                        My.Computer.FileSystem.CopyDirectory(dataFolderPath & "\" & datReader.GetValue(2), trendFolderPath & "\" & datReader.GetValue(2), True)
                    End If

                Loop
                datReader.Close()

            End If

        Catch ex As Exception
            ' The message and stack trace are written at RELEASE level, and the exception is then
            ' rethrown to the caller.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Throw ex
        Finally
            ' Both connections are disconnected whether the copy succeeded or failed; a connection
            ' that was never opened is still Nothing and is skipped.
            If ExportOleDB IsNot Nothing Then ExportOleDB.Disconnect()
            If StationOleDB IsNot Nothing Then StationOleDB.Disconnect()
        End Try
    End Sub
    ''' <summary>
    ''' Turns each row of datReader into one INSERT on dstOleDB, using the reader's own column names
    ''' as the target columns. The destination table therefore needs columns with the same names. If
    ''' the reader has no rows, nothing is executed and the reader is still closed. For example, a
    ''' row with columns ID and SERIALNO becomes "INSERT INTO IDS ( [ID], [SERIALNO]) VALUES ( v1,
    ''' v2)".
    ''' </summary>
    Private Sub DataReaderToOleDb(ByVal className As String, ByVal datReader As OleDb.OleDbDataReader, ByVal dstOleDB As OleDbCon)
        Do While datReader.Read()

            Dim i As Integer

            ' className is used directly as the table name, so callers pass the destination
            ' table's name.
            Dim sqlStr As String = "INSERT INTO " & className
            sqlStr += " ("

            Dim token As String = ""
            ' token is empty before the first column and "," afterwards, so separators appear only
            ' between entries. With three columns the result is " [A], [B], [C]".
            For i = 0 To datReader.FieldCount - 1
                sqlStr += token
                sqlStr += " [" & datReader.GetName(i) & "]"
                token = ","
            Next
            sqlStr += ")"

            sqlStr += " VALUES ("
            token = ""
            For i = 0 To datReader.FieldCount - 1
                sqlStr += token
                ' Each value is formatted by the destination connection's Val2SqlStr, which runs
                ' in the same column order as the names list above.
                sqlStr += " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                token = ","
            Next
            sqlStr += ")"

            dstOleDB.ExecuteSql(sqlStr)

        Loop
        ' The reader is closed only after the last row, so each caller's SelectSql result is used
        ' for exactly one table copy.
        datReader.Close()
    End Sub
    ''' <summary>
    ''' Deletes every record of the given detectors from the station database inside one
    ''' transaction, then deletes their trend folders. serialNoStr follows the same IN ( ... )
    ''' format as in ExportDataToMDB.
    ''' </summary>
    Private Sub RemoveDevice(ByVal serialNoStr As String)
        Dim OleDbCon As OleDbCon = Nothing

        Dim tables() As String = Nothing

        Try
            OleDbCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            ' Trend folders are looked up before the log rows are deleted.
            Dim trendSerials As New System.Collections.Generic.List(Of String)
            If OleDbCon.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ") > 0 Then
                Dim folderReader As OleDb.OleDbDataReader = OleDbCon.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ")
                Do While folderReader.Read()
                    trendSerials.Add(CStr(folderReader.GetValue(2)))
                Loop
                folderReader.Close()
            End If

            ' All row deletes below share this transaction: either all of them are committed, or
            ' the rollback in the Catch block undoes them.
            OleDbCon.BeginTrans()

            Try
                ' Tables found through the ID subquery on IDS are deleted before IDS itself.
                ' Deleting IDS first would make those subqueries return nothing and leave the
                ' child rows behind.
                Dim sqlStr As String

                '*** Config ***
                sqlStr = "DELETE FROM PORT WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM SETUP WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM FACTORY WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM OTHER WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM OPT WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM INTERNAL WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM GASNAME WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM CAT_ALARM WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM TABLE_DATA WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                '=== GX2012 ==
                sqlStr = "DELETE FROM SETUP2012 WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM FACTORY2012 WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM OTHER2012 WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM INTERNAL2012 WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM TABLE_DATA2012 WHERE"
                sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM IDS WHERE"
                ' IDS goes only after every ID-linked table above has been cleared, because each
                ' of those deletes reads IDS.
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                '*** User Logs ***
                sqlStr = "DELETE FROM INTERVAL_DATA WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                '*** System Logs ***
                sqlStr = "DELETE FROM INTERVAL_EVENT WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM ALARM_DATA WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM CHISTORY WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM BUMP WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM CLATESTHIST WHERE"
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM CLATESTBUMPHIST WHERE"
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM SNAPSHOT WHERE"
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM LEAK WHERE"
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM ALARM_EVENT WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM TROUBLE_EVENT WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                sqlStr = "DELETE FROM POWER_EVENT WHERE"
                sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                OleDbCon.ExecuteSql(sqlStr)

                ' LOG_HEAD is deleted last because every RELNO subquery above selects its SEQNO
                ' values. Deleting it earlier would leave those log rows in place.
                sqlStr = "DELETE FROM LOG_HEAD WHERE"
                sqlStr += " SERIALNO IN (" & serialNoStr & ")"
                OleDbCon.ExecuteSql(sqlStr)

                ' The folders are deleted only after the commit, so a failure during the row
                ' deletes leaves the trend files intact.
                OleDbCon.CommitTrans()

                ' trendSerials was filled before the deletes; the LOG_HEAD rows that name the
                ' folders no longer exist at this point.
                If trendSerials.Count > 0 Then

                    Dim dataFolderPath As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"

                    For Each trendSerial As String In trendSerials
                        If Dir(dataFolderPath & "\" & trendSerial, vbDirectory) = "" Then
                            'not exist data folder
                            'no data
                        Else
                            ' DeleteAllContents removes the serial's folder together with all
                            ' files and subfolders inside it.
                            My.Computer.FileSystem.DeleteDirectory(dataFolderPath & "\" & trendSerial, FileIO.DeleteDirectoryOption.DeleteAllContents)

                        End If
                    Next

                End If

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

                ' The rollback undoes the row deletes; the error has already been logged and is
                ' then rethrown to the caller.
                OleDbCon.RollbackTrans()

                Throw ex
            End Try
        Finally
            If OleDbCon IsNot Nothing Then OleDbCon.Disconnect()
        End Try

    End Sub
    ''' <summary>
    ''' Fills lvwDevice with one row per serial number from the station database. The columns are
    ''' serial, model label, station, user, load date, note and ID.
    ''' </summary>
    Private Sub RefreshDeviceListForExport()
        Dim OleDbCon As OleDbCon = Nothing
        Try

            OleDbCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            Dim sqlStr As String, datReader As OleDb.OleDbDataReader
            ' The query returns one row per serial number. T2 holds each serial's latest
            ' LOAD_DATE, and T keeps, per serial, the highest ID among IDS rows whose LOAD_DATE
            ' equals that serial's latest date, which breaks ties between equal dates. The select order
            ' SERIALNO, MODEL, STATION, USER, LOAD_DATE, NOTE, ID matches the GetValue indexes 0
            ' to 6 used below.
            sqlStr = "SELECT IDS.SERIALNO, MODEL, STATION, USER,"
            sqlStr += " LOAD_DATE, NOTE, IDS.ID"
            sqlStr += " FROM IDS ,"
            sqlStr += " (SELECT MAX(T1.ID) AS ID, T1.SERIALNO"
            sqlStr += "  FROM IDS AS T1 INNER JOIN (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS T2 ON (T1.SERIALNO = T2.SERIALNO AND T1.LOAD_DATE = T2.MAX_LOAD_DATE) GROUP BY T1.SERIALNO) AS T"
            sqlStr += " WHERE IDS.ID = T.ID"
            datReader = OleDbCon.SelectSql(sqlStr)

            Dim tmpItem As ListViewItem

            ' BeginUpdate holds repainting while the list is cleared and refilled, and EndUpdate
            ' below releases it.
            lvwDevice.BeginUpdate()
            lvwDevice.Items.Clear()
            Do While datReader.Read()
                tmpItem = New ListViewItem
                tmpItem.Text = datReader.GetValue(0)
                ' GX-2012 rows get their label from OTHER2012.BOARD_TYPE for the same ID. The
                ' value 1 shows "Gas Tracer", and any other value shows "GX-2012".
                If datReader.GetValue(1) = "GX-2012" Then
                    sqlStr = "SELECT BOARD_TYPE FROM OTHER2012 WHERE ID=" & datReader.GetValue(6)
                    If CInt(OleDbCon.SelectSqlScalar(sqlStr)) = 1 Then
                        tmpItem.SubItems.Add("Gas Tracer")
                    Else
                        tmpItem.SubItems.Add("GX-2012")
                    End If
                Else
                    tmpItem.SubItems.Add(datReader.GetValue(1))
                End If
                tmpItem.SubItems.Add(datReader.GetValue(2))
                tmpItem.SubItems.Add(datReader.GetValue(3))
                ' LOAD_DATE is shown in the "G" format, the general date with long time, following
                ' the current culture.
                tmpItem.SubItems.Add(Format(datReader.GetValue(4), "G"))
                ' NOTE may be DBNull, so it is converted through DBNull2NullStr before it becomes
                ' a subitem.
                tmpItem.SubItems.Add(g_ClsStringHandler.DBNull2NullStr(datReader.GetValue(5)))
                tmpItem.SubItems.Add(datReader.GetValue(6))

                lvwDevice.Items.Add(tmpItem)
            Loop
            datReader.Close()
        Finally
            If OleDbCon IsNot Nothing Then OleDbCon.Disconnect()
        End Try
        lvwDevice.EndUpdate()

        Dim i As Short
        For i = 0 To lvwDevice.Columns.Count - 1
            ' A width of -2 makes each column size itself to fit both its header and its contents,
            ' after all rows have been added.
            lvwDevice.Columns(i).Width = -2
        Next
    End Sub
    ''' <summary>
    ''' Copies the values in m_SettingForInput into the setting controls, then clears m_DoNotExec2.
    ''' </summary>
    Private Sub PrepareParam()


#Region " Setting "
        ' One check box stands for two settings: it is checked when either
        ' CanDeviceParameterSetting or CanDeviceSensorSetting is True.
        If m_SettingForInput.CanDeviceParameterSetting Or _
            m_SettingForInput.CanDeviceSensorSetting Then
            chkChangePara.Checked = True
        Else
            chkChangePara.Checked = False
        End If

        ' Assigning a NumericUpDown Value outside the control's Minimum to Maximum range raises
        ' ArgumentOutOfRangeException, so each stored setting must fit its control's range.
        nudAutoOffTime.Value = m_SettingForInput.WaitingTimeForAutoPowerOff

        chkDownLoad.Checked = m_SettingForInput.MustReadLogs
        chkClaerLog.Checked = m_SettingForInput.ClearLogAfterStored
        nudDownLoadInterval.Value = m_SettingForInput.DownLoadInterval

        chkManualBump.Checked = m_SettingForInput.CanBumpTest
        chkAutoBump.Checked = m_SettingForInput.AutoBumpTest
        chkFastBump.Checked = m_SettingForInput.FastBump

        If m_SettingForInput.AutoBumpAllGas Then
            rdoBumpAllgas.Checked = True
        Else
            rdoBump4gas.Checked = True
        End If

        nudAutoBumpInterval.Value = m_SettingForInput.BumpTestInterval

        nudThreshold.Value = m_SettingForInput.BumpTestThreshold

        ' The list is cleared before it is filled, so calling this method again does not add the
        ' choices twice.
        cmbBumpTime.Items.Clear()
        cmbBumpTime.Items.Add("30")
        cmbBumpTime.Items.Add("45")
        cmbBumpTime.Items.Add("60")
        cmbBumpTime.Items.Add("90")
        cmbBumpTime.Items.Add("120")
        cmbBumpTime.Items.Add("Auto")
        ' An item is selected only when ValveOpenTimeBumpTest equals one of the strings above. A
        ' numeric 60, for example, is not equal to the string "60".
        cmbBumpTime.SelectedItem = m_SettingForInput.ValveOpenTimeBumpTest

        chkManualCal.Checked = m_SettingForInput.CanCalibration
        chkAutoCal.Checked = m_SettingForInput.AutoCalibration

        If m_SettingForInput.AutoCalAllGas Then
            rdoCalAllgas.Checked = True
        Else
            rdoCal4gas.Checked = True
        End If

        nudAutoCalInterval.Value = m_SettingForInput.CalibrationInterval

        nudWaitTime.Value = m_SettingForInput.WaitingTimeForAutoProcess

        chkEveryTime.Checked = m_SettingForInput.AutoCalibrationEveryTime

        nudExpireNotice.Value = m_SettingForInput.CylinderWillExpireNotice
#End Region

        ' The flag is cleared only after every control has been set, so handlers that test
        ' m_DoNotExec2 act from here on, such as chkSetCylinder_CheckedChanged.
        m_DoNotExec2 = False

    End Sub
#End Region
#Region " Event Handlers "
    ''' <summary>
    ''' Finds the DefaultAlarmSetting row whose ID matches the number in the sender's name and
    ''' writes the control's value into its Threshold.
    ''' </summary>
    Private Sub nudA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Mid from position 5 keeps everything after the first four characters of the control
        ' name. "nudA3" gives 3 and "nudA12" gives 12.
        Dim ID As Short = CShort(Mid(sender.Name, 5))

        For Each row As Data.DataRow In m_SettingForInput.DefaultAlarmSetting.Rows
            If ID = row.Item("ID") Then
                ' The Threshold is written only when it differs from the control's value, and Exit
                ' For is reached only in that case. An equal value lets the scan continue over the
                ' remaining rows.
                If row.Item("Threshold") <> sender.Value Then
                    row.Item("Threshold") = sender.Value
                    Exit For
                End If
            End If
        Next
    End Sub
    Private Sub nudB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ID As Short = CShort(Mid(sender.Name, 5))

        For Each row As Data.DataRow In m_SettingForInput.DefaultAlarmSetting.Rows
            If ID = row.Item("ID") Then

            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns at once while m_DoNotExec2 is True, the flag that PrepareParam clears when it
    ''' finishes.
    ''' </summary>
    Private Sub chkSetCylinder_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetCylinder.CheckedChanged
        If m_DoNotExec2 = True Then Return

    End Sub
#End Region

End Class
