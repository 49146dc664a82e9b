''' <summary>
''' Unit conversion holder. The program only creates it (g_ClsConvertUnit and form locals); no
''' member of it is used.
''' </summary>
Public Class ConvertUnit
End Class
