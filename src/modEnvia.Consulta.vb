' Queries the current status of one stored electronic invoice with the tax web service, then
' brings the database row and the authorized XML file into line with the reply. gFunConsultaNFE
' reads the access key and the company's state code for the row, writes a consSitNFe request to
' the Temporario folder, validates it against a local schema and sends it through the NfeConsulta2
' client, signed with a certificate looked up by name. The cStat of the reply picks the branch:
' 100 stores the attached events and the authorization data and builds or repairs the nfeProc file
' in Autorizados, several other codes mark the row cancelled, and any other code returns False.
' Connection and environment state is shared through globals such as gDbSys, mnTipAmb and
' gnSeqEmp, and each return path after the database is opened closes gDbSys and sets vMsgErro
' through gFunMsgErro.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml

Partial Public Class modEnvia

    '-----------------------------------------------------------------------------------
    Function gFunConsultaNFE(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, ByVal vSeqReg As Int32, ByVal vVerPro As String, ByVal vtpEmis As String, ByRef vMsgErro As String, Optional ByVal vSeqEmp As Integer = 1) As Boolean

        ' Layout version used in three places that must agree: the versao attribute of the
        ' request, versaoDados in the SOAP header and the schema path, which becomes
        ' "schemas\v2.01\consSitNFe_v2.01.xsd".
        Dim sVersao As String

        ' Set first because the Path and cert lookups below pass gnSeqEmp, while the URL, TipAmb
        ' and Versao lookups pass a fixed 1.
        gnSeqEmp = vSeqEmp

        ' Only tpEmis "1" and "3" are accepted; each picks a different registry key for the
        ' endpoint, and any other value ends the call before the database is opened.
        If vtpEmis = "1" Then
            gURL_NfeConsulta = gFunPegaRegistro("NfeConsulta", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeConsulta2.asmx", 1)
        ElseIf vtpEmis = "3" Then
            gURL_NfeConsulta = gFunPegaRegistro("NfeConsulta_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeConsulta2/NfeConsulta2.asmx", 1)
        Else
            gFunConsultaNFE = False
            vMsgErro = "Tipo de Emissão inválida"
            ' mnTipAmb has not been read yet in this call, so gFunMsgErro receives whatever value
            ' an earlier call left in the global.
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        Dim DirPcName As String
        ' Folder of the running application; the XSD files are resolved under it, not under wPath.
        DirPcName = My.Application.Info.DirectoryPath

        Dim cUF As String
        Dim Dataset As SqlDataReader

        Dim Certificado As System.Security.Cryptography.X509Certificates.X509Certificate2

        Dim ErrStr As String

        Dim sFilePed As String
        Dim sFileRetXML As String
        Dim sSchemaAtual As String
        Dim sSchemaProc As String
        Dim j As Integer

        Dim wPath As String
        ' Working root for the request and XML files, read per company; the three subfolders below
        ' are created beneath it.
        wPath = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)

        sFilePed = ""
        sFileRetXML = ""
        sSchemaAtual = ""
        cUF = ""

        'Criar diretórios para gravação dos arquivos, caso não existam
        If Not Directory.Exists(wPath) Then
            My.Computer.FileSystem.CreateDirectory(wPath)
        End If

        ' Gerados is only read here, as the source of the invoice XML when the Autorizados file is
        ' missing.
        If Not Directory.Exists(wPath & "\Gerados") Then
            My.Computer.FileSystem.CreateDirectory(wPath & "\Gerados")
        End If


        If Not Directory.Exists(wPath & "\Autorizados") Then
            My.Computer.FileSystem.CreateDirectory(wPath & "\Autorizados")
        End If

        ' Temporario holds the request written below, which is loaded again from disk before
        ' sending.
        If Not Directory.Exists(wPath & "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(wPath & "\Temporario")
        End If

        '-----------------------------------------------------------------------------------------------
        '--TIPO AMBIENTE -- 1-PRODUCAO/2-HOMOLOGACAO
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)

        'VERSÃO DA MENSAGEM NOSSO NUMERO SEQ : VERSÃO DO LAYOUT
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)

        'VERSÃO DO LAYOUT
        sVersao = "2.01"

        '-----------------------------------------------------------------------------------------------

        '*** CONECTA COM TABELA SysEmpresa
        gsUserId = vLogin
        ' gSubAbreDatabase takes its connection settings from these four globals, so they must be
        ' assigned before it runs.
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        gSubAbreDatabase()

        Dataset = Nothing
        Dim sSqlString As String
        sSqlString = ""

        'Carrega Certificado
        Certificado = New System.Security.Cryptography.X509Certificates.X509Certificate2

        ' Cert.BuscaNome fills ErrStr by reference; starting it empty lets a non-empty value mark
        ' a failed lookup.
        ErrStr = ""

        sSqlString = ""
        sSqlString = sSqlString + "SELECT "
        sSqlString = sSqlString + "   A.ChaveAcesso, "
        sSqlString = sSqlString + "   A.vnProt, "
        sSqlString = sSqlString + "   C.CodIBGE "
        sSqlString = sSqlString + "FROM "
        sSqlString = sSqlString + "   StMovNotaVda A "
        sSqlString = sSqlString + "   LEFT JOIN SysEmpresa B "
        sSqlString = sSqlString + "     ON B.SeqReg = A.SeqEmp "
        sSqlString = sSqlString + "   LEFT JOIN SysEstado C "
        sSqlString = sSqlString + "      ON C.UF = B.EndUFE "
        sSqlString = sSqlString + "WHERE "
        ' vSeqReg is an Int32, so Trim only turns it into digit text for the filter.
        sSqlString = sSqlString + "   A.SeqReg = " + Trim(vSeqReg) + " "

        ' When the reader cannot be opened the call ends at the final Else with "Erro ao abrir a
        ' tabela de Nota Fiscal".
        If gSubOpenDynaset(gDbSys, sSqlString, Dataset) Then
            ' No row for this SeqReg: both the reader and the connection are closed before
            ' returning False.
            If Not Dataset.Read Then
                Dataset.Close()
                gDbSys.Close()
                gFunConsultaNFE = False
                vMsgErro = "Nota Fiscal não existente"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function
            End If

            ' A row with an empty access key is rejected, since the file names and the chNFe
            ' element are built from that key.
            If gFunMostra(Dataset, "ChaveAcesso", "") = "" Then
                gFunConsultaNFE = False
                vMsgErro = "Não é uma NFe"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Dataset.Close()
                gDbSys.Close()
                Exit Function
            End If

            ' File names derive from the trimmed key: key & "-ped-sit.xml" for the request and key
            ' & "-nfe.xml" for the invoice XML in Gerados and Autorizados.
            sFilePed = Trim(gFunMostra(Dataset, "ChaveAcesso", "")) & "-ped-sit.xml"
            sFileRetXML = Trim(gFunMostra(Dataset, "ChaveAcesso", "")) & "-nfe.xml"
            ' State code of the issuing company, found through SysEmpresa and SysEstado; it goes
            ' into the cUF field of the SOAP header.
            cUF = gFunMostra(Dataset, "CodIBGE", "")

            'CRIAL XML TEMPORARIO
            Dim myXmlTextWriter As New XmlTextWriter(wPath & "\Temporario\" & sFilePed, System.Text.Encoding.UTF8)

            myXmlTextWriter.WriteStartDocument()

            myXmlTextWriter.WriteStartElement("consSitNFe")
            ' The namespace is written as a plain xmlns attribute on the root, so the child
            ' elements are written without a prefix yet belong to it.
            myXmlTextWriter.WriteAttributeString("xmlns", "http://www.portalfiscal.inf.br/nfe")
            myXmlTextWriter.WriteAttributeString("versao", sVersao)

            myXmlTextWriter.WriteStartElement("tpAmb")
            myXmlTextWriter.WriteString(mnTipAmb)
            myXmlTextWriter.WriteEndElement()

            myXmlTextWriter.WriteStartElement("xServ")
            myXmlTextWriter.WriteString("CONSULTAR")
            myXmlTextWriter.WriteEndElement()

            myXmlTextWriter.WriteStartElement("chNFe")
            ' The key is written untrimmed here, while the file names use the trimmed value.
            myXmlTextWriter.WriteString(gFunMostra(Dataset, "ChaveAcesso", ""))
            myXmlTextWriter.WriteEndElement()

            myXmlTextWriter.WriteEndElement()

            myXmlTextWriter.Flush()
            ' The writer must be closed before mFunValidaXML and Doc.Load open the same file.
            myXmlTextWriter.Close()

            ' Only the reader is closed; gDbSys stays open for the UPDATE and INSERT statements
            ' run after the reply.
            Dataset.Close()

            '---------------------------------------------
            Dim AssinaDFe As New AssinaXML.AssinaturaDigital     'Objeto que assinará o XML
            Dim Cert As New AssinaXML.Certificado      'Objeto para buscar certificado

            Dim vCertificado As String
            vCertificado = ""
            ' Certificate name stored for this company; an empty value is passed on to BuscaNome
            ' as it stands.
            vCertificado = gFunPegaRegistro("cert", "", gnSeqEmp)

            Certificado = Cert.BuscaNome(vCertificado, ErrStr)

            ' On lookup failure the stored name is reset to empty for this company and the call
            ' ends before anything is sent.
            If ErrStr <> "" Then

                gFunGravaRegistro("cert", "", gnSeqEmp)

                gDbSys.Close()
                gFunConsultaNFE = False
                vMsgErro = "Erro na assinatura eletronica: " & ErrStr
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function

            End If

            ' When no name was stored, the Subject of the certificate that was found is saved, so
            ' later calls pass that name to BuscaNome.
            If vCertificado = "" Then
                vCertificado = Certificado.Subject

                gFunGravaRegistro("cert", vCertificado, gnSeqEmp)

            End If

            '----------------------------------------------------------------------------------------------------

            sSchemaAtual = "schemas\v" + sVersao + "\consSitNFe_v" + sVersao + ".xsd"

            ' The request file is validated before sending; msErroStrCen carries the validator's
            ' text into the message.
            If Not mFunValidaXML(wPath & "\Temporario\" & sFilePed, DirPcName & "\" & sSchemaAtual) Then
                gDbSys.Close()
                gFunConsultaNFE = False
                vMsgErro = "Erro na validação do XML (" & sSchemaAtual & "): " & msErroStrCen
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                Exit Function
            End If

            'Chama o Webservice
            Dim Servico As Object = New NfeConsulta2()

            'Adiciona o certificado no Servico
            Servico.ClientCertificates.Add(Certificado)

            ' SOAP header sent with the call: state code from the database and the same layout
            ' version as the body.
            Dim Cabecalho As New nfeCabecMsg
            Cabecalho.cUF = cUF
            Cabecalho.versaoDados = sVersao

            ' Servico is declared As Object with Option Strict Off, so these members and
            ' nfeConsultaNF2 are bound at run time; these lines stand outside the Try, which
            ' starts only with the call.
            Servico.nfeCabecMsgValue = Cabecalho


            Try

                ' The request is loaded again from the validated file, so the body sent is exactly
                ' what passed the schema check.
                Dim Doc As New XmlDocument          'Cria um XML na memoria, para gravação em disco futuramente.
                Dim retEnvio As New Object          'Recebe o retorno do Webservice

                'Carrega arquivo XML do disco rígido
                Doc.Load(wPath & "\Temporario\" & sFilePed)


                'Faz a chamada do webservice, usando o XML de entrada como parâmetro
                retEnvio = Servico.nfeConsultaNF2(Doc.DocumentElement)

                'Carrega XML de retorno
                Dim cStat As String
                Dim xMotivo As String
                Dim vProtocolo As String
                Dim digVal As String
                Dim dhRecbto As String
                Dim vXML_Cons As String

                ' Item(0) takes the first cStat and xMotivo in document order; if either is
                ' absent, InnerText fails on Nothing and the Catch reports it.
                cStat = retEnvio.GetElementsByTagName("cStat").Item(0).InnerText
                xMotivo = retEnvio.GetElementsByTagName("xMotivo").Item(0).InnerText

                ' Raw text of the reply, later searched by gFunPegaXML when the protocol block is
                ' written into nfeProc.
                vXML_Cons = retEnvio.InnerXml

                ' 100 is the only code that triggers event storage, nfeProc building and the
                ' StatusNFE = 99 update.
                If cStat = "100" Then
                    gFunConsultaNFE = True
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    ' First occurrence of each tag; event blocks later in the reply can carry
                    ' another nProt, which Item(0) does not reach.
                    vProtocolo = retEnvio.GetElementsByTagName("nProt").Item(0).InnerText
                    digVal = retEnvio.GetElementsByTagName("digVal").Item(0).InnerText
                    dhRecbto = retEnvio.GetElementsByTagName("dhRecbto").Item(0).InnerText

                    ' Only direct children named procEventoNFe are handled; each becomes one row
                    ' in StMovNotaVdaEvento, keyed by SeqRegNFe and nSeqEvento.
                    For j = 0 To retEnvio.ChildNodes.Count - 1

                        If retEnvio.ChildNodes(j).Name = "procEventoNFe" Then
                            Dim NodeProc As XmlNode
                            Dim Node As XmlNode

                            NodeProc = retEnvio.ChildNodes(j)

                            ' Event data is read from evento/infEvento and its detEvento child,
                            ' and the authority's answer from retEvento/infEvento.
                            Node = gFunRetXML(NodeProc, "evento")
                            Node = gFunRetXML(Node, "infEvento")

                            Dim EVE_dtaHoraEvento As String

                            EVE_dtaHoraEvento = gFunRetText(Node, "dhEvento")
                            ' Turns the event timestamp into "yyyyMMdd HH:mm:ss" text for the SQL
                            ' literal, taking the date part with DateValue and the time part with
                            ' TimeValue.
                            EVE_dtaHoraEvento = Format(DateValue(EVE_dtaHoraEvento), "yyyyMMdd") & " " & Format(TimeValue(EVE_dtaHoraEvento), "HH:mm:ss")

                            Dim EVE_tpEvento As String
                            EVE_tpEvento = gFunRetText(Node, "tpEvento")

                            Dim EVE_nSeqEvento As String
                            EVE_nSeqEvento = gFunRetText(Node, "nSeqEvento")

                            Node = gFunRetXML(Node, "detEvento")

                            Dim EVE_descEvento As String
                            EVE_descEvento = gFunRetText(Node, "descEvento")

                            Dim EVE_xCorrecao As String
                            ' xCorrecao and xCondUso are read for every event type; they are
                            ' stored as whatever gFunRetText returns when the tag is missing.
                            EVE_xCorrecao = gFunRetText(Node, "xCorrecao")

                            Dim EVE_xCondUso As String
                            EVE_xCondUso = gFunRetText(Node, "xCondUso")

                            Dim NodeRet As XmlNode
                            NodeRet = gFunRetXML(NodeProc, "retEvento")
                            NodeRet = gFunRetXML(NodeRet, "infEvento")

                            Dim EVE_cStat As String
                            EVE_cStat = gFunRetText(NodeRet, "cStat")
                            Dim EVE_xMotivo As String
                            EVE_xMotivo = gFunRetText(NodeRet, "xMotivo")

                            Dim EVE_RetdtaHoraRegEvento As String
                            EVE_RetdtaHoraRegEvento = gFunRetText(NodeRet, "dhRegEvento")
                            EVE_RetdtaHoraRegEvento = Format(DateValue(EVE_RetdtaHoraRegEvento), "yyyyMMdd") & " " & Format(TimeValue(EVE_RetdtaHoraRegEvento), "HH:mm:ss")

                            Dim EVE_Retprotocolo As String
                            EVE_Retprotocolo = gFunRetText(NodeRet, "nProt")

                            '**************************************************
                            Dim vVALUES As String
                            vVALUES = ""
                            vVALUES = ""
                            ' Each entry is "field = value ;" followed by vbNullChar and two
                            ' spaces; gFunInsertUpdate2 receives the whole list, with 1 for the
                            ' UPDATE form and 0 for the INSERT form.
                            vVALUES = vVALUES & "nProt = '" & gFunTrataAspa(EVE_Retprotocolo) & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "dhRegEvento = '" & EVE_RetdtaHoraRegEvento & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "cStat = '" & gFunTrataAspa(EVE_cStat) & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "xMotivo = '" & gFunTrataAspa(EVE_xMotivo) & "' ;" & vbNullChar & "  "
                            ' Up to this point the list holds only the fields that change on a
                            ' repeated query, which is what the UPDATE half uses.
                            vVALUES = vVALUES & "FlaOK = 1 ;" & vbNullChar & "  "

                            'UPDATE

                            sSqlString = ""

                            ' IF EXISTS / UPDATE / ELSE / INSERT is sent as one batch, so running
                            ' the query again refreshes an event instead of duplicating it.
                            ' Str(Val(x)) turns "1" into " 1", and text that is not a number into
                            ' " 0".
                            sSqlString = sSqlString & "IF EXISTS (SELECT * FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Trim(vSeqReg) & " AND nSeqEvento = " & Str(Val(EVE_nSeqEvento)) & " ) "
                            ' The UPDATE is built before the key and descriptive fields are
                            ' appended below, so it changes only protocol, status and FlaOK.
                            sSqlString = sSqlString & "   UPDATE StMovNotaVdaEvento SET " & gFunInsertUpdate2(vVALUES, 1)
                            sSqlString = sSqlString & "   WHERE SeqRegNFe = " & Trim(vSeqReg) & " AND " & "nSeqEvento = " & Str(Val(EVE_nSeqEvento)) & " "
                            sSqlString = sSqlString & "ELSE "

                            ' These fields go only into the INSERT: the row key plus the event
                            ' description, correction text, conditions of use and event time.
                            vVALUES = vVALUES & "SeqRegNFe  =  " & Trim(vSeqReg) & "  ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "nSeqEvento =  " & Str(Val(EVE_nSeqEvento)) & "  ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "descEvento = '" & gFunTrataAspa(EVE_descEvento) & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "xCorrecao  = '" & gFunTrataAspa(EVE_xCorrecao) & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "xCondUso   = '" & gFunTrataAspa(EVE_xCondUso) & "' ;" & vbNullChar & "  "
                            vVALUES = vVALUES & "dhEvento   = '" & EVE_dtaHoraEvento & "' ;" & vbNullChar & "  "

                            'INSERT
                            sSqlString = sSqlString & "   INSERT INTO StMovNotaVdaEvento " & gFunInsertUpdate2(vVALUES, 0)

                            ' Runs once per procEventoNFe child, on the connection still open from
                            ' the start of the call.
                            gSubExecutaSQL(gDbSys, sSqlString, True)

                        End If

                    Next
                    '**************************************************

                    mSubCriaXMLAut(vSeqReg, wPath & "\Autorizados\" & sFileRetXML)

                    ' Dir returns an empty string when the file is missing, so this branch runs
                    ' when no Autorizados file exists after mSubCriaXMLAut.
                    If Dir(wPath & "\Autorizados\" & sFileRetXML, FileAttribute.Normal) = "" Then

                        Dim vProcessa As Boolean
                        vProcessa = False

                        ' Without the Gerados file there is nothing to wrap, so the user is
                        ' offered a rebuild through gFunTransmiteNFE, called with True.
                        If Dir(wPath & "\Gerados\" & sFileRetXML, FileAttribute.Normal) = "" Then

                            If MsgBox("Erro não existe o arquivo XML desta NFe, deseja recriar ?", vbYesNo) = vbYes Then

                                ' Closed before gFunTransmiteNFE and reopened only on success; on
                                ' failure the call returns with the connection already closed.
                                gDbSys.Close()

                                'Ler XML e remontar proc-nfe

                                If gFunTransmiteNFE(vServer, vDataBase, vLogin, vSenha, vSeqReg, vVerPro, vtpEmis, vMsgErro, True, vSeqEmp) Then
                                    gSubAbreDatabase()

                                Else

                                    vMsgErro = "Não foi possivel regerar o XML"
                                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                                    gFunConsultaNFE = False
                                    Exit Function
                                End If

                            End If

                        End If

                        ' Tested again, so a file created by the rebuild above is picked up; if
                        ' the user declined and the file is still missing, the step is skipped.
                        If Dir(wPath & "\Gerados\" & sFileRetXML, FileAttribute.Normal) <> "" Then
                            Dim vXML_Aut As StreamReader
                            vXML_Aut = File.OpenText(wPath & "\Gerados\" & sFileRetXML)

                            Dim vConteudo As String
                            vConteudo = vXML_Aut.ReadToEnd
                            vXML_Aut.Close()

                            Dim vVersao As String
                            vVersao = ""

                            ' Version read from the stored invoice text.
                            vVersao = gFunPegaVersao(vConteudo)

                            '-----------------------------------------------------------
                            '-----------------------------------------------------------

                            Dim vID_Prot As String
                            Dim vXML_Proc As StreamWriter

                            vID_Prot = ""
                            ' vXML_Cons is narrowed to the infProt fragment, so the field lookups
                            ' below look inside the protocol block and not inside event blocks
                            ' that use the same tag names.
                            vXML_Cons = gFunPegaXML(vXML_Cons, "infProt")

                            vID_Prot = gFunPegaXML(vXML_Cons, "nProt")
                            ' Mid from 8 drops the first 7 characters and the next Mid drops the
                            ' last 8, the lengths of "<nProt>" and "</nProt>"; a returned
                            ' "<nProt>135000000000001</nProt>" gives the Id "ID135000000000001".
                            vID_Prot = Mid(vID_Prot, 8)
                            vID_Prot = Mid(vID_Prot, 1, Len(vID_Prot) - 8)
                            vID_Prot = "ID" & vID_Prot

                            ' File.CreateText replaces any existing Autorizados file; the nfeProc
                            ' wrapper is written as raw text around the stored invoice.
                            vXML_Proc = File.CreateText(wPath & "\Autorizados\" & sFileRetXML)

                            vXML_Proc.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                            vXML_Proc.Write("<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">")
                            vXML_Proc.Write(vConteudo)
                            vXML_Proc.Write("<protNFe versao=""2.00"">")
                            vXML_Proc.Write("<infProt Id=""" & vID_Prot & """>")

                            ' Each lookup result is written as it is returned, so the elements
                            ' come out in this order inside infProt.
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "tpAmb"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "verAplic"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "chNFe"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "dhRecbto"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "nProt"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "digVal"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "cStat"))
                            vXML_Proc.Write(gFunPegaXML(vXML_Cons, "xMotivo"))
                            vXML_Proc.Write("</infProt>")
                            vXML_Proc.Write("</protNFe>")
                            vXML_Proc.Write("</nfeProc>")
                            vXML_Proc.Close()

                            '-----------------------------------------------------------

                            sSchemaProc = "schemas\v2.00\procNFe_v2.00.xsd"

                            ' A schema failure only shows a message box; the StMovNotaVda update
                            ' below still runs and the return value stays True.
                            If Not mFunValidaXML(wPath & "\Autorizados\" & sFileRetXML, DirPcName & "\" & sSchemaProc) Then
                                MsgBox("Erro na validação do XML (" & sSchemaProc & "): " & msErroStrCen)
                            Else

                                'CRIAR XML AUTORIZADO
                                mSubGravaXMLAut(vSeqReg, wPath & "\Autorizados\" & sFileRetXML)

                            End If

                        End If

                    Else

                        Dim vXML_Aut As StreamReader
                        vXML_Aut = File.OpenText(wPath & "\Autorizados\" & sFileRetXML)

                        Dim vConteudo As String
                        vConteudo = vXML_Aut.ReadToEnd
                        vXML_Aut.Close()

                        Dim vVersao As String
                        vVersao = ""

                        vVersao = gFunPegaVersao(vConteudo)

                        ' An Autorizados file without "infProt" anywhere in its text is treated as
                        ' missing its protocol, and the user decides whether to add it.
                        If InStr(vConteudo, "infProt") = 0 Then

                            If MsgBox("Arquivo de NFe sem numero do protocolo, deseja incluir ?", vbYesNo) = vbYes Then

                                ' The current file is kept under the name "TMP_" plus the original
                                ' name, and then a new file is written under the original name.
                                My.Computer.FileSystem.RenameFile(wPath & "\Autorizados\" & sFileRetXML, "TMP_" & sFileRetXML)

                                Dim vID_Prot As String
                                Dim vXML_Proc As StreamWriter

                                vID_Prot = ""
                                ' Same derivation as in the branch above: narrow the reply to
                                ' infProt, then turn nProt into the Id attribute.
                                vXML_Cons = gFunPegaXML(vXML_Cons, "infProt")

                                vID_Prot = gFunPegaXML(vXML_Cons, "nProt")
                                vID_Prot = Mid(vID_Prot, 8)
                                vID_Prot = Mid(vID_Prot, 1, Len(vID_Prot) - 8)
                                vID_Prot = "ID" & vID_Prot

                                vXML_Proc = File.CreateText(wPath & "\Autorizados\" & sFileRetXML)

                                vXML_Proc.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                                vXML_Proc.Write("<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">")
                                vXML_Proc.Write(vConteudo)
                                vXML_Proc.Write("<protNFe versao=""2.00"">")
                                vXML_Proc.Write("<infProt Id=""" & vID_Prot & """>")

                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "tpAmb"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "verAplic"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "chNFe"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "dhRecbto"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "nProt"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "digVal"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "cStat"))
                                vXML_Proc.Write(gFunPegaXML(vXML_Cons, "xMotivo"))
                                vXML_Proc.Write("</infProt>")
                                vXML_Proc.Write("</protNFe>")
                                vXML_Proc.Write("</nfeProc>")
                                vXML_Proc.Close()

                            End If

                        End If

                        ' Validation runs whether or not the file was rewritten, so an existing
                        ' authorized file is also checked before mSubGravaXMLAut.
                        sSchemaProc = "schemas\v2.00\procNFe_v2.00.xsd"

                        If Not mFunValidaXML(wPath & "\Autorizados\" & sFileRetXML, DirPcName & "\" & sSchemaProc) Then
                            MsgBox("Erro na validação do XML (" & sSchemaProc & "): " & msErroStrCen)
                        Else

                            'CRIAR XML AUTORIZADO
                            mSubGravaXMLAut(vSeqReg, wPath & "\Autorizados\" & sFileRetXML)

                        End If
                    End If

                    sSqlString = ""
                    sSqlString = sSqlString & "UPDATE "
                    sSqlString = sSqlString & "   StMovNotaVda "
                    sSqlString = sSqlString & "SET "

                    ' After a 100 reply the row gets StatusNFE 99, the digest, receipt time and
                    ' protocol number; MotivoNFe holds cStat, a dash and xMotivo, as in "100-"
                    ' plus the reason text.
                    sSqlString = sSqlString & "   StatusNFE     = 99, "

                    sSqlString = sSqlString & "   DigVal        = '" & gFunTrataAspa(digVal) & "', "
                    ' dhRecbto goes through the same DateValue/TimeValue split as the event times,
                    ' giving "yyyyMMdd HH:mm:ss".
                    sSqlString = sSqlString & "   dhRecbto       = '" & Format(DateValue(dhRecbto), "yyyyMMdd") & " " & Format(TimeValue(dhRecbto), "HH:mm:ss") & "', "
                    sSqlString = sSqlString & "   vnProt        = '" & gFunTrataAspa(vProtocolo) & "', "

                    sSqlString = sSqlString & "   MotivoNFe     = '" & cStat & "-" & gFunTrataAspa(xMotivo) & "' "

                    sSqlString = sSqlString & "WHERE "
                    sSqlString = sSqlString & "   SeqReg = " & Trim(vSeqReg) & " "

                    gSubExecutaSQL(gDbSys, sSqlString, True)
                    gDbSys.Close()

                ElseIf cStat = "101" Or cStat = "218" Then

                    gFunConsultaNFE = True
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    ' Here the last nProt in the reply is taken, not the first, and is stored as
                    ' the cancellation protocol.
                    vProtocolo = retEnvio.GetElementsByTagName("nProt").Item(retEnvio.GetElementsByTagName("nProt").Count - 1).InnerText

                    sSqlString = ""
                    sSqlString = sSqlString & "UPDATE "
                    sSqlString = sSqlString & "   stMovNotaVda "
                    sSqlString = sSqlString & "SET "

                    ' Along with vnProtCanc, this branch is the only one that stores a protocol
                    ' for a cancelled row.
                    sSqlString = sSqlString & "   FlaCanc    = 1, "
                    sSqlString = sSqlString & "   vnProtCanc = '" & gFunTrataAspa(vProtocolo) & "', "

                    sSqlString = sSqlString & "   MotivoNFe  = '" & cStat & "-" & gFunTrataAspa(xMotivo) & "' "

                    sSqlString = sSqlString & "WHERE "
                    sSqlString = sSqlString & "   SeqReg = " & Trim(vSeqReg) & " "

                    gSubExecutaSQL(gDbSys, sSqlString, True)
                    gDbSys.Close()


                ElseIf cStat = "151" Or cStat = "155" Or cStat = "220" Then

                    ' These codes set the cancel flag and the reason text only, with no protocol.
                    gFunConsultaNFE = True
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    sSqlString = ""
                    sSqlString = sSqlString & "UPDATE "
                    sSqlString = sSqlString & "   stMovNotaVda "
                    sSqlString = sSqlString & "SET "

                    sSqlString = sSqlString & "   FlaCanc   = 1, "
                    sSqlString = sSqlString & "   MotivoNFe = '" & cStat & "-" & gFunTrataAspa(xMotivo) & "' "

                    sSqlString = sSqlString & "WHERE "
                    sSqlString = sSqlString & "   SeqReg = " & Trim(vSeqReg) & " "

                    gSubExecutaSQL(gDbSys, sSqlString, True)
                    gDbSys.Close()

                ElseIf cStat = "102" Or cStat = "206" Then

                    ' Same update as the branch above, kept as its own branch for codes 102 and
                    ' 206.
                    gFunConsultaNFE = True
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    sSqlString = ""
                    sSqlString = sSqlString & "UPDATE "
                    sSqlString = sSqlString & "   stMovNotaVda "
                    sSqlString = sSqlString & "SET "

                    sSqlString = sSqlString & "   FlaCanc   = 1, "
                    sSqlString = sSqlString & "   MotivoNFe = '" & cStat & "-" & gFunTrataAspa(xMotivo) & "' "

                    sSqlString = sSqlString & "WHERE "
                    sSqlString = sSqlString & "   SeqReg = " & Trim(vSeqReg) & " "

                    gSubExecutaSQL(gDbSys, sSqlString, True)
                    gDbSys.Close()

                ElseIf cStat = "110" Or cStat = "205" Or cStat = "301" Or cStat = "302" Or cStat = "303" Then

                    ' Also sets FlaCanc = 1 for codes 110, 205, 301, 302 and 303, with the reason
                    ' text from the reply.
                    gFunConsultaNFE = True
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                    sSqlString = ""
                    sSqlString = sSqlString & "UPDATE "
                    sSqlString = sSqlString & "   stMovNotaVda "
                    sSqlString = sSqlString & "SET "

                    sSqlString = sSqlString & "   FlaCanc   = 1, "
                    sSqlString = sSqlString & "   MotivoNFe = '" & cStat & "-" & gFunTrataAspa(xMotivo) & "' "

                    sSqlString = sSqlString & "WHERE "
                    sSqlString = sSqlString & "   SeqReg = " & Trim(vSeqReg) & " "

                    gSubExecutaSQL(gDbSys, sSqlString, True)
                    gDbSys.Close()

                Else

                    ' Any other cStat leaves the database unchanged and returns False, with the
                    ' code and reason in vMsgErro.
                    gDbSys.Close()
                    gFunConsultaNFE = False
                    vMsgErro = cStat & "-" & xMotivo
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                End If

            Catch ex As Exception
                ' Catches failures from the service call onward, including a missing tag in the
                ' reply, closes the connection and returns False with the exception text.
                gDbSys.Close()
                gFunConsultaNFE = False
                vMsgErro = "Envio Retorno : " & ex.Message
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            End Try

        Else

            ' Reached only when gSubOpenDynaset fails; the connection opened above is still closed
            ' before returning False.
            gDbSys.Close()
            gFunConsultaNFE = False
            vMsgErro = "Erro ao abrir a tabela de Nota Fiscal"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

        End If

    End Function

End Class
