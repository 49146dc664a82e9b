<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogHeader
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlHistoryDetailTrend As System.Windows.Forms.Panel
    Friend WithEvents txtSampleInterval As System.Windows.Forms.TextBox
    Friend WithEvents txtSampleCount As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents lvwSensor As System.Windows.Forms.ListView
    Friend WithEvents lblSampleInterval As System.Windows.Forms.Label
    Friend WithEvents lblSampleCount As System.Windows.Forms.Label
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents lblStationID As System.Windows.Forms.Label
    Friend WithEvents lblSerialNo As System.Windows.Forms.Label
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents pnlOperator As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents pnlPrint As System.Windows.Forms.Panel
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnCertificate As System.Windows.Forms.Button
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogHeader))
        Me.pnlHistoryDetailTrend = New System.Windows.Forms.Panel
        Me.lblSampleCount = New System.Windows.Forms.Label
        Me.txtSampleInterval = New System.Windows.Forms.TextBox
        Me.txtSampleCount = New System.Windows.Forms.TextBox
        Me.lblSampleInterval = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lvwSensor = New System.Windows.Forms.ListView
        Me.lblUserID = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtStationID = New System.Windows.Forms.TextBox
        Me.txtSerialNo = New System.Windows.Forms.TextBox
        Me.lblStationID = New System.Windows.Forms.Label
        Me.lblSerialNo = New System.Windows.Forms.Label
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.txtDateTime = New System.Windows.Forms.TextBox
        Me.pnlOperator = New System.Windows.Forms.Panel
        Me.txtOperator = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlPrint = New System.Windows.Forms.Panel
        Me.btnCertificate = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.txtMemo = New System.Windows.Forms.TextBox
        Me.pnlHistoryDetailTrend.SuspendLayout()
        Me.pnlOperator.SuspendLayout()
        Me.pnlPrint.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHistoryDetailTrend
        '
        Me.pnlHistoryDetailTrend.Controls.Add(Me.lblSampleCount)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.txtSampleInterval)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.txtSampleCount)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.lblSampleInterval)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.TextBox1)
        resources.ApplyResources(Me.pnlHistoryDetailTrend, "pnlHistoryDetailTrend")
        Me.pnlHistoryDetailTrend.Name = "pnlHistoryDetailTrend"
        '
        'lblSampleCount
        '
        resources.ApplyResources(Me.lblSampleCount, "lblSampleCount")
        Me.lblSampleCount.Name = "lblSampleCount"
        '
        'txtSampleInterval
        '
        resources.ApplyResources(Me.txtSampleInterval, "txtSampleInterval")
        Me.txtSampleInterval.Name = "txtSampleInterval"
        Me.txtSampleInterval.ReadOnly = True
        Me.txtSampleInterval.TabStop = False
        '
        'txtSampleCount
        '
        resources.ApplyResources(Me.txtSampleCount, "txtSampleCount")
        Me.txtSampleCount.Name = "txtSampleCount"
        Me.txtSampleCount.ReadOnly = True
        Me.txtSampleCount.TabStop = False
        '
        'lblSampleInterval
        '
        resources.ApplyResources(Me.lblSampleInterval, "lblSampleInterval")
        Me.lblSampleInterval.Name = "lblSampleInterval"
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        '
        'lvwSensor
        '
        resources.ApplyResources(Me.lvwSensor, "lvwSensor")
        Me.lvwSensor.GridLines = True
        Me.lvwSensor.MultiSelect = False
        Me.lvwSensor.Name = "lvwSensor"
        Me.lvwSensor.TabStop = False
        Me.lvwSensor.UseCompatibleStateImageBehavior = False
        Me.lvwSensor.View = System.Windows.Forms.View.Details
        '
        'lblUserID
        '
        resources.ApplyResources(Me.lblUserID, "lblUserID")
        Me.lblUserID.Name = "lblUserID"
        '
        'txtUserID
        '
        resources.ApplyResources(Me.txtUserID, "txtUserID")
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.ReadOnly = True
        Me.txtUserID.TabStop = False
        '
        'txtStationID
        '
        resources.ApplyResources(Me.txtStationID, "txtStationID")
        Me.txtStationID.Name = "txtStationID"
        Me.txtStationID.ReadOnly = True
        Me.txtStationID.TabStop = False
        '
        'txtSerialNo
        '
        resources.ApplyResources(Me.txtSerialNo, "txtSerialNo")
        Me.txtSerialNo.Name = "txtSerialNo"
        Me.txtSerialNo.ReadOnly = True
        Me.txtSerialNo.TabStop = False
        '
        'lblStationID
        '
        resources.ApplyResources(Me.lblStationID, "lblStationID")
        Me.lblStationID.Name = "lblStationID"
        '
        'lblSerialNo
        '
        resources.ApplyResources(Me.lblSerialNo, "lblSerialNo")
        Me.lblSerialNo.Name = "lblSerialNo"
        '
        'lblDateTime
        '
        resources.ApplyResources(Me.lblDateTime, "lblDateTime")
        Me.lblDateTime.Name = "lblDateTime"
        '
        'txtDateTime
        '
        resources.ApplyResources(Me.txtDateTime, "txtDateTime")
        Me.txtDateTime.Name = "txtDateTime"
        Me.txtDateTime.ReadOnly = True
        Me.txtDateTime.TabStop = False
        '
        'pnlOperator
        '
        Me.pnlOperator.Controls.Add(Me.txtOperator)
        Me.pnlOperator.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.pnlOperator, "pnlOperator")
        Me.pnlOperator.Name = "pnlOperator"
        '
        'txtOperator
        '
        resources.ApplyResources(Me.txtOperator, "txtOperator")
        Me.txtOperator.Name = "txtOperator"
        Me.txtOperator.ReadOnly = True
        Me.txtOperator.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'pnlPrint
        '
        resources.ApplyResources(Me.pnlPrint, "pnlPrint")
        Me.pnlPrint.Controls.Add(Me.btnCertificate)
        Me.pnlPrint.Controls.Add(Me.btnPrint)
        Me.pnlPrint.Name = "pnlPrint"
        '
        'btnCertificate
        '
        resources.ApplyResources(Me.btnCertificate, "btnCertificate")
        Me.btnCertificate.Name = "btnCertificate"
        Me.btnCertificate.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        '
        'txtMemo
        '
        resources.ApplyResources(Me.txtMemo, "txtMemo")
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.ReadOnly = True
        '
        'LogHeader
        '
        Me.Controls.Add(Me.txtMemo)
        Me.Controls.Add(Me.lvwSensor)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.txtStationID)
        Me.Controls.Add(Me.txtSerialNo)
        Me.Controls.Add(Me.lblStationID)
        Me.Controls.Add(Me.lblSerialNo)
        Me.Controls.Add(Me.lblDateTime)
        Me.Controls.Add(Me.txtDateTime)
        Me.Controls.Add(Me.pnlHistoryDetailTrend)
        Me.Controls.Add(Me.pnlOperator)
        Me.Controls.Add(Me.pnlPrint)
        resources.ApplyResources(Me, "$this")
        Me.Name = "LogHeader"
        Me.pnlHistoryDetailTrend.ResumeLayout(False)
        Me.pnlHistoryDetailTrend.PerformLayout()
        Me.pnlOperator.ResumeLayout(False)
        Me.pnlOperator.PerformLayout()
        Me.pnlPrint.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
