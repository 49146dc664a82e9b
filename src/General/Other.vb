Namespace General

    Public Class Other

    End Class

End Namespace
