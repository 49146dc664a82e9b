' Shared holder types of the log views (frmLog, frmSnap, frmTrend). mdlCalibrationStation is a
' Module and cannot be split, so they stand here beside it.

''' <summary>
''' Kind of log a snapshot or trend window shows (frmSnap.LogType, frmTrend.LogType). frmLog sends
''' an interval trend as CALIBRATION and an alarm trend as BUMP; frmTrend reads 0 as the interval
''' log (INTERVAL_EVENT) and 1 as the alarm log.
''' </summary>
Friend Enum LOGS
    CALIBRATION = 0
    BUMP = 1
End Enum

''' <summary>
''' Constants of the log views.
''' </summary>
Friend NotInheritable Class g_ClsConst
    ''' <summary>The "no value" marker of the log tables (-101); lower markers mean no value too.</summary>
    Public Const NO_DATA As Integer = enumGasEventNONE
    ' LUNCHBREAK of a calibration history: the unit a CAT sensor with a ratio was shown in.
    Public Const DAY_TIME As Integer = 0
    Public Const LUNCH_TIME As Integer = 1
    Public Const EVENING_TIME As Integer = 2
End Class
