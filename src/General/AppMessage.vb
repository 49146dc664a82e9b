Namespace General

    Public Class AppMessage

    End Class

End Namespace
