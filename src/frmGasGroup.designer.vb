<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGasGroup
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGasGroup))
        Me.dgvGasGroup = New System.Windows.Forms.DataGridView
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.rdoWetZero = New System.Windows.Forms.RadioButton
        Me.rdoDryZero = New System.Windows.Forms.RadioButton
        Me.grpSHZero = New System.Windows.Forms.GroupBox
        Me.grpSHSpan = New System.Windows.Forms.GroupBox
        Me.rdoWetSpan = New System.Windows.Forms.RadioButton
        Me.rdoDrySpan = New System.Windows.Forms.RadioButton
        CType(Me.dgvGasGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSHZero.SuspendLayout()
        Me.grpSHSpan.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvGasGroup
        '
        Me.dgvGasGroup.AllowUserToAddRows = False
        Me.dgvGasGroup.AllowUserToDeleteRows = False
        Me.dgvGasGroup.AllowUserToResizeColumns = False
        Me.dgvGasGroup.AllowUserToResizeRows = False
        resources.ApplyResources(Me.dgvGasGroup, "dgvGasGroup")
        Me.dgvGasGroup.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader
        Me.dgvGasGroup.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvGasGroup.Name = "dgvGasGroup"
        Me.dgvGasGroup.ReadOnly = True
        Me.dgvGasGroup.RowTemplate.Height = 21
        Me.dgvGasGroup.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rdoWetZero
        '
        resources.ApplyResources(Me.rdoWetZero, "rdoWetZero")
        Me.rdoWetZero.Checked = True
        Me.rdoWetZero.Name = "rdoWetZero"
        Me.rdoWetZero.TabStop = True
        Me.rdoWetZero.UseVisualStyleBackColor = True
        '
        'rdoDryZero
        '
        resources.ApplyResources(Me.rdoDryZero, "rdoDryZero")
        Me.rdoDryZero.Name = "rdoDryZero"
        Me.rdoDryZero.UseVisualStyleBackColor = True
        '
        'grpSHZero
        '
        resources.ApplyResources(Me.grpSHZero, "grpSHZero")
        Me.grpSHZero.Controls.Add(Me.rdoWetZero)
        Me.grpSHZero.Controls.Add(Me.rdoDryZero)
        Me.grpSHZero.Name = "grpSHZero"
        Me.grpSHZero.TabStop = False
        '
        'grpSHSpan
        '
        resources.ApplyResources(Me.grpSHSpan, "grpSHSpan")
        Me.grpSHSpan.Controls.Add(Me.rdoWetSpan)
        Me.grpSHSpan.Controls.Add(Me.rdoDrySpan)
        Me.grpSHSpan.Name = "grpSHSpan"
        Me.grpSHSpan.TabStop = False
        '
        'rdoWetSpan
        '
        resources.ApplyResources(Me.rdoWetSpan, "rdoWetSpan")
        Me.rdoWetSpan.Checked = True
        Me.rdoWetSpan.Name = "rdoWetSpan"
        Me.rdoWetSpan.TabStop = True
        Me.rdoWetSpan.UseVisualStyleBackColor = True
        '
        'rdoDrySpan
        '
        resources.ApplyResources(Me.rdoDrySpan, "rdoDrySpan")
        Me.rdoDrySpan.Name = "rdoDrySpan"
        Me.rdoDrySpan.UseVisualStyleBackColor = True
        '
        'frmGasGroup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpSHSpan)
        Me.Controls.Add(Me.grpSHZero)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dgvGasGroup)
        Me.Name = "frmGasGroup"
        Me.ShowInTaskbar = False
        CType(Me.dgvGasGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSHZero.ResumeLayout(False)
        Me.grpSHZero.PerformLayout()
        Me.grpSHSpan.ResumeLayout(False)
        Me.grpSHSpan.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvGasGroup As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdoWetZero As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDryZero As System.Windows.Forms.RadioButton
    Friend WithEvents grpSHZero As System.Windows.Forms.GroupBox
    Friend WithEvents grpSHSpan As System.Windows.Forms.GroupBox
    Friend WithEvents rdoWetSpan As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDrySpan As System.Windows.Forms.RadioButton
End Class
