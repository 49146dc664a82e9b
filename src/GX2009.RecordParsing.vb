' Decodes one logger record from a byte buffer into the shared GasBase header and the GasLists
' per-sensor entries, and resets those shared buffers. SetHeader reads the fixed header, a run of
' tagged sensor blocks, an optional range block, the start date and a run of high-range blocks.
' SetData then decodes one sample or event record per call, timestamping values from the header's
' Dates and Interval and the per-sensor TimeCount counters. SetTrailer reads per-sensor average,
' minimum and maximum blocks and the close time, then updates T_LOG_HEAD. All three advance the
' same ByRef cursor st, so they run in header, data, trailer order over one buffer, after the
' Clear routines have reset the state.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

#Region "DataFormat"


#End Region

#Region "Set Data From File To Data Buf"


    ''' <summary>
    ''' Intermittent mode Read Files, Set Header Data 
    ''' </summary>
    ''' <param name="vData">Data From Files</param>
    ''' <param name="st">Start Position, Advanced Past the Header</param>
    ''' <param name="typ">File Type, Decides the Name Prefix and the Trend Folder</param>
    Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal typ As Integer) As Boolean

        Dim I As Integer
        Dim logUnit As Integer
        Dim logPoint As Integer
        Dim hasRatio As Single
        Dim strMonth As String
        Dim strYear As String

        ' LogNo is a big-endian 16-bit value from bytes 2 and 3; for example 0x01 and 0x2C give
        ' 256 + 44 = 300.
        GasBase.LogNo = (vData(st + 2) * 256 + vData(st + 3))
        ' A blank text field is replaced by dashes of the field's width, so later name and SQL
        ' code never sees an empty ID.
        GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        ' Interval is used by SetData as the number of seconds between samples.
        GasBase.Interval = (vData(st + 58) * 256 + vData(st + 59))

        ' The fixed part of the header is 60 bytes; st now points at the first sensor block tag.
        st = st + 60

        ' Each sensor block is 26 bytes and starts with a tag whose low value gives sensor index
        ' 0–5; for example tag 68 gives I = 2 and Sampling = 1. The 2–7 and 66–71 tag ranges also
        ' set Sampling. Any other tag ends the loop without moving st, so that byte is then tested
        ' as the range block tag.
        Do
            Select Case vData(st)
                Case 2, 3, 4, 5, 6, 7
                    I = vData(st) - 2
                    GasBase.Sampling = 0
                Case 66, 67, 68, 69, 70, 71
                    I = vData(st) - 66
                    GasBase.Sampling = 1
                Case 34, 35, 36, 37, 38, 39
                    I = vData(st) - 34
                Case 50, 51, 52, 53, 54, 55
                    I = vData(st) - 50
                Case Else
                    Exit Do
            End Select
            GasLists(I).Names = Trim(logStr(vData, st + 1, 10))
            ' Byte 15 packs the decimal places in its low nibble and the unit code in its high
            ' nibble; summing the four masked bits equals logPoint And 15.
            logPoint = vData(st + 15)
            GasLists(I).Points = (logPoint And 1) + (logPoint And 2) + (logPoint And 4) + (logPoint And 8)

            ' logUnit is the high nibble shifted down; for example 0x23 gives Points 3 and logUnit
            ' 2, which is "ppm".
            logUnit = IIf((logPoint And 16) = 16, 1, 0) + IIf((logPoint And 32) = 32, 2, 0) + IIf((logPoint And 64) = 64, 4, 0) + IIf((logPoint And 128) = 128, 8, 0)
            Select Case logUnit
                Case 0
                    GasLists(I).Units = "vol%"
                Case 1
                    GasLists(I).Units = "%LEL"
                Case 2
                    GasLists(I).Units = "ppm"
                Case 3
                    GasLists(I).Units = "ppb"
                Case Else
                    GasLists(I).Units = " "
            End Select
            ' Raw counts are divided by 10^Points; a raw full scale of 1000 with Points 1 becomes
            ' 100.
            GasLists(I).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(I).Points
            GasLists(I).Digit = (vData(st + 13) * 256 + vData(st + 14)) / 10 ^ GasLists(I).Points

            ' The byte pairs 0xDDDD, 0xFEFE and 0xFFFF map to the NODATA, IMPOSSIBLE and NONE
            ' event values, and any other pair is a scaled reading. Alarm, Stel and Twa below
            ' follow the same rule.
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                GasLists(I).Warning = enumGasEventNODATA
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                GasLists(I).Warning = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                GasLists(I).Warning = enumGasEventNONE
            Else
                GasLists(I).Warning = (vData(st + 16) * 256 + vData(st + 17)) / 10 ^ GasLists(I).Points
            End If

            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                GasLists(I).Alarm = enumGasEventNODATA
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                GasLists(I).Alarm = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                GasLists(I).Alarm = enumGasEventNONE
            Else
                GasLists(I).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / 10 ^ GasLists(I).Points
            End If

            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                GasLists(I).Stel = enumGasEventNODATA
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                GasLists(I).Stel = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                GasLists(I).Stel = enumGasEventNONE
            Else
                GasLists(I).Stel = (vData(st + 20) * 256 + vData(st + 21)) / 10 ^ GasLists(I).Points
            End If

            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                GasLists(I).Twa = enumGasEventNODATA
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                GasLists(I).Twa = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                GasLists(I).Twa = enumGasEventNONE
            Else
                GasLists(I).Twa = (vData(st + 22) * 256 + vData(st + 23)) / 10 ^ GasLists(I).Points
            End If


            ' A ratio exists only for %LEL sensors whose pair is not 0xDDDD. The raw code goes
            ' through code2ppm and is then scaled by Points.
            If vData(st + 24) = &HDD And vData(st + 25) = &HDD OrElse GasLists(I).Units <> "%LEL" Then
                hasRatio = 0
            Else
                hasRatio = 1
            End If
            If hasRatio Then
                Dim intVal As Integer
                intVal = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
                GasLists(I).Ratio = (intVal / 10 ^ GasLists(I).Points)
            Else
                GasLists(I).Ratio = enumGasEventNODATA '-121.0
            End If
            ' Enabled marks the sensor as present; SetTrailer updates the database only for
            ' enabled sensors.
            GasLists(I).Enabled = True
            st = st + 26
        Loop

        ' The optional range block has tag 0x08, 0x28 or 0x48 and six unscaled big-endian 16-bit
        ' values. A value of 0xDDDD becomes NODATA.
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st = st + 1
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.LEL_lo = enumGasEventNODATA
            Else
                GasBase.LEL_lo = (vData(st) * 256 + (vData(st + 1)))
            End If

            st = st + 2
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.LEL_hi = enumGasEventNODATA
            Else
                GasBase.LEL_hi = (vData(st) * 256 + (vData(st + 1)))
            End If

            st = st + 2
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.ppm_lo = enumGasEventNODATA
            Else
                GasBase.ppm_lo = (vData(st) * 256 + (vData(st + 1)))
            End If

            st = st + 2
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.ppm_hi = enumGasEventNODATA
            Else
                GasBase.ppm_hi = (vData(st) * 256 + (vData(st + 1)))
            End If

            st = st + 2
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.vol_lo = enumGasEventNODATA
            Else
                GasBase.vol_lo = (vData(st) * 256 + (vData(st + 1)))
            End If

            st = st + 2
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
                GasBase.vol_hi = enumGasEventNODATA
            Else
                GasBase.vol_hi = (vData(st) * 256 + (vData(st + 1)))
            End If
            st = st + 2
        End If
        ' Skips one more byte before the date, whether or not the range block was present.
        st = st + 1

        ' The date takes 6 bytes. Its first two bytes are kept as two-digit strings for FolderID;
        ' bytes 9 and 4 give "09" and "04", so FolderID becomes "04/09".
        GasBase.Dates = logDate(vData, st)
        strYear = Right("0" & vData(st), 2)
        strMonth = Right("0" & vData(st + 1), 2)

        st = st + 6

        ' LunchBreak is the single byte after the date.
        GasBase.LunchBreak = vData(st)

        st = st + 1
        ' High-range blocks are 6 bytes, tagged 10–15 for sensors 0–5. They hold full scale,
        ' change value and a point/unit byte packed like byte 15 of the sensor block. The first
        ' other tag ends the loop and is not consumed.
        Do
            Select Case vData(st)
                Case 10, 11, 12, 13, 14, 15
                    I = vData(st) - 10
                    With GasLists(I)
                        logPoint = vData(st + 5)
                        .IR_Hi_Point = (logPoint And 1) + (logPoint And 2) + (logPoint And 4) + (logPoint And 8)

                        logUnit = IIf((logPoint And 16) = 16, 1, 0) + IIf((logPoint And 32) = 32, 2, 0) + IIf((logPoint And 64) = 64, 4, 0) + IIf((logPoint And 128) = 128, 8, 0)
                        Select Case logUnit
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

                        .IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / 10 ^ .IR_Hi_Point
                        .IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / 10 ^ .IR_Hi_Point
                    End With

                    st = st + 6

                Case Else
                    Exit Do
            End Select

        Loop

        ' typ picks the name prefix: 1 gives "al" and Dcount 720, 0 gives "iv", and 3 gives "ss"
        ' and FolderID. Each prefix is followed by day, hour, minute and second of the start date
        ' and the cleaned serial number. Any other typ leaves Names empty, so SetTrailer then
        ' skips its database update.
        If typ = 1 Then
            GasBase.Dcount = 720
            GasBase.Names = "al" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
        ElseIf typ = 0 Then
            GasBase.Names = "iv" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
        ElseIf typ = 3 Then
            GasBase.Names = "ss" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
            GasBase.FolderID = strMonth & "/" & strYear
        Else

        End If

        ' For typ 0 and 1, the trend folder DataLocation main name + "_Trend\serial\" +
        ' SwitchRL(FolderID) is created if missing. typ 3 sets FolderID but creates no folder.
        If typ = 0 Or typ = 1 Then
            GasBase.FolderID = strMonth & "/" & strYear
            If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
            End If
        End If

        ' Returns True in every case; a buffer that is too short surfaces as an index exception
        ' instead.
        Return True

    End Function

    ''' <summary>
    ''' Read Sensor Data, Events Values
    ''' </summary>
    ''' <param name="vData">Data</param>
    ''' <param name="st">The First PointInTime Account</param>
    ''' <param name="Tfno">File Number   (for Writing a Trend Files)</param>
    Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer) As Boolean

        Dim vCon As Single
        Dim intVal As Integer
        ' TGasNO is the low nibble of byte 2, the sensor index; in event records, 15 means all
        ' sensors.
        Dim TGasNO As Integer = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)

        Dim L As Long
        Dim i1, i2, i3 As Integer
        Dim logDate As Date
        Dim logStr As String
        Dim slen As Integer
        Dim logEventNo As Integer
        Dim errFlg As Boolean = False
        ' Any runtime error jumps to NoData, which still advances st by 4 and returns False.
        On Error GoTo NoData

        ' A set high bit in byte 2 marks a measurement record, and byte 3 is a repeat count. Each
        ' repetition bumps the sensor's TimeCount and writes the same value at Dates + TimeCount ×
        ' Interval seconds; with Interval 60, TimeCount 5 is 300 s after the start.
        If vData(st + 2) >= 128 Then
            For I1 = 1 To vData(st + 3)
                TimeCount(TGasNO) = TimeCount(TGasNO) + 1
                logDate = DateAdd("s", TimeCount(TGasNO) * GasBase.Interval, GasBase.Dates)
                ' If isConcentration returns 0, the raw pair is converted with code2ppm and scaled
                ' by the sensor's Points. Otherwise its result is used as the value.
                vCon = isConcentration(vData(st), vData(st + 1))
                If vCon = 0 Then
                    intVal = g_ClsOther.code2ppm(vData(st) * 256 + vData(st + 1))
                    vCon = (intVal / 10 ^ GasLists(TGasNO).Points)
                End If
                PutData(TimeCount(TGasNO), Tfno, TGasNO + 1, vCon, logDate)
            Next i1
        Else
            ' Otherwise this is an event record: byte 3 is mapped to an event number, and bytes
            ' 0–1 are extra seconds added to Dates + TimeCount × Interval.
            logEventNo = g_ClsOther.CheckToEventValue(vData(st + 3))
            ' Index 15 applies the event to sensors 0 through m_SensorCmdCount − 1; other indexes
            ' apply it to that one sensor. Sensors with an empty name are skipped.
            If TGasNO = 15 Then
                i2 = 0
                i3 = m_SensorCmdCount - 1
            Else
                i2 = TGasNO
                i3 = TGasNO
            End If
            For I1 = i2 To i3
                If Not GasLists(I1).Names = "" Then
                    L = vData(st) * 256 + vData(st + 1)
                    logDate = DateAdd("s", (L + TimeCount(I1) * GasBase.Interval), GasBase.Dates)
                    logStr = ""
                    ' Station events carry 16 characters after byte 3. That is why st moves 16
                    ' further after the loop.
                    If logEventNo = enumGasEventOpeSTATION Then
                        For slen = 1 To 16
                            logStr = logStr + Chr(vData(st + 3 + slen))
                        Next
                    Else
                        logStr = ""
                    End If
                    AddEvents(I1, logDate, logEventNo, GasBase.Dates, logStr)
                    ' Once mEventCount passes the upper bound of GasEvents, parsing stops through
                    ' NoData and the call returns False.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo NoData
                    End If

                End If
            Next I1
            If logEventNo = enumGasEventOpeSTATION Then st = st + 16
        End If
        ' errFlg becomes True only when the record finished without jumping to NoData.
        errFlg = True
