' Lets the user edit the stored settings, load them into the controls when the form opens, and
' write them back on OK. The settings cover certificate, web service addresses for the normal and
' SCAN sets, printing options, SMTP e-mail data, the logo image and a PDF printer. Each setting is
' read with gFunPegaRegistro and written with gFunGravaRegistro under a string key. The third
' argument is either gnSeqEmp or the literal 1, and each key uses the same third argument in both
' directions. The three lists carry the Tag "NaoProcura" while they are filled, so their
' SelectedValueChanged handlers skip mSubCarregaServices until stored values are in place.
Imports System
Imports System.Data.SqlClient
Imports System.IO
Public Class frmParametro

    ''' <summary>
    ''' Selects the first entry whose getvalor equals vValor, using a late-bound call, so every item
    ''' must be a listitem. If nothing matches, the current selection is left unchanged.
    ''' </summary>
    Public Sub gFunPreencheCombo(ByRef vCombo As Windows.Forms.ComboBox, ByVal vValor As String)
        Dim x As Integer

        For x = 0 To vCombo.Items.Count - 1
            If vCombo.Items.Item(x).getvalor = vValor Then
                vCombo.SelectedIndex = x
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Selects the first item whose text equals vValor. If no item matches, it falls back to index
    ''' 0, so the combo must hold at least one item. Here index 0 is the "&lt;NENHUM&gt;" entry, so
    ''' a stored printer that is no longer installed shows as none.
    ''' </summary>
    Public Sub gFunPreencheComboStr(ByRef vCombo As Windows.Forms.ComboBox, ByVal vValor As String)
        Dim x As Integer

        For x = 0 To vCombo.Items.Count - 1
            If vCombo.Items.Item(x) = vValor Then
                vCombo.SelectedIndex = x
                Exit Sub
            End If
        Next
        vCombo.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Holds a text/value pair for the data-bound combos. The lists bind to it by the property
    ''' names "gettexto" and "getvalor" as strings, so renaming either property silently breaks
    ''' DisplayMember and ValueMember.
    ''' </summary>
    Protected Structure listitem
        Private texto As String
        Private valor As String
        Sub New(ByVal vtexto As String, ByVal vvalor As String)
            texto = vtexto
            valor = vvalor
        End Sub
        Public ReadOnly Property gettexto() As String
            Get
                gettexto = texto
            End Get
        End Property
        Public ReadOnly Property getvalor() As String
            Get
                getvalor = valor
            End Get
        End Property
    End Structure

    Private Sub frmParametro_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim varitens As New ArrayList
        Dim item As New listitem

        'Preenche combobox do ambiente
        item = New listitem("Produção", "1")
        varitens.Add(item)
        item = New listitem("Homologação", "2")
        varitens.Add(item)

        ' The Tag is set before DataSource because assigning a data source raises
        ' SelectedValueChanged. Without it, the handler would replace the stored service addresses
        ' before they are even loaded.
        With cboAmbiente
            .Tag = "NaoProcura"
            .DataSource = varitens
            .DisplayMember = "gettexto"
            .ValueMember = "getvalor"
        End With

        'Estados
        varitens = New ArrayList
        item = New listitem("AM", "AM")
        varitens.Add(item)
        item = New listitem("BA", "BA")
        varitens.Add(item)
        item = New listitem("CE", "CE")
        varitens.Add(item)
        item = New listitem("DF", "DF")
        varitens.Add(item)
        item = New listitem("GO", "GO")
        varitens.Add(item)
        item = New listitem("MT", "MT")
        varitens.Add(item)
        item = New listitem("MS", "MS")
        varitens.Add(item)
        item = New listitem("MG", "MG")
        varitens.Add(item)
        item = New listitem("PR", "PR")
        varitens.Add(item)
        item = New listitem("PE", "PE")
        varitens.Add(item)
        item = New listitem("RS", "RS")
        varitens.Add(item)
        item = New listitem("RN", "RN")
        varitens.Add(item)
        item = New listitem("RO", "RO")
        varitens.Add(item)
        item = New listitem("SP", "SP")
        varitens.Add(item)
        item = New listitem("SVRS", "SVRS")
        varitens.Add(item)
        item = New listitem("SVAN", "SVAN")
        varitens.Add(item)
        With cboEstado
            .Tag = "NaoProcura"
            .DataSource = varitens
            .DisplayMember = "gettexto"
            .ValueMember = "getvalor"
        End With
        'Versão
        varitens = New ArrayList
        item = New listitem("1.10", "1.10")
        varitens.Add(item)
        item = New listitem("2.00", "2.00")
        varitens.Add(item)
        With cboVersao
            .Tag = "NaoProcura"
            .DataSource = varitens
            .DisplayMember = "gettexto"
            .ValueMember = "getvalor"
        End With

        ' Certificate, path and SMTP keys use gnSeqEmp as the third argument. Service addresses,
        ' printing flags and list values use 1.
        txtCertificado.Text = gFunPegaRegistro("cert", "", gnSeqEmp)

        ' The second argument is a fallback text; later, mSubCarregaServices may replace these
        ' fields with values from gFunProcuraService.
        txtNfeRecepcao.Text = gFunPegaRegistro("NfeRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRecepcao2.asmx", 1)
        txtNfeRetRecepcao.Text = gFunPegaRegistro("NfeRetRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRetRecepcao2.asmx", 1)
        txtNfeConsulta.Text = gFunPegaRegistro("NfeConsulta", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeConsulta2.asmx", 1)
        txtNfeStatusServico.Text = gFunPegaRegistro("NfeStatusServico", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeStatusServico2.asmx", 1)
        txtNfeCancelamento.Text = gFunPegaRegistro("NfeCancelamento", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeCancelamento2.asmx", 1)
        txtNfeInutilizacao.Text = gFunPegaRegistro("NfeInutilizacao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeInutilizacao2.asmx", 1)
        txtNfeConsultaCadastro.Text = gFunPegaRegistro("NfeConsultaCadastro", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/CadConsultaCadastro2.asmx", 1)
        txtRecepcaoEvento.Text = gFunPegaRegistro("RecepcaoEvento", "https://homologacao.nfe.fazenda.sp.gov.br/eventosWEB/services/RecepcaoEvento.asmx", 1)

        txtNfeRecepcao_SCAN.Text = gFunPegaRegistro("NfeRecepcao_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRecepcao2/NfeRecepcao2.asmx", 1)
        txtNfeRetRecepcao_SCAN.Text = gFunPegaRegistro("NfeRetRecepcao_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRetRecepcao2/NfeRetRecepcao2.asmx", 1)
        txtNfeConsulta_SCAN.Text = gFunPegaRegistro("NfeConsulta_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeConsulta2/NfeConsulta2.asmx", 1)
        txtNfeStatusServico_SCAN.Text = gFunPegaRegistro("NfeStatusServico_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeStatusServico2/NfeStatusServico2.asmx", 1)
        txtNfeCancelamento_SCAN.Text = gFunPegaRegistro("NfeCancelamento_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeCancelamento2/NfeCancelamento2.asmx", 1)
        txtNfeInutilizacao_SCAN.Text = gFunPegaRegistro("NfeInutilizacao_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeInutilizacao2/NfeInutilizacao2.asmx", 1)
        txtRecepcaoEvento_SCAN.Text = gFunPegaRegistro("RecepcaoEvento_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/RecepcaoEvento/RecepcaoEvento.asmx", 1)

        ' For this key only, the fallback is built from the Program Files folder.
        txtPath.Text = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        txtPathPDF.Text = gFunPegaRegistro("PathPDF", "", 1)

        ' The string result is converted implicitly to the control's numeric Value. Unlike the two
        ' margin lines below, it is not passed through Val.
        txtDecQtde.Value = gFunPegaRegistro("DecQtde", "2", 1)
        txtMargTop.Value = Val(gFunPegaRegistro("MargTop", "0", 1))
        txtMargEsq.Value = Val(gFunPegaRegistro("MargEsq", "0", 1))
        ' Val turns the stored text into a number, so only text that starts with 1 checks the box.
        ' An empty or non-numeric value gives 0 and leaves it unchecked. The same pattern repeats
        ' for each flag below, each with its own fallback.
        If Val(gFunPegaRegistro("PrintPreview", "1", 1)) = 1 Then
            chkPrintPreview.Checked = True
        Else
            chkPrintPreview.Checked = False
        End If

        If Val(gFunPegaRegistro("FlaPrtNfFrete", "0", 1)) = 1 Then
            chkFlaPrtNfFrete.Checked = True
        Else
            chkFlaPrtNfFrete.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaPrtFreCanh", "0", 1)) = 1 Then
            chkFlaPrtFreCanh.Checked = True
        Else
            chkFlaPrtFreCanh.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaPrtDtaSai", "1", 1)) = 1 Then
            chkFlaPrtDtaSai.Checked = True
        Else
            chkFlaPrtDtaSai.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaImpFatura", "1", 1)) = 1 Then
            chkFlaImpfatura.Checked = True
        Else
            chkFlaImpfatura.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaImpDescricao", "0", 1)) = 1 Then
            chkFlaImpDescricao.Checked = True
        Else
            chkFlaImpDescricao.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaFaturaVista", "1", 1)) = 1 Then
            chkFlaFaturaVista.Checked = True
        Else
            chkFlaFaturaVista.Checked = False
        End If
        If Val(gFunPegaRegistro("FlaImpPedVenda", "0", 1)) = 1 Then
            chkFlaImpPedVenda.Checked = True
        Else
            chkFlaImpPedVenda.Checked = False
        End If

        txtSMTPServer.Text = gFunPegaRegistro("SMTP_SERVER", "", gnSeqEmp)
        txtSMTPPort.Text = gFunPegaRegistro("SMTP_PORT", "25", gnSeqEmp)
        txtSMTPLogin.Text = gFunPegaRegistro("SMTP_LOGIN", "", gnSeqEmp)
        txtSMTPSenha.Text = gFunPegaRegistro("SMTP_SENHA", "", gnSeqEmp)
        ' Only the exact text "0" leaves SSL unchecked; any other stored value, including an empty
        ' one, checks it.
        chkSMTPSSL.Checked = IIf(gFunPegaRegistro("SMTP_SSL", "0", gnSeqEmp) = "0", False, True)
        txtEMail.Text = gFunPegaRegistro("EMAIL_FROM", "", gnSeqEmp)

        ' These calls select the stored environment, state and version. They run while the Tags
        ' are still "NaoProcura", so the selection changes do not trigger a service lookup.
        gFunPreencheCombo(cboAmbiente, gFunPegaRegistro("TipAmb", "2", 1))
        gFunPreencheCombo(cboEstado, gFunPegaRegistro("UF", "SP", 1))
        gFunPreencheCombo(cboVersao, gFunPegaRegistro("Versao", "2.00", 1))

        ' Clearing the Tags enables automatic lookup from now on. cboVersao keeps its Tag, but its
        ' handler tests cboAmbiente's Tag, so it is enabled here too.
        cboAmbiente.Tag = ""
        cboEstado.Tag = ""

        Dim vArq, vDir As String
        Dim vprinter As String

        vDir = My.Application.Info.DirectoryPath
        vArq = "LogoImp"
        ' The logo file name gets a three-digit suffix only when gnSeqEmp is above 1. For example,
        ' gnSeqEmp = 5 gives LogoImp005.JPG, while gnSeqEmp = 1 gives LogoImp.JPG. cmdLogo_Click
        ' builds the same name.
        If gnSeqEmp > 1 Then
            vArq = vArq & Format(gnSeqEmp, "000")
        End If
        vArq = vArq & ".JPG"
        ' Dir returns an empty string when the file is absent, so the picture box stays empty
        ' instead of Load raising an error.
        If Dir(vDir & "\" & vArq) <> "" Then
            picLogo.Load(Path.Combine(vDir, vArq))
        End If

        'Combo tipo de parametro
        cboPrintPDF.Items.Add("<NENHUM>")
        For Each vprinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cboPrintPDF.Items.Add(vprinter)
        Next
        gFunPreencheComboStr(cboPrintPDF, gFunPegaRegistro("PrintPDFName", "", 1))
    End Sub

    ''' <summary>
    ''' Closes without saving; any edits in the controls are discarded.
    ''' </summary>
    Private Sub cmdCancela_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancela.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click


        ' Val of the bound value must be 1 or 2; otherwise nothing is saved. The form stays open
        ' in both cases, since OK never closes it.
        If Val(cboAmbiente.SelectedValue) > 2 Or Val(cboAmbiente.SelectedValue) < 1 Then
            MsgBox("Valor invalido, deve-se selecionar 1-Produção ou 2-Homologação")
            Exit Sub
        End If

        ' Keys are written with the same third argument they were read with in frmParametro_Load,
        ' so a reopened form shows what was saved.
        gFunGravaRegistro("cert", Me.txtCertificado.Text, gnSeqEmp)

        gFunGravaRegistro("NfeRecepcao", txtNfeRecepcao.Text, 1)
        gFunGravaRegistro("NfeRetRecepcao", txtNfeRetRecepcao.Text, 1)
        gFunGravaRegistro("NfeConsulta", txtNfeConsulta.Text, 1)
        gFunGravaRegistro("NfeStatusServico", txtNfeStatusServico.Text, 1)
        gFunGravaRegistro("NfeCancelamento", txtNfeCancelamento.Text, 1)
        gFunGravaRegistro("NfeInutilizacao", txtNfeInutilizacao.Text, 1)
        gFunGravaRegistro("NfeConsultaCadastro", txtNfeConsultaCadastro.Text, 1)
        gFunGravaRegistro("RecepcaoEvento", txtRecepcaoEvento.Text, 1)

        gFunGravaRegistro("NfeRecepcao_SCAN", txtNfeRecepcao_SCAN.Text, 1)
        gFunGravaRegistro("NfeRetRecepcao_SCAN", txtNfeRetRecepcao_SCAN.Text, 1)
        gFunGravaRegistro("NfeConsulta_SCAN", txtNfeConsulta_SCAN.Text, 1)
        gFunGravaRegistro("NfeStatusServico_SCAN", txtNfeStatusServico_SCAN.Text, 1)
        gFunGravaRegistro("NfeCancelamento_SCAN", txtNfeCancelamento_SCAN.Text, 1)
        gFunGravaRegistro("NfeInutilizacao_SCAN", txtNfeInutilizacao_SCAN.Text, 1)
        gFunGravaRegistro("RecepcaoEvento_SCAN", txtRecepcaoEvento_SCAN.Text, 1)

        ' SelectedValue comes from each listitem's getvalor, so the environment is saved as "1" or
        ' "2", not as its display text.
        gFunGravaRegistro("TipAmb", CStr(Me.cboAmbiente.SelectedValue), 1)
        gFunGravaRegistro("Versao", CStr(Me.cboVersao.SelectedValue), 1)
        gFunGravaRegistro("UF", CStr(Me.cboEstado.SelectedValue), 1)

        gFunGravaRegistro("Path", txtPath.Text, gnSeqEmp)
        gFunGravaRegistro("PathPDF", txtPathPDF.Text, 1)

        ' Trim is applied here but not to the margins below. Str puts a leading space before
        ' non-negative numbers, so a margin of 5 is saved as " 5". Load reads margins through Val,
        ' which ignores that space.
        gFunGravaRegistro("DecQtde", Trim(CStr(txtDecQtde.Value)), 1)
        gFunGravaRegistro("MargTop", Str(txtMargTop.Value), 1)
        gFunGravaRegistro("MargEsq", Str(txtMargEsq.Value), 1)
        ' Each check box is saved as "1" or "0", which matches the Val(...) = 1 test used on load.
        If chkPrintPreview.Checked Then
            gFunGravaRegistro("PrintPreview", "1", 1)
        Else
            gFunGravaRegistro("PrintPreview", "0", 1)
        End If

        If chkFlaPrtNfFrete.Checked Then
            gFunGravaRegistro("FlaPrtNfFrete", "1", 1)
        Else
            gFunGravaRegistro("FlaPrtNfFrete", "0", 1)
        End If
        If chkFlaPrtFreCanh.Checked Then
            gFunGravaRegistro("FlaPrtFreCanh", "1", 1)
        Else
            gFunGravaRegistro("FlaPrtFreCanh", "0", 1)
        End If
        If chkFlaPrtDtaSai.Checked Then
            gFunGravaRegistro("FlaPrtDtaSai", "1", 1)
        Else
            gFunGravaRegistro("FlaPrtDtaSai", "0", 1)
        End If
        If chkFlaImpfatura.Checked Then
            gFunGravaRegistro("FlaImpFatura", "1", 1)
        Else
            gFunGravaRegistro("FlaImpFatura", "0", 1)
        End If
        If chkFlaImpDescricao.Checked Then
            gFunGravaRegistro("FlaImpDescricao", "1", 1)
        Else
            gFunGravaRegistro("FlaImpDescricao", "0", 1)
        End If
        If chkFlaFaturaVista.Checked Then
            gFunGravaRegistro("FlaFaturaVista", "1", 1)
        Else
            gFunGravaRegistro("FlaFaturaVista", "0", 1)
        End If
        If chkFlaImpPedVenda.Checked Then
            gFunGravaRegistro("FlaImpPedVenda", "1", 1)
        Else
            gFunGravaRegistro("FlaImpPedVenda", "0", 1)
        End If

        gFunGravaRegistro("SMTP_SERVER", txtSMTPServer.Text, gnSeqEmp)
        gFunGravaRegistro("SMTP_PORT", txtSMTPPort.Text, gnSeqEmp)
        gFunGravaRegistro("SMTP_LOGIN", txtSMTPLogin.Text, gnSeqEmp)
        gFunGravaRegistro("SMTP_SENHA", txtSMTPSenha.Text, gnSeqEmp)
        ' Writes "1" or "0"; on load, any value other than "0" counts as checked.
        gFunGravaRegistro("SMTP_SSL", CStr(IIf(chkSMTPSSL.Checked, "1", "0")), gnSeqEmp)
        gFunGravaRegistro("EMAIL_FROM", txtEMail.Text, gnSeqEmp)

        ' Index 0 is "<NENHUM>": both keys are cleared. Any other index saves FlaPrintPDF as "1"
        ' together with the printer name taken from the item text.
        If Me.cboPrintPDF.SelectedIndex = 0 Then
            gFunGravaRegistro("FlaPrintPDF", "", 1)
            gFunGravaRegistro("PrintPDFName", "", 1)
        Else
            gFunGravaRegistro("FlaPrintPDF", "1", 1)
            gFunGravaRegistro("PrintPDFName", CStr(Me.cboPrintPDF.Items(Me.cboPrintPDF.SelectedIndex)), 1)
        End If
    End Sub

    Private Sub cmdEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Lookup runs only once the Tag has been cleared at the end of frmParametro_Load. This avoids
    ''' overwriting loaded addresses while the lists are being filled.
    ''' </summary>
    Private Sub cboEstado_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEstado.SelectedValueChanged

        If cboEstado.Tag <> "NaoProcura" Then
            mSubCarregaServices()
        End If
    End Sub
    ''' <summary>
    ''' Overwrites all service address fields, including any manual edits, with results of
    ''' gFunProcuraService for the current environment, state and version. The first group uses the
    ''' selected state. The _SCAN group passes the literal "SCAN" instead, and has no
    ''' NfeConsultaCadastro entry. Nothing is saved until OK is pressed.
    ''' </summary>
    Public Sub mSubCarregaServices()
        txtNfeRecepcao.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeRecepcao")
        txtNfeRetRecepcao.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeRetRecepcao")
        ' The lookup key here is "NfeConsultaProtocolo", while the field is saved under
        ' "NfeConsulta", so the lookup and storage names differ for this one service.
        txtNfeConsulta.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeConsultaProtocolo")
        txtNfeStatusServico.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeStatusServico")
        txtNfeCancelamento.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeCancelamento")
        txtNfeInutilizacao.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeInutilizacao")
        txtNfeConsultaCadastro.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "NfeConsultaCadastro")
        txtRecepcaoEvento.Text = gFunProcuraService(cboAmbiente.SelectedValue, Me.cboEstado.SelectedValue, Me.cboVersao.SelectedValue, "RecepcaoEvento")

        txtNfeRecepcao_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeRecepcao")
        txtNfeRetRecepcao_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeRetRecepcao")
        txtNfeConsulta_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeConsultaProtocolo")
        txtNfeStatusServico_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeStatusServico")
        txtNfeCancelamento_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeCancelamento")
        txtNfeInutilizacao_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "NfeInutilizacao")
        txtRecepcaoEvento_SCAN.Text = gFunProcuraService(cboAmbiente.SelectedValue, "SCAN", Me.cboVersao.SelectedValue, "RecepcaoEvento")
    End Sub
    ''' <summary>
    ''' Changing the environment refreshes every address once the Tag is cleared, so switching
    ''' between Produção and Homologação replaces both sets.
    ''' </summary>
    Private Sub cboAmbiente_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAmbiente.SelectedValueChanged
        If cboAmbiente.Tag <> "NaoProcura" Then
            mSubCarregaServices()
        End If
    End Sub

    ''' <summary>
    ''' Passes the link text to the shell so the system's default handler opens it. Any exception is
    ''' caught and ignored, so a failure has no visible effect.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start(Me.LinkLabel1.Text)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same behaviour as LinkLabel1: the label text is opened through the shell, and failures are
    ''' ignored.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            System.Diagnostics.Process.Start(Me.LinkLabel2.Text)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the chosen image into the application folder under the same per-company name built in
    ''' frmParametro_Load. The name always ends in .JPG, even when a GIF or BMP is chosen.
    ''' </summary>
    Private Sub cmdLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogo.Click
        Dim vArq, vDir As String
        OpenFileDialog1.Title = "Selecione um arquivo de imagem"
        OpenFileDialog1.Filter = "Arquivo JPG|*.jpg|Arquivo GIF|*.gif|Arquivo BMP|*.bmp"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            vDir = My.Application.Info.DirectoryPath
            vArq = "LogoImp"
            If gnSeqEmp > 1 Then
                vArq = vArq & Format(gnSeqEmp, "000")
            End If
            vArq = vArq & ".JPG"
            ' The existing logo is deleted first because File.Copy without the overwrite argument
            ' throws when the target file already exists.
            If Dir(vDir & "\" & vArq) <> "" Then
                File.Delete(vDir & "\" & vArq)
            End If
            File.Copy(OpenFileDialog1.FileName, vDir & "\" & vArq)
            picLogo.Load(Path.Combine(vDir, vArq))
        End If
    End Sub

    ''' <summary>
    ''' This tests cboAmbiente's Tag rather than cboVersao's, so a version change triggers lookup
    ''' exactly when an environment change would.
    ''' </summary>
    Private Sub cboVersao_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVersao.SelectedValueChanged
        If cboAmbiente.Tag <> "NaoProcura" Then
            mSubCarregaServices()
        End If
    End Sub
End Class
