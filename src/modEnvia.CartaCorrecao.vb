' Builds, signs and sends an NF-e correction-letter event (CCe) for one row of StMovNotaVdaEvento,
' then records the web service's answer in the database. gFunTransmiteCCe reads the event row,
' joined with its invoice, company and state, and writes an unsigned event XML into the Temporario
' folder. It signs that XML with the company's certificate, wraps it in an envEvento batch file
' and validates the batch against an XSD before calling the RecepcaoEvento service. Shared fields
' (gnSeqEmp, mnTipAmb, gDbSys, gURL_RecepcaoEvento) must be set in this order, because later
' registry reads and the database calls depend on them. The connection is closed on the paths that
' end after it is opened.
Imports System.Xml

Partial Public Class modEnvia

    '******************************************************************************
    'Metodo de Transmissao da tag Carta de Correcao
    '******************************************************************************
    Public Function gFunTransmiteCCe(ByVal vServer As String, ByVal vDataBase As String, _
                                     ByVal vLogin As String, ByVal vSenha As String, _
                                     ByVal vSeqReg As Integer, ByVal vVerPro As String, _
                                     ByRef vMsgErro As String, Optional ByVal vSeqEmp As Int32 = 1) As Boolean
        '******************************************************************************
        'Parametros:
        '
        'vServer    - Nome do servidor de SQL
        'vDatabase  - Nome da base a ser utilizada
        'vLogin     - Usuario de conexao ao sql
        'vSenha     - Senha de conexao do usuario ao SQL
        'Return     - Erro e gravado na vMsgErro e retornado falso quando houver erro.
        '******************************************************************************

        Dim vSql As String
        Dim rs As SqlClient.SqlDataReader

        ' Sets the shared company number before any registry read that passes gnSeqEmp, such as
        ' Path and cert below.
        gnSeqEmp = vSeqEmp

        Dim nRetIni As Integer
        Dim vsURL As String
        Dim vsPath As String
        Dim vsPathApp As String

        'Carrega as confugurações - O método carrega as configurações do SL para as configurações internas da DLL
        '******************************************************************************
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)
        ' The environment code defaults to "2" when nothing is stored. It is copied into tpAmb in
        ' the XML and passed to every gFunMsgErro call.
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)

        If mnTipAmb = "2" Then
            ' In environment "2" the user must answer Yes to go on. Any other answer returns False
            ' with a cancel message before any file or database work.
            If MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                gFunTransmiteCCe = False
                vMsgErro = "Cancelado pelo usuário"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function
            End If
        End If

        ' Looks up the default event-reception URL from the environment, the stored UF (default
        ' "SP") and the version. The next line lets a stored RecepcaoEvento registry value
        ' override it.
        vsURL = gFunProcuraService(mnTipAmb, gFunPegaRegistro("UF", "SP", 1), mnVersao, "RecepcaoEvento")

        gURL_RecepcaoEvento = gFunPegaRegistro("RecepcaoEvento", vsURL, 1)
        '******************************************************************************

        'Pega o path do aplicativo e diretorios
        '******************************************************************************
        vsPathApp = My.Application.Info.DirectoryPath
        ' Defaults to an ValvoRio folder under Program Files when no path is stored for this
        ' company.
        vsPath = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        '******************************************************************************

        'Variaveis Locais
        '******************************************************************************
        Dim sArqNFe As String = ""
        Dim vsArqSche As String = ""
        Dim sUF As String = ""
        '******************************************************************************

        If Not System.IO.Directory.Exists(vsPath) Then
            ' Makes sure the base folder and its Temporario subfolder exist, since every
            ' intermediate file below is written there.
            My.Computer.FileSystem.CreateDirectory(vsPath)
        End If
        If Not System.IO.Directory.Exists(vsPath & "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(vsPath & "\Temporario")
        End If

        'Abre conexao
        '**************************************************************************************************************************
        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        ' gSubAbreDatabase opens gDbSys from the four connection globals assigned just above, so
        ' those assignments must come first.
        gSubAbreDatabase()
        '*******************************************************************************

        rs = Nothing
        vSql = ""

        'Cria o certificado para fazer a assinatura digital
        '****************************************************
        Dim vCertificado As New System.Security.Cryptography.X509Certificates.X509Certificate2

        Dim sMsgErro As String = ""
        Dim sChvAcesso As String = ""
        Dim nSeqEvento As Int32 = 0
        Dim nLote As String = ""
        Dim sArqLote As String = ""

        vSql = ""
        vSql = vSql & "SELECT "
        vSql = vSql & "   Eve.*, "
        vSql = vSql & "   A.ChaveAcesso, "
        vSql = vSql & "   B.DocCGC, "
        vSql = vSql & "   C.CodIBGE "
        vSql = vSql & "FROM "
        vSql = vSql & "   StMovNotaVdaEvento Eve "
        vSql = vSql & "   LEFT JOIN StMovNotaVda A "
        vSql = vSql & "     ON A.SeqReg = Eve.SeqRegNFe "
        vSql = vSql & "   LEFT JOIN SysEmpresa B "
        vSql = vSql & "     ON B.SeqReg = A.SeqEmp "
        vSql = vSql & "   LEFT JOIN SysEstado C "
        vSql = vSql & "      ON C.UF = B.EndUFE "
        vSql = vSql & "WHERE "
        ' Selects one event by its sequence number. LEFT JOINs give the invoice access key, the
        ' issuing company's CNPJ (DocCGC) and the IBGE code of the company's state.
        vSql = vSql & "   Eve.SeqReg = " & Trim(vSeqReg) & " "

        ' If the query cannot be opened, the function closes the connection and ends with the
        ' default False, leaving vMsgErro unchanged.
        If gSubOpenDynaset(gDbSys, vSql, rs) Then
            If Not rs.Read Then
                rs.Close()
                gDbSys.Close()
                gFunTransmiteCCe = False
                vMsgErro = "CCe não existente"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function
            Else
                ' An event whose invoice has no access key cannot be built, because the key goes
                ' into the Id, chNFe and every file name.
                If gFunMostra(rs, "ChaveAcesso", "") = "" Then
                    gFunTransmiteCCe = False
                    vMsgErro = "Nota Fiscal sem chave de acesso"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                    rs.Close()
                    gDbSys.Close()
                    Exit Function
                End If

                sChvAcesso = gFunMostra(rs, "ChaveAcesso", "")
                nSeqEvento = gFunMostra(rs, "nSeqEvento", 0)

                ' The file name is the trimmed key plus the sequence padded to two digits;
                ' sequence 1 gives "<key>01-env-cce.xml".
                sArqNFe = Trim(sChvAcesso) & Format(nSeqEvento, "00") & "-env-cce.xml"

                ' The state's IBGE code later fills both cOrgao and the SOAP header's cUF.
                sUF = gFunMostra(rs, "CodIBGE", "")
            End If
        Else
            gDbSys.Close()
            Exit Function
        End If

        Dim dDhEvento As Date
        Dim xmlW As XmlWriter
        Dim xmlSettings As New XmlWriterSettings

        xmlSettings.Encoding = System.Text.Encoding.UTF8
        xmlSettings.Indent = True
        xmlSettings.IndentChars = "  "
        xmlSettings.OmitXmlDeclaration = True

        ' UTF-8 with two-space indentation and no XML declaration. The file is read back below as
        ' the text that gets signed.
        xmlW = XmlWriter.Create(vsPath & "\Temporario\" & sArqNFe, xmlSettings)

        xmlW.WriteStartElement("evento", "http://www.portalfiscal.inf.br/nfe")
        xmlW.WriteAttributeString("versao", "1.00")

        xmlW.WriteStartElement("infEvento")
        ' The Id joins "ID", the event type, the access key and the two-digit sequence. Signing
        ' targets the infEvento element that carries this Id.
        xmlW.WriteAttributeString("Id", "ID" + gFunMostra(rs, "tpEvento", "") + sChvAcesso + Format(nSeqEvento, "00"))

        xmlW.WriteStartElement("cOrgao")
        xmlW.WriteString(sUF)
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("tpAmb")
        xmlW.WriteString(mnTipAmb)
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("CNPJ")
        xmlW.WriteString(gFunMostra(rs, "DocCGC", ""))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("chNFe")
        xmlW.WriteString(sChvAcesso)
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("dhEvento")
        ' Falls back to the current time when the row has no dhEvento. The zzz specifier appends
        ' the UTC offset, such as "-03:00".
        dDhEvento = gFunMostra(rs, "dhEvento", Now)
        xmlW.WriteString(Format(dDhEvento, "yyyy-MM-ddTHH:mm:sszzz"))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("tpEvento")
        ' Text fields from the row pass through gFunRetHTML before being written.
        xmlW.WriteString(gFunRetHTML(gFunMostra(rs, "tpEvento", "")))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("nSeqEvento")
        xmlW.WriteString(Trim(nSeqEvento))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("verEvento")
        xmlW.WriteString(Trim("1.00"))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("detEvento")
        xmlW.WriteAttributeString("versao", "1.00")

        xmlW.WriteStartElement("descEvento")
        xmlW.WriteString(gFunRetHTML(gFunMostra(rs, "descEvento", "")))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("xCorrecao")
        xmlW.WriteString(gFunRetHTML(gFunMostra(rs, "xCorrecao", "")))
        xmlW.WriteEndElement()

        xmlW.WriteStartElement("xCondUso")
        xmlW.WriteString(gFunRetHTML(gFunMostra(rs, "xCondUso", "")))
        xmlW.WriteEndElement()

        ' The three closes end detEvento, infEvento and evento, in that order.
        xmlW.WriteEndElement()
        xmlW.WriteEndElement()
        xmlW.WriteEndElement()

        xmlW.Flush()
        xmlW.Close()

        ' The reader stays open until here, because the XML writer pulls tpEvento, DocCGC and the
        ' text fields from it.
        rs.Close()

        Dim sr As System.IO.StreamReader = System.IO.File.OpenText(vsPath & "\Temporario\" & sArqNFe)

        Dim sStrCCe As String

        ' The whole unsigned file becomes the string handed to the signer.
        sStrCCe = sr.ReadToEnd

        sr.Close()

        Dim AssDig As New AssinaXML.AssinaturaDigital
        Dim cert As New AssinaXML.Certificado
        Dim vSN As String = ""

        ' The certificate is chosen by a per-company registry value, which cert.BuscaNome
        ' resolves.
        vSN = gFunPegaRegistro("cert", "", gnSeqEmp)

        'Bloco de código onde é atribuído o certificado digital "vCertificado" apartir do Numero serial configurado "vSN"
        '*******************************************************************************
        vCertificado = cert.BuscaNome(vSN, sMsgErro)
        ' A certificate lookup error clears the stored cert value for this company before
        ' returning False with the signer's message.
        If sMsgErro <> "" Then
            gFunGravaRegistro("cert", "", gnSeqEmp)
            gDbSys.Close()
            gFunTransmiteCCe = False
            vMsgErro = "Erro na assinatura eletronica: " & sMsgErro
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        'Assinando o arquivo XML
        '*******************************************************************************
        nRetIni = AssDig.Assinar(sStrCCe, "infEvento", vCertificado)
        ' Only a zero return from Assinar writes the signed event and the batch file. Any other
        ' value stops here with the signing error.
        If nRetIni = 0 Then
            ' The batch id is the current time as a 14-digit yyyyMMddHHmmss string.
            nLote = Trim(Format(Now, "yyyyMMddHHmmss"))

            sArqLote = Trim(sChvAcesso) & Format(nSeqEvento, "00") & "-env-cce-lote.xml"

            'Grava o XML Assinado no diretório Temporarios
            '******************************************************************************
            Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(vsPath & "\Temporario\" & sArqNFe)
            ' Overwrites the unsigned event file with the signed XML, so both files now hold the
            ' signed version.
            sw.Write(AssDig.XMLStringAssinado)

            sw.Close()   'Fecha o arquivo

            'Grava o arquivo para o Lote
            '******************************************************************************
            sw = System.IO.File.CreateText(vsPath & "\Temporario\" & sArqLote)
            ' The batch file wraps the signed event in envEvento with the idLote and is written as
            ' raw text. The signed string is inserted unchanged.
            sw.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
            sw.Write("<envEvento xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.00"">")
            sw.Write("<idLote>" & nLote & "</idLote>")
            sw.Write(AssDig.XMLStringAssinado)
            sw.Write("</envEvento>")
            sw.Close()   'Fecha o arquivo
        Else
            gDbSys.Close()
            gFunTransmiteCCe = False
            vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
            Exit Function
        End If

        'Valida o XML com esquema XSD
        '*******************************************************************************
        vsArqSche = "schemas\CCe_v1.00a\envCCe_v1.00.xsd"
        ' The batch is checked against the XSD in the application folder. On failure the error
        ' text comes from msErroStrCen, filled by mFunValidaXML.
        If Not mFunValidaXML(vsPath & "\Temporario\" & sArqLote, vsPathApp & "\" & vsArqSche) Then
            gDbSys.Close()
            gFunTransmiteCCe = False
            vMsgErro = "Erro na validação do XML (" & vsArqSche & "): " & msErroStrCen
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

            Exit Function
        End If

        'Cria documento XML para trabalhar internamente no fonte
        '******************************************************************************
        Dim xmlDC As New Xml.XmlDocument
        ' The validated batch file, not the in-memory string, is what gets sent as the request
        ' body.
        xmlDC.Load(vsPath & "\Temporario\" & sArqLote)

        Dim Rec As New RecepcaoEvento()

        ' Attaches the signing certificate to the service client for the HTTPS client-certificate
        ' handshake.
        Rec.ClientCertificates.Add(vCertificado)

        Dim cabec As New nfeCabecMsg()

        ' The SOAP header needs the state's IBGE code and the data version matching the batch's
        ' versao attribute.
        cabec.cUF = sUF
        cabec.versaoDados = "1.00"

        Rec.nfeCabecMsgValue = cabec

        Dim retcodigo As String
        Dim retmensagem As String
        Dim retprotocolo As String
        Dim sLogXML_Ret As String
        Dim sArqRetWS As Object
        Dim sr_XMLRet As System.IO.StreamWriter

        Dim sDhRegEvento As String

        Try
            Dim retEve As New Object

            ' The result is held late-bound as Object, so the GetElementsByTagName calls below
            ' resolve at run time. A missing node throws into the Catch.
            retEve = Rec.nfeRecepcaoEvento(xmlDC.DocumentElement)

            ' Item(0) is the batch-level status and reason.
            retcodigo = retEve.GetElementsByTagName("cStat").Item(0).InnerText
            retmensagem = retEve.GetElementsByTagName("xMotivo").Item(0).InnerText

            ' Only batch status "128" leads on to reading the individual event's result. Any other
            ' value goes to the final Else with the batch message.
            If retcodigo = "128" Then 'Lote de Evento Processado
                sLogXML_Ret = retEve.InnerXml
                ' Item(1) is the second cStat/xMotivo pair, the status of the single event inside
                ' the batch.
                retcodigo = retEve.GetElementsByTagName("cStat").Item(1).InnerText
                retmensagem = retEve.GetElementsByTagName("xMotivo").Item(1).InnerText

                vSql = ""
                vSql = vSql & "UPDATE "
                vSql = vSql & "   StMovNotaVdaEvento "
                vSql = vSql & "SET "
                ' Whatever the event status, it is saved first, with both values passed through
                ' gFunTrataAspa before going inside the quoted SQL literals.
                vSql = vSql & "   cStat   = '" & gFunTrataAspa(retcodigo) & "', "
                vSql = vSql & "   xMotivo = '" & gFunTrataAspa(retmensagem) & "' "
                vSql = vSql & "WHERE "
                vSql = vSql & "   SeqReg = " & Trim(vSeqReg) & " "

                If Not gSubExecutaSQL(gDbSys, vSql, True) Then
                    gDbSys.Close()
                    gFunTransmiteCCe = False
                    vMsgErro = "Erro ao gravar o Status"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    Exit Function

                Else

                    ' These three event codes take the accepted path: the protocol and
                    ' registration time are stored and FlaOK is set to 1.
                    If retcodigo = "128" Or _
                       retcodigo = "135" Or _
                       retcodigo = "136" Then

                        retprotocolo = retEve.GetElementsByTagName("nProt").Item(0).InnerText

                        ' dhRegEvento is split by DateValue and TimeValue and rebuilt as "yyyyMMdd
                        ' HH:mm:ss", so a 14:05:09 registration time becomes "<yyyyMMdd>
                        ' 14:05:09".
                        sDhRegEvento = Format(DateValue(retEve.GetElementsByTagName("dhRegEvento").Item(0).InnerText), "yyyyMMdd") & " " & Format(TimeValue(retEve.GetElementsByTagName("dhRegEvento").Item(0).InnerText), "HH:mm:ss")

                        vSql = ""
                        vSql = vSql & "UPDATE "
                        vSql = vSql & "   StMovNotaVdaEvento "
                        vSql = vSql & "SET "
                        vSql = vSql & "   nProt       = '" & gFunTrataAspa(retprotocolo) & "', "
                        vSql = vSql & "   dhRegEvento = '" & sDhRegEvento & "', "
                        vSql = vSql & "   FlaOK       = 1 "
                        vSql = vSql & "WHERE "
                        vSql = vSql & "   SeqReg = " & Trim(vSeqReg) & " "

                        If Not gSubExecutaSQL(gDbSys, vSql, True) Then
                            gDbSys.Close()
                            gFunTransmiteCCe = False
                            vMsgErro = "Erro ao gravar o Status"
                            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                            Exit Function
                        Else

                            'Gravou retorno, então vamos atualizar o XML de banco
                            gFunTransmiteCCe = True
                            ' The result is set to True before the output file is written. An
                            ' exception while writing still reaches the Catch and turns it back to
                            ' False.
                            vMsgErro = retcodigo & "-" & retmensagem
                            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                            'Gravar o arquivo XML do Retorno, e Lote Assinado em Disco
                            sLogXML_Ret = retEve.InnerXml
                            ' The authorized file name follows the same pattern as the others,
                            ' e.g. "<key>01-procCCeNFe.xml".
                            sArqRetWS = Trim(sChvAcesso) & Format(nSeqEvento, "00") & "-procCCeNFe.xml"

                            ' Keeps only the retEvento part of the service response.
                            sLogXML_Ret = gFunPegaXML(sLogXML_Ret, "retEvento")

                            'Le o arquivo
                            '**************************************************************************************************************************
                            sr = System.IO.File.OpenText(vsPath & "\Temporario\" & sArqLote)
                            '**************************************************************************************************************************

                            Dim sCCe As String
                            sCCe = sr.ReadToEnd

                            sr.Close()

                            ' Takes the signed evento element back out of the batch file, dropping
                            ' the envEvento wrapper and idLote.
                            sCCe = gFunPegaXML(sCCe, "evento")

                            ' procEventoNFe joins the signed event and the service's retEvento. It
                            ' is written to the Autorizados folder, which is not created by this
                            ' method.
                            sr_XMLRet = System.IO.File.CreateText(vsPath + "\Autorizados\" + sArqRetWS)
                            sr_XMLRet.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                            sr_XMLRet.Write("<procEventoNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""" & "1.00" & """>")
                            sr_XMLRet.Write(sCCe)
                            sr_XMLRet.Write(sLogXML_Ret)
                            sr_XMLRet.Write("</procEventoNFe>")
                            sr_XMLRet.Close()

                            'Valida o XML com esquema XSD
                            '*******************************************************************************
                            vsArqSche = "schemas\CCe_v1.00a\procCCeNFe_v1.00.xsd"
                            ' A schema failure here only shows a message box. The function still
                            ' returns True, because the database has already been updated.
                            If Not mFunValidaXML(vsPath + "\Autorizados\" + sArqRetWS, vsPathApp & "\" & vsArqSche) Then
                                MsgBox("Erro na validação do XML (" & vsArqSche & "): " & msErroStrCen)
                            End If
                            gDbSys.Close()


                        End If
                    Else

                        ' Code "573" still sets FlaOK to 1 but returns False with the service's
                        ' code and reason as the message.
                        If retcodigo = "573" Then

                            vSql = ""
                            vSql = vSql & "UPDATE "
                            vSql = vSql & "   StMovNotaVdaEvento "
                            vSql = vSql & "SET "
                            vSql = vSql & "   FlaOK   = 1 "
                            vSql = vSql & "WHERE "
                            vSql = vSql & "   SeqReg = " & Trim(vSeqReg) & " "

                            If Not gSubExecutaSQL(gDbSys, vSql, True) Then
                                gDbSys.Close()
                                gFunTransmiteCCe = False
                                vMsgErro = "Erro ao gravar o Status"
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                Exit Function

                            Else

                                gDbSys.Close()
                                gFunTransmiteCCe = False
                                vMsgErro = retcodigo & "-" & retmensagem
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                            End If

                        Else

                            ' Any other event status leaves FlaOK untouched and returns False with
                            ' "code-reason" as the message.
                            gDbSys.Close()
                            gFunTransmiteCCe = False
                            vMsgErro = retcodigo & "-" & retmensagem
                            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        End If


                    End If
                End If
            Else

                ' The batch was not processed, so only the batch-level status and reason reach the
                ' caller.
                gDbSys.Close()
                gFunTransmiteCCe = False
                vMsgErro = retcodigo & "-" & retmensagem
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            End If
        Catch ex As Exception
            ' Any failure inside the call or the response handling, such as a network error, a
            ' missing node or a file error, returns False with the exception text prefixed by
            ' "Envio Retorno : ".
            gDbSys.Close()
            gFunTransmiteCCe = False
            vMsgErro = "Envio Retorno : " & ex.Message
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        End Try

    End Function


End Class
