<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvwResult As System.Windows.Forms.ListView
    Friend WithEvents chdCradle As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBump As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalibration As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Public: frmMain.StatusButtonText_ sets its text while a run is going on.
    ''' </summary>
    Public WithEvents btnOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwResult = New System.Windows.Forms.ListView
        Me.chdCradle = New System.Windows.Forms.ColumnHeader
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader
        Me.chdModel = New System.Windows.Forms.ColumnHeader
        Me.chdBump = New System.Windows.Forms.ColumnHeader
        Me.chdCalibration = New System.Windows.Forms.ColumnHeader
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvwResult
        '
        Me.lvwResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwResult.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdCradle, Me.chdSerialNo, Me.chdModel, Me.chdBump, Me.chdCalibration})
        Me.lvwResult.FullRowSelect = True
        Me.lvwResult.GridLines = True
        Me.lvwResult.HideSelection = False
        Me.lvwResult.Location = New System.Drawing.Point(8, 8)
        Me.lvwResult.MultiSelect = False
        Me.lvwResult.Name = "lvwResult"
        Me.lvwResult.Size = New System.Drawing.Size(504, 216)
        Me.lvwResult.TabIndex = 0
        Me.lvwResult.UseCompatibleStateImageBehavior = False
        Me.lvwResult.View = System.Windows.Forms.View.Details
        '
        'chdCradle
        '
        Me.chdCradle.Text = "Cradle"
        Me.chdCradle.Width = 60
        '
        'chdSerialNo
        '
        Me.chdSerialNo.Text = "Serial No."
        Me.chdSerialNo.Width = 120
        '
        'chdModel
        '
        Me.chdModel.Text = "Model"
        Me.chdModel.Width = 100
        '
        'chdBump
        '
        Me.chdBump.Text = "Bump Test"
        Me.chdBump.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.chdBump.Width = 100
        '
        'chdCalibration
        '
        Me.chdCalibration.Text = "Calibration"
        Me.chdCalibration.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.chdCalibration.Width = 100
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(392, 232)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(120, 28)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'frmStatus
        '
        Me.AcceptButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(520, 268)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lvwResult)
        Me.MaximizeBox = False
        Me.MinimizeBox = True
        Me.MinimumSize = New System.Drawing.Size(360, 200)
        Me.Name = "frmStatus"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Result"
        Me.ResumeLayout(False)

    End Sub
End Class
