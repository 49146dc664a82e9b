Partial Public Class frmDevice03

    ''' <summary>Level passed to WriteLogList by the debug keys: a standard line (AppLog RELEASE).</summary>
    Private Enum CommTextLogLevel
        LogStandard = General.AppLog.EnumLogMode.RELEASE
    End Enum

End Class
