' Reads a binary flash dump of interval trend logs into database records and per-log .Dat files.
' IntervalTrendFileRead gets the log range from getAdderss and walks it one buffer of
' IntervalSectorSz bytes at a time, looking for &HEE &HEE record markers. The byte four past each
' marker picks the handling: header records start a log through SetHeader, trailer records go to
' SetTrailer, and any other type is a data block streamed through SetData into a .Dat file. Each
' finished log is written with InsertInterval, all inside one sub-transaction that is committed
' after the walk and rolled back on error. GetHeader decodes one header record into tmpGasBase and
' tmpGasLists and creates that log's trend folder.
Option Strict Off
Option Explicit On
Imports System.IO
Imports DockingE2.General
Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 once the whole range is walked and committed, and -9 after an exception. When no
    ''' range is found, the transaction is rolled back and the result keeps its default of 0.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fileno As Integer
        Dim start, ending As Long
        Dim Vdata() As Byte
        Dim IsData As Boolean
        Dim CurrentPtr, EndPtr As Long
        Dim NewLogFlag As Boolean

        Dim GasPtr As Integer
        Dim readPos As Integer
        Dim IsSucc As Boolean
        Dim BufferSz As Integer
        Dim datatyp As Byte
        Dim datFileNo As Integer
        Dim filename As String


        Try

            logOleDB.Begin()

            ' getAdderss fills start, ending and GasPtr from the file. A start of -1 or a GasPtr
            ' of 0 means there is nothing to read.
            Call getAdderss(fpath, start, ending, GasPtr)

            If start = -1 Or GasPtr = 0 Then
                IsSucc = False
                logOleDB.RollbackSubTrans()

                Exit Try
            End If


            fileno = FreeFile()
            FileOpen(fileno, fpath, OpenMode.Binary, OpenAccess.Read)

            BufferSz = IntervalSectorSz

            CurrentPtr = start
            EndPtr = ending + IntervalSectorSz - 1
            readPos = 0
            IsData = False
            ' Vdata holds the buffer read at CurrentPtr, and readPos indexes into it. Every later
            ' read goes through this buffer, and NextOne is given these same variables to move on.
            Vdata = getFlashDump(fileno, CurrentPtr, BufferSz)
            ' NewLogFlag = True means no log is waiting for InsertInterval. It turns False once a
            ' header has been stored.
            NewLogFlag = True

            Do

                ' A record starts with two &HEE bytes, and its type byte sits at offset 4. A
                ' position without a marker is passed to NextOne.
                If (Vdata(readPos) = &HEE And Vdata(readPos + 1) = &HEE) Then
                    datatyp = Vdata(readPos + 4)
                    Select Case datatyp
                        ' Types 0 and &H40 are headers. A log still open from an earlier header is
                        ' inserted first, so two consecutive logs are never merged into one
                        ' insert.
                        Case 0, &H40

                            If NewLogFlag = False Then
                                Call InsertInterval(logOleDB)
                                NewLogFlag = True

                            End If

                            Call ClearIntervalBuffer()
                            ' Both header variants are passed to SetHeader with type 0. IsData
                            ' then allows trailers and data blocks to be handled for this log.
                            Call SetHeader(Vdata, readPos, logOleDB, 0)
                            NewLogFlag = False
                            IsData = True

                        ' Trailer types are applied only while a header has opened a log. A stray
                        ' trailer is skipped through NextOne. IsData is cleared in both cases, so
                        ' data after a trailer is ignored until the next header.
                        Case &H20, &H21, &H22, &H23, &H24, &H25

                            If IsData = True Then
                                Call SetTrailer(Vdata, readPos, logOleDB)
                            Else
                                If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                                    Exit Do
                                End If
                            End If
                            IsData = False

                        Case &H60, &H61, &H62, &H63, &H64, &H65

                            If IsData = True Then
                                Call SetTrailer(Vdata, readPos, logOleDB)
                            Else
                                If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                                    Exit Do
                                End If
                            End If
                            IsData = False


                        ' Any other type is a data block if a log is open. Its .Dat path is built
                        ' from the current GasBase values: main data location plus "_Trend\",
                        ' serial number, folder and log name.
                        Case Else
                            If IsData = True Then
                                filename = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                datFileNo = FreeFile()
                                FileOpen(datFileNo, filename, OpenMode.Binary, OpenAccess.Write)
                                ' Steps past the two marker bytes, so SetData starts on the first
                                ' byte after them.
                                readPos += 2
                                ' Hands records to SetData until the next &HEE &HEE marker. The
                                ' outer loop then finds that marker at readPos and handles it as a
                                ' new record.
                                Do
                                    If (Vdata(readPos) = &HEE And Vdata(readPos + 1) = &HEE) Then
                                        Exit Do
                                    Else

                                        ' SetData must advance readPos, or this loop never reaches a
                                        ' marker, the buffer end or an &HFF byte.
                                        Call SetData(Vdata, readPos, logOleDB, datFileNo)

                                        ' Once readPos runs past the buffer end, or lands on an
                                        ' &HFF byte, the scan moves on through NextOne. A False
                                        ' result from NextOne ends the data block.
                                        If readPos > UBound(Vdata) Then
                                            If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                                                Exit Do
                                            End If
                                        Else
                                            If Vdata(readPos) = &HFF Then
                                                If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                                                    Exit Do
                                                End If
                                            End If

                                        End If
                                    End If
                                Loop
                                ' datFileNo is reset to 0 so the Finally block does not close this
                                ' file a second time.
                                FileClose(datFileNo)
                                datFileNo = 0
                            Else
                                If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                                    Exit Do
                                End If
                            End If
                    End Select
                Else
                    ' A non-marker byte is not parsed. Its position is handed to NextOne, and a
                    ' False result ends the whole scan.
                    If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                        Exit Do
                    End If
                End If
                ' The same bounds and &HFF check runs after every record, so the next pass of the
                ' loop never indexes past UBound(Vdata).
                If readPos > UBound(Vdata) Then
                    If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                        Exit Do
                    End If
                Else
                    If Vdata(readPos) = &HFF Then
                        If Not NextOne(GasPtr, fileno, ending, CurrentPtr, readPos, BufferSz, Vdata) Then
                            Exit Do
                        End If
                    End If
                End If
            Loop

            ' The last log has no following header to trigger its insert, so it is inserted here
            ' after the loop.
            If NewLogFlag = False Then
                Call InsertInterval(logOleDB)
                NewLogFlag = True
            End If

            ' Committed only after every log in the range has been inserted. An exception anywhere
            ' reaches the rollback in the Catch block instead.
            logOleDB.CommitSubTrans()

            IntervalTrendFileRead = 0


        Catch ex As Exception

            ' Message and stack trace go to the application log, the sub-transaction is rolled
            ' back and the result becomes -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            IntervalTrendFileRead = -9

        Finally
            ' Closes a data file that was still open when an exception left the inner loop.
            If datFileNo <> 0 Then
                FileClose(datFileNo)
            End If
            FileClose(fileno)

        End Try
    End Function

    ''' <summary>
    ''' Decodes a header whose first marker byte is at st. A typ of 0 names the log with "iv" and a
    ''' typ of 1 with "al", with Dcount set to 720 for typ 1. Naming and folder creation happen only
    ''' for typ 0 and 1. The function returns True.
    ''' </summary>
    Private Function GetHeader(ByVal vData As Byte(), ByVal st As Integer, ByVal typ As Integer) As Boolean

        Dim i, n, d As Integer
        Dim yrs, Mons As String
        ' Two-byte fields are big-endian. For example, bytes &H01 &H2C give 1 * 256 + 44 = 300.
        tmpGasBase.LogNo = (vData(st + 2) * 256) + vData(st + 3)
        ' A blank text field is replaced by a run of dashes as wide as the field.
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        tmpGasBase.Interval = (vData(st + 58) * 256) + vData(st + 59)

        ' Channel blocks start 60 bytes into the record and take 26 bytes each. Codes 2–7, 66–71
        ' and 34–39 map to channels 0–5. The 2–7 range sets Sampling to 0, 66–71 sets it to 1, and
        ' 34–39 leaves it unchanged. Any other code ends the list.
        st += 60
        Do
            Select Case vData(st)

                Case 2, 3, 4, 5, 6, 7
                    i = vData(st) - 2
                    tmpGasBase.Sampling = 0

                Case 66, 67, 68, 69, 70, 71
                    i = vData(st) - 66
                    tmpGasBase.Sampling = 1

                Case 34, 35, 36, 37, 38, 39
                    i = vData(st) - 34
                Case Else
                    Exit Do
            End Select

            tmpGasLists(i).Names = Trim(logStr(vData, st + 1, 10))

            n = vData(st + 15)
            ' The low nibble gives the decimal places and the high nibble the unit. For example,
            ' &H12 gives Points 2 and unit index 1, which is %LEL.
            tmpGasLists(i).Points = (n And 1) + (n And 2) + (n And 4) + (n And 8)

            n = IIf((n And &H10) = &H10, 1, 0) + IIf((n And &H20) = &H20, 2, 0) + IIf((n And &H40) = &H40, 4, 0) + IIf((n And &H80) = &H80, 8, 0)
            Select Case n

                Case 0
                    tmpGasLists(i).Units = "vol%"
                Case 1
                    tmpGasLists(i).Units = "%LEL"
                Case 2
                    tmpGasLists(i).Units = "ppm"
                Case 3
                    tmpGasLists(i).Units = "ppb"
                Case Else
                    tmpGasLists(i).Units = " "

            End Select

            ' Raw values are scaled by 10^Points. For example, bytes &H03 &HE8 = 1000 with Points
            ' 1 gives a full scale of 100.
            tmpGasLists(i).FullScale = ((CInt(vData(st + 11)) * 256) + vData(st + 12)) / Math.Pow(10, tmpGasLists(i).Points)
            tmpGasLists(i).Digit = ((CInt(vData(st + 13)) * 256) + vData(st + 14)) / Math.Pow(10, tmpGasLists(i).Points)
            ' &HDD&HDD, &HFE&HFE and &HFF&HFF are sentinels mapped to event constants. Any other
            ' pair is treated as a scaled value.
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                tmpGasLists(i).Warning = enumGasEventNODATA
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                tmpGasLists(i).Warning = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                tmpGasLists(i).Warning = enumGasEventNONE
            Else
                tmpGasLists(i).Warning = ((CInt(vData(st + 16)) * 256) + vData(st + 17)) / Math.Pow(10, tmpGasLists(i).Points)
            End If

            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                tmpGasLists(i).Alarm = enumGasEventNODATA
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                tmpGasLists(i).Alarm = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                tmpGasLists(i).Alarm = enumGasEventNONE
            Else
                tmpGasLists(i).Alarm = ((CInt(vData(st + 18)) * 256) + vData(st + 19)) / Math.Pow(10, tmpGasLists(i).Points)
            End If
            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                tmpGasLists(i).Stel = enumGasEventNODATA
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                tmpGasLists(i).Stel = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                tmpGasLists(i).Stel = enumGasEventNONE
            Else
                tmpGasLists(i).Stel = ((CInt(vData(st + 20)) * 256) + vData(st + 21)) / Math.Pow(10, tmpGasLists(i).Points)
            End If

            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                tmpGasLists(i).Twa = enumGasEventNODATA
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                tmpGasLists(i).Twa = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                tmpGasLists(i).Twa = enumGasEventNONE
            Else
                tmpGasLists(i).Twa = ((CInt(vData(st + 22)) * 256) + vData(st + 23)) / Math.Pow(10, tmpGasLists(i).Points)
            End If

            Dim useRatio As Integer
            ' Ratio is set only for %LEL channels whose pair is not &HDD&HDD. The raw code goes
            ' through code2ppm before scaling; every other channel gets the no-data constant.
            If vData(st + 24) = &HDD And vData(st + 25) = &HDD OrElse tmpGasLists(i).Units <> "%LEL" Then
                useRatio = 0
            Else
                useRatio = 1
            End If
            If useRatio = 1 Then
                d = g_ClsOther.code2ppm(CInt(vData(st + 24)) * 256 + CInt(vData(st + 25)))
                tmpGasLists(i).Ratio = d / Math.Pow(10, tmpGasLists(i).Points)
            Else
                tmpGasLists(i).Ratio = enumGasEventNODATA
            End If
            tmpGasLists(i).Enabled = True

            st += 26
        Loop

        ' Codes 8, 40 and 72 mark an optional block of six unscaled two-byte limits. A pair of
        ' &HDD&HDD stores the no-data constant.
        If vData(st) = 8 Or vData(st) = 40 Or vData(st) = 72 Then

            st += 1
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_lo = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_hi = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_lo = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_hi = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_lo = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.vol_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_hi = (vData(st) * 256) + vData(st + 1)
            Else
                tmpGasBase.vol_hi = enumGasEventNODATA
            End If
            st += 2
        End If
        ' One byte is skipped before the date. The month and year are taken from the first two
        ' date bytes and padded to two digits, so 3 becomes "03". The pointer then moves six bytes
        ' past the date.
        st += 1
        tmpGasBase.Dates = logDate(vData, st)
        Mons = Right("0" & CStr(vData(st)), 2)
        yrs = Right("0" & CStr(vData(st + 1)), 2)

        st += 6
        tmpGasBase.LunchBreak = vData(st)
        st += 1
        ' High-range blocks use codes 10–15 for channels 0–5 and take 6 bytes each. They hold the
        ' full scale, the change value, and a point/unit byte at offset 5 that is split the same
        ' way as the channel block's.
        Do
            Select Case vData(st)
                Case 10, 11, 12, 13, 14, 15
                    i = vData(st) - 10
                    With tmpGasLists(i)
                        n = vData(st + 5)
                        .IR_Hi_Point = (n And 1) + (n And 2) + (n And 4) + (n And 8)
                        n = IIf((n And &H10) = &H10, 1, 0) + IIf((n And &H20) = &H20, 2, 0) + IIf((n And &H40) = &H40, 4, 0) + IIf((n And &H80) = &H80, 8, 0)
                        Select Case n

                            Case 0
                                .IR_Hi_Unit = "vol%"
                            Case 1
                                .IR_Hi_Unit = "%LEL"
                            Case 2
                                .IR_Hi_Unit = "ppm"
                            Case 3
                                .IR_Hi_Unit = "ppb"
                            Case Else
                                .IR_Hi_Unit = " "

                        End Select

                        .IR_Hi_FullScale = ((CInt(vData(st + 1)) * 256) + vData(st + 2)) / Math.Pow(10, .IR_Hi_Point)
                        .IR_Hi_Chg = ((CInt(vData(st + 3)) * 256) + vData(st + 4)) / Math.Pow(10, .IR_Hi_Point)
                        st += 6
                    End With
                Case Else
                    Exit Do
            End Select
        Loop

        If typ = 1 Then
            tmpGasBase.Dcount = 720
            ' The name format "ddHHmmss" turns a log dated the 5th at 14:30:00 into "05143000",
            ' which sits between the prefix and the serial number.
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        End If

        If (typ = 0 Or typ = 1) Then

            ' FolderID is "yy/mm". The matching directory under "_Trend\" and the serial number is
            ' created if it does not already exist.
            tmpGasBase.FolderID = yrs + "/" + Mons
            If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If

        End If

        Return True
    End Function

End Class
