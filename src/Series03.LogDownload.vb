' Copies the device's flash memory into a binary dump file and parses that dump into the database.
' DownloadLogs dumps the whole flash. It then holds a process-wide lock and one transaction while
' it runs the interval-trend, alarm, trouble, calibration and power-event readers over the same
' file, and afterwards returns the cradle to standby. FlashMemoryPartRead dumps only the
' calibration sector and parses calibration history from it. IntervalTrendFileRead walks the
' interval area chunk by chunk through NextOne, which reads a span from the open dump file, wraps
' once at the area's end for record type 3 and resets the caller's byte index to 0. The Downloaded
' flag is shared state: it is set before the dump and cleared by any step that fails.
Imports System.Runtime.InteropServices
Imports DockingE2.General
Partial Public Class Series03
    Inherits BaseDevice

#Region " - Variables - "
#Region " - Private - "
   

#End Region ' Private

#Region " - Friend/Public - "

#End Region

#End Region ' Variables

#Region " - Device Functions - "

    Friend Overrides Function DownloadLogs() As Integer
        Dim fileLog As String = "", dbCon As OleDbCon = Nothing
        Dim cmd As String, sttResult As Integer

        Try
            cmd = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim((SerialNo)), "", "")
            g_MainForm.WriteLogList(1, cmd)


            ' The dump path is built from the serial number, passed through ValideName, and the
            ' model, so every download of the same device and model targets the same file in the
            ' log folder under the startup directory.
            fileLog = Application.StartupPath & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"


            ' Set before anything runs; each failing step below clears it, and at the end it
            ' decides whether the success message is logged.
            Downloaded = True

            ' Read memory flash
            sttResult = GetBinDump(fileLog, 0, FLASH_SIZE / IRDA_GETN - 1)

            ' A failed dump returns the dump's own code at once; the Finally below still runs but
            ' has no connection to release.
            If sttResult <> 0 Then
                Downloaded = False

                ' Display on the log window                
                cmd = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim((SerialNo)), "", "")
                g_MainForm.WriteLogList(1, cmd)

                ' Return error code
                Return sttResult
            End If


            ' The device stays Busy through the whole parse and only goes back to Standby after
            ' the lock section has ended.
            Status = EnumStatus.Busy
            Cradle.EnablePolling = True

            ' Begin to read log
            dbCon = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            Dim objId As Integer = Me.ID

            ' The lock object is an interned string literal, so any code in the process that locks
            ' on the same literal text is serialized with this block.
            SyncLock "<database-password>"

                Try

                    ' Begin Trans
                    dbCon.BeginTrans()

                    ' Reader results only change Downloaded, never the function's result, which
                    ' stays 0 unless an exception reaches the Catch below and sets -9.
                    sttResult = IntervalTrendFileRead(objId, dbCon, fileLog)
                    If sttResult <> 0 Then
                        Downloaded = False
                    Else

                        Downloaded = True

                    End If

                    sttResult = AlarmTrendFileRead(objId, dbCon, fileLog)
                    If sttResult <> 0 Then
                        Downloaded = False
                    End If


                    sttResult = AlarmEventFileRead(objId, dbCon, fileLog)
                    If sttResult <> 0 Then
                        Downloaded = False
                    End If


                    sttResult = TroubleEventFileRead(objId, dbCon, fileLog)
                    If sttResult <> 0 Then
                        Downloaded = False
                    End If


                    ' Unlike FlashMemoryPartRead, this call passes an empty cradle number, a fixed
                    ' 1/1/1900 date and True as the last argument.
                    sttResult = CalibrationHistoryFileRead("", #1/1/1900#, dbCon, fileLog, True)
                    If sttResult <> 0 Then
                        Downloaded = False
                    End If


                    sttResult = PowerOnOffEventFileRead(objId, dbCon, fileLog)
                    If sttResult <> 0 Then
                        Downloaded = False
                    End If


                    ' Commit Trans
                    dbCon.CommitTrans()

                    ' The success message is logged only when the dump and every reader above
                    ' returned 0.
                    If Downloaded Then
                        ' Display on the log window
                        cmd = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim((SerialNo)), "", "")
                        g_MainForm.WriteLogList(1, cmd)

                    End If

                Catch th As Threading.ThreadAbortException

                Catch ex As Exception
                    ' Any exception from a reader or from the commit rolls back the outer
                    ' transaction and logs a generic failure message.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

                    dbCon.RollbackTrans()
                    Downloaded = False

                    cmd = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, cmd)

                    ' The -9 is kept while the Standby status, LED writes and auto power-off step
                    ' below still run after a database failure.
                    DownloadLogs = -9

                End Try

            End SyncLock

        Finally
            ' Runs on every exit, including the early return, so the connection is always
            ' released.
            If dbCon IsNot Nothing Then
                dbCon.Disconnect
                dbCon = Nothing
            End If
        End Try

        ' Reached only when the dump succeeded. LED failures here are logged only and do not
        ' change the result.
        Try

            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()

            ' Write Cradle LED
            sttResult = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            ' A failed LED write is reported together with the cradle's port, and the second write
            ' still runs.
            If sttResult <> 0 Then
                ' Display on the log window                                
                cmd = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, cmd)

            End If


            ' Write Cradle LED
            sttResult = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If sttResult <> 0 Then
                ' Display on the log window                                
                cmd = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, cmd)

            End If


            ' Auto power-off is set to the configured number of seconds from now; a setting of 60
            ' at 10:00:00 gives 10:01:00.
            Me.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function


    ''' <summary>
    ''' Returns -9 when the partial dump fails or anything throws, and otherwise the calibration
    ''' reader's own code.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradleNo As String, ByVal calDatePc As Date) As Integer
        Dim sttResult As Integer
        Dim dbCon As OleDbCon = Nothing,
            flashStartAdd As Integer, flashEndAdd As Integer

        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)

        ' Read data from Flash memory to create file in Hiden format
        Try

            ' The block range covers only the calibration sector. With an illustrative sector
            ' start of 8192, 4096 bytes of size and 256 bytes per block, the range is blocks 32 to
            ' 47, and the Double quotient is rounded when it is stored in the Integer.
            flashStartAdd = (CalibrationSectorSp / IRDA_GETN)
            flashEndAdd = flashStartAdd + CalibrationSectorSz / IRDA_GETN - 1
            ' A failed partial dump returns -9 before any connection is opened.
            If Not GetBinDump2(FilePath, flashStartAdd, flashEndAdd, 0) Then Return -9


            ' No transaction is begun here, unlike DownloadLogs; the calibration reader works
            ' directly on this connection.
            dbCon = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            sttResult = Me.CalibrationHistoryFileRead(cradleNo, calDatePc, dbCon, FilePath, False)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            sttResult = -9

        Finally

            If dbCon IsNot Nothing Then
                dbCon.Disconnect
                dbCon = Nothing
            End If
        End Try
        Return sttResult
    End Function


     ''' <summary>
     ''' Reads the next stp bytes of the dump into bt at adr and reports in adr_next where the
     ''' following read starts. It also resets the caller's index st to 0. It returns False at the
     ''' end of the area, or when the chunk starts with erased bytes.
     ''' </summary>
     Public Function NextOne(ByRef rec_type As Integer, ByVal fno As Integer, ByVal eSec As Long, ByRef adr As Long, ByRef adr_next As Long, _
                            ByRef st As Integer, ByRef stp As Integer, ByRef bt() As Byte) As Boolean
        Dim tt() As Byte, i, ln As Integer
        ' Reads are bounded by the end of the sector that starts at eSec. A read past that end
        ' fails and leaves bt, st and adr_next = adr unchanged.
        If rec_type <> 3 Then

            If adr + stp <= eSec + IntervalSectorSz Then
                bt = getFlashDump(fno, adr, stp)
                adr_next = adr + stp
            Else
                NextOne = False
                adr_next = adr
                Exit Function
            End If

        Else

            ' For record type 3 the interval area is read as a ring that ends at IntervalSectorEp
            ' + IntervalSectorSz.
            If (adr <> -1) And (adr + stp <= IntervalSectorEp + IntervalSectorSz) Then
                bt = getFlashDump(fno, adr, stp)
                adr_next = adr + stp
            Else

                ' For example, with an area end of 1000, adr 980 and stp 95, ln is 20: 20 tail
                ' bytes are read at 980, 75 bytes are read from IntervalSectorSp, and adr_next
                ' becomes IntervalSectorSp + 75.
                ln = IntervalSectorEp + IntervalSectorSz - adr
                If adr = -1 Then
                    ln = 0
                End If
                If ln > 0 Then
                    bt = getFlashDump(fno, adr, ln)
                Else
                    ' When no tail is read, the caller's adr is moved to IntervalSectorSp through
                    ' ByRef.
                    adr = IntervalSectorSp
                End If

                tt = getFlashDump(fno, IntervalSectorSp, stp - ln)

                ' bt keeps the ln tail bytes, is grown to stp bytes, and the head bytes are copied
                ' in after them.
                ReDim Preserve bt(0 To stp - 1)
                For i = 0 To UBound(tt)
                    bt(ln + i) = tt(i)
                Next i
                adr_next = IntervalSectorSp + stp - ln
                ' rec_type -1 sends every later call down the linear branch, so the walk wraps at
                ' most once.
                rec_type = -1
            End If
        End If

        ' Each successful read restarts the caller's parse at the start of the new buffer.
        st = 0
        ' Two FF bytes mean erased flash. This is reported as no more data even though bt and
        ' adr_next have already been updated.
        If bt(0) = &HFF And bt(1) = &HFF Then
            NextOne = False
        Else
            NextOne = True
        End If
    End Function


    ' Trend and Event downloading
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer


        ' Read interval trend
        Dim tmg_head As Long, tmg_next As Long
        Dim fno As Integer
        Dim buf() As Byte
        Dim num_read As Integer, flag_first, flag_no_pending As Boolean
        Dim i, rec_type As Integer
        Dim tmg_s, tmg_e As Long



        Try
            '------------------------------------------
            logOleDB.Begin()


            ' getAdderss fills in the start address, the end sector and the record type that
            ' NextOne uses for its bounds.
            getAdderss(fpath, tmg_s, tmg_e, rec_type)

            ' An unset start of -1 or a record type of 0 means there is nothing to read; False
            ' converts to 0, so the caller sees success.
            If tmg_s = -1 Or rec_type = 0 Then

                IntervalTrendFileRead = False
                logOleDB.RollbackSubTrans()
                Exit Function
            End If
            '------------------------------------------------------


            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)


            ' Get number of chars read
            num_read = IntervalSectorSz

            ' Get flash dump of interval trend
            tmg_head = tmg_s

            i = 0
            flag_first = False
            ' The walk begins with one sector-sized chunk read at the start address.
            buf = getFlashDump(fno, tmg_head, num_read)
            flag_no_pending = True


            Do


                '                   Interval trend                                         
                ' Check end of file
                If (buf(i) = &HEE) And (buf(i + 1) = &HEE) Then

                    ' The byte four past an EE EE marker selects the record kind. 0 and 64 start a
                    ' session header, 32 to 37 and 96 to 101 are handled as trailers, and any
                    ' other value starts a data run.
                    Select Case buf(i + 4)
                        Case 0, 64
                            ' A session is inserted only when the next header or the end of the
                            ' loop is reached. flag_no_pending False means one is still pending.
                            If Not flag_no_pending Then
                                ' Insert into database
                                InsertInterval(logOleDB)
                                flag_no_pending = True
                            End If
                            ' A session header is 95 bytes long; SetHeader parses it after
                            ' tmg_head has been moved past it.
                            If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, 95, buf) Then
                                ' End Of File
                                Exit Do
                            End If
                            tmg_head = tmg_next
                            ClearIntervalBuffer() 'Initialize Interval event class
                            SetHeader(buf, i, logOleDB, 0)
                            flag_no_pending = False
                            flag_first = True
                            If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                            End If


                        ' A trailer is parsed only when it directly follows a header; otherwise a
                        ' fresh chunk is loaded and the marker is passed over.
                        Case 32, 33, 34, 35, 36, 37
                            If flag_first Then
                                ' search end of sector
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, &H1E, buf) Then
                                    ' End of file
                                    Exit Do
                                End If
                                tmg_head = tmg_next

                                ' SetTrailer parses the 30-byte (&H1E) trailer, and the walk then
                                ' jumps to the start of the next sector, skipping the rest of this
                                ' one.
                                SetTrailer(buf, i, logOleDB)

                                ' Search next sector
                                tmg_head = Fix(tmg_head / IntervalSectorSz) * IntervalSectorSz + IntervalSectorSz
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                                    ' End Of File
                                    Exit Do
                                End If
                            Else
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                                    ' End Of File
                                    Exit Do
                                End If
                            End If
                            flag_first = False

                        ' Same handling as the 32 to 37 group.
                        Case 96, 97, 98, 99, 100, 101
                            If flag_first Then

                                ' search end of sector
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, &H1E, buf) Then
                                    ' End of file
                                    Exit Do
                                End If
                                tmg_head = tmg_next


                                SetTrailer(buf, i, logOleDB)

                                ' Search next sector
                                tmg_head = Fix(tmg_head / IntervalSectorSz) * IntervalSectorSz + IntervalSectorSz
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                                    ' End Of File
                                    Exit Do
                                End If


                            Else
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                                    ' End Of File
                                    Exit Do
                                End If

                            End If
                            flag_first = False

                        Case Else

                            ' A data run counts only right after a header; runs met at any other
                            ' time are skipped.
                            If (flag_first = True) Then

                                Dim sFileSaveAs As String
                                sFileSaveAs = (g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\") & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                Dim iFileNo As Integer = FreeFile()
                                ' The run's values are written to a per-gas .Dat file under a
                                ' _Trend folder next to the main data file, and the Finally closes
                                ' it even when Exit Do leaves the loops.
                                FileOpen(iFileNo, sFileSaveAs, OpenMode.Binary, OpenAccess.Write)
                                Try

                                ' Steps past the two marker bytes and moves tmg_head by the same
                                ' offset; the data is then read in 4-byte steps.
                                i += 2 ' Move to next byte
                                tmg_head = tmg_head + i

                                ' This Exit Do is outside the inner Do, so it ends the whole walk.
                                If NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, 4, buf) = False Then : Exit Do : End If
                                tmg_head = tmg_next

                                Do
                                    ' A new EE EE marker ends the run, and a chunk is reloaded so
                                    ' the outer loop can classify it; this Exit Do leaves only the
                                    ' inner loop.
                                    If buf(i) = &HEE And buf(i + 1) = &HEE Then
                                        NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf)
                                        Exit Do
                                    End If

                                    ' SetData stores the record and writes to iFileNo; the checks
                                    ' after it assume it has moved i forward.
                                    SetData(buf, i, logOleDB, iFileNo)

                                    ' When the index is past the buffer or sits on an erased FF
                                    ' byte, the next 4 bytes are fetched.
                                    If i > UBound(buf) Then
                                        tmg_head = tmg_next
                                        ' Read next
                                        If NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, 4, buf) = False Then : Exit Do : End If
                                    Else
                                        If buf(i) = &HFF Then
                                            tmg_head = tmg_next
                                            ' read next
                                            If NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, 4, buf) = False Then : Exit Do : End If
                                        End If
                                    End If

                                    ' DoEvents keeps the form responsive during a long parse.
                                    System.Windows.Forms.Application.DoEvents()
                                Loop

                                Finally
                                    FileClose(iFileNo)
                                End Try


                            Else
                                If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                                    ' End of file
                                    Exit Do
                                End If
                            End If
                    End Select

                Else
                    ' With no marker at i, search_EEEE scans from tmg_head to the end of the
                    ' interval area for the next marker, and the walk resumes there.
                    tmg_head = search_EEEE(fno, tmg_head, IntervalSectorEp + IntervalSectorSz - 1)
                    If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                        ' End Of file
                        Exit Do
                    End If
                End If


                ' After any record, an index past the buffer loads the next chunk, and an FF byte
                ' skips to the next sector boundary.
                If i > UBound(buf) Then
                    If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                        ' End Of File
                        Exit Do
                    End If
                Else
                    If buf(i) = &HFF Then
                        ' For example, with IntervalSectorSz 4096, tmg_head 5000 gives Fix(1.22) *
                        ' 4096 + 4096 = 8192; a head already at 8192 goes on to 12288, a whole
                        ' sector later.
                        tmg_head = Fix(tmg_head / IntervalSectorSz) * IntervalSectorSz + IntervalSectorSz
                        If Not NextOne(rec_type, fno, tmg_e, tmg_head, tmg_next, i, num_read, buf) Then
                            ' End Of file
                            Exit Do
                        End If
                    End If

                End If

                System.Windows.Forms.Application.DoEvents()

            Loop



            ' The last session has no following header, so it is flushed here.
            If Not flag_no_pending Then
                ' Insert into database
                InsertInterval(logOleDB)
                flag_no_pending = True
            End If

            ' Only this reader's sub-transaction is committed here; the caller still owns the
            ' outer transaction.
            logOleDB.CommitSubTrans()
            IntervalTrendFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            ' The rollback undoes only this reader's rows, and the -9 makes the caller clear
            ' Downloaded.
            logOleDB.RollbackSubTrans()
            IntervalTrendFileRead = -9

        Finally
            ' The dump file is closed on every exit path.
            FileClose(fno)

        End Try
    End Function

#End Region ' Device Functions

End Class
