Public Class Signal
    Inherits UserControl

    Public Enum EnumSignal
        OFF
        GREEN
    End Enum
End Class
