#Region "Imports"

Imports System.IO
Imports DockingE2.General

#End Region

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Variables"

    ' *** FOR DATA RECEIVED *** 

    'For Event

    'For Historical

#End Region

#Region "SET METHODS"

    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal typ As Integer) As Boolean
        Dim sMonth As String, sYear As String
        Dim unitTag As Integer
        Dim num As Integer
        Dim index As Integer

        ' Bytes are read big-endian, high byte first, so a pair such as 0x01,0x2C gives 1*256+44 =
        ' 300.
        GasBase.LogNo = CLng(vData(st + 2)) * 256 + CLng(vData(st + 3))
        ' A text field that trims to empty is replaced by dashes of the same width (16, 16 and
        ' 20), so later naming and queries never see a blank user, station or serial.
        GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))

        ' Seconds between samples; SetData multiplies it by each slot's sample count to timestamp
        ' samples and events.
        GasBase.Interval = CLng(vData(st + 58)) * 256 + vData(st + 59)
        st = st + 60

        ' Each pass reads one marker byte: 0x02–0x07, 0x22–0x27 and 0x42–0x47 pick sensor slot 0–5
        ' by subtracting the range base, and any other byte ends the loop with st still on it.
        ' Only the 0x02 range sets Sampling to 0 and the 0x42 range sets it to 1; for example 0x44
        ' gives slot 2 with Sampling 1, and the 0x22 range leaves Sampling unchanged.
        While True
            Select Case vData(st)
                Case &H2 To &H7
                    index = vData(st) - &H2
                    GasBase.Sampling = 0
                Case &H8, &H9
                    Exit While
                Case &H42 To &H47
                    index = vData(st) - &H42
                    GasBase.Sampling = 1
                Case &H48, &H49
                    Exit While
                Case &H22 To &H27
                    index = vData(st) - &H22
                Case &H28, &H29
                    Exit While
                Case Else
                    Exit While
            End Select

            ' A sensor block is 26 bytes: marker, 10-byte name, 2-byte full scale, 2-byte digit,
            ' the unit byte at st+15, four 2-byte thresholds and a 2-byte ratio.
            GasLists(index).Names = Trim(logStr(vData, st + 1, 10))

            unitTag = vData(st + 15)
            ' The low nibble is the number of decimal places, because summing the four masked bits
            ' equals unitTag And 15; for example 0x12 gives Points 2.
            GasLists(index).Points = (unitTag And 1) + (unitTag And 2) + (unitTag And 4) + (unitTag And 8)

            ' The high nibble is shifted down to 0–15; 0x12 gives 1, so "%LEL". Codes 0–3 choose a
            ' unit and any other code gives a single space.
            unitTag = IIf((unitTag And 16) = 16, 1, 0) + IIf((unitTag And 32) = 32, 2, 0) + IIf((unitTag And 64) = 64, 4, 0) + IIf((unitTag And 128) = 128, 8, 0)
            Select Case unitTag
                Case 0
                    GasLists(index).Units = "vol%"
                Case 1
                    GasLists(index).Units = "%LEL"
                Case 2
                    GasLists(index).Units = "ppm"
                Case 3
                    GasLists(index).Units = "ppb"
                Case Else
                    GasLists(index).Units = " "
            End Select

            ' Raw values are divided by 10 to the power of Points; for example bytes 0x03,0xE8
            ' with Points 1 give 1000/10 = 100.
            GasLists(index).FullScale = (CInt(vData(st + 11)) * 256 + vData(st + 12)) / (10 ^ GasLists(index).Points)
            GasLists(index).Digit = (CInt(vData(st + 13)) * 256 + vData(st + 14)) / (10 ^ GasLists(index).Points)

            ' Each threshold pair maps both bytes 221 to NODATA, both 254 to IMPOSSIBLE and both
            ' 255 to NONE; anything else is the scaled big-endian value. Alarm, Stel and Twa below
            ' follow the same rule.
            If (vData(st + 16) = 221 And vData(st + 17) = 221) Then
                GasLists(index).Warning = enumGasEventNODATA
            ElseIf (vData(st + 16) = 254 And vData(st + 17) = 254) Then
                GasLists(index).Warning = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 16) = 255 And vData(st + 17) = 255) Then
                GasLists(index).Warning = enumGasEventNONE
            Else
                GasLists(index).Warning = (CInt(vData(st + 16)) * 256 + vData(st + 17)) / (10 ^ GasLists(index).Points)
            End If

            If (vData(st + 18) = 221 And vData(st + 19) = 221) Then
                GasLists(index).Alarm = enumGasEventNODATA
            ElseIf (vData(st + 18) = 254 And vData(st + 19) = 254) Then
                GasLists(index).Alarm = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 18) = 255 And vData(st + 19) = 255) Then
                GasLists(index).Alarm = enumGasEventNONE
            Else
                GasLists(index).Alarm = (CInt(vData(st + 18)) * 256 + vData(st + 19)) / (10 ^ GasLists(index).Points)
            End If

            If (vData(st + 20) = 221 And vData(st + 21) = 221) Then
                GasLists(index).Stel = enumGasEventNODATA
            ElseIf (vData(st + 20) = 254 And vData(st + 21) = 254) Then
                GasLists(index).Stel = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 20) = 255 And vData(st + 21) = 255) Then
                GasLists(index).Stel = enumGasEventNONE
            Else
                GasLists(index).Stel = (CInt(vData(st + 20)) * 256 + vData(st + 21)) / (10 ^ GasLists(index).Points)
            End If

            If (vData(st + 22) = 221 And vData(st + 23) = 221) Then
                GasLists(index).Twa = enumGasEventNODATA
            ElseIf (vData(st + 22) = 254 And vData(st + 23) = 254) Then
                GasLists(index).Twa = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 22) = 255 And vData(st + 23) = 255) Then
                GasLists(index).Twa = enumGasEventNONE
            Else
                GasLists(index).Twa = (CInt(vData(st + 22)) * 256 + vData(st + 23)) / (10 ^ GasLists(index).Points)
            End If

            ' Ratio only recognises the 221 pair, and its raw code goes through code2ppm before
            ' the Points scaling.
            If Not (vData(st + 24) = 221 And vData(st + 25) = 221) Then
                num = g_ClsOther.code2ppm(CInt(vData(st + 24)) * 256 + vData(st + 25))
                GasLists(index).Ratio = num / (10 ^ GasLists(index).Points)
            Else
                GasLists(index).Ratio = enumGasEventNODATA
            End If

            ' Enabled marks the slots named in this header; SetTrailer writes database rows only
            ' for enabled slots, and only ClearHeaderBuffer sets it back to False.
            GasLists(index).Enabled = True
            st = st + 26
        End While

        ' Only the 0x08, 0x28 and 0x48 end markers are followed by six unscaled 2-byte range
        ' values (12 bytes). Any other end marker leaves st on the marker.
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st = st + 1
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.LEL_lo = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.LEL_lo = enumGasEventNODATA
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.LEL_hi = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.LEL_hi = enumGasEventNODATA
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.ppm_lo = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.ppm_lo = enumGasEventNODATA
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.ppm_hi = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.ppm_hi = enumGasEventNODATA
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.vol_lo = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.vol_lo = enumGasEventNODATA
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                GasBase.vol_hi = CLng(vData(st)) * 256 + vData(st + 1)
            Else
                GasBase.vol_hi = enumGasEventNODATA
            End If

            st = st + 2
        End If

        ' Skips one byte before the 6-byte start date: the end marker when no range block was
        ' read, or the byte after vol_hi when one was.
        st = st + 1
        GasBase.Dates = logDate(vData, st)

        ' The first two date bytes are also taken raw as two-digit year and month for the folder
        ' name; for example bytes 9 and 7 give "09" and "07".
        sYear = Right("0" & vData(st), 2)
        sMonth = Right("0" & vData(st + 1), 2)
        st = st + 6

        GasBase.LunchBreak = vData(st)

        st = st + 1
        ' IR blocks are 6 bytes: marker 0x0A–0x0F for slot 0–5, 2-byte full scale, 2-byte change
        ' and a unit byte decoded like the sensor unit byte. The first other byte ends the loop
        ' and is not consumed.
        While True
            Select Case vData(st)
                Case &HA To &HF
                    index = vData(st) - &HA
                    With GasLists(index)
                        unitTag = vData(st + 5)

                        .IR_Hi_Point = (unitTag And 1) + (unitTag And 2) + (unitTag And 4) + (unitTag And 8)
                        unitTag = IIf((unitTag And 16) = 16, 1, 0) + IIf((unitTag And 32) = 32, 2, 0) + IIf((unitTag And 64) = 64, 4, 0) + IIf((unitTag And 128) = 128, 8, 0)

                        Select Case unitTag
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

                        .IR_Hi_FullScale = (CLng(vData(st + 1)) * 256 + vData(st + 2)) / (10 ^ .IR_Hi_Point)
                        .IR_Hi_Chg = (CLng(vData(st + 3)) * 256 + vData(st + 4)) / (10 ^ .IR_Hi_Point)
                    End With
                    st = st + 6
                Case Else
                    Exit While
            End Select
        End While

        ' Only typ 0 or 1 names the log, and only typ 1 sets Dcount. The name is a prefix, the
        ' start time as ddHHmmss and the cleaned serial, for example "al" + "05143000" + "_" +
        ' serial.
        If typ = 1 Then
            GasBase.Dcount = 720
            GasBase.Names = "al" + Format(GasBase.Dates, "ddHHmmss") + "_" + ValideName(Trim(GasBase.SerialNo))
        ElseIf typ = 0 Then
            GasBase.Names = "iv" + Format(GasBase.Dates, "ddHHmmss") + "_" + ValideName(Trim(GasBase.SerialNo))
        End If

        If (typ = 0 Or typ = 1) Then
            ' Folder is month/year under the data location's main file name plus "_Trend\" and the
            ' serial, with SwitchRL applied to the folder part; it is created only when missing.
            GasBase.FolderID = sMonth & "/" & sYear

            If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID))
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Consumes one 4-byte record at st and always moves st on by 4, on the error path too. Byte
    ''' st+2 holds the slot in its low nibble, and the whole byte compared with CalCode.CAL_PRE_CC
    ''' picks sample data or an event. The result is True only if processing reaches the end without
    ''' an error.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal Tfno As Integer) As Boolean
        Dim vValue As Single
        Dim st1 As Integer, st2 As Integer
        ' The low nibble, 0–15; the four masked bits add up to vData(st+2) And 15.
        Dim Ind As Integer = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)
        Dim cnt As Integer
        Dim sDate As Date
        Dim vVal As Integer
        Dim DnV As Boolean = False
        On Error GoTo ErrorInfo

        If vData(st + 2) < CalCode.CAL_PRE_CC Then 'NORMAL
            ' Byte st+3 is a repeat count; each repeat stores one more sample for the slot, and a
            ' count of 0 stores nothing. TimeCount is incremented first, so with Interval 10 and
            ' TimeCount 4 the next sample is stamped Dates + 50 seconds.
            For cnt = 1 To vData(st + 3)
                TimeCount(Ind) = TimeCount(Ind) + 1
                sDate = DateAdd("s", TimeCount(Ind) * GasBase.Interval, GasBase.Dates)

                ' A nonzero result from isConcentration is stored as it is; zero means the raw
                ' pair is converted by code2ppm and scaled by the slot's Points from the header.
                vVal = isConcentration(vData(st), vData(st + 1))

                If vVal = 0 Then
                    vVal = CInt(vData(st)) * 256 + vData(st + 1)
                    vVal = g_ClsOther.code2ppm(vVal)
                    vValue = vVal / (10 ^ GasLists(Ind).Points)
                Else
                    vValue = vVal
                End If

                ' PutData gets a 1-based sensor number and the slot's running sample count.
                PutData(TimeCount(Ind), Tfno, Ind + 1, vValue, sDate)
            Next

        Else
            ' A slot nibble of 15 applies the event to slots 0 to m_SensorCmdCount-1; otherwise it
            ' applies only to Ind. Slots without a name are skipped.
            If Ind = 15 Then 'All Events
                st1 = 0
                st2 = m_SensorCmdCount - 1
            Else
                st1 = Ind
                st2 = Ind
            End If

            For cnt = st1 To st2
                If GasLists(cnt).Names <> "" Then
                    vVal = CLng(vData(st)) * 256 + CLng(vData(st + 1))
                    ' The first two bytes are a seconds offset from the slot's latest sample; for
                    ' example offset 5, TimeCount 3 and Interval 10 give Dates + 35 seconds.
                    sDate = DateAdd("s", vVal + TimeCount(cnt) * GasBase.Interval, GasBase.Dates)
                    AddEvents(cnt, sDate, g_ClsOther.CheckToEventValue(vData(st + 3)), GasBase.Dates) 'write event to m_Events
                    ' When the event count passes the GasEvents upper bound, processing stops
                    ' through ErrorInfo, so the function returns False.
                    If mEventCount > UBound(GasEvents) Then GoTo ErrorInfo
                End If
            Next
        End If

        DnV = True

' Runtime errors also land here through On Error, so every path advances st by the full 4-byte
' record.
ErrorInfo:
        st = st + 4
        Return DnV
    End Function

    ''' <summary>
    ''' Skips 4 bytes, reads 19-byte statistic blocks per sensor, then the end date, and writes the
    ''' statistics to T_LOG_HEAD. It depends on SetHeader having set Points, Enabled and Names for
    ''' the same log.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon) As Boolean
        Dim strSQL As String
        Dim index As Integer

        st = st + 4

        ' Markers 0x20–0x25 and 0x60–0x65 pick slot 0–5, and 0x26 or 0x66 ends the list.
        While True
            Select Case vData(st)
                Case &H20 To &H25
                    index = vData(st) - &H20
                Case &H26
                    Exit While
                Case &H60 To &H65
                    index = vData(st) - &H60
                Case &H66
                    Exit While
            End Select

            ' Avr, Max and Min use the same sentinel pairs as the header thresholds and the Points
            ' from the header.
            If vData(st + 1) = 221 And vData(st + 2) = 221 Then
                GasLists(index).Avr = enumGasEventNODATA
            ElseIf vData(st + 1) = 254 And vData(st + 2) = 254 Then
                GasLists(index).Avr = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 1) = 255 And vData(st + 2) = 255 Then
                GasLists(index).Avr = enumGasEventNONE
            Else
                GasLists(index).Avr = (CLng(vData(st + 1)) * 256 + vData(st + 2)) / (10 ^ GasLists(index).Points)
            End If

            If vData(st + 3) = 221 And vData(st + 4) = 221 Then
                GasLists(index).Max = enumGasEventNODATA
            ElseIf vData(st + 3) = 254 And vData(st + 4) = 254 Then
                GasLists(index).Max = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 3) = 255 And vData(st + 4) = 255 Then
                GasLists(index).Max = enumGasEventNONE
            Else
                GasLists(index).Max = (CLng(vData(st + 3)) * 256 + vData(st + 4)) / (10 ^ GasLists(index).Points)
            End If

            ' A block is marker, 2-byte average, 2-byte max, 6-byte max time, 2-byte min and
            ' 6-byte min time, 19 bytes in all. A 221 pair in a time gives the 1900 placeholder.
            If Not (vData(st + 5) = 221 And vData(st + 6) = 221) Then
                GasLists(index).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(index).MaxDate = #1/1/1900#
            End If

            If vData(st + 11) = 221 And vData(st + 12) = 221 Then
                GasLists(index).Min = enumGasEventNODATA
            ElseIf vData(st + 11) = 254 And vData(st + 12) = 254 Then
                GasLists(index).Min = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 11) = 255 And vData(st + 12) = 255 Then
                GasLists(index).Min = enumGasEventNONE
            Else
                GasLists(index).Min = (CLng(vData(st + 11)) * 256 + vData(st + 12)) / (10 ^ GasLists(index).Points)
            End If

            If Not (vData(st + 13) = 221 And vData(st + 14) = 221) Then
                GasLists(index).MinDate = logDate(vData, st + 13)
            Else
                GasLists(index).MinDate = #1/1/1900#
            End If

            st = st + 19
        End While

        ' BarHole follows the 0x42-range header markers and is only cleared by ClearHeaderBuffer.
        If GasBase.Sampling = 1 Then GasBase.BarHole = True

        ' Skips the end marker and reads the 6-byte closing time.
        st = st + 1
        If Not (vData(st) = 221 And vData(st + 1) = 221) Then
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If

        st = st + 6

        ' Names stays empty after ClearHeaderBuffer unless SetHeader ran with typ 0 or 1, so other
        ' log types skip the update.
        If Not GasBase.Names = "" Then
            For index = 1 To m_SensorDataCount
                If (GasLists(index - 1).Enabled And GasLists(index - 1).CanInsert) Then
                    strSQL = "UPDATE T_LOG_HEAD SET "
                    ' The row is matched on ID, serial, 1-based sensor number and SAM_ID equal to
                    ' the log name. SAM_COUNT adds the slot's sample count to cntEvent, and every
                    ' value passes through Val2SqlStr.
                    strSQL = strSQL + " SAM_COUNT = " & (TimeCount(index - 1) + cntEvent)
                    strSQL = strSQL + ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(index - 1).Avr)
                    strSQL = strSQL + ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(index - 1).Min)
                    strSQL = strSQL + ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(index - 1).Max)
                    strSQL = strSQL + ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(index - 1).MinDate)
                    strSQL = strSQL + ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(index - 1).MaxDate)
                    strSQL = strSQL + ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    strSQL = strSQL + " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                    strSQL = strSQL + " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    strSQL = strSQL + " AND SENSOR_NO = " & logOleDB.Val2SqlStr(index)
                    strSQL = strSQL + " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                    logOleDB.ExecuteSql(strSQL)
                End If
            Next
        End If

        Return True
    End Function

#End Region

#Region "CLEAR METHODS"

    ''' <summary>
    ''' Resets the header state and then every event record to zero counts and the 1900 placeholder
    ''' date.
    ''' </summary>
    Private Sub ClearIntervalBuffer()
        Dim index As Integer
        ClearHeaderBuffer()

        For index = 0 To GasEvents.Length - 1
            With GasEvents(index)
                .SeqNo = 0
                .BaseDate = #1/1/1900#
                .Dates = #1/1/1900#
                .Gas1Event = 0
                .Gas2Event = 0
                .Gas3Event = 0
                .Gas4Event = 0
                .Gas5Event = 0
                .Gas6Event = 0
            End With
        Next
    End Sub

    ''' <summary>
    ''' Resets mDataCount and every entry in GasDatas.
    ''' </summary>
    Private Sub ClearEventBuffer()
        Dim index As Integer

        mDataCount = 0
        For index = 0 To UBound(GasDatas)
            With GasDatas(index)
                .SeqNo = 0
                .Events = 0
                .GasNo = 0
                .Dates = #1/1/1900#
            End With
        Next
    End Sub

    ''' <summary>
    ''' Resets mCount and sets the history entries to -101, zero or empty, six rows for each column
    ''' index.
    ''' </summary>
    Private Sub ClearHistBuffer()
        Dim tCount As Integer, index As Integer
        mCount = 0

        For tCount = 0 To UBound(GasDataHist) - 1
            For index = 0 To 5
                With GasDataHist(index, tCount)
                    .SeqNo = -1
                    .After = -101
                    .Before = -101
                    .BumpJudge = 0
                    .Digit = 0
                    .FullScale = 0
                    .GasName = ""
                    .unit = ""
                    .Ratio = -101
                    .LunchBreak = -101
                    .IR_Hi_Chg = -101
                    .IR_Hi_FullScale = -101
                    .IR_Hi_Point = -101
                    .IR_Hi_Unit = -101
                End With
            Next index
        Next tCount
    End Sub

    ''' <summary>
    ''' Restores the defaults before a new log is parsed: -101 for the numeric gas fields, 1900 for
    ''' dates and ChkNulls-filled text. Enabled goes back to False so that slots missing from the
    ''' next header get no database update in SetTrailer.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        Dim index As Integer

        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        For index = 0 To GasLists.Length - 1
            With GasLists(index)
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
                .Enabled = False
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
            ' TimeCount shares its index with GasLists; SetData counts samples from zero for each
            ' log.
            TimeCount(index) = 0
        Next index

        ' The event counters start again at zero, and SetData compares mEventCount with the
        ' GasEvents bound.
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub

#End Region

End Class
