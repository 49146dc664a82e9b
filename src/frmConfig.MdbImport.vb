Imports DockingE2.General

Imports System.Threading
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Form Handling: btnImportFromFile "


    ''' <summary>
    ''' Handles the import button. It asks for one existing .mdb file and refuses the file the
    ''' application already uses as its data store. It shows a waiting form and enables tmrWait, but
    ''' does not call ImportDataFromMDB itself. m_fileName keeps the chosen path and m_import is set
    ''' to True. Cancelling the dialog returns with no state changed.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim msg As String

        Try

            Dim ofd As New OpenFileDialog()
            ofd.FileName = ""
            ofd.CheckFileExists = True
            ofd.Multiselect = False
            ofd.Filter = "Data files (*.mdb)|*.mdb"


            ' Cancel leaves m_fileName untouched, because the assignment below only runs after a
            ' non-cancel result.
            If ofd.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Return
            m_fileName = ofd.FileName

            ' The paths are compared as exact strings. Picking the current data location would
            ' import a database into itself, so an error message is shown and no waiting form or
            ' timer is started.
            If (m_fileName = g_Setting.DataLocation) Then
                ' error message
                msg = g_ClsAppMessage.GetMessage("Message099")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The wait cursor only stays visible while the UI thread is busy. The long work
            ' happens after tmrWait fires, not inside this handler.
            Cursor.Current = Cursors.WaitCursor

            ' The waiting form is added as an owned form, so it stays above this form and closes
            ' with it. It is kept in m_fmWaiting so later code can reach it.
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            ' m_import and tmrWait are left armed for later code. This handler performs no
            ' database work.
            m_import = True
            tmrWait.Enabled = True

        Catch ex As Exception
            ' Any failure while setting up the dialog or waiting form is logged with its stack
            ' trace, and the user gets the generic message instead of an unhandled exception.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Copies every device, log header and related detail row from the source .mdb at fileName into
    ''' the database at g_Setting.DataLocation. Returns 0 on success, -3 when the source has no
    ''' serials, -1 when a serial already stored belongs to a docked device, and -2 when the user
    ''' declines to import over stored serials. All inserts share one transaction on the
    ''' destination. Any exception rolls that transaction back and is rethrown, and both connections
    ''' are always disconnected.
    ''' </summary>
    Private Function ImportDataFromMDB(ByVal fileName As String) As Integer
        Dim msg As String
        Dim dstOleDB As OleDbCon = Nothing
        Dim srcOleDB As OleDbCon = Nothing
        Dim dr As OleDbDataReader

        Try
            ' Both connections are built with the same password and numeric arguments, and differ
            ' only in the file they open.
            srcOleDB = New OleDbCon(fileName, "<db-password>", 1000, 10)
            dstOleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            '//Check if the dataset is new or might have been imported before
            Dim sqlCmd As String
            sqlCmd = "SELECT"
            sqlCmd &= " DISTINCT SERIALNO"
            sqlCmd &= " FROM"
            sqlCmd &= " IDS"
            sqlCmd &= " ORDER BY SERIALNO"
            dr = srcOleDB.SelectSql(sqlCmd)
            Dim allNewDataStr As String = ""
            Dim seperator As String = ""
            ' Builds a comma-separated list of quoted serial literals for later IN clauses,
            ' doubling each single quote. For example, serials A1 and O'B become 'A1','O''B'. The
            ' separator starts empty so there is no leading comma.
            While dr.Read
                allNewDataStr = allNewDataStr & seperator & "'" & Replace(dr.GetValue(0).ToString(), "'", "''") & "'"
                seperator = ","
            End While
            dr.Close()

            ' An empty list means the source IDS table has no rows. Returning -3 here also
            ' prevents an invalid "IN ()" clause in the queries that follow.
            If allNewDataStr = "" Then
                msg = g_ClsAppMessage.GetMessage("Message089")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -3
            End If

            '//Search for at least one new data
            sqlCmd = "SELECT"
            sqlCmd &= " DISTINCT SERIALNO"
            sqlCmd &= " FROM"
            sqlCmd &= " IDS"
            sqlCmd &= " WHERE SERIALNO IN (" & allNewDataStr & ")"
            sqlCmd &= " ORDER BY SERIALNO"
            ' Looks up which source serials already exist in the destination. A serial that also
            ' maps to a device in g_Cradles ends the loop at once, and the whole import is skipped
            ' with -1 and no prompt.
            dr = dstOleDB.SelectSql(sqlCmd)
            Dim hasStoredSerial As Boolean = False
            Dim isDeviceDocked As Boolean = False
            While dr.Read
                hasStoredSerial = True
                If g_Cradles.DeviceBySerialNo(CStr(dr.GetValue(0))) IsNot Nothing Then
                    isDeviceDocked = True
                    Exit While
                End If
            End While
            dr.Close()
            If isDeviceDocked Then Return -1 'Skip import
            ' Serials are stored but none is docked, so the user confirms. Cancel returns -2
            ' before any data is written.
            If hasStoredSerial Then
                msg = g_ClsAppMessage.GetMessage("Message055") & vbCrLf & g_ClsAppMessage.GetMessage("Message008")
                If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Return -2 'Cancel import
            End If

            Dim allNewIDAry As New ArrayList
            sqlCmd = "SELECT"
            sqlCmd &= " DISTINCT ID"
            sqlCmd &= " FROM"
            sqlCmd &= " IDS"
            sqlCmd &= " ORDER BY ID"
            dr = srcOleDB.SelectSql(sqlCmd)
            Dim allNewIdStr As String = ""
            seperator = ""
            ' Collects the distinct source IDs twice: once as SQL literals for the IN filters on
            ' the per-ID tables, and once as raw values in allNewIDAry.
            While dr.Read
                allNewIdStr = allNewIdStr & seperator & srcOleDB.Val2SqlStr(dr.GetValue(0))
                seperator = ","
                allNewIDAry.Add(dr.GetValue(0))
            End While
            dr.Close()

            Dim newID As Integer
            sqlCmd = "SELECT MAX(ID)+1 AS NEW_ID"
            sqlCmd &= " FROM IDS"
            ' MAX over an empty IDS table gives NULL, so numbering starts at 1. Otherwise the
            ' scalar query runs a second time to read the value. For example, MAX(ID)=41 gives
            ' newID 42, which DataReaderToOleDbWithNewID adds to every copied ID.
            If dstOleDB.SelectSqlScalar(sqlCmd) Is DBNull.Value Then
                newID = 1
            Else
                newID = CInt(dstOleDB.SelectSqlScalar(sqlCmd))
            End If

            Dim newSEQ As Integer
            sqlCmd = "SELECT MAX(SEQNO)+1 AS NEW_SEQ"
            sqlCmd &= " FROM LOG_HEAD"
            ' Same pattern for log headers: newSEQ becomes the next free LOG_HEAD.SEQNO and grows
            ' by one for each header actually inserted.
            If dstOleDB.SelectSqlScalar(sqlCmd) Is DBNull.Value Then
                newSEQ = 1
            Else
                newSEQ = CInt(dstOleDB.SelectSqlScalar(sqlCmd))
            End If

            ' Headers from this import (SEQNO >= firstSEQ) are not duplicates of the data already here.
            Dim firstSEQ As Integer = newSEQ
            ' Everything from here to CommitTrans is written inside one destination transaction,
            ' so a failure leaves none of the copied rows behind.
            dstOleDB.BeginTrans()

            Try

                ' IDS is copied with all its rows, without a filter. Each later table is
                ' restricted to the IDs found in the source IDS and is shifted by the same newID
                ' offset, so the rows stay joined to the renumbered device rows.
                DataReaderToOleDbWithNewID("IDS", srcOleDB.SelectSql("SELECT * FROM IDS ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                '----------- Below are from cTable properties ------------------------- 
                DataReaderToOleDbWithNewID("PORT", srcOleDB.SelectSql("SELECT * FROM PORT WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("SETUP", srcOleDB.SelectSql("SELECT * FROM SETUP WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("FACTORY", srcOleDB.SelectSql("SELECT * FROM FACTORY WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)           'Factory
                DataReaderToOleDbWithNewID("OTHER", srcOleDB.SelectSql("SELECT * FROM OTHER WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)               'Global & Protect
                DataReaderToOleDbWithNewID("OPT", srcOleDB.SelectSql("SELECT * FROM OPT WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("INTERNAL", srcOleDB.SelectSql("SELECT * FROM INTERNAL WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("GASNAME", srcOleDB.SelectSql("SELECT * FROM GASNAME WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("CAT_ALARM", srcOleDB.SelectSql("SELECT * FROM CAT_ALARM WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("TABLE_DATA", srcOleDB.SelectSql("SELECT * FROM TABLE_DATA WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)

                '----------- Below are not in cTable properties ------------------------- 
                DataReaderToOleDbWithNewID("SETUP2012", srcOleDB.SelectSql("SELECT * FROM SETUP2012 WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                ' These tables go through the same copy-and-offset path as the ones above. Any
                ' table added here needs an ID column, or its rows are copied with unchanged
                ' values.
                DataReaderToOleDbWithNewID("FACTORY2012", srcOleDB.SelectSql("SELECT * FROM FACTORY2012 WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("OTHER2012", srcOleDB.SelectSql("SELECT * FROM OTHER2012 WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("INTERNAL2012", srcOleDB.SelectSql("SELECT * FROM INTERNAL2012 WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)
                DataReaderToOleDbWithNewID("TABLE_DATA2012", srcOleDB.SelectSql("SELECT * FROM TABLE_DATA2012 WHERE ID IN (" & allNewIdStr & ") ORDER BY ID"), dstOleDB, allNewIDAry, newID)

                'From LOG_HEAD
                Dim dr2 As OleDbDataReader
                sqlCmd = "SELECT * FROM LOG_HEAD"
                ' Walks every source log header. Serial, user, station, date and type are read
                ' only to ask CheckDuplicate whether the destination already holds an equal
                ' header. A NULL in any of these columns fails the CStr/CDate/CShort conversion
                ' and aborts the whole import.
                dr = srcOleDB.SelectSql(sqlCmd)
                While dr.Read
                    Dim ds As String = CStr(dr.GetValue(dr.GetOrdinal("SERIALNO")))
                    Dim ui As String = CStr(dr.GetValue(dr.GetOrdinal("USERID")))
                    Dim si As String = CStr(dr.GetValue(dr.GetOrdinal("STATIONID")))
                    Dim dt As Date = CDate(dr.GetValue(dr.GetOrdinal("DATES")))
                    Dim tp As Short = CShort(dr.GetValue(dr.GetOrdinal("TYPES")))
                    Dim seq As Long = CLng(dr.GetValue(dr.GetOrdinal("SEQNO")))
                    '||||| Check for existing data||||
                    Dim existSEQNO As Long = CheckDuplicate(dstOleDB, CType(tp, HeaderTypeEnums), ds, ui, si, dt)
                    ' A negative result counts as no match. A match with SEQNO at or above
                    ' firstSEQ was written earlier in this same run, so the header is still
                    ' copied. This keeps two identical headers from one source file both in the
                    ' import, while headers already in the destination are skipped.
                    If (existSEQNO < 0 OrElse existSEQNO >= firstSEQ) Then
                        sqlCmd = "INSERT INTO LOG_HEAD"
                        sqlCmd &= " ("
                        seperator = ""
                        ' The column list comes from the source reader, so LOG_HEAD in the
                        ' destination must have the same column names. Each name passes through
                        ' BracketName.
                        For i As Integer = 0 To dr.FieldCount - 1
                            sqlCmd &= seperator
                            sqlCmd &= " " & BracketName(dr.GetName(i))
                            seperator = ","
                        Next
                        sqlCmd &= ")"
                        sqlCmd &= " VALUES ("
                        seperator = ""
                        For i As Integer = 0 To dr.FieldCount - 1
                            sqlCmd &= seperator
                            ' Only SEQNO is renumbered to newSEQ. Every other column, including
                            ' ID, is copied as its literal value.
                            If dr.GetName(i) = "SEQNO" Then 'SEQNO
                                sqlCmd &= " " & dstOleDB.Val2SqlStr(newSEQ)
                            Else
                                sqlCmd &= " " & dstOleDB.Val2SqlStr(dr.GetValue(i))
                            End If
                            seperator = ","
                        Next
                        sqlCmd &= ")"
                        dstOleDB.ExecuteSql(sqlCmd)
                        ' The header type picks the one detail table whose rows hang off this
                        ' header. Detail rows are selected by the old source SEQNO (seq) as RELNO
                        ' and written with RELNO set to the new newSEQ, so the link follows the
                        ' renumbered header.
                        Select Case tp
                            ' Interval and barhole headers both keep their detail rows in
                            ' INTERVAL_EVENT.
                            Case HeaderTypeEnums.enumHeadInterval, HeaderTypeEnums.enumHeadBarhole 'EVENT_INTERVAL, CAL_INTERVAL
                                sqlCmd = "SELECT * FROM INTERVAL_EVENT WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("INTERVAL_EVENT", dr2, dstOleDB, allNewIDAry, newSEQ)
                            ' Type 2 has no branch body, so its header is copied without any
                            ' detail rows.
                            Case 2 'EVENT_CARBON
                            Case HeaderTypeEnums.enumHeadHistory 'EVENT_CALIBRATION
                                sqlCmd = "SELECT * FROM CHISTORY WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("CHISTORY", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadBumpTest 'EVENT_BUMP
                                sqlCmd = "SELECT * FROM BUMP WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("BUMP", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadAlarmEvent 'EVENT_ALARM
                                sqlCmd = "SELECT * FROM ALARM_EVENT WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("ALARM_EVENT", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadTrouble 'EVENT_FAULT
                                sqlCmd = "SELECT * FROM TROUBLE_EVENT WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("TROUBLE_EVENT", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadSnapShot 'EVENT_SNAP
                                sqlCmd = "SELECT * FROM SNAPSHOT WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("SNAPSHOT", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadLeakSnapShot 'EVENT_LEAK
                                sqlCmd = "SELECT * FROM LEAK WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("LEAK", dr2, dstOleDB, allNewIDAry, newSEQ)
                            Case HeaderTypeEnums.enumHeadPower 'EVENT_POWER
                                sqlCmd = "SELECT * FROM POWER_EVENT WHERE"
                                sqlCmd &= " RELNO = " & srcOleDB.Val2SqlStr(seq)
                                dr2 = srcOleDB.SelectSql(sqlCmd)
                                DataReaderToOleDbWithNewSEQ("POWER_EVENT", dr2, dstOleDB, allNewIDAry, newSEQ)
                        End Select
                        ' newSEQ advances only for inserted headers, so skipped duplicates use up
                        ' no sequence numbers. For example, with firstSEQ 100 and one of three
                        ' headers skipped, the inserted headers get 100 and 101.
                        newSEQ += 1
                    End If

                End While
                dr.Close()

                ' CLATESTHIST has its own SEQNO sequence, so numbering restarts from that table's
                ' MAX+1 instead of continuing the log header counter.
                sqlCmd = "SELECT MAX(SEQNO)+1 AS NEW_SEQ"
                sqlCmd &= " FROM CLATESTHIST"
                If dstOleDB.SelectSqlScalar(sqlCmd) Is DBNull.Value Then
                    newSEQ = 1
                Else
                    newSEQ = CInt(dstOleDB.SelectSqlScalar(sqlCmd))
                End If

                'FROM CLATESTHIST
                sqlCmd = "SELECT * FROM CLATESTHIST"
                dr = srcOleDB.SelectSql(sqlCmd)
                While dr.Read
                    Dim ds As String = CStr(dr.GetValue(dr.GetOrdinal("SERIALNO")))
                    Dim ui As String = CStr(dr.GetValue(dr.GetOrdinal("USERID")))
                    Dim si As String = CStr(dr.GetValue(dr.GetOrdinal("STATIONID")))
                    ' Delete-then-insert keeps at most the imported row for each serial, user and
                    ' station key. Whatever row the destination held for that key is replaced by
                    ' the source row. The serial goes through ChkNulls with 20 and then has its
                    ' quotes doubled here, while user and station go through ChkNullsQuotes with
                    ' 16.
                    sqlCmd = "Delete From cLatestHist Where "
                    sqlCmd &= " SerialNo='" & Replace(g_ClsOther.ChkNulls(ds, 20), "'", "''") & "'"
                    sqlCmd &= " And UserID='" & g_ClsOther.ChkNullsQuotes(ui, 16) & "'"
                    sqlCmd &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(si, 16) & "'"
                    dstOleDB.ExecuteSql(sqlCmd)

                    sqlCmd = "INSERT INTO CLATESTHIST"
                    sqlCmd &= " ("
                    seperator = ""
                    For i As Integer = 0 To dr.FieldCount - 1
                        sqlCmd &= seperator
                        sqlCmd &= " " & BracketName(dr.GetName(i))
                        seperator = ","
                    Next
                    sqlCmd &= ")"
                    sqlCmd &= " VALUES ("
                    seperator = ""
                    For i As Integer = 0 To dr.FieldCount - 1
                        sqlCmd &= seperator
                        ' SEQNO gets the next CLATESTHIST number and every other column is copied
                        ' as it is. The literals are formatted by srcOleDB.Val2SqlStr, though the
                        ' statement runs on dstOleDB.
                        If dr.GetName(i) = "SEQNO" Then 'SEQNO
                            sqlCmd &= " " & srcOleDB.Val2SqlStr(newSEQ)
                        Else
                            sqlCmd &= " " & srcOleDB.Val2SqlStr(dr.GetValue(i))
                        End If
                        seperator = ","
                    Next
                    sqlCmd &= ")"
                    dstOleDB.ExecuteSql(sqlCmd)
                    newSEQ += 1
                End While
                dr.Close()

                ' CLATESTBUMPHIST gets the same treatment as CLATESTHIST: a fresh sequence from
                ' its own MAX+1, then a replace per serial, user and station.
                sqlCmd = "SELECT MAX(SEQNO)+1 AS NEW_SEQ"
                sqlCmd &= " FROM CLATESTBUMPHIST"
                If dstOleDB.SelectSqlScalar(sqlCmd) Is DBNull.Value Then
                    newSEQ = 1
                Else
                    newSEQ = CInt(dstOleDB.SelectSqlScalar(sqlCmd))
                End If

                'FROM CLATESTBUMPHIST
                sqlCmd = "SELECT * FROM CLATESTBUMPHIST"
                dr = srcOleDB.SelectSql(sqlCmd)
                While dr.Read
                    Dim ds As String = CStr(dr.GetValue(dr.GetOrdinal("SERIALNO")))
                    Dim ui As String = CStr(dr.GetValue(dr.GetOrdinal("USERID")))
                    Dim si As String = CStr(dr.GetValue(dr.GetOrdinal("STATIONID")))
                    ' As above, the destination row for this key is removed first, so the insert
                    ' below becomes the only row for it.
                    sqlCmd = "Delete From CLATESTBUMPHIST Where "
                    sqlCmd &= " SerialNo='" & Replace(g_ClsOther.ChkNulls(ds, 20), "'", "''") & "'"
                    sqlCmd &= " And UserID='" & g_ClsOther.ChkNullsQuotes(ui, 16) & "'"
                    sqlCmd &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(si, 16) & "'"
                    dstOleDB.ExecuteSql(sqlCmd)

                    sqlCmd = "INSERT INTO CLATESTBUMPHIST"
                    sqlCmd &= " ("
                    seperator = ""
                    For i As Integer = 0 To dr.FieldCount - 1
                        sqlCmd &= seperator
                        sqlCmd &= " " & BracketName(dr.GetName(i))
                        seperator = ","
                    Next
                    sqlCmd &= ")"
                    sqlCmd &= " VALUES ("
                    seperator = ""
                    For i As Integer = 0 To dr.FieldCount - 1
                        sqlCmd &= seperator
                        If dr.GetName(i) = "SEQNO" Then 'SEQNO
                            sqlCmd &= " " & srcOleDB.Val2SqlStr(newSEQ)
                        Else
                            sqlCmd &= " " & srcOleDB.Val2SqlStr(dr.GetValue(i))
                        End If
                        seperator = ","
                    Next
                    sqlCmd &= ")"
                    dstOleDB.ExecuteSql(sqlCmd)
                    newSEQ += 1
                End While
                dr.Close()

                'Image files
                If srcOleDB.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & allNewDataStr & ") AND FOLDERID <> '-----' ") > 0 Then
                    ' Both folder paths are built the same way: GetMainFileName of the database
                    ' path plus _Trend. The destination root is created if it is absent.
                    Dim _oldLocation As String = g_ClsStringHandler.GetMainFileName(fileName) & "_Trend"
                    Dim _newLocation As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"

                    If Directory.Exists(_newLocation) = False Then
                        Directory.CreateDirectory(_newLocation)
                    End If

                    ' DISTINCT covers FOLDERID and NAMES as well as SERIALNO, so one serial can
                    ' come back several times. The copy uses overwrite True, so repeating it for
                    ' the same serial is harmless.
                    dr = srcOleDB.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & allNewDataStr & ") AND FOLDERID <> '-----' ")
                    While dr.Read
                        ' Dir with vbDirectory returns an empty string when the per-serial folder
                        ' does not exist, so serials with no trend folder are skipped and nothing
                        ' fails.
                        If Dir(_oldLocation & "\" & dr.GetValue(2), vbDirectory) <> "" Then
                            My.Computer.FileSystem.CopyDirectory(_oldLocation & "\" & dr.GetValue(2), _newLocation & "\" & dr.GetValue(2), True)
                        End If
                    End While
                    dr.Close()
                End If


                ' Commit covers only database writes. Folders copied above stay on disk even if
                ' the commit itself throws and the rollback below runs.
                dstOleDB.CommitTrans()
            Catch ex As Exception
                ' The exception is logged, the destination transaction is rolled back, and the
                ' exception is rethrown. The caller sees the failure, and the outer Finally still
                ' disconnects both databases.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                dstOleDB.RollbackTrans()
                Throw ex
            Finally
            End Try
        Finally
            ' Either connection may still be Nothing if its constructor threw, so each one is
            ' checked before Disconnect.
            If (dstOleDB IsNot Nothing) Then
                dstOleDB.Disconnect()
            End If
            If (srcOleDB IsNot Nothing) Then
                srcOleDB.Disconnect()
            End If
        End Try

        ' Reached only when no early return or exception happened.
        Return 0
    End Function

    ''' <summary>
    ''' Copies every row of datReader into tblName column by column, adding offsetID to the ID
    ''' column. For example, source ID 3 with offsetID 42 is written as 45. Column names come from
    ''' the reader, so the destination table needs matching names. The reader is read to the end and
    ''' closed here, so callers pass a freshly opened reader and must not reuse it. idAry is not
    ''' read.
    ''' </summary>
    Private Sub DataReaderToOleDbWithNewID(ByVal tblName As String, ByVal datReader As OleDbDataReader, ByVal dstOleDB As OleDbCon, ByVal idAry As ArrayList, ByVal offsetID As Integer)
        While datReader.Read
            Dim sqlCmd As String
            Dim seperator As String
            sqlCmd = "INSERT INTO " & tblName
            sqlCmd &= " ("
            seperator = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                sqlCmd &= seperator
                sqlCmd &= " " & BracketName(datReader.GetName(i))
                seperator = ","
            Next
            sqlCmd &= ")"
            sqlCmd &= " VALUES ("
            seperator = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                sqlCmd &= seperator
                ' The column name must match "ID" exactly. A column with any other spelling keeps
                ' its source value.
                If datReader.GetName(i) = "ID" Then
                    ' The value and the offset are added before the CLng conversion. The numeric
                    ' result is then formatted as a literal for the destination.
                    sqlCmd &= " " & dstOleDB.Val2SqlStr(CLng(datReader.GetValue(i) + offsetID))
                Else
                    sqlCmd &= " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                End If
                seperator = ","
            Next
            sqlCmd &= ")"
            dstOleDB.ExecuteSql(sqlCmd)
        End While
        ' The reader is closed after the loop, so the next SelectSql on the source connection
        ' starts with no reader still open.
        datReader.Close()
    End Sub

    ''' <summary>
    ''' Copies detail rows for one header. Each row gets a new SEQNO, taken from the destination
    ''' table's own MAX+1, and RELNO is set to relno, the header's new sequence number. For example,
    ''' if BUMP has MAX(SEQNO)=9 and relno=120, two source rows become SEQNO 10 and 11, both with
    ''' RELNO 120. All other columns are copied unchanged, and the reader is closed at the end.
    ''' idAry is not read.
    ''' </summary>
    Private Sub DataReaderToOleDbWithNewSEQ(ByVal tblName As String, ByVal datReader As OleDbDataReader, ByVal dstOleDB As OleDbCon, ByVal idAry As ArrayList, ByVal relno As Integer)
        Dim newSEQ As Integer = 1
        Dim sqlCmd As String
        Dim seperator As String
        sqlCmd = "SELECT MAX(SEQNO)+1 AS NEW_SEQ"
        sqlCmd &= " FROM " & tblName
        ' An empty table yields NULL, so numbering starts at 1. The maximum is taken once per
        ' call, which works because rows of one table are inserted one header at a time inside the
        ' same transaction.
        If dstOleDB.SelectSqlScalar(sqlCmd) Is DBNull.Value Then
            newSEQ = 1
        Else
            newSEQ = CInt(dstOleDB.SelectSqlScalar(sqlCmd))
        End If
        While datReader.Read
            sqlCmd = "INSERT INTO " & tblName
            sqlCmd &= " ("
            seperator = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                sqlCmd &= seperator
                sqlCmd &= " " & BracketName(datReader.GetName(i))
                seperator = ","
            Next
            sqlCmd &= ")"
            sqlCmd &= " VALUES ("
            seperator = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                sqlCmd &= seperator
                If datReader.GetName(i) = "SEQNO" Then
                    sqlCmd &= " " & dstOleDB.Val2SqlStr(newSEQ)
                ElseIf datReader.GetName(i) = "RELNO" Then
                    sqlCmd &= " " & dstOleDB.Val2SqlStr(relno)
                Else
                    sqlCmd &= " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                End If
                seperator = ","
            Next
            sqlCmd &= ")"
            dstOleDB.ExecuteSql(sqlCmd)
            newSEQ += 1
        End While
        datReader.Close()
    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets so that names which are reserved words, such as NAMES
    ''' or DATES, work in the generated INSERT. Names that are Nothing or contain a bracket cannot
    ''' be wrapped this way, so they throw ArgumentException. Inside the import that exception is
    ''' logged and rolls back the transaction.
    ''' </summary>
    Private Shared Function BracketName(ByVal name As String) As String
        If name Is Nothing OrElse name.IndexOfAny(New Char() {"["c, "]"c}) >= 0 Then
            Throw New ArgumentException("Invalid column name: " & name)
        End If
        Return "[" & name & "]"
    End Function

#End Region

End Class