NoData:
        ' Each record is 4 bytes, plus the 16-byte text of a station event added above.
        st = st + 4
        Return errFlg

    End Function

    ''' <summary>
    ''' Reads the trailer after the data records and writes each sensor's summary into its existing
    ''' T_LOG_HEAD row, keyed by the Names value that SetHeader built.
    ''' </summary>
    Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Dim I As Integer
        Dim strSQL As String

        ' Skips the 4-byte trailer lead-in before the first summary block.
        st = st + 4
        ' Summary blocks are 19 bytes each. Tags 32–37 and 96–101 give sensor 0–5 (tag 99 gives I
        ' = 3), and tags 38 or 102 end the run. Each block holds the average, the maximum, a
        ' 6-byte maximum date at offset 5, the minimum and a minimum date at offset 13.
        Do
            Select Case vData(st)
                Case 32, 33, 34, 35, 36, 37
                    I = vData(st) - 32
                Case &H60, 97, 98, 99, 100, 101
                    I = vData(st) - 96
                Case 38, 102
                    Exit Do
            End Select
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(I).Avr = enumGasEventNODATA
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(I).Avr = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 1) = &HFF And vData(st + 2) = &HFF Then
                GasLists(I).Avr = enumGasEventNONE
            Else
                GasLists(I).Avr = (vData(st + 1) * 256 + vData(st + 2)) / 10 ^ GasLists(I).Points
            End If

            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(I).Max = enumGasEventNODATA
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(I).Max = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 3) = &HFF And vData(st + 4) = &HFF Then
                GasLists(I).Max = enumGasEventNONE
            Else
                GasLists(I).Max = (vData(st + 3) * 256 + vData(st + 4)) / 10 ^ GasLists(I).Points
            End If

            ' The date is decoded unless its first two bytes are both 0xDD; otherwise 1900-01-01
            ' stands for no date.
            If vData(st + 5) <> &HDD Or vData(st + 6) <> &HDD Then
                GasLists(I).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(I).MaxDate = #1/1/1900#
            End If

            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(I).Min = enumGasEventNODATA
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(I).Min = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 11) = &HFF And vData(st + 12) = &HFF Then
                GasLists(I).Min = enumGasEventNONE
            Else
                GasLists(I).Min = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(I).Points
            End If

            If vData(st + 13) <> &HDD Or vData(st + 13) <> &HDD Then
                GasLists(I).MinDate = logDate(vData, st + 13)
            Else
                GasLists(I).MinDate = #1/1/1900#
            End If
            st = st + 19
        Loop

        ' Sampling 1 comes from the 66–71 sensor tags in SetHeader.
        If GasBase.Sampling = 1 Then GasBase.BarHole = True
        ' Skips the end tag, then reads the 6-byte close time, using the same 0xDD rule as the
        ' sensor dates.
        st = st + 1
        If vData(st) <> &HDD Or vData(st + 1) <> &HDD Then
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If
        st = st + 6

        ' The loop is 1-based because SENSOR_NO is stored 1-based, while GasLists and TimeCount
        ' are 0-based. Only sensors that are both Enabled and CanInsert are updated.
        If Not GasBase.Names = "" Then
            For I = 1 To m_SensorDataCount
                If GasLists(I - 1).Enabled And GasLists(I - 1).CanInsert Then
                    strSQL = "UPDATE T_LOG_HEAD SET "
                    ' Because + binds tighter than &, the sample count is the sum of the sensor's
                    ' TimeCount and cntEvent.
                    strSQL = strSQL & " SAM_COUNT = " & TimeCount(I - 1) + cntEvent
                    strSQL = strSQL & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(I - 1).Avr)
                    strSQL = strSQL & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(I - 1).Min)
                    strSQL = strSQL & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(I - 1).Max)
                    strSQL = strSQL & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(I - 1).MinDate)
                    strSQL = strSQL & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(I - 1).MaxDate)
                    strSQL = strSQL & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    ' The row is matched by ID, serial number, sensor number and the SAM_ID name,
                    ' so the header name must be unchanged since the row was inserted.
                    strSQL = strSQL & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                    strSQL = strSQL & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    strSQL = strSQL & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(I)
                    strSQL = strSQL & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                    logOleDB.ExecuteSql(strSQL)
                End If
            Next I
        End If

        Return True

    End Function

