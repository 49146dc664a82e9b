' Decodes one binary record header, starting at a given offset, into the shared tmpGasBase and
' tmpGasLists fields instead of returning the values. One moving offset walks the buffer through
' these parts in order: fixed identity fields, a run of 26-byte per-gas blocks, an optional range
' block, a date and a byte, and a run of 6-byte high-range blocks. Each run ends at the first byte
' that is not one of its tags. Per-gas values are stored by the slot number carried in each tag,
' so the gas lists must hold at least six entries. For Trend and Alarm records it then builds a
' name from the date and serial number and creates the matching month folder.
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' 讀取Trend紀錄標題資料
    ''' </summary>
    ''' <param name="vData">讀取資料</param>
    ''' <param name="st">讀取的起點</param>
    ''' <param name="typ">格式(0:Trend,1:Alarm,2:Calibration)</param>
    ''' <returns>
    ''' True:成功，False:失敗
    ''' </returns>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        ' Two-byte fields are big-endian, high byte times 256 plus low byte, e.g. 0x01 0x2C gives
        ' 300.
        tmpGasBase.LogNo = CInt(vData(st + 2)) * 256 + vData(st + 3)
        ' A blank text field is replaced by a run of dashes of the same width, while a non-blank
        ' one is stored untrimmed.
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", New String("-", 16), logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", New String("-", 16), logStr(vData, st + 21, 16))
        ' The serial number starts at st+38, so byte st+37 is skipped, and it is read as 20 bytes
        ' instead of 16.
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", New String("-", 20), logStr(vData, st + 38, 20))
        tmpGasBase.Interval = CInt(vData(st + 58)) * 256 + vData(st + 59)

        ' The offset now points at the first tag byte after the fixed 60-byte identity section.
        st += 60
        Dim i, j As Integer
        'Find gas number and data
        Do
            Select Case vData(st)
                ' All three tag ranges share one block layout, and the tag minus its range base
                ' gives the gas slot, 0 to 5.
                Case &H2 To &H7, &H42 To &H47, &H22 To &H27
                    Select Case vData(st)
                        Case &H2 To &H7
                            i = vData(st) - &H2
                            tmpGasBase.Sampling = 0
                        Case &H42 To &H47
                            i = vData(st) - &H42
                            tmpGasBase.Sampling = 1
                        ' Tags in this range leave Sampling at whatever an earlier block or call
                        ' set.
                        Case &H22 To &H27
                            i = vData(st) - &H22
                    End Select
                    ' The gas name is the 10 bytes after the tag, and bytes st+11 to st+14 hold
                    ' full scale and digit.
                    tmpGasLists(i).Names = Trim(logStr(vData, st + 1, 10))
                    'Get first byte
                    j = vData(st + 15)
                    ' Byte st+15 packs two nibbles, and adding its four low bits equals j And 15,
                    ' the decimal point count.
                    tmpGasLists(i).Points = (j And 1) + (j And 2) + (j And 4) + (j And 8)
                    ' The high nibble becomes a unit code from 0 to 15, e.g. 0x21 gives Points 1
                    ' and code 2, ppm.
                    j = IIf((j And 16) = 16, 1, 0) + _
                                    IIf((j And 32) = 32, 2, 0) + _
                                    IIf((j And 64) = 64, 4, 0) + _
                                    IIf((j And 128) = 128, 8, 0)
                    Select Case j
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
                    ' Raw values are divided by ten to the point count, e.g. bytes 0x03 0xE8 with
                    ' Points 1 give 1000 / 10 = 100.
                    tmpGasLists(i).FullScale = (CLng(vData(st + 11)) * 256 + vData(st + 12)) / 10 ^ (tmpGasLists(i).Points)
                    tmpGasLists(i).Digit = (CLng(vData(st + 13)) * 256 + vData(st + 14)) / 10 ^ (tmpGasLists(i).Points)
                    '=======================================================
                    '= Warning
                    '=======================================================
                    If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                        ' Each threshold pair is checked against three marker pairs before
                        ' decoding, and DD DD, FE FE and FF FF store event constants instead of a
                        ' number.
                        tmpGasLists(i).Warning = enumGasEventNODATA
                    ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                        tmpGasLists(i).Warning = enumGasEventIMPOSSIBLE
                    ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                        tmpGasLists(i).Warning = enumGasEventNONE
                    Else
                        tmpGasLists(i).Warning = (CLng(vData(st + 16)) * 256 + vData(st + 17)) / 10 ^ (tmpGasLists(i).Points)
                    End If
                    '=======================================================
                    '= Alarm
                    '=======================================================
                    If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                        tmpGasLists(i).Alarm = enumGasEventNODATA
                    ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                        tmpGasLists(i).Alarm = enumGasEventIMPOSSIBLE
                    ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                        tmpGasLists(i).Alarm = enumGasEventNONE
                    Else
                        tmpGasLists(i).Alarm = (CLng(vData(st + 18)) * 256 + vData(st + 19)) / 10 ^ (tmpGasLists(i).Points)
                    End If
                    '=======================================================
                    '= STEL
                    '=======================================================
                    If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                        tmpGasLists(i).Stel = enumGasEventNODATA
                    ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                        tmpGasLists(i).Stel = enumGasEventIMPOSSIBLE
                    ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                        tmpGasLists(i).Stel = enumGasEventNONE
                    Else
                        tmpGasLists(i).Stel = (CLng(vData(st + 20)) * 256 + vData(st + 21)) / 10 ^ (tmpGasLists(i).Points)
                    End If
                    '=======================================================
                    '= TWA
                    '=======================================================
                    If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                        tmpGasLists(i).Twa = enumGasEventNODATA
                    ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                        tmpGasLists(i).Twa = enumGasEventIMPOSSIBLE
                    ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                        tmpGasLists(i).Twa = enumGasEventNONE
                    Else
                        tmpGasLists(i).Twa = (CLng(vData(st + 22)) * 256 + vData(st + 23)) / 10 ^ (tmpGasLists(i).Points)
                    End If

                    '=======================================================
                    '= Ratio
                    '=======================================================
                    If Not (vData(st + 24) = &HDD And vData(st + 25) = &HDD) AndAlso tmpGasLists(i).Units = "%LEL" Then
                        ' The ratio is kept only for %LEL gases, so Units must already be set
                        ' above, and the raw pair goes through code2ppm before the same decimal
                        ' scaling.
                        Dim j1 As Integer = g_ClsOther.code2ppm(CLng(vData(st + 24)) * 256 + vData(st + 25))
                        tmpGasLists(i).Ratio = j1 / 10 ^ (tmpGasLists(i).Points)
                    Else
                        ' Non-%LEL gases and a DD DD pair both store the no-data constant.
                        tmpGasLists(i).Ratio = enumGasEventNODATA
                    End If
                    ' Only slots that appear in the record are enabled here, and slots without a
                    ' block keep their prior state.
                    tmpGasLists(i).Enabled = True

                    ' Each gas block is 26 bytes including its tag, so st lands on the next tag
                    ' byte.
                    st += 26
                Case Else
                    ' The first byte outside the three tag ranges ends the gas blocks and stays at
                    ' st for the checks below.
                    Exit Do
            End Select
        Loop
        ' An optional block after tag 0x08, 0x28 or 0x48 carries six two-byte range values (LEL,
        ' ppm, vol, each low then high), stored unscaled, with DD DD meaning no data.
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st += 1
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_lo = enumGasEventNODATA
            End If
            st += 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_hi = enumGasEventNODATA
            End If
            st += 2
        End If
        ' One byte is skipped either way, the byte after the range block or, when there is no
        ' range block, the terminating byte itself.
        st += 1
        tmpGasBase.Dates = LogDate(vData, st)
        ' Year and month are the first two date bytes as two-digit text, e.g. byte 7 gives "07",
        ' and a value over 99 keeps only its last two digits.
        Dim strYear As String = Right("0" & vData(st), 2)
        Dim strMonth As String = Right("0" & vData(st + 1), 2)
        ' The date takes six bytes, and the byte right after it is read as LunchBreak.
        st += 6
        tmpGasBase.LunchBreak = vData(st)
        st += 1
        'Find High Warning
        Do
            Select Case vData(st)
                Case &HA To &HF
                    ' High-range tags 0x0A to 0x0F map to gas slots 0 to 5, the same slots filled
                    ' by the gas blocks.
                    Dim tn As Integer = vData(st) - &HA
                    'Get first byte
                    j = vData(st + 5)
                    ' Byte st+5 packs the point count and unit code in the same nibble layout as
                    ' the gas block.
                    tmpGasLists(tn).IR_Hi_Point = (j And 1) + (j And 2) + (j And 4) + (j And 8)
                    j = IIf((j And 16) = 16, 1, 0) + _
                                    IIf((j And 32) = 32, 2, 0) + _
                                    IIf((j And 64) = 64, 4, 0) + _
                                    IIf((j And 128) = 128, 8, 0)
                    Select Case j
                        Case 0
                            tmpGasLists(tn).IR_Hi_Unit = "vol%"
                        Case 1
                            tmpGasLists(tn).IR_Hi_Unit = "%LEL"
                        Case 2
                            tmpGasLists(tn).IR_Hi_Unit = "ppm"
                        Case 3
                            tmpGasLists(tn).IR_Hi_Unit = "ppb"
                        Case Else
                            tmpGasLists(tn).IR_Hi_Unit = " "
                    End Select
                    tmpGasLists(tn).IR_Hi_FullScale = (CLng(vData(st + 1)) * 256 + vData(st + 2)) / 10 ^ (tmpGasLists(tn).IR_Hi_Point)
                    tmpGasLists(tn).IR_Hi_Chg = (CLng(vData(st + 3)) * 256 + vData(st + 4)) / 10 ^ (tmpGasLists(tn).IR_Hi_Point)
                    ' Each high-range block is 6 bytes, and any other byte ends the loop.
                    st += 6
                Case Else
                    Exit Do
            End Select
        Loop
        If typ = 1 Then
            'Alarm
            tmpGasBase.Dcount = 720
            ' Alarm records also set a fixed Dcount, and names join a type prefix, day and time
            ' from Dates, and the serial passed through ValideName, e.g. the 5th at 14:30:00 gives
            ' al05143000_ plus the serial.
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            'Trend
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 2 Then
            'Calibration
        End If
        ' Calibration records skip naming and folder creation and keep whatever Names and FolderID
        ' held before.
        If typ = 0 Or typ = 1 Then
            ' FolderID is month then year as MM/YY, and it is placed under the _Trend folder and
            ' the serial after passing through SwitchRL.
            tmpGasBase.FolderID = strMonth & "/" & strYear
            ' The folder is created only when missing, and CreateDirectory also creates any
            ' missing parent folders.
            If Not IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If
        End If

        ' There is no False path in this method, so the result is True whenever parsing completes.
        Return True

    End Function

End Class
