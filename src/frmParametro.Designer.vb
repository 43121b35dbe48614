<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParametro
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancela = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.txtRecepcaoEvento = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.cboVersao = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.Label13 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.cboEstado = New System.Windows.Forms.ComboBox
        Me.cboAmbiente = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtNfeConsultaCadastro = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtNfeInutilizacao_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeCancelamento_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeStatusServico_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeConsulta_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeRetRecepcao_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeRecepcao_SCAN = New System.Windows.Forms.TextBox
        Me.txtNfeInutilizacao = New System.Windows.Forms.TextBox
        Me.txtNfeCancelamento = New System.Windows.Forms.TextBox
        Me.txtNfeStatusServico = New System.Windows.Forms.TextBox
        Me.txtNfeConsulta = New System.Windows.Forms.TextBox
        Me.txtNfeRetRecepcao = New System.Windows.Forms.TextBox
        Me.txtNfeRecepcao = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lblPathPDF1 = New System.Windows.Forms.Label
        Me.txtPathPDF = New System.Windows.Forms.TextBox
        Me.lblPathPDF = New System.Windows.Forms.Label
        Me.chkFlaImpDescricao = New System.Windows.Forms.CheckBox
        Me.cboPrintPDF = New System.Windows.Forms.ComboBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.chkFlaImpPedVenda = New System.Windows.Forms.CheckBox
        Me.chkFlaPrtDtaSai = New System.Windows.Forms.CheckBox
        Me.cmdLogo = New System.Windows.Forms.Button
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.txtCertificado = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.chkFlaFaturaVista = New System.Windows.Forms.CheckBox
        Me.chkFlaImpfatura = New System.Windows.Forms.CheckBox
        Me.chkFlaPrtFreCanh = New System.Windows.Forms.CheckBox
        Me.chkFlaPrtNfFrete = New System.Windows.Forms.CheckBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtMargTop = New System.Windows.Forms.NumericUpDown
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtMargEsq = New System.Windows.Forms.NumericUpDown
        Me.Label20 = New System.Windows.Forms.Label
        Me.chkPrintPreview = New System.Windows.Forms.CheckBox
        Me.txtDecQtde = New System.Windows.Forms.NumericUpDown
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.txtEMail = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.chkSMTPSSL = New System.Windows.Forms.CheckBox
        Me.txtSMTPPort = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.txtSMTPSenha = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtSMTPLogin = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.txtSMTPServer = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.txtRecepcaoEvento_SCAN = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMargTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMargEsq, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDecQtde, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(498, 477)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "Salvar"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancela
        '
        Me.cmdCancela.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancela.Location = New System.Drawing.Point(422, 477)
        Me.cmdCancela.Name = "cmdCancela"
        Me.cmdCancela.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancela.TabIndex = 19
        Me.cmdCancela.Text = "Cancela"
        Me.cmdCancela.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(565, 459)
        Me.TabControl1.TabIndex = 49
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtRecepcaoEvento_SCAN)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.txtRecepcaoEvento)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.cboVersao)
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.Label24)
        Me.TabPage1.Controls.Add(Me.LinkLabel2)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.LinkLabel1)
        Me.TabPage1.Controls.Add(Me.cboEstado)
        Me.TabPage1.Controls.Add(Me.cboAmbiente)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.txtNfeConsultaCadastro)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.txtNfeInutilizacao_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeCancelamento_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeStatusServico_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeConsulta_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeRetRecepcao_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeRecepcao_SCAN)
        Me.TabPage1.Controls.Add(Me.txtNfeInutilizacao)
        Me.TabPage1.Controls.Add(Me.txtNfeCancelamento)
        Me.TabPage1.Controls.Add(Me.txtNfeStatusServico)
        Me.TabPage1.Controls.Add(Me.txtNfeConsulta)
        Me.TabPage1.Controls.Add(Me.txtNfeRetRecepcao)
        Me.TabPage1.Controls.Add(Me.txtNfeRecepcao)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(557, 433)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Links"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtRecepcaoEvento
        '
        Me.txtRecepcaoEvento.Location = New System.Drawing.Point(149, 178)
        Me.txtRecepcaoEvento.Name = "txtRecepcaoEvento"
        Me.txtRecepcaoEvento.Size = New System.Drawing.Size(398, 20)
        Me.txtRecepcaoEvento.TabIndex = 53
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(8, 181)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(91, 13)
        Me.Label30.TabIndex = 82
        Me.Label30.Text = "RecepcaoEvento"
        '
        'cboVersao
        '
        Me.cboVersao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVersao.FormattingEnabled = True
        Me.cboVersao.Location = New System.Drawing.Point(450, 6)
        Me.cboVersao.Name = "cboVersao"
        Me.cboVersao.Size = New System.Drawing.Size(65, 21)
        Me.cboVersao.TabIndex = 80
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(404, 9)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(40, 13)
        Me.Label25.TabIndex = 79
        Me.Label25.Text = "Versão"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(8, 399)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(96, 13)
        Me.Label24.TabIndex = 78
        Me.Label24.Text = "Link Homologação"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(146, 399)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(292, 13)
        Me.LinkLabel2.TabIndex = 77
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "http://hom.nfe.fazenda.gov.br/PORTAL/WebServices.aspx"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 380)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(76, 13)
        Me.Label13.TabIndex = 76
        Me.Label13.Text = "Link Produção"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(146, 380)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(279, 13)
        Me.LinkLabel1.TabIndex = 75
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.nfe.fazenda.gov.br/portal/WebServices.aspx"
        '
        'cboEstado
        '
        Me.cboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEstado.FormattingEnabled = True
        Me.cboEstado.Location = New System.Drawing.Point(322, 6)
        Me.cboEstado.Name = "cboEstado"
        Me.cboEstado.Size = New System.Drawing.Size(65, 21)
        Me.cboEstado.TabIndex = 74
        '
        'cboAmbiente
        '
        Me.cboAmbiente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAmbiente.FormattingEnabled = True
        Me.cboAmbiente.Location = New System.Drawing.Point(149, 6)
        Me.cboAmbiente.Name = "cboAmbiente"
        Me.cboAmbiente.Size = New System.Drawing.Size(121, 21)
        Me.cboAmbiente.TabIndex = 73
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(92, 9)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(51, 13)
        Me.Label17.TabIndex = 72
        Me.Label17.Text = "Ambiente"
        '
        'txtNfeConsultaCadastro
        '
        Me.txtNfeConsultaCadastro.Location = New System.Drawing.Point(149, 158)
        Me.txtNfeConsultaCadastro.Name = "txtNfeConsultaCadastro"
        Me.txtNfeConsultaCadastro.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeConsultaCadastro.TabIndex = 52
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 161)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(107, 13)
        Me.Label19.TabIndex = 71
        Me.Label19.Text = "NfeConsultaCadastro"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(276, 9)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(40, 13)
        Me.Label16.TabIndex = 69
        Me.Label16.Text = "Estado"
        '
        'txtNfeInutilizacao_SCAN
        '
        Me.txtNfeInutilizacao_SCAN.Location = New System.Drawing.Point(149, 308)
        Me.txtNfeInutilizacao_SCAN.Name = "txtNfeInutilizacao_SCAN"
        Me.txtNfeInutilizacao_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeInutilizacao_SCAN.TabIndex = 63
        '
        'txtNfeCancelamento_SCAN
        '
        Me.txtNfeCancelamento_SCAN.Location = New System.Drawing.Point(149, 288)
        Me.txtNfeCancelamento_SCAN.Name = "txtNfeCancelamento_SCAN"
        Me.txtNfeCancelamento_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeCancelamento_SCAN.TabIndex = 61
        '
        'txtNfeStatusServico_SCAN
        '
        Me.txtNfeStatusServico_SCAN.Location = New System.Drawing.Point(149, 268)
        Me.txtNfeStatusServico_SCAN.Name = "txtNfeStatusServico_SCAN"
        Me.txtNfeStatusServico_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeStatusServico_SCAN.TabIndex = 60
        '
        'txtNfeConsulta_SCAN
        '
        Me.txtNfeConsulta_SCAN.Location = New System.Drawing.Point(149, 248)
        Me.txtNfeConsulta_SCAN.Name = "txtNfeConsulta_SCAN"
        Me.txtNfeConsulta_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeConsulta_SCAN.TabIndex = 58
        '
        'txtNfeRetRecepcao_SCAN
        '
        Me.txtNfeRetRecepcao_SCAN.Location = New System.Drawing.Point(149, 228)
        Me.txtNfeRetRecepcao_SCAN.Name = "txtNfeRetRecepcao_SCAN"
        Me.txtNfeRetRecepcao_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeRetRecepcao_SCAN.TabIndex = 56
        '
        'txtNfeRecepcao_SCAN
        '
        Me.txtNfeRecepcao_SCAN.Location = New System.Drawing.Point(149, 208)
        Me.txtNfeRecepcao_SCAN.Name = "txtNfeRecepcao_SCAN"
        Me.txtNfeRecepcao_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeRecepcao_SCAN.TabIndex = 54
        '
        'txtNfeInutilizacao
        '
        Me.txtNfeInutilizacao.Location = New System.Drawing.Point(149, 138)
        Me.txtNfeInutilizacao.Name = "txtNfeInutilizacao"
        Me.txtNfeInutilizacao.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeInutilizacao.TabIndex = 51
        '
        'txtNfeCancelamento
        '
        Me.txtNfeCancelamento.Location = New System.Drawing.Point(149, 118)
        Me.txtNfeCancelamento.Name = "txtNfeCancelamento"
        Me.txtNfeCancelamento.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeCancelamento.TabIndex = 48
        '
        'txtNfeStatusServico
        '
        Me.txtNfeStatusServico.Location = New System.Drawing.Point(149, 98)
        Me.txtNfeStatusServico.Name = "txtNfeStatusServico"
        Me.txtNfeStatusServico.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeStatusServico.TabIndex = 47
        '
        'txtNfeConsulta
        '
        Me.txtNfeConsulta.Location = New System.Drawing.Point(149, 78)
        Me.txtNfeConsulta.Name = "txtNfeConsulta"
        Me.txtNfeConsulta.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeConsulta.TabIndex = 45
        '
        'txtNfeRetRecepcao
        '
        Me.txtNfeRetRecepcao.Location = New System.Drawing.Point(149, 58)
        Me.txtNfeRetRecepcao.Name = "txtNfeRetRecepcao"
        Me.txtNfeRetRecepcao.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeRetRecepcao.TabIndex = 42
        '
        'txtNfeRecepcao
        '
        Me.txtNfeRecepcao.Location = New System.Drawing.Point(149, 38)
        Me.txtNfeRecepcao.Name = "txtNfeRecepcao"
        Me.txtNfeRecepcao.Size = New System.Drawing.Size(398, 20)
        Me.txtNfeRecepcao.TabIndex = 40
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(8, 311)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(112, 13)
        Me.Label12.TabIndex = 64
        Me.Label12.Text = "NfeInutilizacao_SCAN"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(7, 291)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(127, 13)
        Me.Label11.TabIndex = 62
        Me.Label11.Text = "NfeCancelamento_SCAN"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 271)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(125, 13)
        Me.Label10.TabIndex = 59
        Me.Label10.Text = "NfeStatusServico_SCAN"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 251)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 13)
        Me.Label9.TabIndex = 57
        Me.Label9.Text = "NfeConsulta_SCAN"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 231)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(126, 13)
        Me.Label8.TabIndex = 55
        Me.Label8.Text = "NfeRetRecepcao_SCAN"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 211)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(109, 13)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "NfeRecepcao_SCAN"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 141)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 13)
        Me.Label6.TabIndex = 50
        Me.Label6.Text = "NfeInutilizacao"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 121)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 13)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "NfeCancelamento"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 101)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 13)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "NfeStatusServico"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 81)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "NfeConsulta"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 13)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "NfeRetRecepcao"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "NfeRecepcao"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblPathPDF1)
        Me.TabPage2.Controls.Add(Me.txtPathPDF)
        Me.TabPage2.Controls.Add(Me.lblPathPDF)
        Me.TabPage2.Controls.Add(Me.chkFlaImpDescricao)
        Me.TabPage2.Controls.Add(Me.cboPrintPDF)
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.chkFlaImpPedVenda)
        Me.TabPage2.Controls.Add(Me.chkFlaPrtDtaSai)
        Me.TabPage2.Controls.Add(Me.cmdLogo)
        Me.TabPage2.Controls.Add(Me.picLogo)
        Me.TabPage2.Controls.Add(Me.txtCertificado)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.chkFlaFaturaVista)
        Me.TabPage2.Controls.Add(Me.chkFlaImpfatura)
        Me.TabPage2.Controls.Add(Me.chkFlaPrtFreCanh)
        Me.TabPage2.Controls.Add(Me.chkFlaPrtNfFrete)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.txtMargTop)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.txtMargEsq)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.chkPrintPreview)
        Me.TabPage2.Controls.Add(Me.txtDecQtde)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.txtPath)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(557, 433)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Configuração"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblPathPDF1
        '
        Me.lblPathPDF1.AutoSize = True
        Me.lblPathPDF1.ForeColor = System.Drawing.Color.Gray
        Me.lblPathPDF1.Location = New System.Drawing.Point(275, 330)
        Me.lblPathPDF1.Name = "lblPathPDF1"
        Me.lblPathPDF1.Size = New System.Drawing.Size(244, 13)
        Me.lblPathPDF1.TabIndex = 82
        Me.lblPathPDF1.Text = "(Por padrão o PDF é gravado no diretório do XML)"
        '
        'txtPathPDF
        '
        Me.txtPathPDF.Location = New System.Drawing.Point(95, 324)
        Me.txtPathPDF.Name = "txtPathPDF"
        Me.txtPathPDF.Size = New System.Drawing.Size(173, 20)
        Me.txtPathPDF.TabIndex = 80
        '
        'lblPathPDF
        '
        Me.lblPathPDF.AutoSize = True
        Me.lblPathPDF.Location = New System.Drawing.Point(8, 327)
        Me.lblPathPDF.Name = "lblPathPDF"
        Me.lblPathPDF.Size = New System.Drawing.Size(70, 13)
        Me.lblPathPDF.TabIndex = 81
        Me.lblPathPDF.Text = "Diretório PDF"
        '
        'chkFlaImpDescricao
        '
        Me.chkFlaImpDescricao.AutoSize = True
        Me.chkFlaImpDescricao.Location = New System.Drawing.Point(306, 187)
        Me.chkFlaImpDescricao.Name = "chkFlaImpDescricao"
        Me.chkFlaImpDescricao.Size = New System.Drawing.Size(136, 17)
        Me.chkFlaImpDescricao.TabIndex = 79
        Me.chkFlaImpDescricao.Text = "Descrição Cad.Material"
        Me.chkFlaImpDescricao.UseVisualStyleBackColor = True
        '
        'cboPrintPDF
        '
        Me.cboPrintPDF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrintPDF.FormattingEnabled = True
        Me.cboPrintPDF.Location = New System.Drawing.Point(95, 302)
        Me.cboPrintPDF.Name = "cboPrintPDF"
        Me.cboPrintPDF.Size = New System.Drawing.Size(398, 21)
        Me.cboPrintPDF.TabIndex = 78
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(8, 305)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(28, 13)
        Me.Label31.TabIndex = 77
        Me.Label31.Text = "PDF"
        '
        'chkFlaImpPedVenda
        '
        Me.chkFlaImpPedVenda.AutoSize = True
        Me.chkFlaImpPedVenda.Location = New System.Drawing.Point(306, 161)
        Me.chkFlaImpPedVenda.Name = "chkFlaImpPedVenda"
        Me.chkFlaImpPedVenda.Size = New System.Drawing.Size(148, 17)
        Me.chkFlaImpPedVenda.TabIndex = 76
        Me.chkFlaImpPedVenda.Text = "Incluir Ped.Venda no NFe"
        Me.chkFlaImpPedVenda.UseVisualStyleBackColor = True
        '
        'chkFlaPrtDtaSai
        '
        Me.chkFlaPrtDtaSai.AutoSize = True
        Me.chkFlaPrtDtaSai.Location = New System.Drawing.Point(306, 135)
        Me.chkFlaPrtDtaSai.Name = "chkFlaPrtDtaSai"
        Me.chkFlaPrtDtaSai.Size = New System.Drawing.Size(131, 17)
        Me.chkFlaPrtDtaSai.TabIndex = 75
        Me.chkFlaPrtDtaSai.Text = "Imprime Data de saida"
        Me.chkFlaPrtDtaSai.UseVisualStyleBackColor = True
        '
        'cmdLogo
        '
        Me.cmdLogo.Location = New System.Drawing.Point(163, 17)
        Me.cmdLogo.Name = "cmdLogo"
        Me.cmdLogo.Size = New System.Drawing.Size(84, 26)
        Me.cmdLogo.TabIndex = 74
        Me.cmdLogo.Text = "Logotipo"
        Me.cmdLogo.UseVisualStyleBackColor = True
        '
        'picLogo
        '
        Me.picLogo.Location = New System.Drawing.Point(11, 15)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(144, 114)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picLogo.TabIndex = 73
        Me.picLogo.TabStop = False
        '
        'txtCertificado
        '
        Me.txtCertificado.Location = New System.Drawing.Point(95, 280)
        Me.txtCertificado.Name = "txtCertificado"
        Me.txtCertificado.Size = New System.Drawing.Size(398, 20)
        Me.txtCertificado.TabIndex = 71
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 283)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(57, 13)
        Me.Label18.TabIndex = 72
        Me.Label18.Text = "Certificado"
        '
        'chkFlaFaturaVista
        '
        Me.chkFlaFaturaVista.AutoSize = True
        Me.chkFlaFaturaVista.Location = New System.Drawing.Point(8, 213)
        Me.chkFlaFaturaVista.Name = "chkFlaFaturaVista"
        Me.chkFlaFaturaVista.Size = New System.Drawing.Size(130, 17)
        Me.chkFlaFaturaVista.TabIndex = 64
        Me.chkFlaFaturaVista.Text = "Imprime Fatura a Vista"
        Me.chkFlaFaturaVista.UseVisualStyleBackColor = True
        '
        'chkFlaImpfatura
        '
        Me.chkFlaImpfatura.AutoSize = True
        Me.chkFlaImpfatura.Location = New System.Drawing.Point(8, 187)
        Me.chkFlaImpfatura.Name = "chkFlaImpfatura"
        Me.chkFlaImpfatura.Size = New System.Drawing.Size(95, 17)
        Me.chkFlaImpfatura.TabIndex = 63
        Me.chkFlaImpfatura.Text = "Imprime Fatura"
        Me.chkFlaImpfatura.UseVisualStyleBackColor = True
        '
        'chkFlaPrtFreCanh
        '
        Me.chkFlaPrtFreCanh.AutoSize = True
        Me.chkFlaPrtFreCanh.Location = New System.Drawing.Point(8, 161)
        Me.chkFlaPrtFreCanh.Name = "chkFlaPrtFreCanh"
        Me.chkFlaPrtFreCanh.Size = New System.Drawing.Size(165, 17)
        Me.chkFlaPrtFreCanh.TabIndex = 62
        Me.chkFlaPrtFreCanh.Text = "Imprime Canhoto para o Frete"
        Me.chkFlaPrtFreCanh.UseVisualStyleBackColor = True
        '
        'chkFlaPrtNfFrete
        '
        Me.chkFlaPrtNfFrete.AutoSize = True
        Me.chkFlaPrtNfFrete.Location = New System.Drawing.Point(8, 135)
        Me.chkFlaPrtNfFrete.Name = "chkFlaPrtNfFrete"
        Me.chkFlaPrtNfFrete.Size = New System.Drawing.Size(211, 17)
        Me.chkFlaPrtNfFrete.TabIndex = 61
        Me.chkFlaPrtNfFrete.Text = "Imprime NF no campo Número do Frete"
        Me.chkFlaPrtNfFrete.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(8, 349)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(48, 13)
        Me.Label22.TabIndex = 60
        Me.Label22.Text = "Margem:"
        '
        'txtMargTop
        '
        Me.txtMargTop.DecimalPlaces = 2
        Me.txtMargTop.Location = New System.Drawing.Point(95, 346)
        Me.txtMargTop.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtMargTop.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.txtMargTop.Name = "txtMargTop"
        Me.txtMargTop.Size = New System.Drawing.Size(61, 20)
        Me.txtMargTop.TabIndex = 52
        Me.txtMargTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(55, 349)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(32, 13)
        Me.Label21.TabIndex = 59
        Me.Label21.Text = "Topo"
        '
        'txtMargEsq
        '
        Me.txtMargEsq.DecimalPlaces = 2
        Me.txtMargEsq.Location = New System.Drawing.Point(192, 346)
        Me.txtMargEsq.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtMargEsq.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.txtMargEsq.Name = "txtMargEsq"
        Me.txtMargEsq.Size = New System.Drawing.Size(57, 20)
        Me.txtMargEsq.TabIndex = 53
        Me.txtMargEsq.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(160, 349)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(28, 13)
        Me.Label20.TabIndex = 58
        Me.Label20.Text = "Esq."
        '
        'chkPrintPreview
        '
        Me.chkPrintPreview.AutoSize = True
        Me.chkPrintPreview.Location = New System.Drawing.Point(320, 349)
        Me.chkPrintPreview.Name = "chkPrintPreview"
        Me.chkPrintPreview.Size = New System.Drawing.Size(151, 17)
        Me.chkPrintPreview.TabIndex = 54
        Me.chkPrintPreview.Text = "Visualizar antes de imprimir"
        Me.chkPrintPreview.UseVisualStyleBackColor = True
        '
        'txtDecQtde
        '
        Me.txtDecQtde.Location = New System.Drawing.Point(135, 258)
        Me.txtDecQtde.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.txtDecQtde.Name = "txtDecQtde"
        Me.txtDecQtde.Size = New System.Drawing.Size(43, 20)
        Me.txtDecQtde.TabIndex = 51
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 261)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(119, 13)
        Me.Label15.TabIndex = 57
        Me.Label15.Text = "Decimais em Quatidade"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(95, 236)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(173, 20)
        Me.txtPath.TabIndex = 49
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 239)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(46, 13)
        Me.Label14.TabIndex = 56
        Me.Label14.Text = "Diretório"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtEMail)
        Me.TabPage3.Controls.Add(Me.Label23)
        Me.TabPage3.Controls.Add(Me.chkSMTPSSL)
        Me.TabPage3.Controls.Add(Me.txtSMTPPort)
        Me.TabPage3.Controls.Add(Me.Label26)
        Me.TabPage3.Controls.Add(Me.txtSMTPSenha)
        Me.TabPage3.Controls.Add(Me.Label27)
        Me.TabPage3.Controls.Add(Me.txtSMTPLogin)
        Me.TabPage3.Controls.Add(Me.Label28)
        Me.TabPage3.Controls.Add(Me.txtSMTPServer)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(557, 433)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "EMail"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtEMail
        '
        Me.txtEMail.Location = New System.Drawing.Point(104, 144)
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.Size = New System.Drawing.Size(309, 20)
        Me.txtEMail.TabIndex = 30
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(6, 147)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(33, 13)
        Me.Label23.TabIndex = 29
        Me.Label23.Text = "EMail"
        '
        'chkSMTPSSL
        '
        Me.chkSMTPSSL.AutoSize = True
        Me.chkSMTPSSL.Location = New System.Drawing.Point(9, 91)
        Me.chkSMTPSSL.Name = "chkSMTPSSL"
        Me.chkSMTPSSL.Size = New System.Drawing.Size(160, 17)
        Me.chkSMTPSSL.TabIndex = 28
        Me.chkSMTPSSL.Text = "Usar Conexão segura  (SSL)"
        Me.chkSMTPSSL.UseVisualStyleBackColor = True
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.Location = New System.Drawing.Point(205, 31)
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Size = New System.Drawing.Size(46, 20)
        Me.txtSMTPPort.TabIndex = 23
        Me.txtSMTPPort.Text = "25"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(6, 34)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(80, 13)
        Me.Label26.TabIndex = 22
        Me.Label26.Text = "Porta do SMTP"
        '
        'txtSMTPSenha
        '
        Me.txtSMTPSenha.Location = New System.Drawing.Point(205, 71)
        Me.txtSMTPSenha.Name = "txtSMTPSenha"
        Me.txtSMTPSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSMTPSenha.Size = New System.Drawing.Size(208, 20)
        Me.txtSMTPSenha.TabIndex = 21
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(6, 74)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(86, 13)
        Me.Label27.TabIndex = 20
        Me.Label27.Text = "Senha do SMTP"
        '
        'txtSMTPLogin
        '
        Me.txtSMTPLogin.Location = New System.Drawing.Point(205, 51)
        Me.txtSMTPLogin.Name = "txtSMTPLogin"
        Me.txtSMTPLogin.Size = New System.Drawing.Size(208, 20)
        Me.txtSMTPLogin.TabIndex = 19
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 54)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(81, 13)
        Me.Label28.TabIndex = 18
        Me.Label28.Text = "Login do SMTP"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Location = New System.Drawing.Point(205, 11)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(208, 20)
        Me.txtSMTPServer.TabIndex = 17
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(6, 14)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(186, 13)
        Me.Label29.TabIndex = 16
        Me.Label29.Text = "Servidor (Ex. smtp.seudominio.com.br)"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'txtRecepcaoEvento_SCAN
        '
        Me.txtRecepcaoEvento_SCAN.Location = New System.Drawing.Point(149, 328)
        Me.txtRecepcaoEvento_SCAN.Name = "txtRecepcaoEvento_SCAN"
        Me.txtRecepcaoEvento_SCAN.Size = New System.Drawing.Size(398, 20)
        Me.txtRecepcaoEvento_SCAN.TabIndex = 64
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(8, 331)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(126, 13)
        Me.Label32.TabIndex = 84
        Me.Label32.Text = "RecepcaoEvento_SCAN"
        '
        'frmParametro
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancela
        Me.ClientSize = New System.Drawing.Size(580, 512)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdCancela)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParametro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parametros"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMargTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMargEsq, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDecQtde, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancela As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtNfeConsultaCadastro As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtNfeInutilizacao_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeCancelamento_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeStatusServico_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeConsulta_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeRetRecepcao_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeRecepcao_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeInutilizacao As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeCancelamento As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeStatusServico As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeConsulta As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeRetRecepcao As System.Windows.Forms.TextBox
    Friend WithEvents txtNfeRecepcao As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkFlaFaturaVista As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlaImpfatura As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlaPrtFreCanh As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlaPrtNfFrete As System.Windows.Forms.CheckBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtMargTop As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtMargEsq As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents chkPrintPreview As System.Windows.Forms.CheckBox
    Friend WithEvents txtDecQtde As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtEMail As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents chkSMTPSSL As System.Windows.Forms.CheckBox
    Friend WithEvents txtSMTPPort As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtSMTPSenha As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtSMTPLogin As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents cboEstado As System.Windows.Forms.ComboBox
    Friend WithEvents cboAmbiente As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtCertificado As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents cmdLogo As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cboVersao As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents chkFlaPrtDtaSai As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlaImpPedVenda As System.Windows.Forms.CheckBox
    Friend WithEvents txtRecepcaoEvento As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cboPrintPDF As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkFlaImpDescricao As System.Windows.Forms.CheckBox
    Friend WithEvents txtPathPDF As System.Windows.Forms.TextBox
    Friend WithEvents lblPathPDF As System.Windows.Forms.Label
    Friend WithEvents lblPathPDF1 As System.Windows.Forms.Label
    Friend WithEvents txtRecepcaoEvento_SCAN As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label

End Class
