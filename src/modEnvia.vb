' Exposes a COM-visible class that stores connection and company settings in shared globals and
' then either opens configuration or import dialogs or queries a taxpayer's registration through a
' tax web service. The query builds a ConsCad request in a temporary file, checks it against an
' XSD, loads a client certificate and sends it with the client for the configured version. The
' reply is accepted only when cStat is 111. Every failure is returned through vRet as text
' formatted by gFunMsgErro, with False as the result.
Imports ValvoRio.AssinaXML
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO


<ComClass(modEnvia.ClassId, modEnvia.InterfaceId, modEnvia.EventsId)> _
Partial Public Class modEnvia

    Public Const ClassId As String = "2ec9eff7-1aac-44f0-bd32-64bfbed3d917"
    Public Const InterfaceId As String = "59d8bb08-9de4-44b6-80f9-02955d0680cf"
    Public Const EventsId As String = "426eb3f0-ba33-4769-862e-2339d7afd6be"

    ''' <summary>
    ''' Set together with msErroStrCen; msErroStrCen is read after a schema validation failure to
    ''' add its detail to the returned message.
    ''' </summary>
    Dim mbErrCen As Boolean ' Avisar ao chamdor de função que tem que checar o campo msErroStrCen para obter o erro completo
    Dim msErroStrCen As String
    Dim mnSeqRegImp As Integer ' sequencia de registro de importação.
    Dim mnSeqCCeImp As Integer ' Seq da CCE para importação da CCE.
    Dim mnSeqOrdImp As String ' ordem do evento da carta de correção eletronica.
    Dim msDescComp As String ' Descrição da Correção para Impressão.
    Dim mnQtdPag As Integer 'Quantidade de paginas para Impressão.
    Dim mnIndPag As Integer ' Indicador da Pagina atual para impressao
    Dim mnTemCCe As Boolean 'tem carta de correção eletronica.
    Dim mnFlaImpCCe As Boolean ' falg se esta imprimindo a CCE.
    Dim mnSeqEvento As Integer

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Métodos Publicos"

    ''' <summary>
    ''' Sets the global company sequence before the modal parameter dialog opens, so the dialog
    ''' works on that company.
    ''' </summary>
    Public Sub mSubCriaParametros(Optional ByVal vSeqEmp As Integer = 1)

        gnSeqEmp = vSeqEmp

        Dim Vdlg As New frmParametro
        Vdlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Copies the connection data into globals that the import dialog relies on, so they must be
    ''' set before the dialog is created.
    ''' </summary>
    Public Sub mSubImportaNFe(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, Optional ByVal vPath As String = "")

        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase

        Dim vdlg As New frmImportaXML
        ' When a path is given, the import runs before the dialog is shown and the import button
        ' is hidden, so the dialog only displays the result.
        If vPath <> "" Then
            vdlg.mnPath = vPath
            vdlg.mSubImportaXML()
            vdlg.cmdImporta.Visible = False
        End If

        vdlg.ShowDialog()

    End Sub

    ' Método consultar cadastro.
    Public Function gFunDadosCadastrais(ByVal vUF As String, ByVal vCNPJ As String, ByVal vVerPro As String, ByRef vRet As String, Optional ByVal vcUF As String = "35", Optional ByVal vSeqEmp As Integer = 1) As Boolean

        gnSeqEmp = vSeqEmp

        Dim streamReader As StreamReader
        Dim oDadosNfe As Object
        Dim sHead As String
        Dim sDados As String
        Dim vResposta As String
        Dim vPathSchema As String

        Dim sPathApp As String = My.Application.Info.DirectoryPath
        Dim cert As X509Certificate2
        Dim ArqTemp As String
        Dim sPathMsgTemp As String

        ' Settings come from gFunPegaRegistro with a default. The temp path is read for the chosen
        ' company, while the URL, environment and version are read for company 1.
        sPathMsgTemp = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)

        ArqTemp = "cons-cad.xml"

        Dim sUF As String = ""

        sUF = gFunPegaRegistro("UF", "SP", 1)

        gURL_CadConsultaCadastro = gFunPegaRegistro("NfeConsultaCadastro", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/CadConsultaCadastro2.asmx", 1)
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)

        If Not Directory.Exists(sPathMsgTemp) Then
            My.Computer.FileSystem.CreateDirectory(sPathMsgTemp)
        End If

        If Not Directory.Exists(sPathMsgTemp & "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(sPathMsgTemp & "\Temporario")
        End If

        ' The request is written to Temporario\cons-cad.xml. The same file is later validated and
        ' reread for sending, so both folders must exist first.
        Dim vXML As XmlTextWriter = New XmlTextWriter(sPathMsgTemp & "\" & "Temporario\" & ArqTemp, Encoding.UTF8)

        vXML.WriteStartDocument()


        vXML.WriteStartElement("ConsCad")
        vXML.WriteAttributeString("xmlns", "http://www.portalfiscal.inf.br/nfe")

        ' Any version value other than "2.00" produces a 1.01 request and uses the 1.01 schema and
        ' client.
        If mnVersao = "2.00" Then
            vXML.WriteAttributeString("versao", "2.00")
        Else
            vXML.WriteAttributeString("versao", "1.01")
        End If

        vXML.WriteStartElement("infCons")

        vXML.WriteStartElement("xServ")
        vXML.WriteString("CONS-CAD")
        vXML.WriteEndElement()

        vXML.WriteStartElement("UF")
        vXML.WriteString(vUF)
        vXML.WriteEndElement()

        ' A document longer than 11 characters is sent as CNPJ and anything shorter as CPF. A
        ' 14-digit number gives a CNPJ element, and an 11-digit one gives a CPF element.
        If Len(vCNPJ) > 11 Then
            vXML.WriteStartElement("CNPJ")

        Else
            vXML.WriteStartElement("CPF")

        End If
        vXML.WriteString(vCNPJ)
        vXML.WriteEndElement()

        vXML.WriteEndElement()


        vXML.WriteEndElement()

        vXML.Flush()
        vXML.Close()

        If mnVersao = "2.00" Then
            vPathSchema = "schemas\v2.00\consCad_v2.00.xsd"
        Else
            vPathSchema = "schemas\consCad_v1.01.xsd"
        End If
        ' Validação do XML com o Schema (arquivo de validação)
        If Not mFunValidaXML(sPathMsgTemp & "\Temporario\" & ArqTemp, sPathApp & "\" & vPathSchema) Then
            gFunDadosCadastrais = False
            vRet = gFunMsgErro("Erro na validação do XML (" & vPathSchema & "): " & msErroStrCen, mnTipAmb, vVerPro)
            Exit Function
        End If

        cert = New X509Certificate2()

        Dim oCertificado As New Certificado()
        Dim Vcert As String = ""
        Dim VcertSenha As String = ""
        Vcert = gFunPegaRegistro("cert", "", gnSeqEmp)
        cert = oCertificado.BuscaNome(Vcert, VcertSenha)

        ' A non-empty VcertSenha after BuscaNome is treated as an error text. The stored cert
        ' setting is blanked before that text is returned.
        If VcertSenha <> "" Then
            gFunGravaRegistro("cert", "", gnSeqEmp)
            gFunDadosCadastrais = False
            vRet = gFunMsgErro(VcertSenha, mnTipAmb, vVerPro)
            Exit Function
        End If

        ' Version 2.00 passes the parsed request element and a header object carrying vcUF, which
        ' defaults to "35". The older client takes a header string and the raw file text instead.
        If mnVersao = "2.00" Then
            Dim r As nfeCabecMsg

            oDadosNfe = New CadConsultaCadastro2
            oDadosNfe.ClientCertificates.Add(cert)

            r = New nfeCabecMsg
            r.cUF = vcUF  ' cUF bem como foi solicitado na consulta
            r.versaoDados = "2.00"
            oDadosNfe.nfeCabecMsgValue = r
        Else
            sHead = mFunCriaCabecalho("1.02", "1.01")

            streamReader = File.OpenText(sPathMsgTemp & "\" & "Temporario\" & ArqTemp)
            sDados = streamReader.ReadToEnd()
            streamReader.Close()

            oDadosNfe = New CadConsultaCadastro

            oDadosNfe.ClientCertificates.Add(cert)
        End If

        vResposta = String.Empty

        Try

            Dim _Response As Object
            Dim xdoc As New XmlDocument()

            If mnVersao = "2.00" Then

                _Response = New Object()
                xdoc.Load(sPathMsgTemp & "\" & "Temporario\" & ArqTemp)
                _Response = oDadosNfe.consultaCadastro2(xdoc.DocumentElement)
                vResposta = _Response.OuterXml
            Else
                _Response = New XmlDocument()
                ' Parsing of the 1.01 response is done with no XML resolver, so external
                ' references in it are not fetched.
                _Response.XmlResolver = Nothing
                vResposta = oDadosNfe.consultaCadastro(sHead, sDados)
                _Response.LoadXml(vResposta)

            End If

            ' A reply without cStat or xMotivo makes Item(0) Nothing and throws. The Catch then
            ' turns that into an error message.
            Dim sStatus As String = _Response.GetElementsByTagName("cStat").Item(0).InnerText
            Dim sMotivo As String = _Response.GetElementsByTagName("xMotivo").Item(0).InnerText
            ' Only status 111 returns the full response XML. Any other status returns
            ' "cStat-xMotivo", for example "999-..." formatted by gFunMsgErro.
            If sStatus = "111" Then
                vRet = vResposta
                gFunDadosCadastrais = True
                Exit Function
            End If

            gFunDadosCadastrais = False
            vRet = sStatus + "-" + sMotivo
            vRet = gFunMsgErro(vRet, mnTipAmb, vVerPro)
            Exit Function

        Catch ex As Exception
            vRet = gFunMsgErro("Erro : " & ex.Message, mnTipAmb, vVerPro)
            Return (False)
        End Try

    End Function

#End Region

End Class
