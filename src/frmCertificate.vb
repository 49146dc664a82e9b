' Shows a certificate dialog whose captions can be switched between English and Portuguese and
' whose free-text boxes can be left-aligned or centred. The English radio button's handler swaps
' the thread UI culture, fetches every caption from g_ClsAppMessage, then puts the culture back to
' en-US. Load restores the last language from g_Setting, and FormClosed saves the current choice
' back, so the two handlers must agree on the "pt-BR"/"en-US" values. The OK and Cancel buttons
' only set DialogResult for the caller to read.
Imports System.Globalization
Imports System.Threading

Public Class frmCertificate

    ''' <summary>
    ''' The Else branch runs whenever rdoEng is unchecked, so any other selected choice yields
    ''' Portuguese captions. The Before caption is set to 7.6 points in English and 8.25 in
    ''' Portuguese.
    ''' </summary>
    Private Sub rdoEng_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoEng.CheckedChanged
        If rdoEng.Checked = True Then
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Dim MenuFont As New Font(lblBefore.Font.Name, 7.6)
            lblBefore.Font = MenuFont
        Else
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")
            Dim MenuFont As New Font(lblBefore.Font.Name, 8.25)
            lblBefore.Font = MenuFont
        End If

        ' Every caption lookup runs while the chosen culture is set on the thread, so all labels
        ' come out in one language.
        Me.Text = g_ClsAppMessage.GetMessage("Certificate01")                   'Certificate
        Me.lblDate.Text = g_ClsAppMessage.GetMessage("Certificate02")           'Issuing Date
        Me.lblLABO_NAME.Text = g_ClsAppMessage.GetMessage("Certificate03")      'Laboratory Name
        Me.lblLABO_ADR.Text = g_ClsAppMessage.GetMessage("Certificate04")       'Laboratory Address
        Me.lblNumber.Text = g_ClsAppMessage.GetMessage("Certificate05")         'Certificate number
        Me.lblGasData.Text = g_ClsAppMessage.GetMessage("Certificate06")        'Gas detector Data
        Me.lblSerial.Text = g_ClsAppMessage.GetMessage("Certificate07")         'Serial No
        Me.lblManu.Text = g_ClsAppMessage.GetMessage("Certificate08")           'Manufacture
        Me.lblModel.Text = g_ClsAppMessage.GetMessage("Certificate09")          'Model
        Me.lblStation.Text = g_ClsAppMessage.GetMessage("Certificate10")        'Station
        Me.lblUser.Text = g_ClsAppMessage.GetMessage("Certificate11")           'User ID
        Me.lblSTD.Text = g_ClsAppMessage.GetMessage("Certificate15")            'Procedure ..
        Me.lblTrace.Text = g_ClsAppMessage.GetMessage("Certificate16")          'Traceability ..
        Me.lblResult.Text = g_ClsAppMessage.GetMessage("Certificate17")         'Calibration Result
        Me.lblGas.Text = g_ClsAppMessage.GetMessage("Certificate18")            'GAS
        Me.lblRange.Text = g_ClsAppMessage.GetMessage("Certificate19")          'Range
        Me.lblCons.Text = g_ClsAppMessage.GetMessage("Certificate20")           'Conc.
        Me.lblBefore.Text = g_ClsAppMessage.GetMessage("Certificate21")         'Before
        Me.lblAfter.Text = g_ClsAppMessage.GetMessage("Certificate22")          'After
        Me.lblENV.Text = g_ClsAppMessage.GetMessage("Certificate23")            'Environment ..
        Me.lblObserv.Text = g_ClsAppMessage.GetMessage("Certificate24")         'Comments
        Me.lblEXEC.Text = g_ClsAppMessage.GetMessage("Certificate25")           'responsible

        ' The thread returns to en-US whichever language was chosen, so code running after this
        ' handler is not left in pt-BR.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' With ShowDialog, setting DialogResult also closes the form, and the caller reads Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frmCertificate_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any state other than rdoBZR checked is stored as "en-US", matching the test in Load.
        g_Setting.LastCertificateType = IIf(rdoBZR.Checked = True, "pt-BR", "en-US")
        g_Setting.WriteSetting()
    End Sub

    Private Sub frmCertificate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the seven editable boxes get the system menu font; labels keep their designer fonts
        ' except lblBefore, which the language handler resizes.
        Me.txtLABO_NAME.Font = SystemInformation.MenuFont
        Me.txtLABO_ADR.Font = SystemInformation.MenuFont
        Me.txtSTD.Font = SystemInformation.MenuFont
        Me.txtTRACE.Font = SystemInformation.MenuFont
        Me.txtENV.Font = SystemInformation.MenuFont
        Me.txtOBSERV.Font = SystemInformation.MenuFont
        Me.txtEXEC.Font = SystemInformation.MenuFont

        ' Checking rdoEng here fires its CheckedChanged handler and relabels the form in English.
        ' For a stored "pt-BR" nothing is touched, so the shown language depends on the designer
        ' state.
        If g_Setting.LastCertificateType <> "pt-BR" Then
            Me.rdoEng.Checked = True
        End If

        ' Scrolling stays off while resizing. For example, with a 900-pixel-high form and a
        ' 700-pixel working area, the height becomes 700 and the width grows by one scrollbar
        ' width, so the vertical scrollbar does not cover the content.
        Me.AutoScroll = False
        If Me.Height > Screen.GetWorkingArea(Me).Height Then
            Me.Height = Screen.GetWorkingArea(Me).Height
            Me.Width = Me.Width + SystemInformation.VerticalScrollBarWidth
        End If
        ' Moves the title bar back inside the working area if the form starts above it.
        If Me.Top < Screen.GetWorkingArea(Me).Top Then
            Me.Top = Screen.GetWorkingArea(Me).Top
        End If
        Me.AutoScroll = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

    End Sub

    Private Sub rdoLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoLeft.CheckedChanged
        ' All seven text boxes are set together, so they always share one alignment: left when
        ' rdoLeft is checked, centred otherwise.
        If rdoLeft.Checked = True Then
            Me.txtLABO_NAME.TextAlign = HorizontalAlignment.Left
            Me.txtLABO_ADR.TextAlign = HorizontalAlignment.Left
            Me.txtSTD.TextAlign = HorizontalAlignment.Left
            Me.txtTRACE.TextAlign = HorizontalAlignment.Left
            Me.txtENV.TextAlign = HorizontalAlignment.Left
            Me.txtOBSERV.TextAlign = HorizontalAlignment.Left
            Me.txtEXEC.TextAlign = HorizontalAlignment.Left
        Else
            Me.txtLABO_NAME.TextAlign = HorizontalAlignment.Center
            Me.txtLABO_ADR.TextAlign = HorizontalAlignment.Center
            Me.txtSTD.TextAlign = HorizontalAlignment.Center
            Me.txtTRACE.TextAlign = HorizontalAlignment.Center
            Me.txtENV.TextAlign = HorizontalAlignment.Center
            Me.txtOBSERV.TextAlign = HorizontalAlignment.Center
            Me.txtEXEC.TextAlign = HorizontalAlignment.Center
        End If
    End Sub
End Class
