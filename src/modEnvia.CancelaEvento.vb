' Cancels an issued fiscal note by building, signing, validating and sending a cancellation event,
' then recording the outcome in the database. gFunCancelaNFeEve reads settings through
' gFunPegaRegistro and opens the database through shared globals. It upserts a single
' 'Cancelamento' row in StMovNotaVdaEvento, then reads that row back joined with the note, company
' and state to fill an event XML in the Temporario folder. The XML is signed, wrapped in an
' envEvento lote file, checked against a schema and posted through the RecepcaoEvento proxy.
' Status codes in the response decide whether cStat, the protocol and FlaOK are stored and whether
' a procEventoNFe file is written under Autorizados.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Configuration.Assemblies
Imports System.Security.Cryptography.X509Certificates
Imports System.Text


Partial Public Class modEnvia

    '############################################
    '############################################
    'INICIO --  INICIO --  INICIO  --  INICIO ###
    'Funções com ActiveX
    '############################################
    '############################################
    '############################################

#Region "Cancelar NFe"
    ''' <summary>
    ''' Returns True only on the path where the event status is 128, 135, 136 or 155 and both status
    ''' updates succeed; every other path returns False. vMsgErro carries the reason, which is
    ''' always passed through gFunMsgErro together with the environment and vVerPro. gnSeqEmp,
    ''' mnVersao and mnTipAmb are module-level values, and later helper calls in this function read
    ''' them.
    ''' </summary>
    Function gFunCancelaNFeEve(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, _
                               ByVal vSeqReg As Integer, _
                               ByVal vMotivoErro As String, _
                               ByVal vVerPro As String, ByRef vMsgErro As String, Optional ByVal vSeqEmp As Integer = 1) As Boolean
        '####################################
        'SEQEMP
        gnSeqEmp = vSeqEmp

        'Carrega informações
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)
        ' The default "2" means a machine with no stored TipAmb is treated as homologation, which
        ' triggers the confirmation prompt below.
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)

        ' Only the value "2" asks for confirmation. Any other stored value goes straight on
        ' without a prompt.
        Select Case mnTipAmb
            Case "2"
                Select Case MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo)
                    Case MsgBoxResult.No
                        gFunCancelaNFeEve = False
                        vMsgErro = "Cancelado pelo usuário"
                        ' Answering No returns before any folder, database or file work has been
                        ' done.
                        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        Exit Function
                End Select
        End Select

        Dim sPath As String
        ' The application folder is used only to locate the XSD schemas, which are given as paths
        ' relative to it.
        sPath = My.Application.Info.DirectoryPath
        'Variáveis para assinatura digital
        Dim xCertificado As X509Certificate2
        Dim nRetorno As Integer
        Dim vCod_IBGE As String

        'Nome do XML Temporario
        Dim sArquivo As String

        'Nome da pasta e validação 
        Dim sDirTemp As String
        ' The working folder is stored per company (gnSeqEmp). When it has not been set, a default
        ' folder under Program Files is used.
        sDirTemp = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        sArquivo = ""

        Dim sSchema As String
        Dim vSeqRegEvento As Long

        sSchema = ""
        vCod_IBGE = ""
        vSeqRegEvento = 0

        ' Only the base folder and Temporario are created here. The Autorizados folder used
        ' further down must already exist.
        If Not Directory.Exists(sDirTemp) Then
            My.Computer.FileSystem.CreateDirectory(sDirTemp)
        End If

        If Not Directory.Exists(sDirTemp & "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(sDirTemp & "\Temporario")
        End If

        'Config da conexão
        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        ' gSubAbreDatabase depends on the four globals assigned just above, so they must be set
        ' before this call.
        gSubAbreDatabase()

        Dim dConsulta As SqlClient.SqlDataReader = Nothing
        Dim sSQL As String = ""

        'Pegar o Certificado 
        xCertificado = New X509Certificate2
        ' BuscaNome fills this with an error message. A non-empty value stops the cancellation.
        Dim sMsgCertificado As String = ""

        Dim vChaveAcesso As String = ""
        Dim vSeqNumEve As Integer = 0
        Dim vIDLote As String = ""
        Dim xInfEventoLote As String = ""
        Dim vnProt As String = ""
        ' Only "1" and "3" are ever assigned. The value selects the service URL and has no other
        ' use here.
        Dim vTipEve As String = "1" '1-CCe / 3-SCAN
        Dim sURLRecepcaoEvento As String
        Dim sURLRecepcaoEvento_SCAN As String


        'Pegando no banco o tipo de emissão
        sSQL = "SELECT CodSerie FROM StMovNotaVda WHERE SeqReg = " & Str(vSeqReg) & " "
        ' Val turns the series text into a number. For example, "900" or "901" switches to "3",
        ' while "1", an empty value or a missing note row leaves the default "1".
        If gSubOpenDynaset(gDbSys, sSQL, dConsulta) Then
            If dConsulta.Read Then
                'Pegando CodSerie para identificar NFC-e
                If Val(gFunMostra(dConsulta, "CodSerie", "")) >= 900 Then
                    vTipEve = "3"
                End If
            End If
            dConsulta.Close()
        End If

        'Coloca o Path correto
        sURLRecepcaoEvento = gFunProcuraService(mnTipAmb, gFunPegaRegistro("UF", "SP", 1), mnVersao, "RecepcaoEvento")
        ' Both URLs are computed, but only the one matching vTipEve is used. A stored
        ' RecepcaoEvento or RecepcaoEvento_SCAN registry value overrides the computed default.
        sURLRecepcaoEvento_SCAN = gFunProcuraService(mnTipAmb, "SCAN", mnVersao, "RecepcaoEvento")
        If vTipEve = "1" Then
            gURL_RecepcaoEvento = gFunPegaRegistro("RecepcaoEvento", sURLRecepcaoEvento, 1)
        ElseIf vTipEve = "3" Then
            gURL_RecepcaoEvento = gFunPegaRegistro("RecepcaoEvento_SCAN", sURLRecepcaoEvento_SCAN, 1)
        End If

        sSQL = ""
        ' One statement keeps at most one Cancelamento row per note. With no row, it inserts one
        ' whose nSeqEvento is MAX+1 over all events of the note (1 when there are none), with
        ' tpEvento '110111' and dhEvento set to one minute before the server time. If a row exists
        ' with cStat 577 or 579, its dhEvento and justification are refreshed. Any other existing
        ' row gets only the new justification.
        sSQL = sSQL & "IF NOT EXISTS (SELECT * FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Str(vSeqReg) & " AND  descEvento = 'Cancelamento')  "
        sSQL = sSQL & "   INSERT INTO StMovNotaVdaEvento (SeqRegNFe, nSeqEvento, dhEvento, xCorrecao, descEvento, tpEvento)  "
        sSQL = sSQL & "   SELECT "
        sSQL = sSQL & "      " & Str(vSeqReg) & ", "
        sSQL = sSQL & "      COALESCE((SELECT MAX(Y.nSeqEvento) FROM StMovNotaVdaEvento Y WHERE Y.SeqRegNFe = " & Str(vSeqReg) & "),0)+1, "
        sSQL = sSQL & "      dateadd(mi,-1,GETDATE()), "
        sSQL = sSQL & "      '" & gFunTrataAspa(vMotivoErro) & "', "
        sSQL = sSQL & "      'Cancelamento', "
        sSQL = sSQL & "      '110111' "
        sSQL = sSQL & "ELSE "
        sSQL = sSQL & "   IF (SELECT cStat FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Str(vSeqReg) & " AND  descEvento = 'Cancelamento') = '577' OR "
        sSQL = sSQL & "      (SELECT cStat FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Str(vSeqReg) & " AND  descEvento = 'Cancelamento') = '579' "
        sSQL = sSQL & "      UPDATE "
        sSQL = sSQL & "         StMovNotaVdaEvento "
        sSQL = sSQL & "      SET "
        sSQL = sSQL & "         dhEvento = dateadd(mi,-1,GETDATE()), "
        sSQL = sSQL & "         xCorrecao = '" & gFunTrataAspa(vMotivoErro) & "' "
        sSQL = sSQL & "      WHERE "
        sSQL = sSQL & "         SeqRegNFe = " & Str(vSeqReg) & " AND  "
        sSQL = sSQL & "         descEvento = 'Cancelamento' "
        sSQL = sSQL & "   ELSE "
        sSQL = sSQL & "      UPDATE "
        sSQL = sSQL & "         StMovNotaVdaEvento "
        sSQL = sSQL & "      SET "
        sSQL = sSQL & "         xCorrecao = '" & gFunTrataAspa(vMotivoErro) & "' "
        sSQL = sSQL & "      WHERE "
        sSQL = sSQL & "         SeqRegNFe = " & Str(vSeqReg) & " AND  "
        sSQL = sSQL & "         descEvento = 'Cancelamento' "
        ' The outcome of this call is not checked. The lookup that follows is what determines
        ' whether a row is there to send.
        gSubExecutaSQL(gDbSys, sSQL, True)

        ' If no row is found, vSeqRegEvento stays 0, the joined query returns nothing and the
        ' function ends with "Cancelamento não existente".
        sSQL = "SELECT SeqReg FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Str(vSeqReg) & " AND  descEvento = 'Cancelamento'"
        If gSubOpenDynaset(gDbSys, sSQL, dConsulta) Then
            If dConsulta.Read Then
                vSeqRegEvento = gFunMostra(dConsulta, "SeqReg", 0)
            End If
            dConsulta.Close()
        End If

        ' The LEFT JOINs keep the event row even when the note, company or state is missing. In
        ' that case ChaveAcesso is empty and the next check rejects it.
        sSQL = ""
        sSQL = sSQL & "SELECT "
        sSQL = sSQL & "   Eve.*, "
        sSQL = sSQL & "   A.ChaveAcesso, "
        sSQL = sSQL & "   A.vnProt, "
        sSQL = sSQL & "   B.DocCGC, "
        sSQL = sSQL & "   C.CodIBGE "
        sSQL = sSQL & "FROM "
        sSQL = sSQL & "   StMovNotaVdaEvento Eve "
        sSQL = sSQL & "   LEFT JOIN StMovNotaVda A "
        sSQL = sSQL & "     ON A.SeqReg = Eve.SeqRegNFe "
        sSQL = sSQL & "   LEFT JOIN SysEmpresa B "
        sSQL = sSQL & "     ON B.SeqReg = A.SeqEmp "
        sSQL = sSQL & "   LEFT JOIN SysEstado C "
        sSQL = sSQL & "      ON C.UF = B.EndUFE "
        sSQL = sSQL & "WHERE "
        sSQL = sSQL & "   Eve.SeqReg = " & Trim(vSeqRegEvento) & " "
        If gSubOpenDynaset(gDbSys, sSQL, dConsulta) Then
            ' Each early exit closes both the reader and the gDbSys connection before returning.
            If Not dConsulta.Read Then
                dConsulta.Close()
                gDbSys.Close()
                gFunCancelaNFeEve = False
                vMsgErro = "Cancelamento não existente"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function
            Else
                If (gFunMostra(dConsulta, "ChaveAcesso", "") = "") Then
                    gFunCancelaNFeEve = False
                    vMsgErro = "Nota Fiscal sem chave de acesso"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                    dConsulta.Close()
                    gDbSys.Close()
                    Exit Function
                Else
                    vChaveAcesso = gFunMostra(dConsulta, "ChaveAcesso", "")
                    ' The sequence is fixed at 1 for the file names and the XML, whatever
                    ' nSeqEvento is stored in the table.
                    vSeqNumEve = 1
                    ' For example, a key K produces the file K01-evtCancNFe.xml in the Temporario
                    ' folder.
                    sArquivo = Trim(vChaveAcesso) & Format(vSeqNumEve, "00") & "-evtCancNFe.xml"
                    vCod_IBGE = gFunMostra(dConsulta, "CodIBGE", "")
                    vnProt = gFunMostra(dConsulta, "vnProt", "")

                    Dim writer As XmlWriter
                    ' With the declaration left out, the written file starts directly at the
                    ' evento element. Its signed content is later inserted after the header that
                    ' the lote file writes on its own.
                    Dim settings As New XmlWriterSettings()
                    settings.Encoding = System.Text.Encoding.UTF8
                    settings.Indent = True
                    settings.IndentChars = "  "
                    settings.OmitXmlDeclaration = True
                    writer = XmlWriter.Create(sDirTemp & "\Temporario\" & sArquivo, settings)
                    writer.WriteStartElement("evento", "http://www.portalfiscal.inf.br/nfe")
                    writer.WriteAttributeString("versao", "1.00")
                    writer.WriteStartElement("infEvento")
                    ' The Id is "ID", then the stored tpEvento, then the key, then the two-digit
                    ' sequence. For a key K this gives ID110111K01.
                    writer.WriteAttributeString("Id", "ID" + gFunMostra(dConsulta, "tpEvento", "") + vChaveAcesso + Format(vSeqNumEve, "00"))
                    writer.WriteStartElement("cOrgao")
                    writer.WriteString(vCod_IBGE)
                    writer.WriteEndElement()
                    writer.WriteStartElement("tpAmb")
                    writer.WriteString(mnTipAmb)
                    writer.WriteEndElement()
                    writer.WriteStartElement("CNPJ")
                    writer.WriteString(gFunMostra(dConsulta, "DocCGC", ""))
                    writer.WriteEndElement()
                    writer.WriteStartElement("chNFe")
                    writer.WriteString(vChaveAcesso)
                    writer.WriteEndElement()
                    writer.WriteStartElement("dhEvento")
                    ' When the stored dhEvento is null, Now is used. The zzz specifier appends the
                    ' local UTC offset, for example -03:00.
                    Dim vDataEmi As Date = gFunMostra(dConsulta, "dhEvento", Now)
                    writer.WriteString(Format(vDataEmi, "yyyy-MM-ddTHH:mm:sszzz"))
                    writer.WriteEndElement()
                    writer.WriteStartElement("tpEvento")
                    ' The text fields taken from the database pass through gFunRetHTML before they
                    ' are written. The access key and cOrgao do not.
                    writer.WriteString(gFunRetHTML(gFunMostra(dConsulta, "tpEvento", "")))
                    writer.WriteEndElement()
                    writer.WriteStartElement("nSeqEvento")
                    writer.WriteString(Trim(vSeqNumEve))
                    writer.WriteEndElement()
                    writer.WriteStartElement("verEvento")
                    writer.WriteString(Trim("1.00"))
                    writer.WriteEndElement()
                    writer.WriteStartElement("detEvento")
                    writer.WriteAttributeString("versao", "1.00")
                    writer.WriteStartElement("descEvento")
                    writer.WriteString(gFunRetHTML(gFunMostra(dConsulta, "descEvento", "")))
                    writer.WriteEndElement()
                    writer.WriteStartElement("nProt")
                    writer.WriteString(gFunRetHTML(vnProt))
                    writer.WriteEndElement()
                    writer.WriteStartElement("xJust")
                    writer.WriteString(gFunRetHTML(gFunMostra(dConsulta, "xCorrecao", "")))
                    writer.WriteEndElement()
                    ' The three closes end detEvento, infEvento and evento, in that order.
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.Flush()
                    writer.Close()

                    ' The reader is closed only after every column needed for the XML has been
                    ' read.
                    dConsulta.Close()

                    '--------------------------------------------------------
                    'Carrega o XML que foi Gerado
                    Dim arquivoAss As StreamReader = System.IO.File.OpenText(sDirTemp & "\Temporario\" & sArquivo)
                    'let's read in a stream reader
                    ' a) Faz a leitura total sem precisar de loop
                    Dim vXMLenv As String = arquivoAss.ReadToEnd()
                    ' The whole unsigned file is read into a string because Assinar works on the
                    ' XML text, not on the file.
                    arquivoAss.Close()

                    '#########################################
                    'CARREGA XML ASSINADO
                    '#########################################

                    Dim xmlassinado As New AssinaXML.AssinaturaDigital
                    ' The certificate is found by the name stored for the current company under
                    ' "cert".
                    Dim Certificado As New AssinaXML.Certificado
                    Dim vNome As String = ""

                    vNome = gFunPegaRegistro("cert", "", gnSeqEmp)
                    ' xCertificado is replaced here. The empty instance created earlier is used
                    ' only if BuscaNome hands it back.
                    xCertificado = Certificado.BuscaNome(vNome, sMsgCertificado)

                    ' When the certificate lookup reports a problem, the stored name is cleared,
                    ' so the next attempt starts with an empty "cert" value.
                    If sMsgCertificado <> "" Then
                        gFunGravaRegistro("cert", "", gnSeqEmp)
                        gDbSys.Close()
                        gFunCancelaNFeEve = False
                        vMsgErro = "Erro na assinatura eletronica: " & sMsgCertificado
                        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        Exit Function
                    End If

                    ' Only a return of 0 writes the signed event and the lote file. Otherwise
                    ' the signing error is returned.
                    nRetorno = xmlassinado.Assinar(vXMLenv, "infEvento", xCertificado)
                    ' The signature is applied to the infEvento element. A return value of 0 is
                    ' the only one treated as success.
                    If nRetorno = 0 Then
                        'GERAR LOTE COM INFEVENTO ASSINADO 
                        vIDLote = Trim(Format(Now, "yyyyMMddHHmmss"))

                        'MONTAR O NOME DO LOTE (XML) 
                        xInfEventoLote = Trim(vChaveAcesso) & Format(vSeqNumEve, "00") & "-evtCancNFe-lote.xml"

                        'Cria o arquivo XML
                        Dim arquivo As StreamWriter
                        ' The unsigned temporary file is overwritten with the signed XML, so the
                        ' same name now holds the signed event.
                        arquivo = System.IO.File.CreateText(sDirTemp & "\Temporario\" & sArquivo)
                        arquivo.Write(xmlassinado.XMLStringAssinado)
                        arquivo.Close()

                        Dim arquivoLote As StreamWriter
                        ' The lote file is the envEvento wrapper: an XML declaration, idLote, the
                        ' signed event and the closing tag. idLote is the 14-digit local time in
                        ' yyyyMMddHHmmss form.
                        arquivoLote = System.IO.File.CreateText(sDirTemp & "\Temporario\" & xInfEventoLote)
                        arquivoLote.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                        arquivoLote.Write("<envEvento xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.00"">")
                        arquivoLote.Write("<idLote>" & vIDLote & "</idLote>")
                        arquivoLote.Write(xmlassinado.XMLStringAssinado)
                        arquivoLote.Write("</envEvento>")
                        arquivoLote.Close()

                    Else
                        ' A signing failure leaves the signed file and the lote file unwritten,
                        ' and the status row is not touched.
                        gDbSys.Close()
                        gFunCancelaNFeEve = False
                        vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
                        Exit Function
                    End If
                    '#########################################
                    'FIM DA ASSINATURA
                    '#########################################

                    sSchema = "schemas\Evento_Canc_PL\envEventoCancNFe_v1.00.xsd"

                    '#########################
                    '# VALIDA LOTE DE ENVIO
                    '#########################
                    If Not mFunValidaXML(sDirTemp & "\Temporario\" & xInfEventoLote, sPath & "\" & sSchema) Then
                        ' A schema failure stops the process before anything is sent. The text in
                        ' msErroStrCen is added to the returned message.
                        gDbSys.Close()
                        gFunCancelaNFeEve = False
                        vMsgErro = "Erro na validação do XML (" & sSchema & "): " & msErroStrCen
                        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        Exit Function
                    End If

                    '####################################################### 
                    'Neste ponto temos:
                    'sDirTemp     - Diretório de trabalho onde se encontra o arquivo com o XML que se deseja comunicar com o Web Service
                    '######################################################

                    '########################## 
                    'Carrega o XML de entrada
                    '###########################
                    Dim doc As New System.Xml.XmlDocument
                    ' The request document is loaded from the lote file that was just validated,
                    ' so the content sent matches what passed the schema.
                    doc.Load(sDirTemp & "\Temporario\" & xInfEventoLote)

                    '//////////////////////////////////////////////////////////////
                    '/////// INICIA PROCESSO DE ENVIO DA NOTA FISCAL AO FISCO
                    '//////////////////////////////////////////////////////////////
                    Dim wsProxy As New RecepcaoEvento
                    ' The certificate used for signing is also attached as the client certificate
                    ' of the web service call.
                    wsProxy.ClientCertificates.Add(xCertificado)

                    '# prepara o cabeçalho
                    Dim cabec As New nfeCabecMsg
                    ' cUF is taken from the same CodIBGE value that was written to cOrgao.
                    cabec.cUF = vCod_IBGE
                    cabec.versaoDados = "1.00"
                    wsProxy.nfeCabecMsgValue = cabec

                    '#Envia o pedido para o webservice

                    Try
                        ' oRetorno is declared without a type, so GetElementsByTagName and
                        ' InnerXml are bound at run time. Any failure there raises an exception
                        ' that the Catch below handles.
                        Dim oRetorno
                        Dim xProtRec As String
                        Dim xMotivo As String
                        Dim xRetorno As String
                        Dim xnProt As String
                        oRetorno = New Object

                        oRetorno = wsProxy.nfeRecepcaoEvento(doc.DocumentElement)

                        ' The first cStat and xMotivo belong to the lote as a whole. They are
                        ' replaced by the event's own values only when the lote status is 128.
                        xProtRec = oRetorno.GetElementsByTagName("cStat").Item(0).InnerText
                        xMotivo = oRetorno.GetElementsByTagName("xMotivo").Item(0).InnerText
                        ' For example, a lote status of 128 with an event status of 135 stores
                        ' 135. A lote status that is not 128 goes to the final Else, and nothing
                        ' is stored.
                        If xProtRec = "128" Then
                            xRetorno = oRetorno.InnerXml
                            xProtRec = oRetorno.GetElementsByTagName("cStat").Item(1).InnerText
                            xMotivo = oRetorno.GetElementsByTagName("xMotivo").Item(1).InnerText

                            sSQL = ""
                            sSQL = sSQL & "UPDATE "
                            sSQL = sSQL & "   StMovNotaVdaEvento "
                            sSQL = sSQL & "SET "
                            sSQL = sSQL & "   cStat   = '" & gFunTrataAspa(xProtRec) & "', "
                            sSQL = sSQL & "   xMotivo = '" & gFunTrataAspa(xMotivo) & "' "
                            sSQL = sSQL & "WHERE "
                            sSQL = sSQL & "   SeqReg = " & Trim(vSeqRegEvento) & " "
                            ' The event status and reason are saved before they are examined, so
                            ' rejections such as 573 or other codes are also recorded on the row.
                            If Not gSubExecutaSQL(gDbSys, sSQL, True) Then
                                gDbSys.Close()
                                gFunCancelaNFeEve = False
                                vMsgErro = "Erro ao gravar o Status"
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                Exit Function
                            End If

                            '128 Lote de Evento Processado
                            '135 Evento registrado e vinculado a NF-e
                            '136 Evento registrado, mas não vinculado a NF-e
                            '155 Cancelamento homologado fora de prazo
                            If xProtRec = "128" Or
                               xProtRec = "135" Or
                               xProtRec = "136" Or
                               xProtRec = "155" Then
                                ' The first nProt and dhRegEvento in the response are taken.
                                xnProt = oRetorno.GetElementsByTagName("nProt").Item(0).InnerText
                                ' DateValue and TimeValue parse the returned dhRegEvento text
                                ' using the current culture. The result is rebuilt as yyyyMMdd
                                ' HH:mm:ss for the SQL literal.
                                Dim dhRegEvento As String = Format(DateValue(oRetorno.GetElementsByTagName("dhRegEvento").Item(0).InnerText), "yyyyMMdd") & " " & Format(TimeValue(oRetorno.GetElementsByTagName("dhRegEvento").Item(0).InnerText), "HH:mm:ss")

                                sSQL = ""
                                sSQL = sSQL & "UPDATE "
                                sSQL = sSQL & "   StMovNotaVdaEvento "
                                sSQL = sSQL & "SET "
                                sSQL = sSQL & "   nProt       = '" & gFunTrataAspa(xnProt) & "', "
                                sSQL = sSQL & "   dhRegEvento = '" & dhRegEvento & "', "
                                ' FlaOK is set to 1 only here and in the 573 branch.
                                sSQL = sSQL & "   FlaOK       = 1 "
                                sSQL = sSQL & "WHERE "
                                sSQL = sSQL & "   SeqReg = " & Trim(vSeqRegEvento) & " "
                                If Not gSubExecutaSQL(gDbSys, sSQL, True) Then
                                    gDbSys.Close()
                                    gFunCancelaNFeEve = False
                                    vMsgErro = "Erro ao gravar o Status"
                                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                    Exit Function
                                End If

                                ' The result is set to True before the distribution file is
                                ' written. An exception thrown afterward is caught and turns the
                                ' result back to False.
                                gFunCancelaNFeEve = True
                                vMsgErro = xProtRec & "-" & xMotivo
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                                xRetorno = oRetorno.InnerXml

                                Dim sArquivo_procEventoNFe

                                '-------------------------------------------------------------------------------------------
                                '#Gera o arquivo XML de distribuição da NFe
                                '-------------------------------------------------------------------------------------------
                                Dim arquivoErr As StreamWriter

                                ' The distribution file name has the same key and sequence prefix
                                ' as the event, for example K01-procEventoCancNFe.xml.
                                sArquivo_procEventoNFe = Trim(vChaveAcesso) + Format(vSeqNumEve, "00") + "-procEventoCancNFe.xml"

                                '------------------------------------------------------
                                'Pegando o retorno para gravar o arquivo
                                'pega somente o que interessa
                                xRetorno = gFunPegaXML(xRetorno, "retEvento")
                                '-------------------------------------------------------------------
                                'Carrega o XML Enviado
                                arquivoAss = System.IO.File.OpenText(sDirTemp & "\Temporario\" & xInfEventoLote)
                                ' The signed event is taken from the lote file. gFunPegaXML is
                                ' then given the tag names "evento" and "retEvento" to pick the
                                ' parts that are combined below.
                                Dim vXMLAss As String = arquivoAss.ReadToEnd()
                                arquivoAss.Close()

                                '-------------------------------------------------------------
                                '# Carrega em uma string o XML enviado para autorizar (assinado)
                                vXMLAss = gFunPegaXML(vXMLAss, "evento")

                                'Abre o arquivo
                                arquivoErr = System.IO.File.CreateText(sDirTemp + "\Autorizados\" + sArquivo_procEventoNFe)

                                '---------------------------------
                                'Junta os 2 arquivos em um
                                arquivoErr.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                                ' The distribution file wraps the sent evento and the received
                                ' retEvento in one procEventoNFe root, written after its own
                                ' declaration.
                                arquivoErr.Write("<procEventoNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.00"">")
                                arquivoErr.Write(vXMLAss)
                                arquivoErr.Write(xRetorno)
                                arquivoErr.Write("</procEventoNFe>")
                                arquivoErr.Close()

                                ' gFunConsultaNFE is called with the same connection data and
                                ' note, and vMsgErro is passed to it after the success message has
                                ' been set.
                                gFunConsultaNFE(vServer,
                                                vDataBase,
                                                vLogin,
                                                vSenha,
                                                vSeqReg,
                                                vVerPro,
                                                "1",
                                                vMsgErro,
                                                1)

                                ' The distribution file is checked against its own schema,
                                ' different from the one used for the lote.
                                sSchema = "schemas\Evento_Canc_PL\procEventoCancNFe_v1.00.xsd"

                                '#########################
                                '# VALIDA ARQUIVO DE DISTRIBUIÇÃO
                                '#########################
                                If Not mFunValidaXML(sDirTemp + "\Autorizados\" + sArquivo_procEventoNFe, sPath & "\" & sSchema) Then
                                    ' A failure here only shows a message box. The cancellation
                                    ' has already been recorded and the result stays True.
                                    MsgBox("Erro na validação do XML (" & sSchema & "): " & msErroStrCen)
                                End If

                                'Fim da gravação do XML
                            ElseIf xProtRec = "573" Then
                                ' For event status 573, the row is still marked FlaOK = 1, but the
                                ' function returns False with the service's status and reason.
                                sSQL = ""
                                sSQL = sSQL & "UPDATE "
                                sSQL = sSQL & "   StMovNotaVdaEvento "
                                sSQL = sSQL & "SET "
                                sSQL = sSQL & "   FlaOK   = 1 "
                                sSQL = sSQL & "WHERE "
                                sSQL = sSQL & "   SeqReg = " & Trim(vSeqRegEvento) & " "
                                If Not gSubExecutaSQL(gDbSys, sSQL, True) Then
                                    gDbSys.Close()
                                    gFunCancelaNFeEve = False
                                    vMsgErro = "Erro ao gravar o Status"
                                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                    Exit Function
                                End If
                                gDbSys.Close()
                                gFunCancelaNFeEve = False
                                vMsgErro = xProtRec & "-" & xMotivo
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                Exit Function
                            Else
                                ' Any other event status leaves FlaOK unchanged, but the cStat and
                                ' xMotivo stored above remain on the row.
                                gDbSys.Close()
                                gFunCancelaNFeEve = False
                                vMsgErro = xProtRec & "-" & xMotivo
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                Exit Function
                            End If
                        Else
                            ' When the lote status is not 128, nothing is written to the database.
                            ' Control then falls through to the Exit Function after the Try.
                            gDbSys.Close()
                            gFunCancelaNFeEve = False
                            vMsgErro = xProtRec & "-" & xMotivo
                            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        End If

                    Catch ex As Exception
                        ' The Catch covers the web service call, response parsing, the status
                        ' updates and the writing of the distribution file. Any exception closes
                        ' the connection and returns False with the exception text.
                        gDbSys.Close()
                        gFunCancelaNFeEve = False
                        vMsgErro = "Envio Retorno : " & ex.Message
                        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        Exit Function
                    End Try

                    ' Apart from the early exits above, all paths through the response handling
                    ' end here.
                    Exit Function
                End If
            End If
        End If

    End Function
#End Region


End Class
