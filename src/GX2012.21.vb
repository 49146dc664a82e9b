Partial Public Class GX2012

    Friend Overrides Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
    End Sub

End Class
