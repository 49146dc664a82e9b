' Parses a device log header from a byte buffer into a base record and up to six per-gas slots,
' then builds a record name and folder ID and makes sure a trend directory exists. GetHeader and
' SetHeader walk the same layout in the same order: a 60-byte identity header, a run of 26-byte
' gas blocks, an optional 13-byte range block, one skipped byte, the date bytes, and a lunch-break
' byte. GetHeader fills tmpGasBase and tmpGasLists, reads extra 6-byte high-range sensor blocks,
' and works on its own copy of the offset. SetHeader fills GasBase and GasLists, reads a TWA type
' byte instead, moves the caller's offset forward, and returns False on any exception. The buffer
' must hold the whole layout, because every field is read at a fixed offset from st.
Imports System.Math
Imports System.Data.OleDb

Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Fills tmpGasBase and tmpGasLists from the header that starts at vData(st), and typ selects
    ''' the name prefix. st is passed ByVal, so the caller's offset does not move, and any indexing
    ''' error reaches the caller as an exception.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        Dim vID As Integer
        Dim i As Integer
        Dim k As Integer
        Dim d As Integer
        Dim Folder1 As String
        Dim Folder2 As String
        Dim SettingList() As String
        With tmpGasBase
            ' 16-bit values are big-endian, high byte first: bytes 0x01 and 0x2C give 1*256 + 44 =
            ' 300. Bytes st+0, st+1 and st+4 are not read here.
            .LogNo = CInt(vData(st + 2)) * 256L + CInt(vData(st + 3))
            ' A text field that trims to empty is replaced by dashes of the same width: 16 for the
            ' user and station IDs, 20 for the serial number. The serial number also feeds the
            ' record name and directory path below.
            .UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            .StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            .SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
            .Interval = CInt(vData(st + 58)) * 256L + CInt(vData(st + 59))
            ' Moves past the 60-byte identity header, so st now points at the lead byte of the
            ' first gas block.
            st += 60

            ' Each pass decodes one 26-byte gas block. The loop ends at the first lead byte that
            ' is not 0x02–0x07, 0x22–0x27 or 0x42–0x47, and st is left pointing at that byte.
            Do
                '********************************************************************
                '(1) 읽기
                '********************************************************************
                ' -----------------------------------------------------------------------------
                '   데이터 전송
                '   Tx : Status
                '   Raw : [STX S1 S2 LEN DAT xx xx xx R_ETX CHK ETX]
                '   DAT : Equip(1) + Page(1) + Items(1) + Upper ( 2 ~ 69 byte ) ' 
                Select Case vData(st)
                    ' The three lead-code ranges map to the same slot indexes 0–5: 0x02 maps to
                    ' slot 0, 0x22 (34) maps to slot 0, and 0x42 (66) maps to slot 0.
                    Case &H2 To &H7 'new Not Stop & Manual Setting
                        '   USER 수동 단위 421xx ---> 자동 단위 4219x
                        '   2    3    4    5    6   7  
                        '   21   22   23   24   25  26 
                        vID = vData(st) - 2
                        ' Sampling belongs to the base record, not to a slot, so the last
                        ' 0x02–0x07 or 0x42–0x47 block read sets it. Blocks led by 0x22–0x27 leave
                        ' it unchanged.
                        .Sampling = 0
                    Case &H42 To &H47
                        '   44    45     46     47    
                        '   64    65     66     67   
                        vID = vData(st) - 66
                        .Sampling = 1
                    Case &H22 To &H27
                        vID = vData(st) - 34
                    ' Both this case and Case Else end the loop, so the byte that stops it, such
                    ' as 0x08 or 0x28, is examined again after the loop.
                    Case &H8, &HA To &H1F, &H28, &H2A To &H3F
                        Exit Do
                    Case Else
                        Exit Do
                End Select
                ' The name is the text read by logStr from the 10 bytes after the lead byte. The
                ' numeric fields start at offset 11.
                tmpGasLists(vID).Names = Trim(logStr(vData, st + 1, 10))

                '------------------------------------------------------
                '   <자동검교정상태설정>
                '   00001111b ; 
                '   bit(0~3) ; 소숫점자리수
                '   bit(4~7) ; 단위  % VOL ppm ppb
                i = vData(st + 15)
                ' The low nibble of the format byte is the number of decimal places. Adding the
                ' four masked bits gives the same result as i And &HF, so 0x21 gives Points = 1.
                tmpGasLists(vID).Points = (i And &H1) + (i And &H2) + (i And &H4) + (i And &H8)
                ' The high nibble becomes the unit code: 0x21 has bit 5 set, so its code is 2,
                ' which means ppm. Codes above 3 give a single-space unit.
                i = IIf((i And &H10) = &H10, 1, 0) + IIf((i And &H20) = &H20, 2, 0) + IIf((i And &H40) = &H40, 4, 0) + IIf((i And &H80) = &H80, 8, 0)
                Select Case i
                    Case 0 : tmpGasLists(vID).Units = "vol%"
                    Case 1 : tmpGasLists(vID).Units = "%LEL"
                    Case 2 : tmpGasLists(vID).Units = "ppm"
                    Case 3 : tmpGasLists(vID).Units = "ppb"
                    Case Else : tmpGasLists(vID).Units = " "
                End Select

                'Tx: 00  = dat(0)
                'Tx: 28  = dat(1)
                'Tx: 01  = dat(2)
                'Tx: 13  = dat(3)
                'Tx: AB  = dat(4)
                'Tx: 00  = dat(5)
                'Tx: 87  = dat(6)
                'Tx: 00  = dat(7)
                'Tx: 00  = dat(8)
                'Tx: 00  = dat(9)
                'Tx: 0A  = dat(10)
                'Tx: 26  = dat(11)
                'Tx: 00  = dat(12)
                'Tx: D6  = dat(13)
                'Tx: 00  = dat(14)
                'Tx: 0C  = dat(15)
                'Tx: FF  = dat(16)
                'Tx: FF  = dat(17)
                'Tx: 0B  = dat(18)
                'Tx: 18  = dat(19)
                'Tx: 04  = dat(20)
                'Tx: 60  = dat(21)

                tmpGasLists(vID).FullScale = CInt(CLng(vData(st + 11)) * 256 + vData(st + 12)) / 10 ^ tmpGasLists(vID).Points
                ' Digit uses the same scaling as FullScale, the big-endian value divided by
                ' 10^Points: bytes 0x01 and 0xF4 with Points 1 give 500 / 10 = 50.
                tmpGasLists(vID).Digit = CInt(CLng(vData(st + 13)) * 256 + vData(st + 14)) / 10 ^ tmpGasLists(vID).Points

                '<00> Warning       시작
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    tmpGasLists(vID).Warning = enumGasEventNODATA
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    tmpGasLists(vID).Warning = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    tmpGasLists(vID).Warning = enumGasEventNONE
                Else
                    ' The three sentinel pairs are checked before scaling, so 0xDD DD, 0xFE FE and
                    ' 0xFF FF never become numbers. Otherwise, bytes 0x00 and 0x64 with Points 1
                    ' give a Warning of 10. Alarm, Stel and Twa below use the same rule at offsets
                    ' 18, 20 and 22.
                    tmpGasLists(vID).Warning = CInt(CLng(vData(st + 16)) * 256 + vData(st + 17)) / 10 ^ tmpGasLists(vID).Points
                End If
                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    tmpGasLists(vID).Alarm = enumGasEventNODATA
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    tmpGasLists(vID).Alarm = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    tmpGasLists(vID).Alarm = enumGasEventNONE
                Else
                    tmpGasLists(vID).Alarm = CInt(CLng(vData(st + 18)) * 256 + vData(st + 19)) / 10 ^ tmpGasLists(vID).Points
                End If
                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    tmpGasLists(vID).Stel = enumGasEventNODATA
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    tmpGasLists(vID).Stel = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    tmpGasLists(vID).Stel = enumGasEventNONE
                Else
                    tmpGasLists(vID).Stel = CInt(CLng(vData(st + 20)) * 256 + vData(st + 21)) / 10 ^ tmpGasLists(vID).Points
                End If
                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    tmpGasLists(vID).Twa = enumGasEventNODATA
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    tmpGasLists(vID).Twa = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    tmpGasLists(vID).Twa = enumGasEventNONE
                Else
                    tmpGasLists(vID).Twa = CInt(CLng(vData(st + 22)) * 256 + vData(st + 23)) / 10 ^ tmpGasLists(vID).Points
                End If
                ' Ratio is kept only for %LEL gases. With OrElse, any other unit gives NODATA
                ' whatever bytes 24–25 hold, and there is no IMPOSSIBLE or NONE sentinel here.
                If vData(st + 24) = &HDD And vData(st + 25) = &HDD OrElse tmpGasLists(vID).Units <> "%LEL" Then
                    tmpGasLists(vID).Ratio = enumGasEventNODATA
                Else
                    ' The raw 16-bit code goes through code2ppm first, and only then is it scaled
                    ' by the slot's decimal places.
                    d = g_ClsOther.code2ppm(CInt(CLng(vData(st + 24)) * 256 + vData(st + 25)))
                    tmpGasLists(vID).Ratio = d / 10 ^ tmpGasLists(vID).Points
                End If

                ' Only slots reached by a block are marked Enabled here. Slots that were not in
                ' this header keep whatever state they had before.
                tmpGasLists(vID).Enabled = True
                ' 26 bytes per block: the lead byte, 10 name bytes, then offsets 11–25 holding
                ' full scale, digit, format, warning, alarm, STEL, TWA and ratio.
                st += &H1A '26
            Loop

            ' A lead byte of 0x08, 0x28 or 0x48 starts the range block: the marker byte followed
            ' by six big-endian values, 13 bytes in all. With any other byte, no fields are read
            ' and the range values keep their earlier contents.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st += 1
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    ' Only 0xDD DD is treated as a sentinel in this block. These values are stored
                    ' unscaled, since no decimal places apply to them.
                    .LEL_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .LEL_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    .LEL_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .LEL_hi = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    .ppm_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .ppm_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    .ppm_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .ppm_hi = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    .vol_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .vol_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    .vol_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    .vol_hi = enumGasEventNODATA
                End If
                st += 2
            End If

            ' Skips one byte. If there is no range block, this is the byte that ended the gas
            ' loop. Otherwise it is the byte that follows the six range values.
            st += 1
            ' logDate reads from the current position. The folder parts below come from the first
            ' two bytes at that same position.
            .Dates = logDate(vData, st)

            ' Each byte is written as two decimal digits: byte 7 gives "07", and 24 gives "24". A
            ' value of 100 or more keeps only its last two digits. The second byte becomes the
            ' first part of the folder ID, so bytes 7 and 3 give "03/07".
            Folder2 = Right("0" & CStr(vData(st)), 2)
            Folder1 = Right("0" & CStr(vData(st + 1)), 2)
            ' Moves past six bytes starting at the date position, which reaches the lunch-break
            ' byte.
            st += 5 + 1
            .LunchBreak = vData(st) '0 PM 1 AM
            st += 1

            ' Reads 6-byte high-range blocks for as long as the lead byte is 0x0A–0x0F, which map
            ' to slots 0–5. Offsets 1–2 hold full scale, 3–4 hold the change value, and 5 is a
            ' format byte with the same nibble layout as in the gas blocks.
            While (vData(st) = &HA Or vData(st) = &HB Or vData(st) = &HC Or vData(st) = &HD Or vData(st) = &HE Or vData(st) = &HF)
                ' Func 2D,2E,2F,2A,2B,2C 고농도 Sensor
                k = vData(st) - 10 '0 ~5 
                i = vData(st + 5)
                tmpGasLists(k).IR_Hi_Point = (i And &H1) + (i And &H2) + (i And &H4) + (i And &H8)
                i = IIf((i And &H10) = &H10, 1, 0) + IIf((i And &H20) = &H20, 2, 0) + IIf((i And &H40) = &H40, 4, 0) + IIf((i And &H80) = &H80, 8, 0)
                Select Case i
                    Case 0 : tmpGasLists(k).IR_Hi_Unit = "vol%"
                    Case 1 : tmpGasLists(k).IR_Hi_Unit = "%LEL"
                    Case 2 : tmpGasLists(k).IR_Hi_Unit = "ppm"
                    Case 3 : tmpGasLists(k).IR_Hi_Unit = "ppb"
                    Case Else : tmpGasLists(k).IR_Hi_Unit = " "
                End Select
                ' Bytes 0x27 and 0x10 with IR_Hi_Point 2 give 10000 / 100 = 100.
                tmpGasLists(k).IR_Hi_FullScale = (CLng(vData(st + 1)) * 256 + vData(st + 2)) / 10 ^ tmpGasLists(k).IR_Hi_Point
                tmpGasLists(k).IR_Hi_Chg = (CLng(vData(st + 3)) * 256 + vData(st + 4)) / 10 ^ tmpGasLists(k).IR_Hi_Point
                st += 6
            End While

            ' The name is a prefix, then the date as ddHHmmss, then "_" and the cleaned serial
            ' number. Day 5 at 14:03:09 gives "al05140309_" followed by the serial. A typ other
            ' than 0 or 1 leaves Names and FolderID unchanged.
            If typ = 1 Then
                ' Only alarm headers set Dcount here, to 720. SetHeader sets 360 for the same typ.
                .Dcount = 720
                .Names = "al" & Format(.Dates, "ddHHmmss") & "_" & ValideName(Trim(.SerialNo))
            ElseIf typ = 0 Then
                .Names = "iv" & Format(.Dates, "ddHHmmss") & "_" & ValideName(Trim(.SerialNo))
            End If

            If typ = 0 Or typ = 1 Then
                .FolderID = Folder1 & "/" & Folder2

                '---------------------------------------------------
                '   <파일 존재 유무 확인 후 파일이 없으면 생성>
                '---------------------------------------------------
                SettingList = {g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation), "_Trend\", ValideName(Trim(.SerialNo)), "\", g_ClsOther.SwitchRL(.FolderID)}
                ' The path joins the base name taken from DataLocation, "_Trend\", the cleaned
                ' serial number, "\" and the folder ID after SwitchRL. CreateDirectory also
                ' creates any missing parent folders.
                If System.IO.Directory.Exists(String.Concat(SettingList)) = False Then
                    IO.Directory.CreateDirectory(String.Concat(SettingList))
                End If
            End If
        End With
        ' The result is always True. Any failure while parsing comes through as an exception
        ' instead.
        Return True
    End Function

    ''' <summary>
    ''' Parses the same layout as GetHeader into GasBase and GasLists. st is ByRef, so on success
    ''' the caller's offset points just past the header and can be used to read the body.
    ''' </summary>
    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal typ As Integer) As Boolean
        Dim i As Integer
        Dim k As Integer
        Dim d As Integer
        Dim Folder1 As String
        Dim Folder2 As String

        Dim SettingList() As String

        ' Any exception, such as indexing past the end of vData, returns False. Fields set before
        ' the failure stay changed, and st is left wherever parsing stopped.
        Try
            ' Same identity-header offsets as GetHeader: the log number at 2–3, the text fields at
            ' 5, 21 and 38, and the interval at 58–59.
            GasBase.LogNo = CInt(vData(st + 2)) * 256L + CInt(vData(st + 3))
            GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
            GasBase.Interval = CInt(vData(st + 58)) * 256L + CInt(vData(st + 59))
            st += 60

            ' Only codes &H2 to &H7, &H22 to &H27 and &H42 to &H47 are read here. Every other
            ' leading byte ends the loop. Slots with no block keep their earlier values.
            Do
                '********************************************************************
                '(1) 읽기
                '********************************************************************
                ' -----------------------------------------------------------------------------
                '   데이터 전송
                '   Tx : Status
                '   Raw : [STX S1 S2 LEN DAT xx xx xx R_ETX CHK ETX]
                '   DAT : Equip(1) + Page(1) + Items(1) + Upper ( 2 ~ 69 byte ) ' 
                Select Case vData(st)
                    ' Unlike GetHeader, no lead-code range records a Sampling value here. Each
                    ' range maps only to slot index 0–5.
                    Case &H2 To &H7 'new Not Stop & Manual Setting
                        '   USER 수동 단위 421xx ---> 자동 단위 4219x
                        '   2    3    4    5    6   7  
                        '   21   22   23   24   25  26 
                        i = vData(st) - 2
                    Case &H42 To &H47
                        '   44    45     46     47    
                        '   64    65     66     67   
                        i = vData(st) - 66
                    Case &H22 To &H27
                        i = vData(st) - 34
                    Case &H8, &HA To &H1F, &H28, &H2A To &H3F
                        Exit Do
                    Case Else
                        Exit Do
                End Select
                ' i holds the slot index in this method and k holds the format byte, the reverse
                ' of how GetHeader uses its variables.
                GasLists(i).Names = Trim(logStr(vData, st + 1, 10))

                '------------------------------------------------------
                '   <자동검교정상태설정>
                '   00001111b ; 
                '   bit(0~3) ; 소숫점자리수
                '   bit(4~7) ; 단위  % VOL ppm ppb
                k = vData(st + 15)
                ' The low nibble of the format byte gives the decimal places, and the high nibble
                ' gives the unit code. Byte 0x13 gives Points 3 and unit code 1, which means %LEL.
                GasLists(i).Points = (k And &H1) + (k And &H2) + (k And &H4) + (k And &H8)
                k = IIf((k And &H10) = &H10, 1, 0) + IIf((k And &H20) = &H20, 2, 0) + IIf((k And &H40) = &H40, 4, 0) + IIf((k And &H80) = &H80, 8, 0)
                Select Case k
                    Case 0 : GasLists(i).Units = "vol%"
                    Case 1 : GasLists(i).Units = "%LEL"
                    Case 2 : GasLists(i).Units = "ppm"
                    Case 3 : GasLists(i).Units = "ppb"
                    Case Else : GasLists(i).Units = " "
                End Select

                '[09AS01000628]
                'Tx: 00  = dat(0)
                'Tx: 28  = dat(1)
                'Tx: 01  = dat(2)
                'Tx: 13  = dat(3)
                'Tx: AB  = dat(4)
                'Tx: 00  = dat(5)
                'Tx: 87  = dat(6)
                'Tx: 00  = dat(7)
                'Tx: 00  = dat(8)
                'Tx: 00  = dat(9)
                'Tx: 0A  = dat(10)
                'Tx: 26  = dat(11)
                'Tx: 00  = dat(12)
                'Tx: D6  = dat(13)
                'Tx: 00  = dat(14)
                'Tx: 0C  = dat(15)
                'Tx: FF  = dat(16)
                'Tx: FF  = dat(17)
                'Tx: 0B  = dat(18)
                'Tx: 18  = dat(19)
                'Tx: 04  = dat(20)
                'Tx: 60  = dat(21)

                GasLists(i).FullScale = CInt(CLng(vData(st + 11)) * 256 + vData(st + 12)) / 10 ^ GasLists(i).Points
                ' Both FullScale and Digit are divided by 10^Points, so they depend on the Points
                ' value set just above.
                GasLists(i).Digit = CInt(CLng(vData(st + 13)) * 256 + vData(st + 14)) / 10 ^ GasLists(i).Points

                '<00> Warning       시작
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    GasLists(i).Warning = enumGasEventNODATA
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    GasLists(i).Warning = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    GasLists(i).Warning = enumGasEventNONE
                Else
                    ' As in GetHeader, the sentinel pairs take priority over scaling. Bytes 0x01
                    ' and 0x2C with Points 2 give 3.
                    GasLists(i).Warning = CInt(CLng(vData(st + 16)) * 256 + vData(st + 17)) / 10 ^ GasLists(i).Points
                End If
                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    GasLists(i).Alarm = enumGasEventNODATA
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    GasLists(i).Alarm = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    GasLists(i).Alarm = enumGasEventNONE
                Else
                    GasLists(i).Alarm = CInt(CLng(vData(st + 18)) * 256 + vData(st + 19)) / 10 ^ GasLists(i).Points
                End If
                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    GasLists(i).Stel = enumGasEventNODATA
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    GasLists(i).Stel = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    GasLists(i).Stel = enumGasEventNONE
                Else
                    GasLists(i).Stel = CInt(CLng(vData(st + 20)) * 256 + vData(st + 21)) / 10 ^ GasLists(i).Points
                End If
                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    GasLists(i).Twa = enumGasEventNODATA
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    GasLists(i).Twa = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    GasLists(i).Twa = enumGasEventNONE
                Else
                    GasLists(i).Twa = CInt(CLng(vData(st + 22)) * 256 + vData(st + 23)) / 10 ^ GasLists(i).Points
                End If
                ' Non-%LEL gases always get NODATA for Ratio, so the ratio bytes are read only for
                ' %LEL slots.
                If vData(st + 24) = &HDD And vData(st + 25) = &HDD OrElse GasLists(i).Units <> "%LEL" Then
                    GasLists(i).Ratio = enumGasEventNODATA
                Else
                    d = g_ClsOther.code2ppm(CInt(CLng(vData(st + 24)) * 256 + vData(st + 25)))
                    GasLists(i).Ratio = d / 10 ^ GasLists(i).Points
                End If
                ' Enabled is set only for slots present in this header. Other slots keep their
                ' earlier state.
                GasLists(i).Enabled = True

                ' Moves to the next 26-byte block. The loop only stops on a lead byte outside the
                ' three ranges.
                st += &H1A '26
            Loop

            ' The same optional 13-byte range block as in GetHeader. Without the marker byte, the
            ' six range fields keep their earlier values.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st += 1
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.LEL_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.LEL_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.LEL_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.LEL_hi = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.ppm_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.ppm_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.ppm_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.ppm_hi = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.vol_lo = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.vol_lo = enumGasEventNODATA
                End If
                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.vol_hi = CInt(CLng(vData(st)) * 256 + vData(st + 1))
                Else
                    GasBase.vol_hi = enumGasEventNODATA
                End If
                st += 2
            End If

            ' Skips one byte before the date, in the same way and for the same reason as in
            ' GetHeader.
            st += 1
            GasBase.Dates = logDate(vData, st)

            ' The folder parts come from the first two date bytes, each written as two digits. The
            ' second byte comes first in the folder ID.
            Folder2 = Right("0" & CStr(vData(st)), 2)
            Folder1 = Right("0" & CStr(vData(st + 1)), 2)
            st += 5 + 1
            GasBase.LunchBreak = vData(st) '0 PM 1 AM
            st += 1

            ' SetHeader reads one TWA type byte here, where GetHeader starts its 0x0A–0x0F
            ' high-range loop. No high-range blocks are parsed in this method.
            GasBase.TWAtype = vData(st) '0 낮 5(~3) 8시 / 밤8(~3)5시 = 첫번째 OP12
            st += 1

            If typ = 1 Then
                ' Alarm headers get a Dcount of 360 here, compared with 720 in GetHeader.
                GasBase.Dcount = 360
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 3 Then
                ' For typ 3, a LunchBreak of 0 or 1 gives the "ss" prefix, and any larger value
                ' gives "lk". FolderID is set in both cases, but no directory is created, because
                ' the check below covers only typ 0 and 1.
                If GasBase.LunchBreak < 2 Then '오전
                    GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = Folder1 & "/" & Folder2
                Else '오후
                    GasBase.Names = "lk" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = Folder1 & "/" & Folder2
                End If
            End If

            ' For typ 0 and 1, the folder ID is set and the trend directory is created if it is
            ' missing, using the same path as in GetHeader.
            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = Folder1 & "/" & Folder2

                '---------------------------------------------------
                '   <파일 존재 유무 확인 후 파일이 없으면 생성>
                '---------------------------------------------------
                SettingList = {g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation), "_Trend\", ValideName(Trim(GasBase.SerialNo)), "\", g_ClsOther.SwitchRL(GasBase.FolderID)}
                If System.IO.Directory.Exists(String.Concat(SettingList)) = False Then
                    IO.Directory.CreateDirectory(String.Concat(SettingList))
                End If
            End If

            ' st now points at the byte after the TWA type byte.
            Return True

        Catch ex As Exception
            ' False tells the caller the header was incomplete or could not be parsed. GasBase and
            ' GasLists may hold a mix of new and old values.
            Return False
        End Try
    End Function

End Class
