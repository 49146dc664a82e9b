Partial Public Class frmMain

    Public Enum EnumStatus
        STANDBY
        POLLING_STOPPED
        CALIBRATION
        BUMP
        LEAK
        CANCEL
        ERROR_
    End Enum

    Private Structure PrintAttr
        Dim Width As Single
        Dim StrFormat As StringFormat
    End Structure

End Class
