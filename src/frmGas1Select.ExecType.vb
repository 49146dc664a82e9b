Partial Public Class frmGas1Select

    ''' <summary>
    ''' Kind of run the gas groups are built for, as getGasGroup takes it: 0 calibration
    ''' (CalibrationStandby devices), 1 bump test (BumpStandby devices).
    ''' </summary>
    Private Enum EXEC_TYPE
        CALIBRATION = 0
        TEST = 1
    End Enum

End Class
