' Imports Interval Trend records from a binary flash dump into the database and into per-record
' .Dat files. IntervalTrendFileRead reads the dump one sector at a time and scans it for 0xEE 0xEE
' markers. The byte four past each marker chooses a record header, a block header or a data block.
' It flushes each pending record through InsertInterval, all inside one database transaction.
' GetHeader decodes the fixed header layout into tmpGasBase and tmpGasLists, derives the record
' name and month/year folder, and creates that trend folder on disk.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>Interval Trend File AutoRead</summary>
    ''' <param name="id">登入編號</param>
    ''' <param name="logOleDB">資料庫物件</param>
    ''' <param name="fpath">檔案路徑</param>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer
        Dim FNo As Integer
        Dim FNo2 As Integer
        Dim Address As Long, RcdNo As Long
        Dim DataByte() As Byte
        Dim GasBaseAddress As Long, tmp1 As Long, tmp2 As Long
        Dim ByteIdx As Integer
        ' IntervalDataBegine False means a header has been read but its record is not yet
        ' inserted. SameStatus True means the previous marker was a record header, so a following
        ' block belongs to it.
        Dim SameStatus As Boolean, IntervalDataBegine As Boolean
        Dim SameBitFlag As Integer, ReadSize As Integer
        Dim iKeyNo As Integer
        Try
            ' getAdderss fills the address, record number and key number through these Integer
            ' locals, which are then copied back into the Long variables.
            Dim retAddress As Integer = Address
            Dim retRcdNo As Integer = RcdNo
            getAdderss(fpath, retAddress, retRcdNo, iKeyNo)
            RcdNo = retRcdNo
            Address = retAddress

            ' An address of -1 stops the read before the file is opened or a transaction is begun.
            If Address = -1 Then Return False
            logOleDB.Begin()

            FNo = FreeFile()
            FileOpen(FNo, fpath, OpenMode.Binary, OpenAccess.Read)
            ReadSize = IntervalSectorSz
            ' Rounds the start address down to a sector boundary; with a 512-byte sector, address
            ' 1300 gives Fix(2.54) * 512 = 1024.
            GasBaseAddress = Fix(Address / IntervalSectorSz) * IntervalSectorSz
            ' Upper bound for the outer loop: once GasBaseAddress passes RcdNo + IntervalSectorSz
            ' - 1, the check at the bottom ends the scan.
            tmp1 = RcdNo + IntervalSectorSz - 1
            ByteIdx = 0
            DataByte = getFlashDump(FNo, GasBaseAddress, ReadSize)
            IntervalDataBegine = True
            Do
                ' A marker is two 0xEE bytes; its type byte sits four bytes later at ByteIdx + 4.
                If DataByte(ByteIdx) = &HEE And DataByte(ByteIdx + 1) = &HEE Then
                    Select Case DataByte(ByteIdx + 4)
                        ' Record header. 0x40 differs from 0x00 only in SameBitFlag, and a nonzero
                        ' SameBitFlag stops a later data block from being written.
                        Case &H0, &H40
                            SameBitFlag = DataByte(ByteIdx + 4)
                            ' A new header first inserts the record still pending from the
                            ' previous header, so none is lost or inserted twice.
                            If Not IntervalDataBegine Then
                                InsertInterval(logOleDB)
                                IntervalDataBegine = True
                            End If
                            ClearIntervalBuffer()
                            SetHeader(DataByte, ByteIdx, logOleDB, 0)

                            IntervalDataBegine = False
                            SameStatus = True
                        Case &H20, &H21, &H22, &H23, &H24, &H25 'block header
                            ' A block header is handed to SetTrailer only when it directly follows
                            ' a record header. Otherwise one byte is skipped and scanning resumes.
                            If SameStatus Then SetTrailer(DataByte, ByteIdx, logOleDB) Else ByteIdx = ByteIdx + 1
                            SameStatus = False
                        Case &H60, &H61, &H62, &H63, &H64, &H65 'EXTEND block header
                            If SameStatus Then SetTrailer(DataByte, ByteIdx, logOleDB) Else ByteIdx = ByteIdx + 1
                            SameStatus = False
                        Case Else
                            ' A data block is written only right after a 0x00 header. Any other
                            ' marker type advances a single byte.
                            If SameStatus And SameBitFlag = 0 Then
                                Dim pathData As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                                ' Builds the same _Trend\serial\folder path that GetHeader
                                ' creates, adding the record name and a .Dat extension.
                                Dim path As String = pathData & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                FNo2 = FreeFile()
                                FileOpen(FNo2, path, OpenMode.Binary, OpenAccess.Write)
                                ' Steps past the two 0xEE marker bytes to the first data byte.
                                ByteIdx = ByteIdx + 2

                                Do
                                    ' The data loop ends at the next marker, which the outer loop
                                    ' then handles.
                                    If DataByte(ByteIdx) = &HEE And DataByte(ByteIdx + 1) = &HEE Then Exit Do
                                    SetData(DataByte, ByteIdx, logOleDB, FNo2)
                                    If ByteIdx <= UBound(DataByte) Then
                                        tmp2 = ByteIdx
                                        ' Skips a run of 0x00 padding bytes that starts where
                                        ' SetData left the index.
                                        Do
                                            If DataByte(ByteIdx) <> &H0 Then
                                                Exit Do ' break out of loop
                                            End If
                                            ByteIdx = ByteIdx + 1
                                            If ByteIdx > UBound(DataByte) Then
                                                Exit Do ' break out of loop
                                            End If
                                        Loop
                                        ' Only whole groups of four zeros are skipped: a run of 6
                                        ' zeros gives 6 Mod 4 = 2, so the index backs up 2 and the
                                        ' last two zeros start the next item. The back-up is
                                        ' skipped when the run ends at a marker.
                                        Dim tmp As Integer = (ByteIdx - tmp2) Mod 4
                                        If tmp <> 0 Then
                                            If Not (DataByte(ByteIdx) = &HEE And DataByte(ByteIdx + 1) = &HEE) Then
                                                ByteIdx = ByteIdx - tmp
                                            End If
                                        End If
                                    End If
                                    ' Running past the buffer, or reaching an erased 0xFF byte,
                                    ' moves the scan on through NextOne. A False result ends the
                                    ' data block.
                                    If ByteIdx > UBound(DataByte) Then
                                        If Not NextOne(iKeyNo, FNo, RcdNo, GasBaseAddress, ByteIdx, ReadSize, DataByte) Then Exit Do
                                    Else
                                        If DataByte(ByteIdx) = &HFF Then
                                            Debug.Print("interval BLANK found")
                                            If Not NextOne(iKeyNo, FNo, RcdNo, GasBaseAddress, ByteIdx, ReadSize, DataByte) Then Exit Do
                                        End If
                                    End If
                                Loop
                                ' FNo2 is reset after closing so the Finally block does not close
                                ' it a second time.
                                FileClose(FNo2)
                                FNo2 = 0
                            Else
                                ByteIdx = ByteIdx + 1
                            End If
                    End Select
                Else
                    ByteIdx = ByteIdx + 1
                End If

                ' At the last byte of the buffer, NextOne is asked for more data, and the outer
                ' loop ends if it returns False.
                If ByteIdx = UBound(DataByte) Then
                    If Not NextOne(iKeyNo, FNo, RcdNo, GasBaseAddress, ByteIdx, ReadSize, DataByte) Then Exit Do
                Else
                    If DataByte(ByteIdx) = &HFF Then
                        ' Two consecutive 0xFF bytes past offset 512 are treated as erased space,
                        ' but only once the sector base is beyond RcdNo. NextOne is then called.
                        If ByteIdx > 512 And ByteIdx < UBound(DataByte) Then
                            If GasBaseAddress > RcdNo Then
                                If DataByte(ByteIdx + 1) = &HFF Then
                                    If Not NextOne(iKeyNo, FNo, RcdNo, GasBaseAddress, ByteIdx, ReadSize, DataByte) Then Exit Do
                                End If
                            End If
                        End If
                    End If
                End If
                If GasBaseAddress > tmp1 Then Exit Do
            Loop
            ' Inserts the last pending record, which no later header flushed.
            If Not IntervalDataBegine Then
                InsertInterval(logOleDB)
                IntervalDataBegine = True
            End If
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            ' Logs the sector base being read when the failure happened, then the message and
            ' stack trace.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, GasBaseAddress)
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            If FNo2 <> 0 Then FileClose(FNo2)
            FileClose(FNo)
        End Try
    End Function

    ''' <summary>
    ''' Decodes a record header whose 0xEE 0xEE marker starts at st. It fills tmpGasBase and
    ''' tmpGasLists and names the record by typ: 0 gives "iv", 1 gives "al" with Dcount 720. It
    ''' returns True, and exceptions from bad offsets reach the caller.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        Dim vPage As Integer, j As Integer
        Dim tmp As Integer, strYear As String, strMonth As String, d As Integer
        With tmpGasBase
            ' Two-byte values are big-endian: bytes 0x01 0x2C give 1 * 256 + 44 = 300.
            .LogNo = CInt(vData(st + 2)) * 256 + vData(st + 3)
            ' A blank text field is replaced by dashes as wide as the field: 16 for the user and
            ' station IDs, 20 for the serial number.
            .UserID = CStr(IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16)))
            .StationID = CStr(IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16)))
            .SerialNo = CStr(IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20)))
            .Interval = CInt(vData(st + 58)) * 256 + vData(st + 59)
            ' Gas entries start at offset 60. Each is 26 bytes long and led by a tag byte.
            st = st + 60
            Do
                ' The tag gives the channel index 0 to 5 and the sampling mode; 0x44 gives j = 2
                ' and Sampling = 1. The 0x22 to 0x27 tags leave Sampling unchanged, and any other
                ' byte ends the list.
                Select Case vData(st)
                    Case &H2, &H3, &H4, &H5, &H6, &H7
                        j = vData(st) - 2
                        .Sampling = 0
                    Case &H42, &H43, &H44, &H45, &H46, &H47
                        j = vData(st) - 66
                        .Sampling = 1
                    Case &H22, &H23, &H24, &H25, &H26, &H27
                        j = vData(st) - 34
                    Case Else
                        Exit Do
                End Select
                tmpGasLists(j).Names = Trim(logStr(vData, st + 1, 10))
                vPage = vData(st + 15)
                ' The low nibble of the page byte is the number of decimal places and the high
                ' nibble is the unit code. 0x21 gives Points 1 and unit code 2, which is "ppm".
                tmpGasLists(j).Points = (vPage And 1) + (vPage And 2) + (vPage And 4) + (vPage And 8)
                vPage = IIf(vPage And 16, 1, 0) + IIf(vPage And 32, 2, 0) + IIf(vPage And 64, 4, 0) + IIf(vPage And 128, 8, 0)
                Select Case vPage
                    Case 0 : tmpGasLists(j).Units = "vol%"
                    Case 1 : tmpGasLists(j).Units = "%LEL"
                    Case 2 : tmpGasLists(j).Units = "ppm"
                    Case 3 : tmpGasLists(j).Units = "ppb"
                    Case Else
                        tmpGasLists(j).Units = " "
                End Select
                ' Raw values are scaled by 10 ^ Points; bytes 0x03 0xE8 with Points 1 give 1000 /
                ' 10 = 100.0.
                tmpGasLists(j).FullScale = CSng((CInt(vData(st + 11)) * 256 + vData(st + 12)) / (10 ^ tmpGasLists(j).Points))
                tmpGasLists(j).Digit = CSng((CInt(vData(st + 13)) * 256 + vData(st + 14)) / (10 ^ tmpGasLists(j).Points))
                ' Each limit pair uses sentinels: 0xDD 0xDD means no data, 0xFE 0xFE impossible
                ' and 0xFF 0xFF none. Other values are scaled like FullScale.
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    tmpGasLists(j).Warning = enumGasEventNODATA
                Else
                    If vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                        tmpGasLists(j).Warning = enumGasEventIMPOSSIBLE
                    Else
                        If vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                            tmpGasLists(j).Warning = enumGasEventNONE
                        Else
                            tmpGasLists(j).Warning = CSng((CInt(vData(st + 16)) * 256 + vData(st + 17)) / (10 ^ tmpGasLists(j).Points))
                        End If
                    End If
                End If
                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    tmpGasLists(j).Alarm = enumGasEventNODATA
                Else
                    If vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                        tmpGasLists(j).Alarm = enumGasEventIMPOSSIBLE
                    Else
                        If vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                            tmpGasLists(j).Alarm = enumGasEventNONE
                        Else
                            tmpGasLists(j).Alarm = CSng((CInt(vData(st + 18)) * 256 + vData(st + 19)) / (10 ^ tmpGasLists(j).Points))
                        End If
                    End If
                End If
                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    tmpGasLists(j).Stel = enumGasEventNODATA
                Else
                    If vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                        tmpGasLists(j).Stel = enumGasEventIMPOSSIBLE
                    Else
                        If vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                            tmpGasLists(j).Stel = enumGasEventNONE
                        Else
                            tmpGasLists(j).Stel = CSng((CInt(vData(st + 20)) * 256 + vData(st + 21)) / (10 ^ tmpGasLists(j).Points))
                        End If
                    End If
                End If
                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    tmpGasLists(j).Twa = enumGasEventNODATA
                Else
                    If vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                        tmpGasLists(j).Twa = enumGasEventIMPOSSIBLE
                    Else
                        If vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                            tmpGasLists(j).Twa = enumGasEventNONE
                        Else
                            tmpGasLists(j).Twa = CSng((CInt(vData(st + 22)) * 256 + vData(st + 23)) / (10 ^ tmpGasLists(j).Points))
                        End If
                    End If
                End If
                If Not (vData(st + 24) = &HDD And vData(st + 25) = &HDD) Then
                    ' The ratio goes through code2ppm before scaling, and only 0xDD 0xDD is
                    ' treated as a sentinel here.
                    d = g_ClsOther.code2ppm(CInt(vData(st + 24)) * 256 + vData(st + 25))
                    tmpGasLists(j).Ratio = CSng(d / (10 ^ tmpGasLists(j).Points))
                Else
                    tmpGasLists(j).Ratio = enumGasEventNODATA
                End If
                tmpGasLists(j).Enabled = True
                st = st + 26
            Loop

            ' An optional block tagged 0x08, 0x28 or 0x48 holds six unscaled 16-bit ranges in
            ' order: LEL, ppm and vol, each low then high.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st = st + 1
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .LEL_lo = CInt(vData(st)) * 256 + vData(st + 1) Else .LEL_lo = enumGasEventNODATA
                st = st + 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .LEL_hi = CInt(vData(st)) * 256 + vData(st + 1) Else .LEL_hi = enumGasEventNODATA
                st = st + 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .ppm_lo = CInt(vData(st)) * 256 + vData(st + 1) Else .ppm_lo = enumGasEventNODATA
                st = st + 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .ppm_hi = CInt(vData(st)) * 256 + vData(st + 1) Else .ppm_hi = enumGasEventNODATA
                st = st + 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .vol_lo = CInt(vData(st)) * 256 + vData(st + 1) Else .vol_lo = enumGasEventNODATA
                st = st + 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then .vol_hi = CInt(vData(st)) * 256 + vData(st + 1) Else .vol_hi = enumGasEventNODATA
                st = st + 2
            End If
            ' Skips the byte that ended the gas list or follows the optional range block, so st
            ' lands on the six date bytes.
            st = st + 1
            .Dates = logDate(vData, st)
            ' The first two date bytes become two-digit strings that form FolderID as
            ' "strMonth/strYear".
            strYear = Right("0" & CStr(vData(st)), 2)
            strMonth = Right("0" & CStr(vData(st + 1)), 2)
            ' The six date bytes are followed by one LunchBreak byte and then any 6-byte IR
            ' entries.
            st = st + 6
            .LunchBreak = vData(st)
            st = st + 1
            Do
                Select Case vData(st)
                    ' Tags 0x0A to 0x0F give channels 0 to 5. The page byte at +5 is split into
                    ' decimal places and unit code the same way as for the gas entries.
                    Case &HA, &HB, &HC, &HD, &HE, &HF
                        j = vData(st) - 10
                        With tmpGasLists(j)
                            tmp = vData(st + 5)
                            .IR_Hi_Point = (tmp And 1) + (tmp And 2) + (tmp And 4) + (tmp And 8)
                            tmp = IIf(tmp And 16, 1, 0) + IIf(tmp And 32, 2, 0) + IIf(tmp And 64, 4, 0) + IIf(tmp And 128, 8, 0)
                            Select Case tmp
                                Case 0 : .IR_Hi_Unit = "vol%"
                                Case 1 : .IR_Hi_Unit = "%LEL"
                                Case 2 : .IR_Hi_Unit = "ppm"
                                Case 3 : .IR_Hi_Unit = "ppb"
                                Case Else
                                    .IR_Hi_Unit = " "
                            End Select
                            .IR_Hi_FullScale = CSng((CInt(vData(st + 1)) * 256 + vData(st + 2)) / (10 ^ .IR_Hi_Point))
                            .IR_Hi_Chg = CSng((CInt(vData(st + 3)) * 256 + vData(st + 4)) / (10 ^ .IR_Hi_Point))
                            st = st + 6
                        End With
                    Case Else
                        Exit Do
                End Select
            Loop
            If typ = 1 Then
                tmpGasBase.Dcount = 720
                ' The name is the prefix, the timestamp as day, hour, minute and second, and the
                ' serial number. Day 5 at 14:03:09 gives "al05140309_" followed by the serial.
                tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
            ElseIf typ = 0 Then
                tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
            End If
            If typ = 0 Or typ = 1 Then
                ' FolderID is "month/year" from the first two date bytes, and its SwitchRL form
                ' becomes the last folder of the trend path.
                tmpGasBase.FolderID = strMonth & "/" & strYear
                Dim path As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)
                ' The folder is created only when missing, so a later write of the .Dat file under
                ' this path has a directory to go into.
                If System.IO.Directory.Exists(path) = False Then
                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
                End If
            End If
            Return True
        End With

    End Function

End Class
