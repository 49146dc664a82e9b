' Fills the in-memory buffers a gas log is built from: header fields and per-channel settings, one
' history entry, bump-test results, and per-timestamp event records. setHeaderBuffer resets the
' header, channel list, per-channel timers and event counters. setHistBuffer rebuilds slot 0 of
' each history row from the device settings, and setBumpBuffer writes bump results into that same
' slot. AddEvents merges per-gas events into a shared record per timestamp. Channels for which
' ch2port returns -1 are filled with -101 and empty strings as placeholders.
Option Strict Off
Option Explicit On

Imports CUSTOM_CONTROL_USER_LIB.General.Windows.Forms
Imports System.Timers
Imports DockingE2.General
Imports DockingE2.General.Other
Imports DockingE2.General.ClsRegistry


Partial Public Class EAGLE2
	Inherits DockingE2.BaseDevice

    ' DB格式全之檔案資料之結構體


    'ヘッダー・ヒストリー・イベントバッファーをクリアする
    Friend Overrides Sub setHeaderBuffer()

        ' LogNo starts at -1 and both Dates and Last take the current time, so a fresh header
        ' spans zero time.
        With Me.GasBase
            .LogNo = -1
            .Names = ""
            .Dates = Now()
            .Last = Now()
            .SerialNo = SerialNumber.Read
            ' The selected station and user values are treated as 1-based: station 1 reads element
            ' 0 of the list, and a value of 0 would index -1.
            .StationID = StationID.Read.List(CType(Station_User.Read.Station, Short) - 1)
            .UserID = UserID.Read.List(CType(Station_User.Read.User, Short) - 1)
            .FolderID = ""
            .Interval = IntervalTrendCycle.Read
            .Sampling = 0
            .BarHole = False
            .Dcount = 0
            .LunchBreak = 0
            .LEL_lo = 0
            .LEL_hi = 0
            ' CATAlarm sensor values 0 to 3 map in order to ppm low, ppm high, vol low and vol
            ' high. The LEL limits stay 0.
            .ppm_lo = CType(CATAlarm.Read.SensorValue(0), Long)
            .ppm_hi = CType(CATAlarm.Read.SensorValue(1), Long)
            .vol_lo = CType(CATAlarm.Read.SensorValue(2), Long)
            .vol_hi = CType(CATAlarm.Read.SensorValue(3), Long)
        End With

        ' Walks every channel slot in GasLists, so TimeCount must have at least as many elements
        ' as GasLists.
        For a As Integer = 0 To Me.GasLists.Length - 1

            ' A result of -1 means the channel has no port, and it is filled with placeholders
            ' below.
            Dim intPort As Integer = ch2port(CType(a, Short))

            If intPort <> -1 Then

                With Me.GasLists(a)
                    .Names = Name.Read.Data(intPort)
                    .FullScale = FullScale.Read.Data(intPort)
                    .Digit = Digit.Read.Data(intPort)
                    .Points = Point.Read.Point(intPort)
                    .Units = g_ClsOther.CodeUnitStr(CType(Unit.Read.Data(intPort), Integer))
                    .Warning = FirstAlarm.Read.SensorValue(intPort)
                    .Alarm = SecondAlarm.Read.SensorValue(intPort)
                    .Stel = STELAlarm.Read.SensorValue(intPort)
                    .Twa = TWAAlarm.Read.SensorValue(intPort)
                    ' Only port 0 reads Ratio. Other enabled channels keep whatever Ratio they
                    ' already held, while disabled channels get -101.
                    If (intPort = 0) Then '可燃性有Ratio
                        .Ratio = Ratio.Read.Data(intPort)
                    End If
                    .Enabled = True
                End With


            Else

                With Me.GasLists(a)
                    .Names = ""
                    ' -101 together with Enabled = False marks an unused channel throughout the
                    ' header.
                    .FullScale = -101.0
                    .Digit = -101.0
                    .Points = -101
                    .Units = ""
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                End With

            End If

            ' Statistics are reset for every channel whether or not it has a port, and both dates
            ' use the fixed 1900 literal as a "no value" sentinel.
            With Me.GasLists(a)
                .Avr = -101.0
                .Max = -101.0
                .Min = -101.0
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .IR_Hi_Chg = -101.0
                .IR_Hi_FullScale = -101.0
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With
            TimeCount(a) = 0
        Next
        ' AddEvents appends at index mEventCount, so zeroing it here makes new events start again
        ' at index 0.
        Me.cntEvent = 0
        Me.curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub
    'バンプテストデータをイベントファイルへ反映
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)

        ' Bits 0 to 5 of the combination value select which of the six history rows receive the
        ' bump result.
        For a As Short = 0 To 5

            Dim conbt As Long
            conbt = CType(GasCombination.Read.Sensor(gasNo), Long)

            ' Example: a combination of 5 (binary 101) passes for a = 0 and a = 2 only. 2 ^ a is a
            ' Double, so this comparison runs in Double under Option Strict Off.
            If (conbt And CType(2 ^ a, Long)) = (2 ^ a) Then
                ' Only slot 0 of each row is written, the same slot setHistBuffer fills.
                Me.GasDataHist(a, 0).After = after_result
                Me.GasDataHist(a, 0).Before = defore_concentration
                Me.GasDataHist(a, 0).BumpJudge = CType(judge, Integer)
            End If

        Next a

    End Sub

    'ヒストリーデータをヒストリーファイルへ反映
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)

        '------------------------------------------------------
        '処理：
        '   ヒストリーバッファーのデータをイベントファイルへ反映
        '変数：
        '   dates --> ヒストリー日時
        '返送値：
        '   なし
        '------------------------------------------------------
        Try

            '混合の内容をストレージ構造体にセット セットしたことによりすでに保存されていたデータは消去される
            Call ClearHistBuffer()

            '      ヒストリーバッファーを初期化  

            mDates(0) = dates
            ' One history slot is now in use.
            mCount = 1

            ' The channel range is fixed at 0 to 5 here, whereas setHeaderBuffer uses
            ' GasLists.Length.
            For a As Short = 0 To 5
                Dim intPort As Integer = ch2port(a)

                If (intPort <> -1) Then

                    With Me.GasDataHist(a, 0)
                        .GasName = Name.Read.Data(intPort)
                        .FullScale = FullScale.Read.Data(intPort)
                        ' As in the header, only port 0 reads Ratio.
                        If (intPort = 0) Then '可燃性有Ratio
                            .Ratio = Ratio.Read.Data(intPort)
                        End If
                        .Digit = Digit.Read.Data(intPort)
                        .point = Point.Read.Point(intPort)
                        .unit = g_ClsOther.CodeUnitStr(CType(Unit.Read.Data(intPort), Integer))
                    End With
                Else
                    With Me.GasDataHist(a, 0)
                        .GasName = ""
                        .FullScale = -101.0
                        .Ratio = -101.0
                        .Digit = -101.0
                        .point = -101
                        .unit = ""
                    End With
                End If

                ' Ports 4, 5 and 6 carry IR auto-range data, indexed by intPort - 4: port 4 reads
                ' element 0 and port 6 reads element 2. Every other port, including -1, gets
                ' placeholders.
                If intPort = 4 Or intPort = 5 Or intPort = 6 Then
                    With Me.GasDataHist(a, 0)
                        .LunchBreak = 0
                        .IR_Hi_Chg = IRAutoRange.Read.changeDenst(intPort - 4)
                        .IR_Hi_FullScale = IRAutoRange.Read.IR_HiFullScale(intPort - 4)
                        .IR_Hi_Point = CType(IRAutoRange.Read.IR_HiPoint(intPort - 4), Integer)
                        .IR_Hi_Unit = CStr(IRAutoRange.Read.IR_HiUnit(intPort - 4))
                    End With
                Else
                    With Me.GasDataHist(a, 0)
                        .LunchBreak = 0
                        .IR_Hi_Chg = -101.0
                        .IR_Hi_FullScale = -101.0
                        .IR_Hi_Point = -101
                        .IR_Hi_Unit = ""
                    End With
                End If

            Next

        Catch ex As Exception
            ' Any exception is logged with its stack trace and not rethrown, so the history rows
            ' may be left partly filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
        End Try

    End Sub


    '  ******************************************************
    '  Function:    AddEvents
    '  PARAMETERS:  GasNo - SENSOR No
    '               Dates - DateTime
    '               EventNo - Event No
    '  PURPOSE:     イベントを追加する
    '  RETURNS:     int - returns  EvtCnt
    '******************************************************
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date) As Integer
        ' -1 means no reusable record was found yet.
        Dim lngEvtCnt As Integer = -1

        ' Each case scans the existing records for the first one with the same timestamp whose
        ' slot for this gas is still empty. Example: gas 0 and gas 2 events at the same time share
        ' one record, but a second gas 0 event at that time gets a new record. A GasNo outside 0
        ' to 5 matches no case and always appends a record with all six slots empty.
        Select Case GasNo
            Case 0
                '現在のEvent1 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    ' Timestamps must be exactly equal to share a record.
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas1Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
            Case 1
                '現在のEvent2 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas2Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
            Case 2
                '現在のEvent3 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas3Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
            Case 3
                '現在のEvent4 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas4Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
            Case 4
                '現在のEvent5 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas5Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
            Case 5
                '現在のEvent6 レコードを検索
                For index As Integer = 0 To CType(mEventCount - 1, Integer)
                    If GasEvents(index).Dates = Dates Then '日付が同じ時
                        If GasEvents(index).Gas6Event = enumGasEventNONE Then '前段のガスイベントがない時
                            lngEvtCnt = index ' レコードが発見されたのでここを上書き
                            Exit For
                        End If
                    End If
                Next index
        End Select

        '前段のデータがない時
        If lngEvtCnt < 0 Then
            ' A new record goes at index mEventCount, so GasEvents must have room beyond the
            ' current count.
            lngEvtCnt = CType(Me.mEventCount, Integer)
            ' All six slots are cleared so that values left from earlier use of this array element
            ' do not leak into the new record.
            GasEvents(lngEvtCnt).Gas1Event = enumGasEventNONE
            GasEvents(lngEvtCnt).Gas2Event = enumGasEventNONE
            GasEvents(lngEvtCnt).Gas3Event = enumGasEventNONE
            GasEvents(lngEvtCnt).Gas4Event = enumGasEventNONE
            GasEvents(lngEvtCnt).Gas5Event = enumGasEventNONE
            GasEvents(lngEvtCnt).Gas6Event = enumGasEventNONE
            mEventCount = mEventCount + 1
        End If

        '          イベントレコードに当該ガスイベントを保存

        Select Case GasNo
            Case 0
                ' EventNo is narrowed from Long to Integer when stored.
                GasEvents(lngEvtCnt).Gas1Event = CType(EventNo, Integer)
            Case 1
                GasEvents(lngEvtCnt).Gas2Event = CType(EventNo, Integer)
            Case 2
                GasEvents(lngEvtCnt).Gas3Event = CType(EventNo, Integer)
            Case 3
                GasEvents(lngEvtCnt).Gas4Event = CType(EventNo, Integer)
            Case 4
                GasEvents(lngEvtCnt).Gas5Event = CType(EventNo, Integer)
            Case 5
                GasEvents(lngEvtCnt).Gas6Event = CType(EventNo, Integer)
        End Select

        ' Dates and BaseDate are written even when a record is reused. Dates is unchanged then,
        ' but BaseDate takes the latest caller's value.
        GasEvents(lngEvtCnt).Dates = Dates
        GasEvents(lngEvtCnt).BaseDate = BaseDate

        ' Returns the index of the record that was reused or appended.
        Return lngEvtCnt

    End Function

End Class
