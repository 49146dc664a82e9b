Namespace General

    Public Class Graph

    End Class

End Namespace
