Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates

Partial Public Class modEnvia

    ''' <summary>
    ''' Builds the NF-e 2.00 XML of StMovNotaVda.SeqReg = vSeqReg from the tables, signs it and writes
    ''' Path\Gerados\&lt;key&gt;-nfe.xml (no XML declaration). With vSoRegeraXML it stops there: the NF-e
    ''' is already authorized and only its XML is rebuilt. Otherwise the lote is sent, its receipt is
    ''' asked for until processed, and on 100 the nfeProc goes to Path\Autorizados and the database.
    ''' </summary>
    Public Function gFunTransmiteNFE(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, ByVal vSeqReg As Integer, _
                                     ByVal vVerPro As String, ByVal vtpEmis As String, ByRef vMsgErro As String, ByVal vSoRegeraXML As Boolean, _
                                     Optional ByVal vSeqEmp As Integer = 1) As Boolean

        ' The company number is set first, because every registry read keyed by gnSeqEmp below,
        ' starting with the path at 475, depends on it.
        gnSeqEmp = vSeqEmp

        ' The emission type chooses which pair of registry keys supplies the two service URLs: "1"
        ' uses the plain keys and "3" uses the _SCAN keys. These reads always use company 1. Any
        ' other value returns False before any folder, file or database work happens.
        If vtpEmis = "1" Then
            gURL_NfeRecepcao = gFunPegaRegistro("NfeRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRecepcao2.asmx", 1)
            gURL_NfeRetRecepcao = gFunPegaRegistro("NfeRetRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRetRecepcao2.asmx", 1)
        ElseIf vtpEmis = "3" Then
            gURL_NfeRecepcao = gFunPegaRegistro("NfeRecepcao_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRecepcao2/NfeRecepcao2.asmx", 1)
            gURL_NfeRetRecepcao = gFunPegaRegistro("NfeRetRecepcao_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRetRecepcao2/NfeRetRecepcao2.asmx", 1)
        Else
            vMsgErro = gFunMsgErro("Tipo de Emissão inválida", mnTipAmb, vVerPro)
            Return False
        End If

        ' The loop creates the base folder first, because its first entry is "", and then creates
        ' the Gerados, Autorizados and Temporario subfolders that the rest of the method writes
        ' into.
        Dim sPathPro As String = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        For Each sPasta As String In New String() {"", "\Gerados", "\Autorizados", "\Temporario"}
            If Not Directory.Exists(sPathPro & sPasta) Then
                My.Computer.FileSystem.CreateDirectory(sPathPro & sPasta)
            End If
        Next

        ' The environment and version are read from company 1's entries. tpAmb in the XML and in
        ' the receipt query comes from mnTipAmb.
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)

        ' AndAlso short-circuits, so the confirmation box appears only in environment "2" on a
        ' real send. Answering anything but Yes cancels the send before the database is opened.
        If mnTipAmb = "2" AndAlso Not vSoRegeraXML AndAlso MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            vMsgErro = gFunMsgErro("Cancelado pelo usuário", mnTipAmb, vVerPro)
            Return False
        End If

        ' The connection globals must be set before gSubAbreDatabase opens gDbSys. Every later
        ' exit closes gDbSys.
        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        gSubAbreDatabase()

        ' One command is reused for every query and update. Parameters are only added, never
        ' cleared, so @SeqReg stays available to the duplicates query and the UPDATE statements.
        Dim oCmd As New SqlCommand
        oCmd.Connection = gDbSys
        oCmd.Parameters.AddWithValue("@SeqReg", vSeqReg)
        oCmd.CommandText = "SELECT A.*, B.DocCGC, B.DocIES, B.RazSoc AS EmpRazSoc, B.EndNom AS EmpEndNom, B.EndNum AS EmpEndNum, B.EndBai AS EmpEndBai, " & _
                           "B.EndCid AS EmpEndCid, B.EndUFE AS EmpEndUF, B.EndCEP AS EmpEndCEP, B.NumTelEmp AS EmpNumTel, C.CodIBGE, D.CodCgcCpf, D.RazSoc AS CliRazSoc, D.CodReg, " & _
                           "D.Suframa, D.EndNom AS CliEndNom, D.EndNum AS CliEndNum, D.EndBai AS CliEndBai, D.EndCid AS CliEndCid, D.EndUF AS CliEndUF, " & _
                           "D.EndCEP AS CliEndCEP, D.NumTel AS CliNumTel " & _
                           "FROM StMovNotaVda A LEFT JOIN SysEmpresa B ON B.SeqReg = A.SeqEmp LEFT JOIN SysEstado C ON C.UF = B.EndUFE " & _
                           "LEFT JOIN StCliente D ON D.SeqReg = A.SeqCli WHERE A.SeqReg = @SeqReg"
        ' When no invoice row exists, the reader and the connection are closed before returning
        ' False.
        Dim rs As SqlDataReader = oCmd.ExecuteReader()
        If Not rs.Read() Then
            rs.Close()
            gDbSys.Close()
            vMsgErro = gFunMsgErro("Nota Fiscal não existente", mnTipAmb, vVerPro)
            Return False
        End If

        ' The stored key is kept (its cNF, tpEmis and check digit with it); a new one is composed
        ' and stored: cUF, AAMM, CNPJ, mod, serie, nNF, tpEmis, cNF, DV.
        Dim sChave As String = Trim(gFunMostra(rs, "ChaveAcesso", ""))
        Dim sCNPJ As String = gFunMostra(rs, "DocCGC", "")
        Dim scUF As String = gFunMostra(rs, "CodIBGE", "")
        Dim dEmi As Date = gFunMostra(rs, "DtaEnt", Now)
        ' A new key is built only when none is stored. Its layout puts cUF at 1-2, AAMM at 3-6,
        ' CNPJ at 7-20, mod at 21-22, serie at 23-25, nNF at 26-34, tpEmis at 35, cNF at 36-43 and
        ' the check digit at 44. This holds when cUF has two digits and the CNPJ has fourteen.
        If sChave = "" Then
            Dim scNF As String = Trim(gFunMostra(rs, "cNF", ""))
            ' A stored cNF is reused. Otherwise a random number is padded to eight digits, so 42
            ' becomes "00000042".
            If scNF = "" Then scNF = Format(New Random().Next(1, 99999999), "00000000")
            ' For example, series 1 becomes "001" and CodNot 1234 becomes "000001234".
            sChave = scUF & Format(dEmi, "yyMM") & sCNPJ & "55" & Format(Val(gFunMostra(rs, "CodSerie", "")), "000") & _
                     Format(Val(gFunMostra(rs, "CodNot", "")), "000000000") & vtpEmis & Format(Val(scNF), "00000000")
            ' The check digit is the result of mFunDigVerMod11 over the 43 characters built so
            ' far.
            sChave = sChave & mFunDigVerMod11(sChave)
        End If
        Dim sArqNFe As String = sChave & "-nfe.xml"

        ' The unsigned XML goes to Temporario. Only the signed text is written to Gerados at 725.
        Dim sArq As String = sPathPro & "\Temporario\" & sArqNFe
        Dim w As New XmlTextWriter(sArq, System.Text.Encoding.UTF8)
        w.WriteStartElement("NFe", "http://www.portalfiscal.inf.br/nfe")
        w.WriteStartElement("infNFe")
        w.WriteAttributeString("Id", "NFe" & sChave)
        w.WriteAttributeString("versao", "2.00")

        w.WriteStartElement("ide")
        w.WriteElementString("cUF", scUF)
        ' cNF, serie, nNF, tpEmis and cDV are cut from the key, so they always agree with it, even
        ' when a stored key was issued with another tpEmis.
        w.WriteElementString("cNF", Mid(sChave, 36, 8))
        w.WriteElementString("natOp", gFunRetHTML(gFunMostra(rs, "NatOperacao", "")))
        w.WriteElementString("indPag", "0")
        w.WriteElementString("mod", "55")
        ' Val strips the padding, so "001" is written as "1".
        w.WriteElementString("serie", CStr(Val(Mid(sChave, 23, 3))))
        w.WriteElementString("nNF", CStr(Val(Mid(sChave, 26, 9))))
        w.WriteElementString("dEmi", Format(dEmi, "yyyy-MM-dd"))
        ' dSaiEnt is written only when DtaSai is not null.
        If Not IsDBNull(rs("DtaSai")) Then w.WriteElementString("dSaiEnt", Format(rs("DtaSai"), "yyyy-MM-dd"))
        ' TipNot "1" gives tpNF "0". Any other value gives "1".
        w.WriteElementString("tpNF", IIf(gFunMostra(rs, "TipNot", "") = "1", "0", "1"))
        w.WriteElementString("tpImp", "1")
        w.WriteElementString("tpEmis", Mid(sChave, 35, 1))
        w.WriteElementString("cDV", Mid(sChave, 44, 1))
        w.WriteElementString("tpAmb", mnTipAmb)
        w.WriteElementString("finNFe", "1")
        w.WriteElementString("procEmi", "0")
        w.WriteElementString("verProc", vVerPro)
        ' The contingency time and justification are written only when ContdhCont is not null.
        If Not IsDBNull(rs("ContdhCont")) Then
            w.WriteElementString("dhCont", Format(rs("ContdhCont"), "yyyy-MM-ddTHH:mm:ss"))
            w.WriteElementString("xJust", gFunRetHTML(gFunMostra(rs, "ContxJust", "")))
        End If
        w.WriteEndElement()

        w.WriteStartElement("emit")
        w.WriteElementString("CNPJ", sCNPJ)
        w.WriteElementString("xNome", gFunRetHTML(gFunMostra(rs, "EmpRazSoc", "")))
        mSubEnderecoXML(w, rs, "enderEmit", "Emp")
        w.WriteElementString("IE", gFunRetornaNumero(gFunMostra(rs, "DocIES", "")))
        w.WriteEndElement()

        ' The document type is chosen by the length of the digits kept. Fourteen digits are
        ' written as CNPJ, and eleven or fewer as CPF.
        Dim sDoc As String = gFunRetornaNumero(gFunMostra(rs, "CodCgcCpf", ""))
        w.WriteStartElement("dest")
        w.WriteElementString(IIf(Len(sDoc) > 11, "CNPJ", "CPF"), sDoc)
        w.WriteElementString("xNome", gFunRetHTML(gFunMostra(rs, "CliRazSoc", "")))
        mSubEnderecoXML(w, rs, "enderDest", "Cli")
        w.WriteElementString("IE", gFunRetornaNumero(gFunMostra(rs, "CodReg", "")))
        ' ISUF is written only when Suframa is not empty.
        If gFunMostra(rs, "Suframa", "") <> "" Then w.WriteElementString("ISUF", gFunMostra(rs, "Suframa", ""))
        w.WriteEndElement()

        ' Header values kept for the totals, transport, duplicates and the database updates below.
        Dim oCab As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Every column is copied before the reader is closed, because the reader is reopened for
        ' the items and the header fields are still needed for totals, transport and observations.
        ' A null column becomes "".
        For i As Integer = 0 To rs.FieldCount - 1
            oCab(rs.GetName(i)) = gFunMostra(rs, rs.GetName(i), "")
        Next
        ' The reader must be closed here, because the same command and connection run the next
        ' query.
        rs.Close()

        oCmd.Parameters.AddWithValue("@SeqEmp", oCab("SeqEmp"))
        oCmd.Parameters.AddWithValue("@CodLoj", oCab("CodLoj"))
        oCmd.Parameters.AddWithValue("@CodMov", oCab("CodMov"))
        oCmd.CommandText = "SELECT I.*, P.CodInt, P.UN, F.CodClasExt FROM StMovItemVda I LEFT JOIN StCadPro P ON P.CodPrd = I.CodMat " & _
                           "LEFT JOIN SysClasFiscal F ON F.CodClas = I.ClasFis WHERE I.SeqEmp = @SeqEmp AND I.CodLoj = @CodLoj AND I.CodMov = @CodMov " & _
                           "AND (I.TipMov = 'VEND' OR I.TipMov = 'VDAF') ORDER BY I.SeqOrdDoc"
        ' Items are numbered from 1 in SeqOrdDoc order. Only VEND and VDAF movements are included.
        rs = oCmd.ExecuteReader()
        Dim nItem As Integer = 0
        While rs.Read()
            nItem = nItem + 1
            w.WriteStartElement("det")
            w.WriteAttributeString("nItem", CStr(nItem))
            w.WriteStartElement("prod")
            w.WriteElementString("cProd", gFunMostra(rs, "CodInt", ""))
            w.WriteElementString("cEAN", "")
            w.WriteElementString("xProd", gFunRetHTML(gFunMostra(rs, "Descricao", "")))
            w.WriteElementString("NCM", gFunRetornaNumero(gFunMostra(rs, "CodClasExt", "")))
            ' Only the first four characters of CodCfo are kept.
            w.WriteElementString("CFOP", Mid(gFunMostra(rs, "CodCfo", ""), 1, 4))
            w.WriteElementString("uCom", gFunMostra(rs, "UN", ""))
            ' Quantities and unit prices use four decimals, and totals use two.
            w.WriteElementString("qCom", mFunValorXML(rs("Qtde"), 4))
            w.WriteElementString("vUnCom", mFunValorXML(rs("VlrUnit"), 4))
            w.WriteElementString("vProd", mFunValorXML(rs("VlrTotal"), 2))
            w.WriteElementString("cEANTrib", "")
            w.WriteElementString("uTrib", gFunMostra(rs, "UN", ""))
            w.WriteElementString("qTrib", mFunValorXML(rs("Qtde"), 4))
            w.WriteElementString("vUnTrib", mFunValorXML(rs("VlrUnit"), 4))
            ' A FlaNaoTot of 1 writes indTot "0", which marks the item as not counted in the
            ' total. Anything else writes "1".
            w.WriteElementString("indTot", IIf(gFunMostra(rs, "FlaNaoTot", 0) = 1, "0", "1"))
            w.WriteEndElement()
            ' The length of SitTrib picks the group. For example, "000" gives ICMS00 with orig "0"
            ' and CST "00", while "0102" gives ICMSSN102 with orig "0" and CSOSN "102".
            Dim sSitTrib As String = Trim(gFunMostra(rs, "SitTrib", ""))
            w.WriteStartElement("imposto")
            w.WriteStartElement("ICMS")
            w.WriteStartElement(IIf(Len(sSitTrib) > 3, "ICMSSN", "ICMS") & Mid(sSitTrib, 2))
            w.WriteElementString("orig", Mid(sSitTrib, 1, 1))
            w.WriteElementString(IIf(Len(sSitTrib) > 3, "CSOSN", "CST"), Mid(sSitTrib, 2))
            w.WriteElementString("modBC", "3")
            w.WriteElementString("vBC", mFunValorXML(rs("VlrBase"), 2))
            w.WriteElementString("pICMS", mFunValorXML(rs("PerICMS"), 2))
            w.WriteElementString("vICMS", mFunValorXML(rs("VlrICMS"), 2))
            w.WriteEndElement()
            w.WriteEndElement()
            ' The IPI group is written only when PerIPI is not zero, with the item total as its
            ' base.
            If Val(gFunMostra(rs, "PerIPI", 0)) <> 0 Then
                w.WriteStartElement("IPI")
                w.WriteElementString("cEnq", "999")
                w.WriteStartElement("IPITrib")
                w.WriteElementString("CST", "50")
                w.WriteElementString("vBC", mFunValorXML(rs("VlrTotal"), 2))
                w.WriteElementString("pIPI", mFunValorXML(rs("PerIPI"), 2))
                w.WriteElementString("vIPI", mFunValorXML(rs("VlrIPI"), 2))
                w.WriteEndElement()
                w.WriteEndElement()
            End If
            w.WriteEndElement()
            w.WriteEndElement()
        End While
        rs.Close()

        w.WriteStartElement("total")
        w.WriteStartElement("ICMSTot")
        ' Each pair maps an ICMSTot tag to a header column. An empty column name, as for vPIS and
        ' vCOFINS, writes 0.00. An empty header value also passes through Val as 0.
        For Each sPar As String() In New String()() {New String() {"vBC", "VlrBaseICM"}, New String() {"vICMS", "VlrICMS"}, New String() {"vBCST", "VlrBaseICMSSub"}, _
                                                     New String() {"vST", "VlrICMSSub"}, New String() {"vProd", "VlrBruVenda"}, New String() {"vFrete", "VlrFrete"}, _
                                                     New String() {"vSeg", "VlrSeguro"}, New String() {"vDesc", "VlrDesc"}, New String() {"vII", "VlrII"}, _
                                                     New String() {"vIPI", "VlrIPI"}, New String() {"vPIS", ""}, New String() {"vCOFINS", ""}, _
                                                     New String() {"vOutro", "VlrOutros"}, New String() {"vNF", "VlrTotal"}}
            w.WriteElementString(sPar(0), mFunValorXML(If(sPar(1) = "", 0, oCab(sPar(1))), 2))
        Next
        w.WriteEndElement()
        w.WriteEndElement()

        w.WriteStartElement("transp")
        ' FreCta "1" gives modFrete "0". Any other value gives "1".
        w.WriteElementString("modFrete", IIf(oCab("FreCta") = "1", "0", "1"))
        ' The carrier block is written only when a carrier name exists. Its CNPJ/CPF choice
        ' follows the same length rule as the recipient.
        If oCab("FreNom") <> "" Then
            w.WriteStartElement("transporta")
            If oCab("FreCGCCPF") <> "" Then w.WriteElementString(IIf(Len(gFunRetornaNumero(oCab("FreCGCCPF"))) > 11, "CNPJ", "CPF"), gFunRetornaNumero(oCab("FreCGCCPF")))
            w.WriteElementString("xNome", gFunRetHTML(oCab("FreNom")))
            If oCab("FreIE") <> "" Then w.WriteElementString("IE", oCab("FreIE"))
            w.WriteElementString("xEnder", gFunRetHTML(oCab("FreEndNom")))
            w.WriteElementString("xMun", gFunRetHTML(oCab("FreEndMun")))
            w.WriteElementString("UF", oCab("FreEndUF"))
            w.WriteEndElement()
        End If
        ' The vehicle block depends only on the plate, not on a carrier being present.
        If oCab("FrePlaca") <> "" Then
            w.WriteStartElement("veicTransp")
            w.WriteElementString("placa", oCab("FrePlaca"))
            w.WriteElementString("UF", oCab("FreUfPlaca"))
            w.WriteEndElement()
        End If
        w.WriteStartElement("vol")
        ' Volume quantities have no decimals, while net and gross weights have three.
        w.WriteElementString("qVol", mFunValorXML(oCab("FreQtd"), 0))
        w.WriteElementString("esp", gFunRetHTML(oCab("FreEsp")))
        w.WriteElementString("marca", gFunRetHTML(oCab("FreMarca")))
        w.WriteElementString("nVol", gFunRetHTML(oCab("FreNum")))
        w.WriteElementString("pesoL", mFunValorXML(oCab("PesLiq"), 3))
        w.WriteElementString("pesoB", mFunValorXML(oCab("PesBru"), 3))
        w.WriteEndElement()
        w.WriteEndElement()

        ' The duplicates are those that the DANFE prints: the invoice's (or its order's) FinOprRecCobr rows and its StMovFatura rows
        oCmd.CommandText = "SELECT C.SeuNum, C.Data, C.Valor FROM StMovNotaVda N " & _
                           "LEFT JOIN StMovPedVenda P ON P.SeqEmp = N.SeqEmpOrc AND P.CodLoj = N.CodLojOrc AND P.CodMov = N.CodMovOrc " & _
                           "LEFT JOIN FinOprRecCobr C ON C.SeqEmp = N.SeqEmp AND C.CodLoj = N.CodLoj AND " & _
                           "((P.SeqReg IS NULL AND SUBSTRING(C.CodRec,1,2) = 'NF' AND CONVERT(int,SUBSTRING(C.CodRec,3,8)) = N.SeqReg) OR " & _
                           "(P.SeqReg IS NOT NULL AND SUBSTRING(C.CodRec,1,2) = 'PV' AND CONVERT(int,SUBSTRING(C.CodRec,3,7)) = P.SeqReg)) " & _
                           "WHERE N.SeqReg = @SeqReg AND COALESCE(C.Valor,0) <> 0 " & _
                           "UNION SELECT SeuNum, Data, Valor FROM StMovFatura WHERE SeqNot = @SeqReg ORDER BY Data"
        ' UNION drops identical rows from the two sources, and ORDER BY Data sorts the combined
        ' list. With no rows at all, the cobr group is left out.
        rs = oCmd.ExecuteReader()
        If rs.HasRows Then
            w.WriteStartElement("cobr")
            While rs.Read()
                w.WriteStartElement("dup")
                w.WriteElementString("nDup", gFunMostra(rs, "SeuNum", ""))
                w.WriteElementString("dVenc", Format(rs("Data"), "yyyy-MM-dd"))
                w.WriteElementString("vDup", mFunValorXML(rs("Valor"), 2))
                w.WriteEndElement()
            End While
            w.WriteEndElement()
        End If
        rs.Close()

        ' infAdic is written only when ObsNota is not empty.
        If oCab("ObsNota") <> "" Then
            w.WriteStartElement("infAdic")
            w.WriteElementString("infCpl", gFunRetHTML(oCab("ObsNota")))
            w.WriteEndElement()
        End If

        ' These two calls close infNFe and NFe. Close then flushes the file, which must happen
        ' before ReadAllText at 720.
        w.WriteEndElement()
        w.WriteEndElement()
        w.Close()

        ' Assinatura do infNFe com o certificado da empresa
        Dim sErroCert As String = ""
        ' The certificate is looked up by the name stored under "cert". On a lookup error, the
        ' stored name is cleared before returning False.
        Dim oCert As X509Certificate2 = New AssinaXML.Certificado().BuscaNome(gFunPegaRegistro("cert", "", gnSeqEmp), sErroCert)
        If sErroCert <> "" Then
            gFunGravaRegistro("cert", "", gnSeqEmp)
            gDbSys.Close()
            vMsgErro = gFunMsgErro("Erro na assinatura eletronica: " & sErroCert, mnTipAmb, vVerPro)
            Return False
        End If
        Dim oAssina As New AssinaXML.AssinaturaDigital
        ' A nonzero result from Assinar is treated as failure. XMLStringAssinado is then reused
        ' for the Gerados file, the lote and the nfeProc.
        If oAssina.Assinar(File.ReadAllText(sArq), "infNFe", oCert) <> 0 Then
            gDbSys.Close()
            vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
            Return False
        End If
        File.WriteAllText(sPathPro & "\Gerados\" & sArqNFe, oAssina.XMLStringAssinado)

        ' The key and cNF are saved before the regenerate-only exit, so a later send rebuilds the
        ' same key from the stored value.
        oCmd.Parameters.AddWithValue("@ChaveAcesso", sChave)
        oCmd.Parameters.AddWithValue("@cNF", Mid(sChave, 36, 8))
        oCmd.CommandText = "UPDATE StMovNotaVda SET ChaveAcesso = @ChaveAcesso, cNF = @cNF WHERE SeqReg = @SeqReg"
        oCmd.ExecuteNonQuery()

        ' In regenerate-only mode, the method returns True here with a message, without sending
        ' anything.
        If vSoRegeraXML Then
            gDbSys.Close()
            vMsgErro = gFunMsgErro("XML da NFe regerado", mnTipAmb, vVerPro)
            Return True
        End If

        ' Lote de envio
        Dim sIdLote As String = Format(Now, "yyMMddHHmmss")
        Dim sArqLote As String = sPathPro & "\Temporario\" & sChave & "-env-lot.xml"
        ' The signed NFe is concatenated straight into enviNFe. This gives a well-formed document
        ' only because the signed text carries no XML declaration of its own.
        File.WriteAllText(sArqLote, "<?xml version=""1.0"" encoding=""UTF-8"" ?><enviNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00""><idLote>" & _
                          sIdLote & "</idLote>" & oAssina.XMLStringAssinado & "</enviNFe>")
        ' The lote is checked against the local schema before sending. msErroStrCen holds the
        ' message that mFunValidaXML trimmed.
        If Not mFunValidaXML(sArqLote, My.Application.Info.DirectoryPath & "\schemas\v2.00\enviNFe_v2.00.xsd") Then
            gDbSys.Close()
            vMsgErro = gFunMsgErro("Erro na validação do XML (schemas\v2.00\enviNFe_v2.00.xsd): " & msErroStrCen, mnTipAmb, vVerPro)
            Return False
        End If

        ' The same header, with the emitter's cUF and version "2.00", is given to both the send
        ' and the receipt services.
        Dim oCabec As New nfeCabecMsg
        oCabec.cUF = scUF
        oCabec.versaoDados = "2.00"
        Dim oRet As Object
        Dim cStat As String, xMotivo As String
        Try
            Dim oDoc As New XmlDocument
            oDoc.Load(sArqLote)
            Dim oRecepcao As New NfeRecepcao2
            oRecepcao.ClientCertificates.Add(oCert)
            oRecepcao.nfeCabecMsgValue = oCabec
            ' oRet is an Object, so GetElementsByTagName is resolved at run time under Option
            ' Strict Off.
            oRet = oRecepcao.nfeRecepcaoLote2(oDoc.DocumentElement)
            cStat = oRet.GetElementsByTagName("cStat").Item(0).InnerText
            xMotivo = oRet.GetElementsByTagName("xMotivo").Item(0).InnerText
            ' Any status other than 103 ends the send with the service's code and reason.
            If cStat <> "103" Then
                gDbSys.Close()
                vMsgErro = gFunMsgErro(cStat & "-" & xMotivo, mnTipAmb, vVerPro)
                Return False
            End If
            Dim snRec As String = oRet.GetElementsByTagName("nRec").Item(0).InnerText
            ' tMed is used as the pause in seconds before each receipt query. A value of 0 means
            ' no pause.
            Dim ntMed As Integer = Val(oRet.GetElementsByTagName("tMed").Item(0).InnerText)
            ' The lote id, receipt number and wait time are stored before polling, so they stay
            ' recorded even if the polling fails.
            oCmd.Parameters.AddWithValue("@idLote", sIdLote)
            oCmd.Parameters.AddWithValue("@nRec", snRec)
            oCmd.Parameters.AddWithValue("@tMed", ntMed)
            oCmd.CommandText = "UPDATE StMovNotaVda SET idLote = @idLote, nRec = @nRec, tMed = @tMed WHERE SeqReg = @SeqReg"
            oCmd.ExecuteNonQuery()

            ' Consulta do recibo até o lote ser processado (105 = em processamento)
            Dim sArqRec As String = sPathPro & "\Temporario\" & sChave & "-ped-rec.xml"
            File.WriteAllText(sArqRec, "<consReciNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00""><tpAmb>" & mnTipAmb & "</tpAmb><nRec>" & snRec & "</nRec></consReciNFe>")
            Dim oRetRecepcao As New NfeRetRecepcao2
            oRetRecepcao.ClientCertificates.Add(oCert)
            oRetRecepcao.nfeCabecMsgValue = oCabec
            Dim nTentativa As Integer = 0
            ' The receipt is queried at most ten times. Each query follows a busy-wait of ntMed
            ' seconds, so a tMed of 3 can block the thread for about 30 seconds. Any status other
            ' than 105 ends the loop at once.
            Do
                mSubPausa(ntMed)
                oDoc.Load(sArqRec)
                oRet = oRetRecepcao.nfeRetRecepcao2(oDoc.DocumentElement)
                cStat = oRet.GetElementsByTagName("cStat").Item(0).InnerText
                nTentativa = nTentativa + 1
            Loop While cStat = "105" And nTentativa < 10
            ' A lote still at 105 after ten tries also fails here, with the last reason returned.
            If cStat <> "104" Then
                gDbSys.Close()
                vMsgErro = gFunMsgErro(cStat & "-" & oRet.GetElementsByTagName("xMotivo").Item(0).InnerText, mnTipAmb, vVerPro)
                Return False
            End If
        Catch ex As Exception
            gDbSys.Close()
            vMsgErro = gFunMsgErro("Envio Retorno : " & ex.Message, mnTipAmb, vVerPro)
            Return False
        End Try

        ' Protocolo da NF-e
        Dim oProt As Object = oRet.GetElementsByTagName("protNFe").Item(0)
        cStat = oProt.GetElementsByTagName("cStat").Item(0).InnerText
        xMotivo = oProt.GetElementsByTagName("xMotivo").Item(0).InnerText
        ' vMsgErro receives the protocol status on every path, including success.
        vMsgErro = gFunMsgErro(cStat & "-" & xMotivo, mnTipAmb, vVerPro)
        If cStat <> "100" Then
            gDbSys.Close()
            Return False
        End If

        ' The authorized file joins the signed NFe and its protocol under nfeProc.
        File.WriteAllText(sPathPro & "\Autorizados\" & sArqNFe, "<?xml version=""1.0"" encoding=""UTF-8"" ?><nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">" & _
                          oAssina.XMLStringAssinado & oProt.OuterXml & "</nfeProc>")
        ' A schema failure here only shows a message and skips mSubGravaXMLAut. The database is
        ' still marked below.
        If Not mFunValidaXML(sPathPro & "\Autorizados\" & sArqNFe, My.Application.Info.DirectoryPath & "\schemas\v2.00\procNFe_v2.00.xsd") Then
            MsgBox("Erro na validação do XML (schemas\v2.00\procNFe_v2.00.xsd): " & msErroStrCen)
        Else
            mSubGravaXMLAut(vSeqReg, sPathPro & "\Autorizados\" & sArqNFe)
        End If

        oCmd.Parameters.AddWithValue("@DigVal", oProt.GetElementsByTagName("digVal").Item(0).InnerText)
        ' The "T" between date and time is replaced with a space before CDate converts the value.
        oCmd.Parameters.AddWithValue("@dhRecbto", CDate(Replace(oProt.GetElementsByTagName("dhRecbto").Item(0).InnerText, "T", " ")))
        oCmd.Parameters.AddWithValue("@vnProt", oProt.GetElementsByTagName("nProt").Item(0).InnerText)
        oCmd.Parameters.AddWithValue("@MotivoNFe", cStat & "-" & xMotivo)
        ' Setting StatusNFE to 99 puts it at 5 or above, so mSubBeginPrintDanfe no longer prints
        ' this invoice as a draft.
        oCmd.CommandText = "UPDATE StMovNotaVda SET StatusNFE = 99, DigVal = @DigVal, dhRecbto = @dhRecbto, vnProt = @vnProt, MotivoNFe = @MotivoNFe WHERE SeqReg = @SeqReg"
        oCmd.ExecuteNonQuery()
        gDbSys.Close()
        Return True

    End Function

    ''' <summary>The address element vTag from the columns whose names start with vPrefixo.</summary>
    Private Sub mSubEnderecoXML(ByVal w As XmlTextWriter, ByVal rs As SqlDataReader, ByVal vTag As String, ByVal vPrefixo As String)
        ' The prefix must match the column aliases of the header query. For example, "Cli" reads
        ' CliEndNom, CliEndUF and CliNumTel.
        w.WriteStartElement(vTag)
        w.WriteElementString("xLgr", gFunRetHTML(gFunMostra(rs, vPrefixo & "EndNom", "")))
        w.WriteElementString("nro", gFunMostra(rs, vPrefixo & "EndNum", ""))
        w.WriteElementString("xBairro", gFunRetHTML(gFunMostra(rs, vPrefixo & "EndBai", "")))
        w.WriteElementString("xMun", gFunRetHTML(gFunMostra(rs, vPrefixo & "EndCid", "")))
        w.WriteElementString("UF", gFunMostra(rs, vPrefixo & "EndUF", ""))
        w.WriteElementString("CEP", gFunRetornaNumero(gFunMostra(rs, vPrefixo & "EndCEP", "")))
        ' The country is always written as the fixed code and name, whatever the address columns
        ' hold.
        w.WriteElementString("cPais", "1058")
        w.WriteElementString("xPais", "BRASIL")
        w.WriteElementString("fone", gFunRetornaNumero(gFunMostra(rs, vPrefixo & "NumTel", "")))
        w.WriteEndElement()
    End Sub

    ''' <summary>A number as the NF-e writes it: "." as decimal separator, vCasas decimals.</summary>
    Private Function mFunValorXML(ByVal vValor As Object, ByVal vCasas As Integer) As String
        ' Nothing and DBNull become "0", so they are written as zero with the requested decimals.
        Dim sValor As String = If(vValor Is Nothing OrElse IsDBNull(vValor), "0", CStr(vValor))
        ' A comma is changed to a dot before Val, and again after Format, so the output does not
        ' depend on the culture. For example, "1,5" with two decimals becomes "1.50", and with
        ' vCasas 0 the pattern is "0".
        Return Replace(Format(Val(Replace(sValor, ",", ".")), If(vCasas = 0, "0", "0." & New String("0"c, vCasas))), ",", ".")
    End Function

End Class
