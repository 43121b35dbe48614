' Two routines on the partial modEnvia class produce NF-e XML files on disk. gFunAcertaNFENivetec
' looks for temporary files in a Nivetec subfolder. For each one, it reads the protocol data
' stored under the file's access key and writes a complete nfeProc file, then checks it against a
' schema. gFunInutilizaNFE builds, signs, validates and sends a request to mark a number range as
' unused. When the reply status is 102, it writes a procInutNFe file that joins the signed request
' and the reply. Both routines fill the shared login globals before calling gSubAbreDatabase, then
' query through gDbSys, read settings with gFunPegaRegistro, and show or return msErroStrCen after
' mFunValidaXML fails.
Imports System.Xml

Imports System.ServiceProcess
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports ValvoRio.AssinaXML

Partial Public Class modEnvia



    ''' <summary>
    ''' Returns True once every matching file has been handled. Per-file problems do not change the
    ''' result: a key with no database row is skipped silently, and a schema failure is only shown
    ''' in a MsgBox. vSeqReg, vVerPro, vtpEmis and vMsgErro are not read or set here.
    ''' </summary>
    Function gFunAcertaNFENivetec(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, _
                                ByVal vSeqReg As Integer, ByVal vVerPro As String, ByVal vtpEmis As String, _
                                ByRef vMsgErro As String) As Boolean

        Dim sCaminhoLocal As String
        ' The application folder is the base for the schema paths used later in the validation
        ' step.
        sCaminhoLocal = My.Application.Info.DirectoryPath

        Dim dStrPathPro As String


        Dim sArquivo As String
        Dim sStr As String


        Dim sNomeArq As String


        ' Program Files\ValvoRio is only the default. A "Path" registry value for the current
        ' gnSeqEmp replaces it, and this routine does not set gnSeqEmp itself.
        dStrPathPro = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio"
        Dim sPathPro As String
        sPathPro = gFunPegaRegistro("Path", dStrPathPro, gnSeqEmp)


        Dim vNomeSchema As String

        'CONECTA O BASE
        gsUserId = vLogin
        ' The shared connection globals are assigned first, then gSubAbreDatabase is called. The
        ' query below runs on gDbSys.
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        gSubAbreDatabase()


        'VERIFICA OS ARQUIVOS DA PASTA NIVETEC
        sArquivo = ""
        ' Dir with a pattern returns the first matching name, or "" when there is none, in which
        ' case the loop never runs. Dir() with no arguments at the end of the loop moves on to the
        ' next match.
        sArquivo = Dir(sPathPro & "\Nivetec\*-nfe_tmp.xml")


        Do While sArquivo <> ""


            Dim uCtrlArq As TextReader

            Dim rsSQL_Nota As SqlClient.SqlDataReader = Nothing


            Dim xchNFe As String

            Dim sSqlNota As String
            ' The first 44 characters of the file name are taken as the access key. For example,
            ' "<key>-nfe_tmp.xml" gives xchNFe = "<key>" and the output name "<key>-nfe.xml".
            xchNFe = Mid(sArquivo, 1, 44)
            sNomeArq = xchNFe & "-nfe.xml"
            sSqlNota = ""

            sSqlNota = sSqlNota & "SELECT "
            sSqlNota = sSqlNota & "   A.vnProt, "
            sSqlNota = sSqlNota & "   A.dhRecbto, "
            sSqlNota = sSqlNota & "   A.digVal, "
            sSqlNota = sSqlNota & "   A.MotivoNFe "
            sSqlNota = sSqlNota & "FROM "
            sSqlNota = sSqlNota & "   StMovNotaVda A "
            sSqlNota = sSqlNota & "WHERE "
            ' Single quotes in the key are doubled so the value stays inside the SQL string
            ' literal.
            sSqlNota = sSqlNota & "   A.ChaveAcesso = '" & Replace(xchNFe, "'", "''") & "' "
            ' The file is converted only if the query opens and returns a row. Otherwise the
            ' temporary file is left as it is, and no output is written.
            If gSubOpenDynaset(gDbSys, sSqlNota, rsSQL_Nota) Then

                If rsSQL_Nota.Read() Then

                    'LE O ARQUIVO TEMPORARIO
                    uCtrlArq = File.OpenText(sPathPro & "\Nivetec\" & sArquivo)
                    ' The whole temporary file is pasted between the nfeProc tags without changes.
                    ' It must therefore hold only the NFe element, with no XML declaration of its
                    ' own.
                    sStr = uCtrlArq.ReadToEnd()
                    uCtrlArq.Close()

                    'GRAVA ARQUIVO XML            
                    Dim ctrlArq As StreamWriter
                    ' CreateText replaces any existing "-nfe.xml" file with the same key.
                    ctrlArq = File.CreateText(sPathPro & "\Nivetec\" & sNomeArq)
                    ctrlArq.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                    ctrlArq.Write("<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.10"">")
                    ctrlArq.Write(sStr)
                    ctrlArq.Write("<protNFe versao=""1.10"">")
                    ' The protocol number is used twice: prefixed with "ID" in the Id attribute,
                    ' and again in nProt.
                    ctrlArq.Write("<infProt Id=""ID" + gFunMostra(rsSQL_Nota, "vnProt", "") + """>")
                    ' tpAmb and verAplic are fixed values in this output and do not come from the
                    ' database row.
                    ctrlArq.Write("<tpAmb>1</tpAmb>")
                    ctrlArq.Write("<verAplic>SP_NFE_PL_005d</verAplic>")
                    ctrlArq.Write("<chNFe>" & xchNFe & "</chNFe>")
                    ' dhRecbto is parsed with CDate, moved forward 12 hours, and written in ISO
                    ' form. For example, a stored 10/03/2009 08:15:00 becomes 2009-03-10T20:15:00.
                    ' Because CDate follows the current culture, the stored text has to match it.
                    ctrlArq.Write("<dhRecbto>" & Format(DateAdd(DateInterval.Hour, 12, CDate(gFunMostra(rsSQL_Nota, "dhRecbto", ""))), "yyyy-MM-ddTHH:mm:ss") & "</dhRecbto>")
                    ctrlArq.Write("<nProt>" + gFunMostra(rsSQL_Nota, "vnProt", "") + "</nProt>")
                    ctrlArq.Write("<digVal>" + gFunMostra(rsSQL_Nota, "digVal", "") + "</digVal>")
                    ' MotivoNFe is expected as a three-character code, one separator, and then the
                    ' text. For example, "100-Autorizado o uso da NF-e" gives cStat "100" here and
                    ' xMotivo "Autorizado o uso da NF-e" on the next line.
                    ctrlArq.Write("<cStat>" & Mid(CStr(gFunMostra(rsSQL_Nota, "MotivoNFe", "")), 1, 3) & "</cStat>")
                    ctrlArq.Write("<xMotivo>" & Mid(CStr(gFunMostra(rsSQL_Nota, "MotivoNFe", "")), 5) & "</xMotivo>")
                    ctrlArq.Write("</infProt>")
                    ctrlArq.Write("</protNFe>")
                    ctrlArq.Write("</nfeProc>")
                    ctrlArq.Close()


                    ' The schema path is relative to the application folder, not to sPathPro.
                    vNomeSchema = "schemas\procNFe_v1.10.xsd"


                    ' validação
                    If Not mFunValidaXML(sPathPro & "\Nivetec\" & sNomeArq, sCaminhoLocal & "\" & vNomeSchema) Then
                        ' A validation failure only shows a message. The written file is kept and
                        ' the loop goes on to the next file.
                        MsgBox("Erro na validação do XML (" & vNomeSchema & "): " & msErroStrCen)
                    End If
                End If

                ' The reader is closed inside the If block, so it is only closed when
                ' gSubOpenDynaset succeeded.
                rsSQL_Nota.Close()
            End If

            sArquivo = Dir()

        Loop
        gFunAcertaNFENivetec = True


    End Function


    ''' <summary>
    ''' Returns True only when the service replies with cStat 102. Every path sets vMsgErro to a
    ''' message passed through gFunMsgErro. vSeqEmp is copied into the global gnSeqEmp, so the
    ''' company query and the registry lookups below use that company.
    ''' </summary>
    Function gFunInutilizaNFE(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, _
                              ByVal vVerPro As String, ByVal vAno As String, ByVal vModelo As String, ByVal vSerie As String, _
                              ByVal vNumIni As String, ByVal vNumFim As String, ByVal vMotInut As String, _
                              ByRef vMsgErro As String, Optional ByVal vSeqEmp As Integer = 1) As Boolean

        Dim sDados As String = Nothing
        Dim sCabec As String = Nothing
        gnSeqEmp = vSeqEmp

        Dim bRetorno As Boolean
        Dim rsSQL As SqlClient.SqlDataReader
        Dim sCaminhoLocal As String
        Dim oCertificado As X509Certificate2
        Dim sCNPJ As String
        Dim scUF As String
        Dim sMsgCert As String
        Dim sNomeArq As String
        Dim sNomeArqRet As String
        Dim sIdInut As String
        Dim sPathPro As String
        Dim sSQL As String
        Dim vNomeSchema As String = ""

        ' The service address comes from the registry for company 1 and defaults to the
        ' homologação endpoint. It is stored in a shared global rather than a local.
        gURL_NfeInutilizacao = gFunPegaRegistro("NfeInutilizacao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeInutilizacao2.asmx", 1)
        sCaminhoLocal = My.Application.Info.DirectoryPath
        ' The working folder is looked up per company with gnSeqEmp, which was set from vSeqEmp
        ' just above.
        sPathPro = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        sNomeArq = ""
        sNomeArqRet = ""

        'CRIA AS PASTAS
        If Not Directory.Exists(sPathPro) Then
            My.Computer.FileSystem.CreateDirectory(sPathPro)
        End If
        If Not Directory.Exists(sPathPro & "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(sPathPro & "\Temporario")
        End If

        ' Environment and layout version are read for company 1, with defaults "2" and "2.00". Any
        ' version value other than "2.00" selects the 1.07 layout, schemas and service in every
        ' branch below.
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)

        ' In the test environment the user must confirm. Any answer other than Yes returns False
        ' with a cancellation message, before the database is opened.
        If mnTipAmb = "2" AndAlso MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            bRetorno = False
            vMsgErro = "Cancelado pelo usuário"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        Else
            'CONECTA O BASE
            gsUserId = vLogin
            gServerName = vServer
            gsSenhaUsuario = vSenha
            gDatabaseName = vDataBase
            gSubAbreDatabase()

            rsSQL = Nothing
            sSQL = ""
            oCertificado = New X509Certificate2()
            sMsgCert = ""

            'DADOS DA EMPRESA
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   SysEmpresa.DocCGC, "
            sSQL = sSQL & "   SysEstado.CodIBGE "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   SysEmpresa "
            sSQL = sSQL & "   LEFT JOIN SysEstado  "
            sSQL = sSQL & "      ON SysEstado.UF = SysEmpresa.EndUFE "
            sSQL = sSQL & "WHERE "
            ' Str puts a leading space before a positive number, which does not affect the SQL.
            sSQL = sSQL & "   SysEmpresa.SeqReg = " & Str(gnSeqEmp) & " "
            ' The company row must exist and must have both a CNPJ and, through the LEFT JOIN, an
            ' IBGE state code. Each missing value closes the reader and the connection and returns
            ' its own message.
            If gSubOpenDynaset(gDbSys, sSQL, rsSQL) Then
                If Not rsSQL.Read() Then
                    rsSQL.Close()
                    gDbSys.Close()
                    bRetorno = False
                    vMsgErro = "Empresa não cadastrada"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                ElseIf gFunMostra(rsSQL, "DocCGC", "") = "" Then
                    bRetorno = False
                    vMsgErro = "CNPJ não cadastrada"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                    rsSQL.Close()
                    gDbSys.Close()
                ElseIf gFunMostra(rsSQL, "CodIBGE", "") = "" Then
                    bRetorno = False
                    vMsgErro = "UF não cadastrada"
                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                    rsSQL.Close()
                    gDbSys.Close()
                Else
                    sCNPJ = CStr(gFunMostra(rsSQL, "DocCGC", ""))
                    scUF = CStr(gFunMostra(rsSQL, "CodIBGE", ""))

                    Dim sStr As String
                    Dim oAssinatura As AssinaturaDigital
                    Dim oCert As Certificado
                    Dim oServico As Object
                    Dim iRet As Integer
                    Dim sRetorno As String
                    Dim uCtrlArq As StreamReader
                    Dim sNomeCert As String
                    Dim oXml As XmlWriter
                    Dim oConfig As XmlWriterSettings
                    Dim ctrlArq As StreamWriter
                    Dim oCabec As nfeCabecMsg
                    Dim oXmlDoc As XmlDocument
                    Dim sMotivo As String
                    Dim sProtocolo As String
                    Dim sXmlRet As String
                    Dim sStatus As String
                    Dim oRetorno As Object
                    Dim sDataRec As String
                    Dim vNomeArqProc As Object
                    Dim ctrlArqProc As StreamWriter

                    ' The identifier joins state code, year, CNPJ, model, series padded to 3
                    ' digits, and first and last numbers padded to 9 digits. For example, "35" +
                    ' "09" + 14-digit CNPJ + "55" + "001" + "000000010" + "000000012" gives 41
                    ' characters. Val turns non-numeric text into 0.
                    sIdInut = scUF & vAno & sCNPJ & vModelo & Format(Val(vSerie), "000") & Format(Val(vNumIni), "000000000") & Format(Val(vNumFim), "000000000")
                    ' The request and return file names both start with this identifier and differ
                    ' only in their suffix.
                    sNomeArq = sIdInut & "-ped-inu.xml"
                    sNomeArqRet = sIdInut & "-inu.xml"

                    'GRAVA O PEDIDO DE INUTILIZACAO
                    oConfig = New XmlWriterSettings()
                    oConfig.Encoding = System.Text.Encoding.UTF8
                    oConfig.Indent = True
                    oConfig.IndentChars = "  "
                    oConfig.OmitXmlDeclaration = True
                    oXml = XmlWriter.Create(sPathPro & "\Temporario\" & sNomeArq, oConfig)
                    oXml.WriteStartElement("inutNFe", "http://www.portalfiscal.inf.br/nfe")
                    ' The versao attribute follows mnVersao: exactly "2.00" writes 2.00, and
                    ' anything else writes 1.07.
                    If mnVersao = "2.00" Then
                        oXml.WriteAttributeString("versao", "2.00")
                    Else
                        oXml.WriteAttributeString("versao", "1.07")
                    End If
                    oXml.WriteStartElement("infInut")
                    ' The Id attribute on infInut is "ID" plus the identifier. infInut is also the
                    ' element name passed to Assinar below.
                    oXml.WriteAttributeString("Id", "ID" & sIdInut)
                    oXml.WriteStartElement("tpAmb")
                    oXml.WriteString(mnTipAmb)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("xServ")
                    oXml.WriteString("INUTILIZAR")
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("cUF")
                    oXml.WriteString(scUF)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("ano")
                    oXml.WriteString(vAno)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("CNPJ")
                    oXml.WriteString(sCNPJ)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("mod")
                    oXml.WriteString(vModelo)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("serie")
                    ' Series and numbers are written exactly as passed in, unlike the zero-padded
                    ' forms used in the Id.
                    oXml.WriteString(vSerie)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("nNFIni")
                    oXml.WriteString(vNumIni)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("nNFFin")
                    oXml.WriteString(vNumFim)
                    oXml.WriteEndElement()
                    oXml.WriteStartElement("xJust")
                    ' The justification text goes through gFunRetHTML before being written.
                    oXml.WriteString(gFunRetHTML(vMotInut))
                    oXml.WriteEndElement()
                    ' The two closing calls end infInut and then the root inutNFe.
                    oXml.WriteEndElement()
                    oXml.WriteEndElement()
                    oXml.Flush()
                    oXml.Close()
                    ' The company reader is closed only after CNPJ and state code have been copied
                    ' to locals.
                    rsSQL.Close()

                    'ASSINATURA DIGITAL
                    uCtrlArq = File.OpenText(sPathPro & "\Temporario\" & sNomeArq)
                    sStr = uCtrlArq.ReadToEnd()
                    uCtrlArq.Close()
                    oAssinatura = New AssinaturaDigital()
                    oCert = New Certificado()
                    sNomeCert = ""
                    ' The certificate is looked up by the name stored in the registry for this
                    ' company. When BuscaNome reports a message, the stored name is reset to ""
                    ' and the routine returns False without signing.
                    sNomeCert = gFunPegaRegistro("cert", "", gnSeqEmp)
                    oCertificado = oCert.BuscaNome(sNomeCert, sMsgCert)
                    If sMsgCert <> "" Then
                        gFunGravaRegistro("cert", "", gnSeqEmp)
                        gDbSys.Close()
                        bRetorno = False
                        vMsgErro = "Erro na assinatura eletronica: " & sMsgCert
                        vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                    Else
                        ' The complete unsigned file text is signed over the infInut element with
                        ' the certificate that was found.
                        iRet = oAssinatura.Assinar(sStr, "infInut", oCertificado)
                        ' The request file is overwritten only when Assinar returns 0. Otherwise
                        ' the signing error is returned and nothing is validated or sent.
                        If iRet = 0 Then
                            ctrlArq = File.CreateText(sPathPro & "\Temporario\" & sNomeArq)
                            ctrlArq.Write(oAssinatura.XMLStringAssinado)
                            ctrlArq.Close()
                        End If

                        ' The request schema matches the version branch chosen when the request
                        ' was written.
                        If mnVersao = "2.00" Then
                            vNomeSchema = "schemas\v2.00\inutNFe_v2.00.xsd"
                        Else
                            vNomeSchema = "schemas\inutNFe_v1.07.xsd"
                        End If

                        ' validação
                        If iRet <> 0 Then
                            gDbSys.Close()
                            bRetorno = False
                            vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
                        ElseIf Not mFunValidaXML(sPathPro & "\Temporario\" & sNomeArq, sCaminhoLocal & "\" & vNomeSchema) Then
                            gDbSys.Close()
                            bRetorno = False
                            vMsgErro = "Erro na validação do XML (" & vNomeSchema & "): " & msErroStrCen
                            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                        Else
                            ' Version 2.00 uses NfeInutilizacao2 with an nfeCabecMsg header
                            ' carrying the state code. The other version builds a header string
                            ' and reads the signed file text for the call. oServico is typed
                            ' Object, so these members are resolved at run time.
                            If mnVersao = "2.00" Then
                                oServico = New NfeInutilizacao2()
                                oServico.ClientCertificates.Add(oCertificado)
                                oCabec = New nfeCabecMsg()
                                oCabec.cUF = scUF
                                oCabec.versaoDados = "2.00"
                                oServico.nfeCabecMsgValue = oCabec
                            Else
                                sCabec = CStr(mFunCriaCabecalho("1.02", "1.07"))
                                uCtrlArq = File.OpenText(sPathPro & "\Temporario\" & sNomeArq)
                                sDados = uCtrlArq.ReadToEnd()
                                uCtrlArq.Close()
                                oServico = New NfeInutilizacao()
                                oServico.ClientCertificates.Add(oCertificado)
                            End If

                            sRetorno = String.Empty
                            ' Any exception from sending or from reading the reply, including a
                            ' missing element, is caught below. It returns False with "Envio
                            ' Retorno : " and the exception message.
                            Try
                                'ENVIA O PEDIDO
                                oXmlDoc = New XmlDocument()
                                If mnVersao = "2.00" Then
                                    oRetorno = New Object()
                                    oXmlDoc.Load(sPathPro & "\Temporario\" & sNomeArq)
                                    ' For 2.00 the loaded root element is sent. The reply object
                                    ' then serves for the GetElementsByTagName calls below.
                                    oRetorno = oServico.nfeInutilizacaoNF2(oXmlDoc.DocumentElement)
                                Else
                                    oRetorno = New XmlDocument()
                                    sRetorno = oServico.nfeInutilizacaoNF(sCabec, sDados)
                                    ' For the other version the reply is a string, so it is loaded
                                    ' into an XmlDocument to allow the same lookups.
                                    oRetorno.LoadXml(sRetorno)
                                End If

                                ' Only the first cStat and xMotivo in the reply are read. If
                                ' either is absent, Item(0) is Nothing, and reading InnerText
                                ' raises an exception, which the Catch handles.
                                sStatus = oRetorno.GetElementsByTagName("cStat").Item(0).InnerText
                                sMotivo = oRetorno.GetElementsByTagName("xMotivo").Item(0).InnerText
                                sXmlRet = oRetorno.InnerXml

                                ' 102 is the only status treated as success here. Any other value
                                ' closes the connection and returns the status and reason as the
                                ' error.
                                If sStatus = "102" Then
                                    sProtocolo = oRetorno.GetElementsByTagName("nProt").Item(0).InnerText
                                    sDataRec = oRetorno.GetElementsByTagName("dhRecbto").Item(0).InnerText
                                    bRetorno = True
                                    vMsgErro = sStatus & "-" & sMotivo & " Protocolo: " & sProtocolo
                                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)

                                    'GRAVA ARQUIVO XML DE INUTILIZACAO
                                    sXmlRet = oRetorno.InnerXml
                                    vNomeArqProc = sIdInut & "-procInutNFe.xml"
                                    ' The reply's infInut fragment is extracted first. Each field
                                    ' written below is then taken from that fragment, not from the
                                    ' whole reply.
                                    sXmlRet = gFunPegaXML(sXmlRet, "infInut")
                                    ' The signed request is read again from Temporario so it can
                                    ' be embedded inside ProcInutNFe.
                                    uCtrlArq = File.OpenText(sPathPro & "\Temporario\" & sNomeArq)
                                    sDados = uCtrlArq.ReadToEnd()
                                    uCtrlArq.Close()
                                    ' The final file goes to the Autorizados subfolder, named from
                                    ' the identifier with "-procInutNFe.xml".
                                    ctrlArqProc = File.CreateText((sPathPro & "\Autorizados\") + vNomeArqProc)
                                    ctrlArqProc.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                                    If mnVersao = "2.00" Then
                                        ctrlArqProc.Write("<ProcInutNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">")
                                        ctrlArqProc.Write(sDados)
                                        ctrlArqProc.Write("<retInutNFe versao=""2.00"">")
                                    Else
                                        ctrlArqProc.Write("<ProcInutNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.07"">")
                                        ctrlArqProc.Write(sDados)
                                        ctrlArqProc.Write("<retInutNFe versao=""1.07"">")
                                    End If
                                    ctrlArqProc.Write("<infInut>")
                                    ' Each gFunPegaXML result is written unchanged, in this order,
                                    ' between the infInut tags of retInutNFe.
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "tpAmb"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "verAplic"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "cStat"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "xMotivo"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "cUF"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "dhRecbto"))
                                    ctrlArqProc.Write(gFunPegaXML(sXmlRet, "nProt"))
                                    ctrlArqProc.Write("</infInut>")
                                    ctrlArqProc.Write("</retInutNFe>")
                                    ctrlArqProc.Write("</ProcInutNFe>")
                                    ctrlArqProc.Close()

                                    ' The procInutNFe schema follows the same version rule as the
                                    ' request schema.
                                    If mnVersao = "2.00" Then
                                        vNomeSchema = "schemas\v2.00\procInutNFe_v2.00.xsd"
                                    Else
                                        vNomeSchema = "schemas\procInutNFe_v1.07.xsd"
                                    End If

                                    ' validação
                                    If Not mFunValidaXML((sPathPro & "\Autorizados\") + vNomeArqProc, sCaminhoLocal & "\" & vNomeSchema) Then
                                        ' A failed check here only shows a message. bRetorno stays
                                        ' True, because the range has already been accepted by the
                                        ' service.
                                        MsgBox("Erro na validação do XML (" & vNomeSchema & "): " & msErroStrCen)
                                    End If
                                Else
                                    ' The connection is closed here, and the service's status and
                                    ' reason form the returned message.
                                    gDbSys.Close()
                                    bRetorno = False
                                    vMsgErro = sStatus & "-" & sMotivo
                                    vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                                End If
                            Catch ex As Exception
                                gDbSys.Close()
                                bRetorno = False
                                vMsgErro = "Envio Retorno : " & ex.Message
                                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
                            End Try
                        End If
                    End If
                End If
            Else
                gDbSys.Close()
                bRetorno = False
                vMsgErro = "Erro ao abrir a tabela da Empresa"
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            End If
        End If

        ' bRetorno is False on every path except status 102 from the service.
        Return bRetorno

    End Function
End Class
