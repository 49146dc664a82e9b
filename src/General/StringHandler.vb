Namespace General

    Public Class StringHandler

    End Class

End Namespace
