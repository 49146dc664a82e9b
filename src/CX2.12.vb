Partial Public Class CX2

    Public Overrides Function StationIDRead() As Integer
    End Function
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
    End Function
    Public Overrides Function UserIDRead() As Integer
    End Function
    Public Overrides Function UserIDWrite(ByVal uid() As String) As Integer
    End Function
    Public Overrides Function DateTimeRead() As Integer
    End Function
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
    End Function
    Public Overrides Function LastCalibrationRead() As Integer
    End Function

End Class
