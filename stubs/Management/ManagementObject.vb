' Stand-in for WMI (System.Management), which Mono lacks; see ManagementObjectSearcher.vb.
' One Win32_USBControllerDevice object: only its Dependent property is read by the program.
Namespace Global.System.Management

    ''' <summary>
    ''' A WMI object with its properties by name.
    ''' </summary>
    Public Class ManagementObject
        Implements IDisposable

        Private ReadOnly m_Dependent As String

        Friend Sub New(ByVal dependent As String)
            m_Dependent = dependent
        End Sub

        ''' <summary>
        ''' The value of a property; an unknown name gives a ManagementException (Not found), as
        ''' WMI does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If String.Compare(propertyName, "Dependent", True) = 0 Then
                    Return m_Dependent
                End If
                Throw New ManagementException("Not found")
            End Get
        End Property

        ''' <summary>
        ''' Nothing is held open, so there is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
