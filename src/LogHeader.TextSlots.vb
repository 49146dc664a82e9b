Partial Public Class LogHeader

    ''' <summary>
    ''' The per-sensor text slots, indexes 0 to 6, that frmLog clears with the Alarm slots before it
    ''' shows another log. They are the slots of the default Warning property.
    ''' </summary>
    Public Overloads Property Text(ByVal idx As Integer) As String
        Get
            Return m_warning(idx)
        End Get
        Set(ByVal Value As String)
            m_warning(idx) = Value
        End Set
    End Property

End Class
