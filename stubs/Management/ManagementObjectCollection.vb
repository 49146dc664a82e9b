' Stand-in for WMI (System.Management), which Mono lacks; see ManagementObjectSearcher.vb.
' The result of ManagementObjectSearcher.Get, walked with For Each.
Namespace Global.System.Management

    ''' <summary>
    ''' The objects a query found.
    ''' </summary>
    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly m_Items As New List(Of ManagementObject)

        Friend Sub Add(ByVal item As ManagementObject)
            m_Items.Add(item)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function

        ''' <summary>
        ''' Nothing is held open, so there is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
