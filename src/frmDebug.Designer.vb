Partial Class frmDebug
  Inherits System.Windows.Forms.Form

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents nudInterval As System.Windows.Forms.NumericUpDown
  Friend WithEvents btnStart As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents lblSts As System.Windows.Forms.Label
  Friend WithEvents chkAlternately As System.Windows.Forms.CheckBox
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.nudInterval = New System.Windows.Forms.NumericUpDown
    Me.Label1 = New System.Windows.Forms.Label
    Me.btnStart = New System.Windows.Forms.Button
    Me.btnCancel = New System.Windows.Forms.Button
    Me.Label2 = New System.Windows.Forms.Label
    Me.lblSts = New System.Windows.Forms.Label
    Me.chkAlternately = New System.Windows.Forms.CheckBox
    CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'nudInterval
    '
    Me.nudInterval.Increment = New Decimal(New Integer() {10, 0, 0, 0})
    Me.nudInterval.Location = New System.Drawing.Point(247, 42)
    Me.nudInterval.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
    Me.nudInterval.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
    Me.nudInterval.Name = "nudInterval"
    Me.nudInterval.Size = New System.Drawing.Size(65, 27)
    Me.nudInterval.TabIndex = 0
    Me.nudInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.nudInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
    '
    'Label1
    '
    Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.Label1.Location = New System.Drawing.Point(133, 42)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(101, 27)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Interval"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'btnStart
    '
    Me.btnStart.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.btnStart.Location = New System.Drawing.Point(129, 76)
    Me.btnStart.Name = "btnStart"
    Me.btnStart.Size = New System.Drawing.Size(106, 38)
    Me.btnStart.TabIndex = 2
    Me.btnStart.Text = "Start"
    '
    'btnCancel
    '
    Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.btnCancel.Location = New System.Drawing.Point(246, 76)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(106, 38)
    Me.btnCancel.TabIndex = 3
    Me.btnCancel.Text = "Cancel"
    '
    'Label2
    '
    Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.Label2.Location = New System.Drawing.Point(319, 44)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(40, 27)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Sec"
    Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'lblSts
    '
    Me.lblSts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblSts.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.lblSts.Location = New System.Drawing.Point(6, 41)
    Me.lblSts.Name = "lblSts"
    Me.lblSts.Size = New System.Drawing.Size(112, 73)
    Me.lblSts.TabIndex = 4
    Me.lblSts.Text = "Continuous Mode"
    Me.lblSts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'chkAlternately
    '
    Me.chkAlternately.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.chkAlternately.Location = New System.Drawing.Point(11, 10)
    Me.chkAlternately.Name = "chkAlternately"
    Me.chkAlternately.Size = New System.Drawing.Size(350, 21)
    Me.chkAlternately.TabIndex = 5
    Me.chkAlternately.Text = "Calibration && Bump test are done alternately"
    '
    'frmDebug
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(8, 20)
    Me.ClientSize = New System.Drawing.Size(364, 124)
    Me.ControlBox = False
    Me.Controls.Add(Me.chkAlternately)
    Me.Controls.Add(Me.lblSts)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnStart)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.nudInterval)
    Me.Controls.Add(Me.Label2)
    Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.Name = "frmDebug"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "Debug"
    CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
