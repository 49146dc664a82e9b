<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCertificate
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCertificate))
        Me.rdoEng = New System.Windows.Forms.RadioButton
        Me.rdoBZR = New System.Windows.Forms.RadioButton
        Me.lblLABO_NAME = New System.Windows.Forms.Label
        Me.txtLABO_NAME = New System.Windows.Forms.TextBox
        Me.txtLABO_ADR = New System.Windows.Forms.TextBox
        Me.lblLABO_ADR = New System.Windows.Forms.Label
        Me.txtSTD = New System.Windows.Forms.TextBox
        Me.lblSTD = New System.Windows.Forms.Label
        Me.txtTRACE = New System.Windows.Forms.TextBox
        Me.lblTrace = New System.Windows.Forms.Label
        Me.txtENV = New System.Windows.Forms.TextBox
        Me.lblENV = New System.Windows.Forms.Label
        Me.txtOBSERV = New System.Windows.Forms.TextBox
        Me.lblObserv = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtEXEC = New System.Windows.Forms.TextBox
        Me.lblEXEC = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblNumber = New System.Windows.Forms.Label
        Me.lblGasData = New System.Windows.Forms.Label
        Me.lblSerial = New System.Windows.Forms.Label
        Me.lblSerial_val = New System.Windows.Forms.Label
        Me.lblManu_val = New System.Windows.Forms.Label
        Me.lblManu = New System.Windows.Forms.Label
        Me.lblModel_val = New System.Windows.Forms.Label
        Me.lblModel = New System.Windows.Forms.Label
        Me.lblStation_val = New System.Windows.Forms.Label
        Me.lblStation = New System.Windows.Forms.Label
        Me.lblUser_val = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblResult = New System.Windows.Forms.Label
        Me.lblGas4Range = New System.Windows.Forms.Label
        Me.lblGas4 = New System.Windows.Forms.Label
        Me.lblGas3Range = New System.Windows.Forms.Label
        Me.lblGas3 = New System.Windows.Forms.Label
        Me.lblGas2Range = New System.Windows.Forms.Label
        Me.lblGas2 = New System.Windows.Forms.Label
        Me.lblGas1Range = New System.Windows.Forms.Label
        Me.lblGas1 = New System.Windows.Forms.Label
        Me.lblGas4Before = New System.Windows.Forms.Label
        Me.lblGas4Cons = New System.Windows.Forms.Label
        Me.lblGas3Before = New System.Windows.Forms.Label
        Me.lblGas3Cons = New System.Windows.Forms.Label
        Me.lblGas2Before = New System.Windows.Forms.Label
        Me.lblGas2Cons = New System.Windows.Forms.Label
        Me.lblGas1Before = New System.Windows.Forms.Label
        Me.lblGas1Cons = New System.Windows.Forms.Label
        Me.lblGas4After = New System.Windows.Forms.Label
        Me.lblGas3After = New System.Windows.Forms.Label
        Me.lblGas2After = New System.Windows.Forms.Label
        Me.lblGas1After = New System.Windows.Forms.Label
        Me.lblGas = New System.Windows.Forms.Label
        Me.lblRange = New System.Windows.Forms.Label
        Me.lblCons = New System.Windows.Forms.Label
        Me.lblBefore = New System.Windows.Forms.Label
        Me.lblAfter = New System.Windows.Forms.Label
        Me.lblDate_val = New System.Windows.Forms.Label
        Me.lblNumber_val = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoCenter = New System.Windows.Forms.RadioButton
        Me.rdoLeft = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoEng
        '
        Me.rdoEng.AutoSize = True
        Me.rdoEng.Location = New System.Drawing.Point(15, 18)
        Me.rdoEng.Name = "rdoEng"
        Me.rdoEng.Size = New System.Drawing.Size(142, 16)
        Me.rdoEng.TabIndex = 0
        Me.rdoEng.Text = "English (United States)"
        Me.rdoEng.UseVisualStyleBackColor = True
        '
        'rdoBZR
        '
        Me.rdoBZR.AutoSize = True
        Me.rdoBZR.Checked = True
        Me.rdoBZR.Location = New System.Drawing.Point(173, 18)
        Me.rdoBZR.Name = "rdoBZR"
        Me.rdoBZR.Size = New System.Drawing.Size(116, 16)
        Me.rdoBZR.TabIndex = 1
        Me.rdoBZR.TabStop = True
        Me.rdoBZR.Text = "Português (Brasil)"
        Me.rdoBZR.UseVisualStyleBackColor = True
        '
        'lblLABO_NAME
        '
        Me.lblLABO_NAME.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLABO_NAME.Location = New System.Drawing.Point(0, 75)
        Me.lblLABO_NAME.Name = "lblLABO_NAME"
        Me.lblLABO_NAME.Size = New System.Drawing.Size(194, 45)
        Me.lblLABO_NAME.TabIndex = 2
        Me.lblLABO_NAME.Text = "NOME DO LABORATÓRIO"
        Me.lblLABO_NAME.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLABO_NAME
        '
        Me.txtLABO_NAME.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLABO_NAME.Location = New System.Drawing.Point(195, 75)
        Me.txtLABO_NAME.Multiline = True
        Me.txtLABO_NAME.Name = "txtLABO_NAME"
        Me.txtLABO_NAME.Size = New System.Drawing.Size(412, 45)
        Me.txtLABO_NAME.TabIndex = 3
        '
        'txtLABO_ADR
        '
        Me.txtLABO_ADR.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLABO_ADR.Location = New System.Drawing.Point(195, 120)
        Me.txtLABO_ADR.Multiline = True
        Me.txtLABO_ADR.Name = "txtLABO_ADR"
        Me.txtLABO_ADR.Size = New System.Drawing.Size(412, 45)
        Me.txtLABO_ADR.TabIndex = 5
        '
        'lblLABO_ADR
        '
        Me.lblLABO_ADR.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLABO_ADR.Location = New System.Drawing.Point(0, 120)
        Me.lblLABO_ADR.Name = "lblLABO_ADR"
        Me.lblLABO_ADR.Size = New System.Drawing.Size(194, 45)
        Me.lblLABO_ADR.TabIndex = 4
        Me.lblLABO_ADR.Text = "ENDEREÇO DO LABORATÓRIO"
        Me.lblLABO_ADR.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSTD
        '
        Me.txtSTD.Location = New System.Drawing.Point(195, 297)
        Me.txtSTD.Multiline = True
        Me.txtSTD.Name = "txtSTD"
        Me.txtSTD.Size = New System.Drawing.Size(412, 45)
        Me.txtSTD.TabIndex = 7
        '
        'lblSTD
        '
        Me.lblSTD.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSTD.Location = New System.Drawing.Point(0, 297)
        Me.lblSTD.Name = "lblSTD"
        Me.lblSTD.Size = New System.Drawing.Size(194, 45)
        Me.lblSTD.TabIndex = 6
        Me.lblSTD.Text = "PROCEDIMENTO OU NORMA DE CALIBRAÇÃO UTILIZADO"
        Me.lblSTD.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtTRACE
        '
        Me.txtTRACE.Location = New System.Drawing.Point(195, 342)
        Me.txtTRACE.Multiline = True
        Me.txtTRACE.Name = "txtTRACE"
        Me.txtTRACE.Size = New System.Drawing.Size(412, 60)
        Me.txtTRACE.TabIndex = 9
        '
        'lblTrace
        '
        Me.lblTrace.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrace.Location = New System.Drawing.Point(0, 342)
        Me.lblTrace.Name = "lblTrace"
        Me.lblTrace.Size = New System.Drawing.Size(194, 60)
        Me.lblTrace.TabIndex = 8
        Me.lblTrace.Text = "RASTREABILIDADE DO PADRÃO DE REFERÊNCIA USADO (CILINDRO DE GÁS)"
        Me.lblTrace.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtENV
        '
        Me.txtENV.Location = New System.Drawing.Point(195, 512)
        Me.txtENV.Multiline = True
        Me.txtENV.Name = "txtENV"
        Me.txtENV.Size = New System.Drawing.Size(412, 60)
        Me.txtENV.TabIndex = 11
        '
        'lblENV
        '
        Me.lblENV.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblENV.Location = New System.Drawing.Point(0, 512)
        Me.lblENV.Name = "lblENV"
        Me.lblENV.Size = New System.Drawing.Size(194, 60)
        Me.lblENV.TabIndex = 10
        Me.lblENV.Text = "CONDIÇÕES AMBIENTAIS"
        Me.lblENV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtOBSERV
        '
        Me.txtOBSERV.Location = New System.Drawing.Point(195, 575)
        Me.txtOBSERV.Multiline = True
        Me.txtOBSERV.Name = "txtOBSERV"
        Me.txtOBSERV.Size = New System.Drawing.Size(412, 102)
        Me.txtOBSERV.TabIndex = 13
        '
        'lblObserv
        '
        Me.lblObserv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblObserv.Location = New System.Drawing.Point(0, 575)
        Me.lblObserv.Name = "lblObserv"
        Me.lblObserv.Size = New System.Drawing.Size(194, 102)
        Me.lblObserv.TabIndex = 12
        Me.lblObserv.Text = "COMENTÁRIOS"
        Me.lblObserv.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(450, 12)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(86, 36)
        Me.Button1.TabIndex = 14
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtEXEC
        '
        Me.txtEXEC.Location = New System.Drawing.Point(400, 677)
        Me.txtEXEC.Multiline = True
        Me.txtEXEC.Name = "txtEXEC"
        Me.txtEXEC.Size = New System.Drawing.Size(207, 29)
        Me.txtEXEC.TabIndex = 16
        Me.txtEXEC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblEXEC
        '
        Me.lblEXEC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEXEC.Location = New System.Drawing.Point(0, 677)
        Me.lblEXEC.Name = "lblEXEC"
        Me.lblEXEC.Size = New System.Drawing.Size(194, 29)
        Me.lblEXEC.TabIndex = 15
        Me.lblEXEC.Text = "EXECUTANTE DA CALIBRAÇÃO"
        Me.lblEXEC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(542, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(65, 36)
        Me.Button2.TabIndex = 17
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblDate
        '
        Me.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate.Location = New System.Drawing.Point(0, 54)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(194, 22)
        Me.lblDate.TabIndex = 18
        Me.lblDate.Text = "DATA DE EMISSÃO"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNumber
        '
        Me.lblNumber.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNumber.Location = New System.Drawing.Point(0, 165)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(194, 22)
        Me.lblNumber.TabIndex = 20
        Me.lblNumber.Text = "NÚMERO DO CERTIFICADO"
        Me.lblNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGasData
        '
        Me.lblGasData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGasData.Location = New System.Drawing.Point(0, 187)
        Me.lblGasData.Name = "lblGasData"
        Me.lblGasData.Size = New System.Drawing.Size(194, 110)
        Me.lblGasData.TabIndex = 22
        Me.lblGasData.Text = "DADOS DO DETECTOR DE GÁS"
        Me.lblGasData.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSerial
        '
        Me.lblSerial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSerial.Location = New System.Drawing.Point(195, 187)
        Me.lblSerial.Name = "lblSerial"
        Me.lblSerial.Size = New System.Drawing.Size(77, 22)
        Me.lblSerial.TabIndex = 23
        Me.lblSerial.Text = "N/S"
        Me.lblSerial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSerial_val
        '
        Me.lblSerial_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSerial_val.Location = New System.Drawing.Point(272, 187)
        Me.lblSerial_val.Name = "lblSerial_val"
        Me.lblSerial_val.Size = New System.Drawing.Size(335, 22)
        Me.lblSerial_val.TabIndex = 24
        Me.lblSerial_val.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblManu_val
        '
        Me.lblManu_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblManu_val.Location = New System.Drawing.Point(272, 209)
        Me.lblManu_val.Name = "lblManu_val"
        Me.lblManu_val.Size = New System.Drawing.Size(335, 22)
        Me.lblManu_val.TabIndex = 26
        Me.lblManu_val.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblManu
        '
        Me.lblManu.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblManu.Location = New System.Drawing.Point(195, 209)
        Me.lblManu.Name = "lblManu"
        Me.lblManu.Size = New System.Drawing.Size(77, 22)
        Me.lblManu.TabIndex = 25
        Me.lblManu.Text = "Fabricante"
        Me.lblManu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblModel_val
        '
        Me.lblModel_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblModel_val.Location = New System.Drawing.Point(272, 231)
        Me.lblModel_val.Name = "lblModel_val"
        Me.lblModel_val.Size = New System.Drawing.Size(335, 22)
        Me.lblModel_val.TabIndex = 28
        Me.lblModel_val.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblModel
        '
        Me.lblModel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblModel.Location = New System.Drawing.Point(195, 231)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(77, 22)
        Me.lblModel.TabIndex = 27
        Me.lblModel.Text = "Modelo"
        Me.lblModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStation_val
        '
        Me.lblStation_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStation_val.Location = New System.Drawing.Point(272, 253)
        Me.lblStation_val.Name = "lblStation_val"
        Me.lblStation_val.Size = New System.Drawing.Size(335, 22)
        Me.lblStation_val.TabIndex = 30
        Me.lblStation_val.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStation
        '
        Me.lblStation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStation.Location = New System.Drawing.Point(195, 253)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.Size = New System.Drawing.Size(77, 22)
        Me.lblStation.TabIndex = 29
        Me.lblStation.Text = "Station ID"
        Me.lblStation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUser_val
        '
        Me.lblUser_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUser_val.Location = New System.Drawing.Point(272, 275)
        Me.lblUser_val.Name = "lblUser_val"
        Me.lblUser_val.Size = New System.Drawing.Size(335, 22)
        Me.lblUser_val.TabIndex = 32
        Me.lblUser_val.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUser
        '
        Me.lblUser.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUser.Location = New System.Drawing.Point(195, 275)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(77, 22)
        Me.lblUser.TabIndex = 31
        Me.lblUser.Text = "User ID"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblResult
        '
        Me.lblResult.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblResult.Location = New System.Drawing.Point(0, 402)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(194, 110)
        Me.lblResult.TabIndex = 22
        Me.lblResult.Text = "RESULTADO DA CALIBRAÇÃO"
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGas4Range
        '
        Me.lblGas4Range.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas4Range.Location = New System.Drawing.Point(537, 424)
        Me.lblGas4Range.Name = "lblGas4Range"
        Me.lblGas4Range.Size = New System.Drawing.Size(70, 22)
        Me.lblGas4Range.TabIndex = 51
        Me.lblGas4Range.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas4
        '
        Me.lblGas4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas4.Location = New System.Drawing.Point(537, 402)
        Me.lblGas4.Name = "lblGas4"
        Me.lblGas4.Size = New System.Drawing.Size(70, 22)
        Me.lblGas4.TabIndex = 50
        Me.lblGas4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas3Range
        '
        Me.lblGas3Range.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas3Range.Location = New System.Drawing.Point(467, 424)
        Me.lblGas3Range.Name = "lblGas3Range"
        Me.lblGas3Range.Size = New System.Drawing.Size(70, 22)
        Me.lblGas3Range.TabIndex = 49
        Me.lblGas3Range.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas3
        '
        Me.lblGas3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas3.Location = New System.Drawing.Point(467, 402)
        Me.lblGas3.Name = "lblGas3"
        Me.lblGas3.Size = New System.Drawing.Size(70, 22)
        Me.lblGas3.TabIndex = 48
        Me.lblGas3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas2Range
        '
        Me.lblGas2Range.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas2Range.Location = New System.Drawing.Point(397, 424)
        Me.lblGas2Range.Name = "lblGas2Range"
        Me.lblGas2Range.Size = New System.Drawing.Size(70, 22)
        Me.lblGas2Range.TabIndex = 47
        Me.lblGas2Range.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas2
        '
        Me.lblGas2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas2.Location = New System.Drawing.Point(397, 402)
        Me.lblGas2.Name = "lblGas2"
        Me.lblGas2.Size = New System.Drawing.Size(70, 22)
        Me.lblGas2.TabIndex = 46
        Me.lblGas2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas1Range
        '
        Me.lblGas1Range.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas1Range.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblGas1Range.Location = New System.Drawing.Point(327, 424)
        Me.lblGas1Range.Name = "lblGas1Range"
        Me.lblGas1Range.Size = New System.Drawing.Size(70, 22)
        Me.lblGas1Range.TabIndex = 45
        Me.lblGas1Range.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas1
        '
        Me.lblGas1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas1.Location = New System.Drawing.Point(327, 402)
        Me.lblGas1.Name = "lblGas1"
        Me.lblGas1.Size = New System.Drawing.Size(70, 22)
        Me.lblGas1.TabIndex = 44
        Me.lblGas1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas4Before
        '
        Me.lblGas4Before.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas4Before.Location = New System.Drawing.Point(537, 468)
        Me.lblGas4Before.Name = "lblGas4Before"
        Me.lblGas4Before.Size = New System.Drawing.Size(70, 22)
        Me.lblGas4Before.TabIndex = 59
        Me.lblGas4Before.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas4Cons
        '
        Me.lblGas4Cons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas4Cons.Location = New System.Drawing.Point(537, 446)
        Me.lblGas4Cons.Name = "lblGas4Cons"
        Me.lblGas4Cons.Size = New System.Drawing.Size(70, 22)
        Me.lblGas4Cons.TabIndex = 58
        Me.lblGas4Cons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas3Before
        '
        Me.lblGas3Before.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas3Before.Location = New System.Drawing.Point(467, 468)
        Me.lblGas3Before.Name = "lblGas3Before"
        Me.lblGas3Before.Size = New System.Drawing.Size(70, 22)
        Me.lblGas3Before.TabIndex = 57
        Me.lblGas3Before.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas3Cons
        '
        Me.lblGas3Cons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas3Cons.Location = New System.Drawing.Point(467, 446)
        Me.lblGas3Cons.Name = "lblGas3Cons"
        Me.lblGas3Cons.Size = New System.Drawing.Size(70, 22)
        Me.lblGas3Cons.TabIndex = 56
        Me.lblGas3Cons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas2Before
        '
        Me.lblGas2Before.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas2Before.Location = New System.Drawing.Point(397, 468)
        Me.lblGas2Before.Name = "lblGas2Before"
        Me.lblGas2Before.Size = New System.Drawing.Size(70, 22)
        Me.lblGas2Before.TabIndex = 55
        Me.lblGas2Before.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas2Cons
        '
        Me.lblGas2Cons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas2Cons.Location = New System.Drawing.Point(397, 446)
        Me.lblGas2Cons.Name = "lblGas2Cons"
        Me.lblGas2Cons.Size = New System.Drawing.Size(70, 22)
        Me.lblGas2Cons.TabIndex = 54
        Me.lblGas2Cons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas1Before
        '
        Me.lblGas1Before.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas1Before.Location = New System.Drawing.Point(327, 468)
        Me.lblGas1Before.Name = "lblGas1Before"
        Me.lblGas1Before.Size = New System.Drawing.Size(70, 22)
        Me.lblGas1Before.TabIndex = 53
        Me.lblGas1Before.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas1Cons
        '
        Me.lblGas1Cons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas1Cons.Location = New System.Drawing.Point(327, 446)
        Me.lblGas1Cons.Name = "lblGas1Cons"
        Me.lblGas1Cons.Size = New System.Drawing.Size(70, 22)
        Me.lblGas1Cons.TabIndex = 52
        Me.lblGas1Cons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas4After
        '
        Me.lblGas4After.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas4After.Location = New System.Drawing.Point(537, 490)
        Me.lblGas4After.Name = "lblGas4After"
        Me.lblGas4After.Size = New System.Drawing.Size(70, 22)
        Me.lblGas4After.TabIndex = 66
        Me.lblGas4After.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas3After
        '
        Me.lblGas3After.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas3After.Location = New System.Drawing.Point(467, 490)
        Me.lblGas3After.Name = "lblGas3After"
        Me.lblGas3After.Size = New System.Drawing.Size(70, 22)
        Me.lblGas3After.TabIndex = 64
        Me.lblGas3After.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas2After
        '
        Me.lblGas2After.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas2After.Location = New System.Drawing.Point(397, 490)
        Me.lblGas2After.Name = "lblGas2After"
        Me.lblGas2After.Size = New System.Drawing.Size(70, 22)
        Me.lblGas2After.TabIndex = 62
        Me.lblGas2After.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas1After
        '
        Me.lblGas1After.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas1After.Location = New System.Drawing.Point(327, 490)
        Me.lblGas1After.Name = "lblGas1After"
        Me.lblGas1After.Size = New System.Drawing.Size(70, 22)
        Me.lblGas1After.TabIndex = 60
        Me.lblGas1After.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGas
        '
        Me.lblGas.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGas.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGas.Location = New System.Drawing.Point(195, 402)
        Me.lblGas.Name = "lblGas"
        Me.lblGas.Size = New System.Drawing.Size(132, 22)
        Me.lblGas.TabIndex = 68
        Me.lblGas.Text = "GAS"
        Me.lblGas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRange
        '
        Me.lblRange.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRange.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRange.Location = New System.Drawing.Point(195, 424)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(132, 22)
        Me.lblRange.TabIndex = 69
        Me.lblRange.Text = "Escala de Medição"
        Me.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCons
        '
        Me.lblCons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCons.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCons.Location = New System.Drawing.Point(195, 446)
        Me.lblCons.Name = "lblCons"
        Me.lblCons.Size = New System.Drawing.Size(132, 22)
        Me.lblCons.TabIndex = 70
        Me.lblCons.Text = "Valor Padrão"
        Me.lblCons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBefore
        '
        Me.lblBefore.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBefore.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBefore.Location = New System.Drawing.Point(195, 468)
        Me.lblBefore.Name = "lblBefore"
        Me.lblBefore.Size = New System.Drawing.Size(132, 22)
        Me.lblBefore.TabIndex = 71
        Me.lblBefore.Text = "Concentração antes"
        Me.lblBefore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAfter
        '
        Me.lblAfter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAfter.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAfter.Location = New System.Drawing.Point(195, 490)
        Me.lblAfter.Name = "lblAfter"
        Me.lblAfter.Size = New System.Drawing.Size(132, 22)
        Me.lblAfter.TabIndex = 72
        Me.lblAfter.Text = "Concentração depois"
        Me.lblAfter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDate_val
        '
        Me.lblDate_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate_val.Location = New System.Drawing.Point(195, 54)
        Me.lblDate_val.Name = "lblDate_val"
        Me.lblDate_val.Size = New System.Drawing.Size(412, 22)
        Me.lblDate_val.TabIndex = 73
        Me.lblDate_val.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNumber_val
        '
        Me.lblNumber_val.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNumber_val.Location = New System.Drawing.Point(195, 165)
        Me.lblNumber_val.Name = "lblNumber_val"
        Me.lblNumber_val.Size = New System.Drawing.Size(412, 22)
        Me.lblNumber_val.TabIndex = 74
        Me.lblNumber_val.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoEng)
        Me.GroupBox1.Controls.Add(Me.rdoBZR)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(301, 45)
        Me.GroupBox1.TabIndex = 75
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Language"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoCenter)
        Me.GroupBox2.Controls.Add(Me.rdoLeft)
        Me.GroupBox2.Location = New System.Drawing.Point(311, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(135, 44)
        Me.GroupBox2.TabIndex = 76
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Align"
        '
        'rdoCenter
        '
        Me.rdoCenter.AutoSize = True
        Me.rdoCenter.Location = New System.Drawing.Point(67, 17)
        Me.rdoCenter.Name = "rdoCenter"
        Me.rdoCenter.Size = New System.Drawing.Size(57, 16)
        Me.rdoCenter.TabIndex = 1
        Me.rdoCenter.TabStop = True
        Me.rdoCenter.Text = "Center"
        Me.rdoCenter.UseVisualStyleBackColor = True
        '
        'rdoLeft
        '
        Me.rdoLeft.AutoSize = True
        Me.rdoLeft.Checked = True
        Me.rdoLeft.Location = New System.Drawing.Point(12, 17)
        Me.rdoLeft.Name = "rdoLeft"
        Me.rdoLeft.Size = New System.Drawing.Size(43, 16)
        Me.rdoLeft.TabIndex = 0
        Me.rdoLeft.TabStop = True
        Me.rdoLeft.Text = "Left"
        Me.rdoLeft.UseVisualStyleBackColor = True
        '
        'frmCertificate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 709)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblNumber_val)
        Me.Controls.Add(Me.lblDate_val)
        Me.Controls.Add(Me.lblAfter)
        Me.Controls.Add(Me.lblBefore)
        Me.Controls.Add(Me.lblCons)
        Me.Controls.Add(Me.lblRange)
        Me.Controls.Add(Me.lblGas)
        Me.Controls.Add(Me.lblGas4After)
        Me.Controls.Add(Me.lblGas3After)
        Me.Controls.Add(Me.lblGas2After)
        Me.Controls.Add(Me.lblGas1After)
        Me.Controls.Add(Me.lblGas4Before)
        Me.Controls.Add(Me.lblGas4Cons)
        Me.Controls.Add(Me.lblGas3Before)
        Me.Controls.Add(Me.lblGas3Cons)
        Me.Controls.Add(Me.lblGas2Before)
        Me.Controls.Add(Me.lblGas2Cons)
        Me.Controls.Add(Me.lblGas1Before)
        Me.Controls.Add(Me.lblGas1Cons)
        Me.Controls.Add(Me.lblGas4Range)
        Me.Controls.Add(Me.lblGas4)
        Me.Controls.Add(Me.lblGas3Range)
        Me.Controls.Add(Me.lblGas3)
        Me.Controls.Add(Me.lblGas2Range)
        Me.Controls.Add(Me.lblGas2)
        Me.Controls.Add(Me.lblGas1Range)
        Me.Controls.Add(Me.lblGas1)
        Me.Controls.Add(Me.lblUser_val)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblStation_val)
        Me.Controls.Add(Me.lblStation)
        Me.Controls.Add(Me.lblModel_val)
        Me.Controls.Add(Me.lblModel)
        Me.Controls.Add(Me.lblManu_val)
        Me.Controls.Add(Me.lblManu)
        Me.Controls.Add(Me.lblSerial_val)
        Me.Controls.Add(Me.lblSerial)
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me.lblGasData)
        Me.Controls.Add(Me.lblNumber)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.txtEXEC)
        Me.Controls.Add(Me.lblEXEC)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtOBSERV)
        Me.Controls.Add(Me.lblObserv)
        Me.Controls.Add(Me.txtENV)
        Me.Controls.Add(Me.lblENV)
        Me.Controls.Add(Me.txtTRACE)
        Me.Controls.Add(Me.lblTrace)
        Me.Controls.Add(Me.txtSTD)
        Me.Controls.Add(Me.lblSTD)
        Me.Controls.Add(Me.txtLABO_ADR)
        Me.Controls.Add(Me.lblLABO_ADR)
        Me.Controls.Add(Me.txtLABO_NAME)
        Me.Controls.Add(Me.lblLABO_NAME)
        Me.MaximizeBox = False
        Me.Name = "frmCertificate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CERTIFICADO DE CALIBRAÇÃO"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdoEng As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBZR As System.Windows.Forms.RadioButton
    Friend WithEvents lblLABO_NAME As System.Windows.Forms.Label
    Friend WithEvents txtLABO_NAME As System.Windows.Forms.TextBox
    Friend WithEvents txtLABO_ADR As System.Windows.Forms.TextBox
    Friend WithEvents lblLABO_ADR As System.Windows.Forms.Label
    Friend WithEvents txtSTD As System.Windows.Forms.TextBox
    Friend WithEvents lblSTD As System.Windows.Forms.Label
    Friend WithEvents txtTRACE As System.Windows.Forms.TextBox
    Friend WithEvents lblTrace As System.Windows.Forms.Label
    Friend WithEvents txtENV As System.Windows.Forms.TextBox
    Friend WithEvents lblENV As System.Windows.Forms.Label
    Friend WithEvents txtOBSERV As System.Windows.Forms.TextBox
    Friend WithEvents lblObserv As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtEXEC As System.Windows.Forms.TextBox
    Friend WithEvents lblEXEC As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents lblGasData As System.Windows.Forms.Label
    Friend WithEvents lblSerial As System.Windows.Forms.Label
    Friend WithEvents lblSerial_val As System.Windows.Forms.Label
    Friend WithEvents lblManu_val As System.Windows.Forms.Label
    Friend WithEvents lblManu As System.Windows.Forms.Label
    Friend WithEvents lblModel_val As System.Windows.Forms.Label
    Friend WithEvents lblModel As System.Windows.Forms.Label
    Friend WithEvents lblStation_val As System.Windows.Forms.Label
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents lblUser_val As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents lblGas4Range As System.Windows.Forms.Label
    Friend WithEvents lblGas4 As System.Windows.Forms.Label
    Friend WithEvents lblGas3Range As System.Windows.Forms.Label
    Friend WithEvents lblGas3 As System.Windows.Forms.Label
    Friend WithEvents lblGas2Range As System.Windows.Forms.Label
    Friend WithEvents lblGas2 As System.Windows.Forms.Label
    Friend WithEvents lblGas1Range As System.Windows.Forms.Label
    Friend WithEvents lblGas1 As System.Windows.Forms.Label
    Friend WithEvents lblGas4Before As System.Windows.Forms.Label
    Friend WithEvents lblGas4Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas3Before As System.Windows.Forms.Label
    Friend WithEvents lblGas3Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas2Before As System.Windows.Forms.Label
    Friend WithEvents lblGas2Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas1Before As System.Windows.Forms.Label
    Friend WithEvents lblGas1Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas4After As System.Windows.Forms.Label
    Friend WithEvents lblGas3After As System.Windows.Forms.Label
    Friend WithEvents lblGas2After As System.Windows.Forms.Label
    Friend WithEvents lblGas1After As System.Windows.Forms.Label
    Friend WithEvents lblGas As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents lblCons As System.Windows.Forms.Label
    Friend WithEvents lblBefore As System.Windows.Forms.Label
    Friend WithEvents lblAfter As System.Windows.Forms.Label
    Friend WithEvents lblDate_val As System.Windows.Forms.Label
    Friend WithEvents lblNumber_val As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoCenter As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLeft As System.Windows.Forms.RadioButton
End Class
