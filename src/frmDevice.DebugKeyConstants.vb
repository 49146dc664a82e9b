Partial Public Class frmDevice

    ' Levels passed to WriteLogList by the debug keys: standard lines (AppLog RELEASE), as
    ' frmDevice2009 and frmDevice03 write the same lines.
    Private Const CmdDateTime As Short = General.AppLog.EnumLogMode.RELEASE
    Private Const CmdDensity As Short = General.AppLog.EnumLogMode.RELEASE

    ''' <summary>Number of gas readings logged by Ctrl+Shift+N, as in the sibling forms.</summary>
    Private Const CS_MAX_ANALOG_CHANNEL_COUNT As Integer = 5

    ''' <summary>Result of a cradle command that succeeded.</summary>
    Private Const cFRS_NORMAL As Integer = 0

    ' Cradle pump (BP,W): 1 on, 0 off.
    Private Const E2_CRADLE_POMP_ON As Integer = BaseCradle.EnumValve.OPEN
    Private Const E2_CRADLE_POMP_OFF As Integer = BaseCradle.EnumValve.CLOSE

End Class
