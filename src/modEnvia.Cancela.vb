' Cancels an NF-e at the tax authority web service and records the result. It checks the reason
' and emission type and picks the endpoint. It then reads the access key, protocol and state code
' of the sale, writes the cancellation request XML into the Temporario folder, signs its infCanc
' element, checks it against an XSD and sends it through the 2.00 or 1.07 service. If the reply's
' cStat is 101 or 218, it marks the sale row as cancelled, builds a procCancNFe distribution file
' in Autorizados, validates it and stores it. State is shared through module globals: gnSeqEmp,
' mnTipAmb, mnVersao, the connection settings and gDbSys, which gSubAbreDatabase opens and every
' later exit path closes.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Win32
Imports ValvoRio.AssinaXML

Partial Public Class modEnvia


    ''' <summary>
    ''' Returns True only when the service answers with cStat 101 or 218. Every other outcome
    ''' returns False and puts the text from gFunMsgErro into vMsgErro. vtpEmis must be "1" or "3",
    ''' vSeqReg is the StMovNotaVda row, and vSeqEmp picks the company whose path and certificate
    ''' registry entries are used.
    ''' </summary>
    Public Function gFunCancelaNFE(ByVal vServer As String, _
                                   ByVal vDataBase As String, _
                                   ByVal vLogin As String, _
                                   ByVal vSenha As String, _
                                   ByVal vSeqReg As Integer, _
                                   ByVal vVerPro As String, _
                                   ByVal vtpEmis As String, _
                                   ByVal vMotCanc As String, _
                                   ByRef vMsgErro As String, _
                                   Optional ByVal vSeqEmp As Integer = 1) As Boolean
    gFunCancelaNFE = False
    ' This is set before anything else because the registry reads for Path and cert below use
    ' gnSeqEmp.
    gnSeqEmp = vSeqEmp

    Dim Cabecalho As String
    Dim MsgXml As String
    Dim dsPasta As String
    Dim dsCert As X509Certificate2
    Dim vs_vnProtCanc As String
    Dim vs_dhRecbtoCanc As String
    Dim vs_ChaveAcesso As String
    Dim dsCertSerial As String
    Dim rsSql As SqlDataReader
    Dim vsSql As String
    Dim dsArquivoXml As String
    Dim dsNomeArqXSD As String
    Dim vsCodIBGE As String
    Dim dsRetorno As String
    Dim vsRetProc As String
    Dim vsPathRetProc As String
    Dim vsMotivo As String 'recebe o retorno do método da webservice
    Dim vsRetornoXML As String
    Dim r As System.IO.StreamReader

    ' A blank or space-only reason stops before any work is done. mnTipAmb still holds whatever an
    ' earlier call left, because it is only read from the registry further down.
    If Trim(vMotCanc) = "" Then
        gFunCancelaNFE = False
        vMsgErro = "O Motivo para exclusão deve ser preenchido"
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function
    End If
    ' Each emission type has its own registry key, with the default address used when the key is
    ' absent: "1" is the normal service and "3" is the SCAN contingency service.
    If vtpEmis = "1" Then
        ' Endereço do Webservice
        gURL_NfeCancelamento = gFunPegaRegistro("NfeCancelamento", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeCancelamento2.asmx", 1)
    ElseIf vtpEmis = "3" Then
        ' Contingencia SCAN
        gURL_NfeCancelamento = gFunPegaRegistro("NfeCancelamento_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeCancelamento2/NfeCancelamento2.asmx", 1)
    Else
        gFunCancelaNFE = False
        vMsgErro = "Tipo de Emissão inválida"
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function
    End If
    dsPasta = My.Application.Info.DirectoryPath
    ' The output base path defaults to ValvoRio under Program Files. The Temporario subfolder
    ' holds the request file for the whole call.
    Dim dsPath As String = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
    dsArquivoXml = ""
    dsNomeArqXSD = ""
    vsCodIBGE = ""
    'Doctos gravados
    If Not System.IO.Directory.Exists(dsPath) Then
        My.Computer.FileSystem.CreateDirectory(dsPath)
    End If
    If Not System.IO.Directory.Exists(dsPath & "\" & "Temporario") Then
        My.Computer.FileSystem.CreateDirectory(dsPath & "\" & "Temporario")
    End If

    ' TipoAmbiente: 1 - Produção  2 - Homologação
    mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
    ' Versao do sistema
    mnVersao = gFunPegaRegistro("Versao", "2.00", 1)
    ' In the test environment ("2") the user must confirm in a dialog. Answering No returns False
    ' before the database is opened.
    If mnTipAmb = "2" Then
        If MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude " & _
                  "para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            gFunCancelaNFE = False
            vMsgErro = "Cancelado pelo usuário"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If
    End If

    ' The connection globals must be filled before gSubAbreDatabase opens gDbSys, which every
    ' later exit path closes.
    gsUserId = vLogin
    gServerName = vServer
    gsSenhaUsuario = vSenha
    gDatabaseName = vDataBase
    gSubAbreDatabase()


    rsSql = Nothing
    vsSql = ""

    ' Looking For the Certificate and create it on C_509_certificate variable
    dsCert = New X509Certificate2

    dsCertSerial = ""

    vs_ChaveAcesso = ""

    'Carrega dados do XML
    vsSql = ""
    ' The left joins keep the sale row even when the company or state is missing, and CodIBGE then
    ' comes back empty. That value becomes cUF in the 2.00 header.
    vsSql = vsSql & "SELECT "
    vsSql = vsSql & "   A.ChaveAcesso, "
    vsSql = vsSql & "   A.vnProt, "
    vsSql = vsSql & "   C.CodIBGE "
    vsSql = vsSql & "FROM "
    vsSql = vsSql & "   StMovNotaVda A "
    vsSql = vsSql & "   LEFT JOIN SysEmpresa B "
    vsSql = vsSql & "     ON B.SeqReg = A.SeqEmp "
    vsSql = vsSql & "   LEFT JOIN SysEstado C "
    vsSql = vsSql & "      ON C.UF = B.EndUFE "
    vsSql = vsSql & "WHERE "
    vsSql = vsSql & "   A.SeqReg = " & Trim(vSeqReg) & " "

    If gSubOpenDynaset(gDbSys, vsSql, rsSql) Then
        If Not rsSql.Read Then
            rsSql.Close()
            gDbSys.Close()
            gFunCancelaNFE = False
            vMsgErro = "Nota Fiscal não existente"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        ' A row without an access key cannot be cancelled, because the key names the request file
        ' and fills chNFe and the Id attribute.
        If gFunMostra(rsSql, "ChaveAcesso", "") = "" Then
            gFunCancelaNFE = False
            vMsgErro = "Nota Fiscal sem chave de acesso"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            rsSql.Close()
            gDbSys.Close()
            Exit Function
        End If

        vs_ChaveAcesso = CStr(gFunMostra(rsSql, "ChaveAcesso", ""))
        ' The request file name is the trimmed key plus "-ped-can.xml". For key K this gives
        ' Temporario\K-ped-can.xml, and the same file is later signed, validated, sent and
        ' embedded.
        dsArquivoXml = Trim(gFunMostra(rsSql, "ChaveAcesso", "")) & "-ped-can.xml"
        vsCodIBGE = gFunMostra(rsSql, "CodIBGE", "")
    Else
        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = "Erro ao abrir a tabela de Nota Fiscal"
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function
    End If

    Dim objAssinatura As AssinaturaDigital
    Dim objCertificado As Certificado
    Dim ret As Integer
    Dim SerialNumCert As String

    Dim xml As String
    Dim ler As System.IO.StreamReader

    Dim settings As Xml.XmlWriterSettings = New Xml.XmlWriterSettings()
    settings.Encoding = Encoding.UTF8
    settings.Indent = True
    settings.IndentChars = ("  ")
    ' The declaration is left out so that the file text can later be inserted inside procCancNFe,
    ' whose own declaration is written separately.
    settings.OmitXmlDeclaration = True

    Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(dsPath & "\" & "Temporario" & "\" & dsArquivoXml, settings)

    ' rsSql is still open and positioned on the row, so the values below are read from it
    ' directly; it is closed only after the writer finishes. Any mnVersao other than "2.00"
    ' produces version 1.07.
    writer.WriteStartElement("cancNFe", "http://www.portalfiscal.inf.br/nfe")
    If mnVersao = "2.00" Then
        writer.WriteAttributeString("versao", "2.00")
    Else
        writer.WriteAttributeString("versao", "1.07")
    End If
    writer.WriteStartElement("infCanc")
    ' The Id "ID" plus the key marks infCanc, the element that Assinar signs by name.
    writer.WriteAttributeString("Id", "ID" + CStr(gFunMostra(rsSql, "ChaveAcesso", "")))
    writer.WriteStartElement("tpAmb")
    writer.WriteString(mnTipAmb)
    writer.WriteEndElement()
    writer.WriteStartElement("xServ")
    writer.WriteString("CANCELAR")
    writer.WriteEndElement()
    writer.WriteStartElement("chNFe")
    writer.WriteString(CStr(gFunMostra(rsSql, "ChaveAcesso", "")))
    writer.WriteEndElement()
    writer.WriteStartElement("nProt")
    writer.WriteString(gFunMostra(rsSql, "vnProt", ""))
    writer.WriteEndElement()
    writer.WriteStartElement("xJust")
    ' The reason passes through gFunRetHTML before it becomes the xJust text.
    writer.WriteString(gFunRetHTML(vMotCanc))
    writer.WriteEndElement()
    writer.WriteEndElement()
    writer.WriteEndElement()
    writer.Flush()
    writer.Close()

    'Fecha objeto recordset
    rsSql.Close()

    ' The unsigned request is read back as a string because Assinar takes the XML text rather than
    ' the file.
    ler = File.OpenText(dsPath & "\" & "Temporario" & "\" & dsArquivoXml)

    xml = ler.ReadToEnd()
    ler.Close()

    ' Initialize digital signature
    objAssinatura = New AssinaturaDigital()
    objCertificado = New Certificado()
    SerialNumCert = ""

    ' This is the certificate name stored for this company; it may be empty. After BuscaNome, any
    ' text in dsCertSerial is treated as an error message.
    SerialNumCert = gFunPegaRegistro("cert", "", gnSeqEmp)

    ' Get Cert from Store
    dsCert = objCertificado.BuscaNome(SerialNumCert, dsCertSerial)

    ' Check if valid
    If dsCertSerial <> "" Then
        ' The stored name is cleared on failure, so the next call looks up the certificate with an
        ' empty name.
        gFunGravaRegistro("cert", "", gnSeqEmp)

        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = "Erro na assinatura eletronica: " & dsCertSerial
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

        Exit Function
    End If

    ret = objAssinatura.Assinar(xml, "infCanc", dsCert)
    ' Only a return of 0 overwrites the request file with the signed text; any other return
    ' stops here with the signing error.
    If ret = 0 Then
        ' Sucesso - salva em arquivo
        Dim gravar As System.IO.StreamWriter = System.IO.File.CreateText(dsPath & "\" & "Temporario" & "\" & dsArquivoXml)
        gravar.Write(objAssinatura.XMLStringAssinado)
        gravar.Close()
    Else
        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
        Exit Function
    End If

    ' When no name was stored, the Subject of the certificate that just signed is saved for the
    ' next calls.
    If SerialNumCert = "" Then
        SerialNumCert = dsCert.Subject
        gFunGravaRegistro("cert", SerialNumCert, gnSeqEmp)
    End If

    ' Schema paths are relative to the application folder dsPasta, not to the output path dsPath.
    If mnVersao = "2.00" Then
        dsNomeArqXSD = "schemas\v2.00\cancNFe_v2.00.xsd"
    Else
        dsNomeArqXSD = "schemas\cancNFe_v1.07.xsd"
    End If

    'valida o arq XML assinado do pedido Cancelamento
    If mFunValidaXML((dsPath & "\" & "Temporario" & "\" & dsArquivoXml), dsPasta & "\" & dsNomeArqXSD) = False Then
        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = "Erro na validação do XML (" & dsNomeArqXSD & "): " & msErroStrCen
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function
    End If

    'envia o pedido de cancelamento p/ webservice
    'carrega objeto webservice sef, passa cabec p/ o ws e envia o XML
    Dim cabec As nfeCabecMsg
    Dim nfeCanc As Object
    Dim objServico As Object

    'Versão 2.00
    If mnVersao = "2.00" Then
        ' Version 2.00 uses late-bound calls on Object. The client certificate authenticates the
        ' connection, and the header object carries cUF from CodIBGE and versaoDados "2.00".
        objServico = New NfeCancelamento2()
        objServico.ClientCertificates.Add(dsCert)
        'O cabecalho 2.00 eh um objeto do tipo nfeCabecMsg com
        '2 elementos: cUF e versaoDados, atribuido ao objeto de serviço.
        cabec = New nfeCabecMsg
        cabec.cUF = vsCodIBGE
        cabec.versaoDados = "2.00"
        objServico.nfeCabecMsgValue = cabec
    Else
        'Cabecalho do SOAPheader para a versao 1.02
        Cabecalho = mFunCriaCabecalho("1.02", "1.07")

        ' Lê o arquivo do Pedido Cancelado
        r = File.OpenText(dsPath & "\" & "Temporario" & "\" & dsArquivoXml)
        MsgXml = r.ReadToEnd()
        r.Close()

        ' Version 1.07 sends the header string and the signed file text as strings, with the same
        ' certificate attached.
        objServico = New NfeCancelamento()

        'Adiciona certificado para comunicação com o SEFAZ
        objServico.ClientCertificates.Add(dsCert)
    End If

    vsRetProc = String.Empty

    Try

        Dim Doc As New XmlDocument

        If mnVersao = "2.00" Then

            nfeCanc = New Object

            ' In 2.00 the signed file is loaded and its root element is passed to the service,
            ' which returns an XML node.
            Doc.Load(dsPath & "\" & "Temporario" & "\" & dsArquivoXml)

            'Chama o método do objeto que executa o serviço de Cancelamento
            nfeCanc = objServico.nfeCancelamentoNF2(Doc.DocumentElement)
        Else

            nfeCanc = New XmlDocument
            ' With XmlResolver set to Nothing, loading the 1.07 reply string resolves no external
            ' references.
            nfeCanc.XmlResolver = Nothing

            'Chama o método do objeto que executa o serviço de Cancelamento
            vsRetProc = objServico.nfeCancelamentoNF(Cabecalho, MsgXml)   '1.00

            'Carrega o XML de retorno em uma variavel XMLDocument
            nfeCanc.LoadXml(vsRetProc)  '1.02+

        End If


        ' Only the first cStat and xMotivo are used. If either is missing, Item(0) is Nothing, and
        ' the exception is caught below as an "Envio Retorno" error.
        dsRetorno = nfeCanc.GetElementsByTagName("cStat").Item(0).InnerText
        vsMotivo = nfeCanc.GetElementsByTagName("xMotivo").Item(0).InnerText

        ' Only these two codes are treated as a successful cancellation. Any other code returns
        ' False with "cStat-xMotivo" as the message.
        If dsRetorno = "101" Or dsRetorno = "218" Then
            gFunCancelaNFE = True

            vsRetornoXML = nfeCanc.InnerXml
            vsPathRetProc = Trim(vs_ChaveAcesso) & "-procCancNFe.xml"

            'Pega apenas os elementos necessarios do XMl de retorno
            vsRetornoXML = gFunPegaXML(vsRetornoXML, "infCanc")
            vs_vnProtCanc = nfeCanc.GetElementsByTagName("nProt").Item(0).InnerText
            vs_dhRecbtoCanc = nfeCanc.GetElementsByTagName("dhRecbto").Item(0).InnerText

            'Atualiza banco de dados com o protocolo emitido
            vsSql = ""
            vsSql = vsSql & "UPDATE "
            vsSql = vsSql & "   stMovNotaVda "
            vsSql = vsSql & "SET "
            vsSql = vsSql & "   FlaCanc = 1, "
            ' Each text value passes through gFunTrataAspa before it is placed between quotes in
            ' the statement.
            vsSql = vsSql & "   MotCanc = '" & gFunTrataAspa(vMotCanc) & "', "
            vsSql = vsSql & "   MotivoNFe = '" & gFunTrataAspa(dsRetorno & "-" & vsMotivo) & "', "
            vsSql = vsSql & "   vnProtCanc = '" & gFunTrataAspa(vs_vnProtCanc) & "', "
            ' DateValue and TimeValue split the receipt timestamp, which is rewritten as "yyyyMMdd
            ' HH:mm:ss".
            vsSql = vsSql & "   dhRecbtoCanc  = '" & Format(DateValue(vs_dhRecbtoCanc), "yyyyMMdd") & " " & Format(TimeValue(vs_dhRecbtoCanc), "HH:mm:ss") & "' "
            vsSql = vsSql & "WHERE "
            vsSql = vsSql & "   SeqReg = " & Trim(vSeqReg) & " "
            gSubExecutaSQL(gDbSys, vsSql, True)

            ' The signed request is read again so it can be embedded as the first child of
            ' procCancNFe.
            ler = File.OpenText(dsPath & "\" & "Temporario" & "\" & dsArquivoXml)

            MsgXml = ler.ReadToEnd()
            ler.Close()


            ' The distribution file is the key plus "-procCancNFe.xml" in Autorizados. It holds
            ' the signed request followed by retCancNFe, whose infCanc is rebuilt from the reply
            ' elements in the fixed order below, which the schema checks.
            Dim gravar As System.IO.StreamWriter = System.IO.File.CreateText(dsPath & "\" & "Autorizados" & "\" & vsPathRetProc)
            'CONTEUDO DO ARQUIVO
            gravar.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
            If mnVersao = "2.00" Then
                gravar.Write("<procCancNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">")

                'primeiro insiro o xml do pedido de cancelamento assinado
                gravar.Write(MsgXml)
                '
                gravar.Write("<retCancNFe versao=""2.00"">")
            Else
                gravar.Write("<procCancNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.07"">")

                'primeiro insiro o xml do pedido de cancelamento assinado
                gravar.Write(MsgXml)
                '
                gravar.Write("<retCancNFe versao=""1.07"">")
            End If

            'na sequencia o retorno do cancelamento
            gravar.Write("<infCanc>")
            gravar.Write(gFunPegaXML(vsRetornoXML, "tpAmb"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "verAplic"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "cStat"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "xMotivo"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "cUF"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "chNFe"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "dhRecbto"))
            gravar.Write(gFunPegaXML(vsRetornoXML, "nProt"))
            gravar.Write("</infCanc>")
            gravar.Write("</retCancNFe>")
            gravar.Write("</procCancNFe>")
            gravar.Close()

            'valida o arq XML de distribuicao
            If mnVersao = "2.00" Then
                dsNomeArqXSD = "schemas\v2.00\procCancNFe_v2.00.xsd"
            Else
                dsNomeArqXSD = "schemas\procCancNFe_v1.07.xsd"
            End If

            ' A schema failure here only shows a message box. The function still returns True,
            ' because the service accepted the cancellation and the row is already updated; only a
            ' valid file is stored by mSubGravaXMLCan.
            If mFunValidaXML((dsPath & "\" & "Autorizados" & "\" & vsPathRetProc), dsPasta & "\" & dsNomeArqXSD) = False Then
                MsgBox("Erro na validação do XML (" & dsNomeArqXSD & "): " & msErroStrCen)
            Else
                'Grava o XML de cancelamento no banco de dados
                mSubGravaXMLCan(vSeqReg, (dsPath & "\" & "Autorizados" & "\" & vsPathRetProc))
            End If

            gDbSys.Close()
            Exit Function
        End If

        ' This path is reached for any cStat other than 101 or 218.
        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = dsRetorno + "-" + vsMotivo
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function

    Catch e As Exception
        ' Any exception while sending, parsing, updating or writing returns False, even when the
        ' UPDATE above has already run.
        gDbSys.Close()
        gFunCancelaNFE = False
        vMsgErro = "Envio Retorno : " & e.Message
        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Exit Function
    End Try

End Function

End Class
