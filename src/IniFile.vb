Public Class IniFile
End Class
