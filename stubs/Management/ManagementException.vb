' Stand-in for WMI (System.Management), which Mono lacks; see ManagementObjectSearcher.vb.
' The program catches this type around its WMI queries.
Namespace Global.System.Management

    ''' <summary>
    ''' A WMI error, such as an unknown class or property.
    ''' </summary>
    Public Class ManagementException
        Inherits SystemException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
