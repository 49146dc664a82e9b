Namespace General

    Public Class AppLog
        Public Enum EnumLogMode
            NONE
            RELEASE
            DEBUG
            INFO
            INFO_L2
            RECEIVE
            TRACE
        End Enum
    End Class

End Namespace
