Partial Public Class frmLog

    ' Units a CAT sensor with a ratio is shown in, by LUNCHBREAK of the history (0, 1, 2 as in
    ' frmLog.CalibrationReport): the event codes %LEL, ppm and vol% that Other.catData and UnitStr take.
    Private Const CAT_MEASURE As Integer = enumGasEventOpeLEL
    Private Const CAT_MEASURE_LUNCH_BREAK As Integer = enumGasEventOpePPM
    Private Const CAT_MEASURE_EVENING As Integer = enumGasEventOpeVOL

    ''' <summary>
    ''' Indexes of the tree images (ilsHistory, filled in frmLog.FormLoad) that btnReport_Click prints
    ''' from: the detector nodes (EAGLE2, GX-2009, GX-2012, Gas Tracer) print both logs, a month
    ''' node (DAY) one log chosen by its parent, the calibration (7) or test (8) type node.
    ''' </summary>
    Private Class Bitmaps
        Public Enum LOG
            DAY = 4
            ORGANIZATION = 7
            STATION = 8
            ORG_INITIAL = 18
            INITIAL = 20
            CHECKED = 26
            EXECUTE = 28
        End Enum
    End Class

    ''' <summary>
    ''' TYPE codes of the history tree (frmLog.HistoryTree), one per message: 1 String062, 2 String063,
    ''' 3 String065, 4 String061, 5 String066, 6 String064, 8 String070, 9 String080.
    ''' </summary>
    Private Enum DATATYPE
        BUMP = 1
        CALFACTOR = 2
        JUDGE = 3
        RESULT = 4
        INFRARES = 5
        SAMPLE = 6
        FINAL_RESULT = 8
        FINAL_JUDGE = 9
    End Enum

    ''' <summary>
    ''' Tree image indexes: 16 the memo image of note nodes, which cannot be deleted; 4 the month
    ''' node, whose only child may be the note node.
    ''' </summary>
    Private Enum enumTreeIndex
        Empty = 4
        Message = 16
    End Enum

End Class
