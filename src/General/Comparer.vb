Namespace General

    Public Class Comparer

    End Class

End Namespace
