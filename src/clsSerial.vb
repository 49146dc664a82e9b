Public Class clsSerial
End Class
