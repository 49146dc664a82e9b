''' <summary>
''' A round signal lamp: green when on, dark grey when off, drawn inside a ring FrameWidth pixels
''' wide. frmMain shows the port activity and the three solenoid valves with it.
''' </summary>
Public Class Signal
    Inherits UserControl

    Public Enum EnumSignal
        OFF
        GREEN
    End Enum

    Private m_FrameWidth As Integer = 1
    Private m_Signal As EnumSignal = EnumSignal.OFF

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

    ''' <summary>
    ''' Width of the ring around the lamp, in pixels.
    ''' </summary>
    Public Property FrameWidth() As Integer
        Get
            Return m_FrameWidth
        End Get
        Set(ByVal Value As Integer)
            m_FrameWidth = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The lamp state. Set it on the UI thread; frmMain marshals its calls with Invoke.
    ''' </summary>
    Public Property Signal() As EnumSignal
        Get
            Return m_Signal
        End Get
        Set(ByVal Value As EnumSignal)
            m_Signal = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The name the designer uses for the lamp state; the same as Signal.
    ''' </summary>
    Public Property c() As EnumSignal
        Get
            Return Me.Signal
        End Get
        Set(ByVal Value As EnumSignal)
            Me.Signal = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim size As Integer = Math.Min(Me.ClientSize.Width, Me.ClientSize.Height) - 1
        If size <= 0 Then Return
        Dim rect As New Rectangle((Me.ClientSize.Width - size) \ 2, (Me.ClientSize.Height - size) \ 2, size, size)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim lampColor As Color
        If m_Signal = EnumSignal.GREEN Then
            lampColor = Color.Lime
        Else
            lampColor = Color.DimGray
        End If
        Using brush As New SolidBrush(lampColor)
            e.Graphics.FillEllipse(brush, rect)
        End Using
        If m_FrameWidth > 0 Then
            ' The pen is centred on the outline, so the ring is drawn inset by half its width.
            Dim inset As Single = m_FrameWidth / 2.0F
            Using pen As New Pen(SystemColors.ControlDarkDark, m_FrameWidth)
                e.Graphics.DrawEllipse(pen, rect.X + inset, rect.Y + inset, rect.Width - m_FrameWidth, rect.Height - m_FrameWidth)
            End Using
        End If
    End Sub

End Class
