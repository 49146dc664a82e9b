Partial Public Class frmDevice2009

    ''' <summary>Level passed to WriteLogList by the debug keys: a standard line (AppLog RELEASE).</summary>
    Private Const LIGHT As Short = General.AppLog.EnumLogMode.RELEASE

    ''' <summary>Result of a cradle command that succeeded.</summary>
    Private Const COMPLETE As Integer = 0

End Class