#End Region

#Region "Clear Buffer And Init Value"


    ''' <summary>
    ''' Resets the header state first, then every GasEvents entry to sequence 0, the 1900-01-01 date
    ''' and zero per-gas events.
    ''' </summary>
    Private Sub ClearIntervalBuffer()

        ClearHeaderBuffer()

        For I As Integer = 0 To GasEvents.Length - 1
            GasEvents(I).SeqNo = 0
            GasEvents(I).BaseDate = #1/1/1900#
            GasEvents(I).Dates = #1/1/1900#
            GasEvents(I).Gas1Event = 0
            GasEvents(I).Gas2Event = 0
            GasEvents(I).Gas3Event = 0
            GasEvents(I).Gas4Event = 0
            GasEvents(I).Gas5Event = 0
            GasEvents(I).Gas6Event = 0
        Next I
    End Sub

    ''' <summary>
    ''' Returns every snapshot entry's sequence, values and events to their defaults.
    ''' </summary>
    Private Sub ClearSnapBuffer()

        For I As Integer = 0 To UBound(GasDatasSnap)

            GasDatasSnap(I).SeqNo = Nothing
            GasDatasSnap(I).Values = Nothing
            GasDatasSnap(I).Events = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Resets the data counter and every GasDatas entry, using 1900-01-01 as the empty date.
    ''' </summary>
    Private Sub ClearEventBuffer()

        mDataCount = 0
        For I As Integer = 0 To UBound(GasDatas)
            GasDatas(I).SeqNo = Nothing
            GasDatas(I).Events = Nothing
            GasDatas(I).GasNo = Nothing
            GasDatas(I).Dates = #1/1/1900#
        Next
    End Sub

    ''' <summary>
    ''' Clears each of the six sensor rows across every column of GasDataHist, using SeqNo −1 and
    ''' −101 as unset markers.
    ''' </summary>
    Private Sub ClearHistBuffer()

        mCount = 0
        For I As Integer = 0 To UBound(GasDataHist, 2)
            For J As Integer = 0 To 5
                GasDataHist(J, I).SeqNo = -1
                GasDataHist(J, I).After = -101
                GasDataHist(J, I).Before = -101
                GasDataHist(J, I).BumpJudge = Nothing
                GasDataHist(J, I).Digit = Nothing
                GasDataHist(J, I).FullScale = Nothing
                GasDataHist(J, I).GasName = ""
                GasDataHist(J, I).unit = ""
                GasDataHist(J, I).Ratio = -101
                GasDataHist(J, I).LunchBreak = -101


                GasDataHist(J, I).IR_Hi_Chg = -101
                GasDataHist(J, I).IR_Hi_FullScale = -101
                GasDataHist(J, I).IR_Hi_Point = -101
                GasDataHist(J, I).IR_Hi_Unit = -101

            Next
        Next
    End Sub

    ''' <summary>
    ''' Puts the header into its unset state: 1900-01-01 for dates, −101 for numeric sensor fields,
    ''' and space-filled IDs from ChkNulls.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        GasBase.LogNo = Nothing
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", SQLNull.chkString20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", SQLNull.chkString16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", SQLNull.chkString16)
        GasBase.FolderID = ""
        GasBase.Interval = Nothing
        GasBase.Sampling = Nothing
        GasBase.BarHole = Nothing
        GasBase.Dcount = Nothing
        GasBase.LunchBreak = Nothing

        GasBase.LEL_lo = Nothing
        GasBase.LEL_hi = Nothing
        GasBase.ppm_lo = Nothing
        GasBase.ppm_hi = Nothing
        GasBase.vol_lo = Nothing
        GasBase.vol_hi = Nothing

        For I As Integer = 0 To GasLists.Length - 1
            With GasLists(I)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = Nothing
                .Warning = -101
                .Alarm = -101
                .Stel = -101
                .Twa = -101
                .Ratio = -101

                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""

            End With
            ' TimeCount must restart at 0, because SetData accumulates it to timestamp both
            ' samples and events.
            TimeCount(I) = 0
        Next
        ' cntEvent is added to each sensor's sample count in SetTrailer, so it is reset here along
        ' with the event counters.
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = Nothing

    End Sub

#End Region

End Class
