''' <summary>
''' Modal notice shown by the device windows when the detector is taken out: two lines of text,
''' closed by itself after CloseSecond seconds (or at once by OK).
''' </summary>
Public Class frmTimingDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Default countdown of ten seconds, used when the caller leaves CloseSecond unset.
    ''' </summary>
    Private m_CloseSecond As Integer = 10
    ''' <summary>
    ''' Counts down once per timer tick. It is reloaded from m_CloseSecond at each Shown.
    ''' </summary>
    Private m_Remaining As Integer

    Friend WithEvents lblMessage1 As System.Windows.Forms.Label
    Friend WithEvents lblMessage2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    ''' <summary>
    ''' Ticks every 1000 ms. It is created in components, so Dispose releases it with the form.
    ''' </summary>
    Friend WithEvents tmrClose As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblMessage1 = New System.Windows.Forms.Label
        Me.lblMessage2 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.tmrClose = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblMessage1
        '
        Me.lblMessage1.Location = New System.Drawing.Point(12, 12)
        Me.lblMessage1.Name = "lblMessage1"
        Me.lblMessage1.Size = New System.Drawing.Size(360, 40)
        Me.lblMessage1.TabIndex = 0
        Me.lblMessage1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMessage2
        '
        Me.lblMessage2.Location = New System.Drawing.Point(12, 56)
        Me.lblMessage2.Name = "lblMessage2"
        Me.lblMessage2.Size = New System.Drawing.Size(360, 40)
        Me.lblMessage2.TabIndex = 1
        Me.lblMessage2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(152, 104)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 28)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'tmrClose
        '
        Me.tmrClose.Interval = 1000
        '
        'frmTimingDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(384, 144)
        Me.Controls.Add(Me.lblMessage1)
        Me.Controls.Add(Me.lblMessage2)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimingDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = Application.ProductName
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Disposing components also disposes tmrClose.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' First line of the notice.
    ''' </summary>
    Public Property Message1() As String
        Get
            Return lblMessage1.Text
        End Get
        Set(ByVal value As String)
            lblMessage1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Second line of the notice.
    ''' </summary>
    Public Property Message2() As String
        Get
            Return lblMessage2.Text
        End Get
        Set(ByVal value As String)
            lblMessage2.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Seconds the notice stays open; 0 or less closes it at the first tick.
    ''' </summary>
    Public Property CloseSecond() As Integer
        Get
            Return m_CloseSecond
        End Get
        Set(ByVal value As Integer)
            m_CloseSecond = value
        End Set
    End Property

    ''' <summary>
    ''' The countdown starts when the notice is shown.
    ''' </summary>
    Private Sub frmTimingDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Copied when the window is shown, so changing CloseSecond afterwards does not alter a
        ' running countdown. With CloseSecond 3, the ticks at about 1, 2 and 3 seconds bring it to
        ' 2, 1 and 0, and the third tick closes the window.
        m_Remaining = m_CloseSecond
        tmrClose.Start()
    End Sub


    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        m_Remaining -= 1
        If m_Remaining <= 0 Then
            tmrClose.Stop()
            ' Same result as pressing OK, so the caller cannot tell a timeout from the button.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub frmTimingDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stops the timer however the window closes, including by OK, so no tick arrives after the
        ' form is closed.
        tmrClose.Stop()
    End Sub

End Class
