Public Class ConvertUnit
End Class
