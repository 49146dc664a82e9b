' Decodes one binary trend log from the device into the class's shared buffers: SetHeader reads
' the file header into GasBase and GasLists, SetData is called once per 4-byte sample or event
' record, and SetTrailer reads per-sensor statistics and writes them to the T_LOG_HEAD table. All
' three take the byte array with a ByRef cursor st, which each call moves past what it consumed,
' so they must run in file order on the same cursor. TimeCount, mEventCount and cntEvent build up
' across SetData calls and are reset only by the Clear routines, which must run before a new file
' is parsed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class GX2012
	Inherits DockingE2.BaseDevice
	
	'==== Header ====
	
	'==== Data ====

    '==== Snap ====

    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal typ As Integer) As Boolean

        Dim pointer As Integer
        Dim i As Integer
        Dim ii As Integer
        Dim gTmp As Integer
        Dim yrs As String
        Dim Mons As String

        Try

            ' Big-endian 16-bit log number: bytes 0x01, 0x2C give 1*256 + 44 = 300.
            GasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)

            ' A field that is blank after trimming is replaced by a run of dashes as long as the
            ' field, so later file and folder names never start from an empty ID.
            GasBase.UserID = IIf(VB.Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            GasBase.StationID = IIf(VB.Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            GasBase.SerialNo = IIf(VB.Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))

            GasBase.Interval = vData(st + 58) * 256 + vData(st + 59)

            ' The fixed header is 60 bytes; from here st walks a list of variable records, each
            ' starting with a marker byte.
            st += 60

            Do While True
                ' The marker picks both the sensor slot (0..5) and the record family. Markers 2..7
                ' set Sampling to 0 and 66..71 set it to 1. Markers 34..39 and 50..55 leave
                ' Sampling unchanged. Any other byte ends the list and leaves st on that byte.
                Select Case vData(st)
                    Case 2 To 7
                        pointer = vData(st) - 2
                        GasBase.Sampling = 0
                    Case 66 To 71
                        pointer = vData(st) - 66
                        GasBase.Sampling = 1
                    Case 34 To 39
                        pointer = vData(st) - 34
                    Case 50 To 55
                        pointer = vData(st) - 50
                    Case Else
                        Exit Do
                End Select

                GasLists(pointer).Names = VB.Trim(logStr(vData, st + 1, 10))

                ' Low nibble is the decimal-point count and high nibble the unit code. For byte
                ' 0x21, Points = 1 and the code is 2, so the unit is "ppm".
                i = CType(vData(st + 15), Integer)
                GasLists(pointer).Points = ((i And 1) + (i And 2) + (i And 4) + (i And 8))

                ' Rebuilds the high nibble bit by bit, so i becomes (byte >> 4) in the range
                ' 0..15; only 0..3 have a unit name.
                i = CType(VB.IIf((i And 16) = 16, 1, 0) + VB.IIf((i And 32) = 32, 2, 0) + VB.IIf((i And 64) = 64, 4, 0) + VB.IIf((i And 128) = 128, 8, 0), Integer)

                Select Case i
                    Case 0
                        GasLists(pointer).Units = "vol%"
                    Case 1
                        GasLists(pointer).Units = "%LEL"
                    Case 2
                        GasLists(pointer).Units = "ppm"
                    Case 3
                        GasLists(pointer).Units = "ppb"
                    Case Else
                        GasLists(pointer).Units = " "
                End Select

                ' Raw values are integers scaled by 10^Points. For bytes 0x07, 0xD0 with Points =
                ' 1 the result is 2000 / 10 = 200.
                GasLists(pointer).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / (10 ^ (GasLists(pointer).Points))
                GasLists(pointer).Digit = (vData(st + 13) * 256 + vData(st + 14)) / (10 ^ (GasLists(pointer).Points))

                ' Each threshold pair uses three reserved byte pairs, DD DD, FE FE and FF FF,
                ' which map to the NODATA, IMPOSSIBLE and NONE event constants instead of a
                ' number. Any other pair is scaled like FullScale.
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    GasLists(pointer).Warning = enumGasEventNODATA
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    GasLists(pointer).Warning = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    GasLists(pointer).Warning = enumGasEventNONE
                Else
                    GasLists(pointer).Warning = (vData(st + 16) * 256 + vData(st + 17)) / (10 ^ (GasLists(pointer).Points))
                End If

                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    GasLists(pointer).Alarm = enumGasEventNODATA
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    GasLists(pointer).Alarm = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    GasLists(pointer).Alarm = enumGasEventNONE
                Else
                    GasLists(pointer).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / (10 ^ (GasLists(pointer).Points))
                End If

                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    GasLists(pointer).Stel = enumGasEventNODATA
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    GasLists(pointer).Stel = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    GasLists(pointer).Stel = enumGasEventNONE
                Else
                    GasLists(pointer).Stel = (vData(st + 20) * 256 + vData(st + 21)) / (10 ^ (GasLists(pointer).Points))
                End If

                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    GasLists(pointer).Twa = enumGasEventNODATA
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    GasLists(pointer).Twa = enumGasEventIMPOSSIBLE
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    GasLists(pointer).Twa = enumGasEventNONE
                Else
                    GasLists(pointer).Twa = (vData(st + 22) * 256 + vData(st + 23)) / (10 ^ (GasLists(pointer).Points))
                End If
                ' A ratio is read only for %LEL sensors whose pair is not DD DD. Every other
                ' sensor gets NODATA even if the bytes hold a value.
                If (vData(st + 24) = &HDD And vData(st + 25) = &HDD) OrElse GasLists(pointer).Units <> "%LEL" Then
                    i = 0
                Else
                    i = 1
                End If
                If i Then
                    ' The ratio bytes are passed through code2ppm before the usual 10^Points
                    ' scaling, unlike the threshold fields above.
                    gTmp = g_ClsOther.code2ppm(vData(st + 24) * 256 + CType(vData(st + 25), Integer))
                    GasLists(pointer).Ratio = gTmp / (10 ^ (GasLists(pointer).Points))
                Else
                    GasLists(pointer).Ratio = enumGasEventNODATA
                End If

                ' Enabled marks the slot as present in this file; SetTrailer only writes
                ' statistics for enabled slots.
                GasLists(pointer).Enabled = True

                ' Each gas record is exactly 26 bytes: a marker, a 10-byte name, FullScale, Digit,
                ' the points/unit byte, Warning, Alarm, Stel, Twa and Ratio.
                st += 26
            Loop

            ' An optional block follows one of the markers 8, 0x28 or 0x48: six big-endian values,
            ' each either a number or DD DD for NODATA. Unlike the gas records, these are stored
            ' unscaled.
            If (vData(st) = &H8) Or (vData(st) = &H28) Or (vData(st) = &H48) Then
                st += 1
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.LEL_lo = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.LEL_lo = enumGasEventNODATA
                End If

                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.LEL_hi = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.LEL_hi = enumGasEventNODATA
                End If

                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.ppm_lo = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.ppm_lo = enumGasEventNODATA
                End If

                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.ppm_hi = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.ppm_hi = enumGasEventNODATA
                End If

                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.vol_lo = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.vol_lo = enumGasEventNODATA
                End If

                st += 2
                If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                    GasBase.vol_hi = vData(st) * 256 + CType(vData(st + 1), Integer)
                Else
                    GasBase.vol_hi = enumGasEventNODATA
                End If

                ' After the block, st sits just past its 12 data bytes.
                st += 2

            End If

            ' Skips one byte: the terminating marker when the range block is absent, or the byte
            ' after the block when it is present. Either way, st then points at the start date.
            st += 1

            ' The start date is 6 bytes read by logDate. Its first byte is taken as the month and
            ' its second as the year, each padded to two digits for FolderID; month 3 and year
            ' byte 5 give "05/03".
            GasBase.Dates = logDate(vData, st)
            Mons = VB.Right("0" & CStr(vData(st)), 2)
            yrs = VB.Right("0" & CStr(vData(st + 1)), 2)

            st += 6
            ' The byte after the 6-byte date drives the "ss"/"lk" naming choice for typ 3 below.
            GasBase.LunchBreak = vData(st)

            st += 1
            ' Optional 6-byte records with markers 10..15 hold a second range for sensor slots
            ' 0..5. Their layout is marker, full scale, change point, then the points/unit byte,
            ' decoded as in the gas records. The first byte with any other value ends the loop,
            ' and st stays on it.
            Do While True
                Select Case vData(st)
                    Case 10 To 15
                        pointer = vData(st) - 10
                        'IR_Hi_Point の再現
                        i = CType(vData(st + 5), Integer)
                        GasLists(pointer).IR_Hi_Point = ((i And 1) + (i And 2) + (i And 4) + (i And 8))

                        i = CType(VB.IIf((i And 16) = 16, 1, 0) + VB.IIf((i And 32) = 32, 2, 0) + VB.IIf((i And 64) = 64, 4, 0) + VB.IIf((i And 128) = 128, 8, 0), Integer)

                        Select Case i
                            Case 0
                                GasLists(pointer).IR_Hi_Unit = "vol%"
                            Case 1
                                GasLists(pointer).IR_Hi_Unit = "%LEL"
                            Case 2
                                GasLists(pointer).IR_Hi_Unit = "ppm"
                            Case 3
                                GasLists(pointer).IR_Hi_Unit = "ppb"
                            Case Else
                                GasLists(pointer).IR_Hi_Unit = " "
                        End Select

                        GasLists(pointer).IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / (10 ^ (GasLists(pointer).IR_Hi_Point))
                        GasLists(pointer).IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / (10 ^ (GasLists(pointer).IR_Hi_Point))

                        st += 6
                    Case Else
                        Exit Do
                End Select
            Loop

            ' typ selects the naming scheme. Each name is a prefix, the start time as ddHHmmss,
            ' "_" and the cleaned serial number. typ 1 also sets Dcount to 720. Any other typ
            ' leaves Names unchanged, so after ClearHeaderBuffer it stays empty and SetTrailer
            ' skips its database update.
            If typ = 1 Then
                'アラーム履歴ファイルの場合
                GasBase.Dcount = 720

                'SerialNo
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 0 Then
                'イントレール履歴ファイルの場合
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 3 Then
                'ラインサンプラーの場合
                If GasBase.LunchBreak < 2 Then
                    ' For typ 3, LunchBreak below 2 gives prefix "ss" and 2 or more gives "lk".
                    ' Both set FolderID to the year/month string.
                    GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = yrs & "/" & Mons
                Else
                    GasBase.Names = "lk" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = yrs & "/" & Mons
                End If
            Else
                'スナップショットファイルの場合
            End If

            ' Only typ 0 and 1 make sure a folder exists on disk. Its path is the main name of the
            ' data location, "_Trend\", the serial, "\", and FolderID passed through SwitchRL.
            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = yrs & "/" & Mons

                Dim m_Path() As String
                ReDim m_Path(4)
                m_Path(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                m_Path(1) = "_Trend\"
                m_Path(2) = ValideName(VB.Trim(GasBase.SerialNo))
                m_Path(3) = "\"
                m_Path(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
                ' CreateDirectory is reached only when the folder is missing; m_Path2 is built the
                ' same way as m_Path.
                If System.IO.Directory.Exists(String.Concat(m_Path)) = False Then
                    Dim m_Path2() As String
                    ReDim m_Path2(4)
                    m_Path2(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                    m_Path2(1) = "_Trend\"
                    m_Path2(2) = ValideName(VB.Trim(GasBase.SerialNo))
                    m_Path2(3) = "\"
                    m_Path2(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
                    System.IO.Directory.CreateDirectory(String.Concat(m_Path2))
                End If
            End If

            SetHeader = True

        Catch ex As Exception
            ' Any exception, including an index past the end of vData, makes the function return
            ' False. Fields already set stay set, and st keeps whatever value it had reached.
            SetHeader = False

        End Try

    End Function

    ''' <summary>
    ''' Consumes one 4-byte record at st, or 20 bytes for a station-operation event. The low nibble
    ''' of byte st+2 is the sensor index; bit 7 of that byte marks an event record instead of
    ''' samples.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer) As Boolean

        Dim pointer As Integer
        Dim i As Integer
        Dim GasValues As Single
        Dim GasIntValue As Integer
        Dim ii As Integer
        Dim jj As Integer
        Dim GasLongValue As Long
        Dim Event_Kind As Integer
        Dim EventMsg As String
        Dim cMsg As Integer
        Dim Times As Date
        Dim curGasIntValue As Integer
        Dim curSelectGas As Integer
        Dim pLocation As Integer
        Dim fno As Integer

        ' Low nibble of the third byte, 0..15. The value 15 is treated below as "all sensors".
        i = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)
        SetData = False

        ' Any runtime error jumps to ErrF, which returns False without advancing st.
        On Error GoTo ErrF

        If vData(st + 2) < 128 Then
            ' Byte st+3 is a repeat count. The same two value bytes are stored that many times,
            ' each at the next sample slot; a count of 0 stores nothing but still advances st by
            ' 4.
            For ii = 1 To vData(st + 3)
                TimeCount(i) = TimeCount(i) + 1

                ' Sample time is the start date plus TimeCount * Interval seconds. With Interval =
                ' 10 and TimeCount going from 4 to 5, the sample is stamped 50 seconds after the
                ' start.
                Times = DateAdd("s", CType((TimeCount(i) * GasBase.Interval), Double), GasBase.Dates)

                ' isConcentration returns 0 for a plain reading, which is decoded through code2ppm
                ' and scaled by 10^Points. Any other result is stored as the value itself, so
                ' event codes share the value column.
                Event_Kind = isConcentration(vData(st), vData(st + 1))

                If Event_Kind = 0 Then
                    GasIntValue = g_ClsOther.code2ppm(vData(st) * 256 + CType(vData(st + 1), Integer))
                    GasValues = GasIntValue / (10 ^ (GasLists(i).Points))
                Else
                    GasValues = Event_Kind
                End If

                'データ格納
                PutData(TimeCount(i), Tfno, i + 1, GasValues, Times)
            Next ii
        Else

            ' The event code comes from byte st+3 converted to a string and passed to
            ' CheckToEventValue.
            cMsg = g_ClsOther.CheckToEventValue(CType(vData(st + 3), String))

            ' Index 15 fans the event out to every sensor from 0 to m_SensorCmdCount - 1. Any
            ' other index targets that sensor alone.
            If i = 15 Then
                pLocation = 0
                curSelectGas = m_SensorCmdCount - 1
            Else
                pLocation = i
                curSelectGas = i
            End If

            For ii = pLocation To curSelectGas
                ' Slots with no name from the header are skipped.
                If Not GasLists(ii).Names = "" Then
                    GasLongValue = vData(st) * 256 + CType(vData(st + 1), Integer)
                    ' The first two bytes are a seconds offset added to that sensor's current
                    ' sample position. With offset 3, TimeCount 5 and Interval 10, the event is
                    ' stamped 53 seconds after the start.
                    Times = DateAdd("s", CType(GasLongValue + (TimeCount(ii) * GasBase.Interval), Double), GasBase.Dates)
                    If cMsg = enumGasEventOpeSTATION Then
                        EventMsg = ""
                        ' A station-operation event carries 16 extra bytes, st+4 through st+19,
                        ' read as characters into the message.
                        For jj = 1 To 16
                            EventMsg = EventMsg & Chr(vData(st + 3 + jj))
                        Next jj
                    Else
                        EventMsg = ""
                    End If
                    AddEvents(ii, Times, cMsg, GasBase.Dates, EventMsg)
                    ' When the event buffer is full, the function returns False at once and st is
                    ' not advanced.
                    If mEventCount > UBound(GasEvents) Then
                        Exit Function
                    End If
                End If
            Next ii

            If cMsg = enumGasEventOpeSTATION Then
                ' The extra 16 bytes plus the 4 below move st past the whole 20-byte station
                ' record.
                st = st + 16
            End If
        End If

        st = st + 4

        SetData = True
        Exit Function

ErrF:

    End Function

    ''' <summary>
    ''' Skips 4 bytes, then reads 19-byte per-sensor summary records until marker 38 or 102. It then
    ''' reads the end date and writes each enabled sensor's totals to T_LOG_HEAD.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean

        Dim pointer As Integer
        Dim cmdString As String
        Dim ua As Byte
        Dim gTmp As Integer
        Dim i As Integer

        st = st + 4

        Do While True
            ' Markers 32..37 and 96..101 both map to slots 0..5; 38 and 102 end the list.
            Select Case vData(st)
                Case 32 To 37
                    pointer = vData(st) - 32
                Case 96 To 101
                    pointer = vData(st) - 96
                Case 38, 102
                    Exit Do
            End Select

            ' Average and Max use the same DD/FE/FF sentinels and 10^Points scaling as the header
            ' thresholds.
            If (vData(st + 1) = &HDD And vData(st + 2) = &HDD) Then
                GasLists(pointer).Avr = enumGasEventNODATA
            ElseIf (vData(st + 1) = &HFE And vData(st + 2) = &HFE) Then
                GasLists(pointer).Avr = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 1) = &HFF And vData(st + 2) = &HFF) Then
                GasLists(pointer).Avr = enumGasEventNONE
            Else
                GasLists(pointer).Avr = (vData(st + 1) * 256 + vData(st + 2)) / (10 ^ (GasLists(pointer).Points))
            End If

            If (vData(st + 3) = &HDD And vData(st + 4) = &HDD) Then
                GasLists(pointer).Max = enumGasEventNODATA
            ElseIf (vData(st + 3) = &HFE And vData(st + 4) = &HFE) Then
                GasLists(pointer).Max = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 3) = &HFF And vData(st + 4) = &HFF) Then
                GasLists(pointer).Max = enumGasEventNONE
            Else
                GasLists(pointer).Max = (vData(st + 3) * 256 + vData(st + 4)) / (10 ^ (GasLists(pointer).Points))
            End If

            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                'GasDate 必ずセットされる
                GasLists(pointer).MaxDate = logDate(vData, st + 5)
            Else
                ' The date 1900-01-01 stands for "no date" here and throughout the Clear routines.
                GasLists(pointer).MaxDate = #1/1/1900#
            End If


            If (vData(st + 11) = &HDD And vData(st + 12) = &HDD) Then
                GasLists(pointer).Min = enumGasEventNODATA
            ElseIf (vData(st + 11) = &HFE And vData(st + 12) = &HFE) Then
                GasLists(pointer).Min = enumGasEventIMPOSSIBLE
            ElseIf (vData(st + 11) = &HFF And vData(st + 12) = &HFF) Then
                GasLists(pointer).Min = enumGasEventNONE
            Else
                GasLists(pointer).Min = (vData(st + 11) * 256 + vData(st + 12)) / (10 ^ (GasLists(pointer).Points))
            End If

            If Not (vData(st + 13) = &HDD And vData(st + 14) = &HDD) Then
                'GasDate 必ずセットされる
                GasLists(pointer).MinDate = logDate(vData, st + 13)
            Else
                GasLists(pointer).MinDate = #1/1/1900#
            End If

            ' Record layout: marker, Avr (2), Max (2), MaxDate (6), Min (2), MinDate (6), for 19
            ' bytes.
            st += 19
        Loop

        ' BarHole is set from the Sampling flag left by the header markers 66..71.
        If GasBase.Sampling = 1 Then GasBase.BarHole = True

        ' Skips the terminating marker so st points at the 6-byte end date.
        st += 1

        If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
            'GasDate
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If

        st += 6

        ' Names is empty when SetHeader ran with an unnamed typ, so no rows are updated in that
        ' case.
        If GasBase.Names <> "" Then

            For i = 1 To m_SensorDataCount
                ' Slots are 0-based, but SENSOR_NO is written as i, matching the i + 1 used by
                ' PutData.
                If GasLists(i - 1).Enabled And GasLists(i - 1).CanInsert Then

                    cmdString = "UPDATE T_LOG_HEAD SET "
                    ' The sample count is this sensor's TimeCount plus the shared cntEvent total.
                    cmdString = cmdString & " SAM_COUNT = " & TimeCount(i - 1) + cntEvent
                    cmdString = cmdString & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Avr)
                    cmdString = cmdString & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Min)
                    cmdString = cmdString & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Max)
                    cmdString = cmdString & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MinDate)
                    cmdString = cmdString & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MaxDate)
                    cmdString = cmdString & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    ' Rows are matched on ID, serial, sensor number and SAM_ID, the file name
                    ' built in SetHeader, so the header row must already exist under that name.
                    cmdString = cmdString & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                    cmdString = cmdString & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    cmdString = cmdString & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i)
                    cmdString = cmdString & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)

                    logOleDB.ExecuteSql(cmdString)
                End If
            Next i
        End If

        SetTrailer = True

    End Function

    ''' <summary>
    ''' Resets the header state through ClearHeaderBuffer and then blanks every event slot, for a
    ''' fresh interval file.
    ''' </summary>
    Private Sub ClearIntervalBuffer()

        Dim i As Integer

        'Clear Header
        ClearHeaderBuffer()

        'Clear Event
        For i = 0 To GasEvents.Length - 1
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = #1/1/1900#
            GasEvents(i).Dates = #1/1/1900#
            GasEvents(i).Gas1Event = 0
            GasEvents(i).Gas2Event = 0
            GasEvents(i).Gas3Event = 0
            GasEvents(i).Gas4Event = 0
            GasEvents(i).Gas5Event = 0
            GasEvents(i).Gas6Event = 0
        Next i

    End Sub

    ''' <summary>
    ''' Zeroes every snapshot entry; the array length is unchanged.
    ''' </summary>
    Private Sub ClearSnapBuffer()

        Dim i As Integer

        'Clear
        For i = 0 To UBound(GasDatasSnap)
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = 0
            GasDatasSnap(i).Events = 0
        Next i

    End Sub


    ''' <summary>
    ''' Resets the sample count mDataCount and blanks every entry of GasDatas.
    ''' </summary>
    Private Sub ClearEventBuffer()

        Dim i As Integer

        mDataCount = 0

        'Clear
        For i = 0 To UBound(GasDatas)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = 0
            GasDatas(i).GasNo = 0
            GasDatas(i).Dates = #1/1/1900#
        Next i

    End Sub

    ''' <summary>
    ''' Resets mCount and the history table, whose first index is the gas (0..5) and second the
    ''' record.
    ''' </summary>
    Private Sub ClearHistBuffer()

        Dim i As Integer
        Dim j As Integer

        mCount = 0

        'Clear
        For i = 0 To UBound(GasDataHist) - 1
            For j = 0 To 5
                ' SeqNo -1 marks a history slot as unused, unlike the 0 used in the other buffers.
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).After = EnumControllerValue.Start
                GasDataHist(j, i).Before = EnumControllerValue.Start
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Digit = 0
                GasDataHist(j, i).FullScale = 0
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = EnumControllerValue.Start

                'G1NX-MINI-PLUS Parameter
                GasDataHist(j, i).LunchBreak = EnumControllerValue.Start
                GasDataHist(j, i).IR_Hi_Chg = EnumControllerValue.Start
                GasDataHist(j, i).IR_Hi_FullScale = EnumControllerValue.Start
                GasDataHist(j, i).IR_Hi_Point = EnumControllerValue.Start
                GasDataHist(j, i).IR_Hi_Unit = -101

            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Must run before SetHeader on each new file. SetData relies on TimeCount, mEventCount and
    ''' cntEvent starting at zero, and SetTrailer relies on Enabled being False for sensors the
    ''' header does not list.
    ''' </summary>
    Private Sub ClearHeaderBuffer()

        Dim i As Integer

        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#

        ' ID fields are refilled through ChkNulls with their fixed widths of 20, 16 and 16, the
        ' same widths SetHeader reads.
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

        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                .Names = ""
                .FullScale = EnumControllerValue.Start
                .Digit = EnumControllerValue.Start
                .Points = EnumControllerValue.Start
                .Units = ""
                .Avr = EnumControllerValue.Start
                .Max = EnumControllerValue.Start
                .Min = EnumControllerValue.Start
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False '10個なのに15まで存在するので注意
                .Warning = EnumControllerValue.Start
                .Alarm = EnumControllerValue.Start
                .Stel = EnumControllerValue.Start
                .Twa = EnumControllerValue.Start
                .Ratio = EnumControllerValue.Start

                'G1NX-MINI-PLUS Parameter
                .IR_Hi_Chg = EnumControllerValue.Start
                .IR_Hi_FullScale = EnumControllerValue.Start
                .IR_Hi_Point = EnumControllerValue.Start
                .IR_Hi_Unit = ""
            End With

            ' Zeroing TimeCount here restarts sample timing. Without it, SetData would keep
            ' counting from the previous file and stamp samples late.
            TimeCount(i) = 0

        Next i

        cntEvent = 0

        curDate = #1/1/1900#

        mUnitEventCount = 0
        ' mEventCount is the fill level checked against UBound(GasEvents) in SetData.
        mEventCount = 0

    End Sub

End Class
