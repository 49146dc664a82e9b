<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCylinder
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCylinder))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbCylinder = New System.Windows.Forms.ComboBox
        Me.dgvCylinder = New System.Windows.Forms.DataGridView
        Me.dtpick = New System.Windows.Forms.DateTimePicker
        CType(Me.dgvCylinder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(561, 341)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 30)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(674, 341)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 30)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbCylinder
        '
        Me.cmbCylinder.FormattingEnabled = True
        Me.cmbCylinder.Location = New System.Drawing.Point(139, 125)
        Me.cmbCylinder.MaxDropDownItems = 20
        Me.cmbCylinder.Name = "cmbCylinder"
        Me.cmbCylinder.Size = New System.Drawing.Size(115, 20)
        Me.cmbCylinder.TabIndex = 7
        Me.cmbCylinder.Visible = False
        '
        'dgvCylinder
        '
        Me.dgvCylinder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.dgvCylinder.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvCylinder.Location = New System.Drawing.Point(12, 28)
        Me.dgvCylinder.Name = "dgvCylinder"
        Me.dgvCylinder.RowHeadersWidth = 410
        Me.dgvCylinder.RowTemplate.Height = 21
        Me.dgvCylinder.Size = New System.Drawing.Size(734, 286)
        Me.dgvCylinder.TabIndex = 6
        '
        'dtpick
        '
        Me.dtpick.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpick.Location = New System.Drawing.Point(255, 155)
        Me.dtpick.Name = "dtpick"
        Me.dtpick.Size = New System.Drawing.Size(173, 19)
        Me.dtpick.TabIndex = 8
        Me.dtpick.Visible = False
        '
        'frmCylinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(758, 383)
        Me.Controls.Add(Me.dtpick)
        Me.Controls.Add(Me.cmbCylinder)
        Me.Controls.Add(Me.dgvCylinder)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCylinder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cylinders"
        CType(Me.dgvCylinder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbCylinder As System.Windows.Forms.ComboBox
    Friend WithEvents dtpick As System.Windows.Forms.DateTimePicker
    Friend WithEvents dgvCylinder As System.Windows.Forms.DataGridView
End Class
