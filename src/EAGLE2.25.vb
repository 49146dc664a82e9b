Partial Public Class EAGLE2

    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
    End Sub

End Class
