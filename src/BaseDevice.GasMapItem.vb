Partial Public MustInherit Class BaseDevice

    ''' <summary>
    ''' The gas map entry of cylinder row idx, read by name: the same value as the default property
    ''' CylinderGasMap(idx). Character i set to "1" selects sensor i for that cylinder.
    ''' </summary>
    Public ReadOnly Property Item(ByVal idx As Integer) As String
        Get
            Return Me.CylinderGasMap(idx)
        End Get
    End Property

End Class
