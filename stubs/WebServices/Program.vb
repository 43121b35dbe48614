' Stand-in for the tax authority's NF-e web services and the web-log service (validaempresa):
' one HTTP SOAP server on 127.0.0.1. It answers SOAP 1.2 (document/literal bare, nfeDadosMsg) and
' SOAP 1.1 (the 1.0x string methods and gravalog) from what it holds in its state folder: the
' NF-e it authorized (protocol, digest value), their cancellations and events, the inutilized
' ranges, the lotes received; a taxpayer registry read from a data file; a log file that gravalog
' appends to. Signed requests have their XML signature checked.
'   WebServices <port> <stateDir> <registryFile>
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography.Xml

Module Program

    Private Const NFe As String = "http://www.portalfiscal.inf.br/nfe"
    Private estado As String
    Private cadastro As String

    Sub Main(args As String())
        estado = args(1)
        cadastro = args(2)
        Directory.CreateDirectory(estado)
        Dim l As New HttpListener
        ' The listener takes plain HTTP on the loopback address and asks for no client
        ' certificate, whereas the real NF-e services are reached over HTTPS with mutual TLS using
        ' the taxpayer's digital certificate.
        l.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        l.Start()
        Console.WriteLine("Web services stand-in on 127.0.0.1:" & args(0) & ", state in " & estado)
        While True
            Dim ctx = l.GetContext()
            Try
                Atende(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                ctx.Response.StatusCode = 500
                ctx.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Atende(ctx As HttpListenerContext)
        Dim req As New XmlDocument With {.PreserveWhitespace = True}
        ' The message is loaded but not validated against the published XML schemas; the real
        ' services check every message against its XSD and reject any message that fails.
        req.Load(ctx.Request.InputStream)
        Dim env = req.DocumentElement
        Dim soap = env.NamespaceURI
        Dim corpo = env.GetElementsByTagName("Body", soap)(0)
        Dim op = DirectCast(corpo.FirstChild, XmlElement)
        While op IsNot Nothing AndAlso op.NodeType <> XmlNodeType.Element
            op = op.NextSibling
        End While
        Dim resposta As String
        If op.LocalName = "nfeDadosMsg" Then
            ' SOAP 1.2, bare: the message is the child of nfeDadosMsg; the operation is in the action.
            Dim ns = op.NamespaceURI
            Dim servico = ns.Substring(ns.LastIndexOf("/") + 1)
            Dim msg = DirectCast(op.SelectSingleNode("*"), XmlElement)
            Dim r = Responde(servico, msg)
            resposta = "<" & Operacao(servico) & "Result xmlns=""" & ns & """>" & r & "</" & Operacao(servico) & "Result>"
        ElseIf op.NamespaceURI = "http://tempuri.org/" Then
            Dim campos = op.ChildNodes.OfType(Of XmlElement).Select(Function(e) e.LocalName & "=" & e.InnerText)
            File.AppendAllText(Path.Combine(estado, "gravalog.log"), Date.Now.ToString("s") & " " & op.LocalName & " " & String.Join(" | ", campos) & vbLf)
            resposta = "<" & op.LocalName & "Response xmlns=""http://tempuri.org/"" />"
        Else
            ' SOAP 1.1 wrapped string methods of the 1.0x layouts: nfeCabecMsg and nfeDadosMsg as text.
            Dim dados As New XmlDocument
            dados.LoadXml(op.Item("nfeDadosMsg", op.NamespaceURI).InnerText)
            Dim ns = op.NamespaceURI
            Dim r = Responde(ns.Substring(ns.LastIndexOf("/") + 1), dados.DocumentElement)
            resposta = "<" & op.LocalName & "Response xmlns=""" & ns & """><" & op.LocalName & "Result>" & Net.WebUtility.HtmlEncode(r) & "</" & op.LocalName & "Result></" & op.LocalName & "Response>"
        End If
        Dim texto = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & soap & """><soap:Body>" & resposta & "</soap:Body></soap:Envelope>"
        Dim b = Encoding.UTF8.GetBytes(texto)
        ctx.Response.ContentType = If(soap.Contains("2003"), "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    Private Function Operacao(servico As String) As String
        Select Case servico
            Case "CadConsultaCadastro2" : Return "consultaCadastro2"
            Case "NfeRecepcao2" : Return "nfeRecepcaoLote2"
            Case "NfeRetRecepcao2" : Return "nfeRetRecepcao2"
            Case "NfeConsulta2" : Return "nfeConsultaNF2"
            Case "NfeCancelamento2" : Return "nfeCancelamentoNF2"
            Case "NfeInutilizacao2" : Return "nfeInutilizacaoNF2"
            Case "RecepcaoEvento" : Return "nfeRecepcaoEvento"
        End Select
        Return servico
    End Function

    ''' <summary>The service's answer (its message XML) to one request message.</summary>
    Private Function Responde(servico As String, msg As XmlElement) As String
        Select Case servico
            Case "CadConsultaCadastro2", "CadConsultaCadastro"
                Return ConsultaCadastro(msg)
            Case "NfeRecepcao2" : Return RecebeLote(msg)
            Case "NfeRetRecepcao2" : Return RetornoLote(msg)
            Case "NfeConsulta2" : Return ConsultaSituacao(msg)
            Case "NfeCancelamento2", "NfeCancelamento" : Return Cancela(msg)
            Case "NfeInutilizacao2", "NfeInutilizacao" : Return Inutiliza(msg)
            Case "RecepcaoEvento" : Return RecebeEventos(msg)
        End Select
        Throw New NotSupportedException(servico)
    End Function

    Private Function Texto(e As XmlElement, nome As String) As String
        Dim n = e.GetElementsByTagName(nome, NFe)
        Return If(n.Count = 0, "", n(0).InnerText)
    End Function

    Private Function ConsultaCadastro(msg As XmlElement) As String
        Dim versao = msg.GetAttribute("versao")
        Dim uf = Texto(msg, "UF")
        Dim doc = Texto(msg, "CNPJ") & Texto(msg, "CPF")
        Dim tag = If(Texto(msg, "CNPJ") <> "", "CNPJ", "CPF")
        Dim achados = File.ReadAllLines(cadastro).Where(Function(l) Not l.StartsWith("#")).Select(Function(l) l.Split(";"c)).
            Where(Function(c) c.Length >= 5 AndAlso c(0) = uf AndAlso c(1) = doc).ToList()
        Dim sb As New StringBuilder
        ' verAplic is always this fixed text, whereas the real service reports the version of its
        ' own application.
        sb.Append("<retConsCad versao=""" & versao & """ xmlns=""" & NFe & """><infCons><verAplic>STANDIN</verAplic>")
        If achados.Count = 0 Then
            sb.Append("<cStat>259</cStat><xMotivo>Rejeição: " & tag & " da consulta não cadastrado como contribuinte na UF</xMotivo>")
        Else
            sb.Append("<cStat>111</cStat><xMotivo>Consulta cadastro com uma ocorrência</xMotivo>")
        End If
        sb.Append("<UF>" & uf & "</UF><" & tag & ">" & doc & "</" & tag & "><dhCons>" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss") & "</dhCons>")
        For Each c In achados
            ' Each infCad holds only IE, document, UF, situation and name; the real consultation
            ' answer also carries further registry fields, such as the address.
            sb.Append("<infCad><IE>" & c(2) & "</IE><" & tag & ">" & c(1) & "</" & tag & "><UF>" & c(0) & "</UF><cSit>" & c(4) & "</cSit><xNome>" & Net.WebUtility.HtmlEncode(c(3)) & "</xNome></infCad>")
        Next
        sb.Append("</infCons></retConsCad>")
        Return sb.ToString()
    End Function
#Region "State"

    Private Function Arquivo(ParamArray partes As String()) As String
        Dim p = Path.Combine({estado}.Concat(partes).ToArray())
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        Return p
    End Function

    Private Function Le(arq As String) As String
        Return If(File.Exists(arq), File.ReadAllText(arq), Nothing)
    End Function

    ''' <summary>The next protocol number: 1, cUF, year, then a 10-digit sequence.</summary>
    Private Function NovoProtocolo(cUF As String) As String
        Dim arq = Arquivo("protocolo.seq")
        Dim n = If(File.Exists(arq), Long.Parse(File.ReadAllText(arq)), 0) + 1
        File.WriteAllText(arq, n.ToString())
        Return "1" & cUF.PadLeft(2, "0"c) & Date.Now.ToString("yy") & n.ToString("0000000000")
    End Function

    Private Function Agora() As String
        Return Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")
    End Function

    Private Function Motivo(cStat As String) As String
        Select Case cStat
            Case "100" : Return "Autorizado o uso da NF-e"
            Case "101" : Return "Cancelamento de NF-e homologado"
            Case "102" : Return "Inutilização de número homologado"
            Case "103" : Return "Lote recebido com sucesso"
            Case "104" : Return "Lote processado"
            Case "106" : Return "Lote não localizado"
            Case "128" : Return "Lote de Evento Processado"
            Case "135" : Return "Evento registrado e vinculado a NF-e"
            Case "204" : Return "Rejeição: Duplicidade de NF-e"
            Case "206" : Return "Rejeição: NF-e já está inutilizada na Base de dados da SEFAZ"
            Case "217" : Return "Rejeição: NF-e não consta na base de dados da SEFAZ"
            Case "218" : Return "Rejeição: NF-e já está cancelada na base de dados da SEFAZ"
            Case "222" : Return "Rejeição: Protocolo de Autorização de Uso difere do cadastrado"
            Case "241" : Return "Rejeição: Um número da faixa já foi utilizado"
            Case "253" : Return "Rejeição: Digito Verificador da chave de acesso composta inválida"
            Case "256" : Return "Rejeição: Uma NF-e da faixa já está inutilizada na Base de dados da SEFAZ"
            Case "297" : Return "Rejeição: Assinatura difere do calculado"
            Case "502" : Return "Rejeição: Erro na Chave de Acesso - Campo Id não corresponde à concatenação dos campos correspondentes"
            Case "573" : Return "Rejeição: Duplicidade de Evento"
            Case "574" : Return "Rejeição: O autor do evento diverge do emissor da NF-e"
        End Select
        Return "Rejeição"
    End Function

    Private Function Status(cStat As String) As String
        Return "<cStat>" & cStat & "</cStat><xMotivo>" & Motivo(cStat) & "</xMotivo>"
    End Function

    ''' <summary>True when the element holds a valid enveloped XML signature of its signed child.</summary>
    Private Function AssinaturaOk(e As XmlElement) As Boolean
        Dim doc As New XmlDocument With {.PreserveWhitespace = True}
        doc.LoadXml(e.OuterXml)
        Dim sig = doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
        If sig.Count <> 1 Then Return False
        Dim sx As New SignedXml(doc)
        sx.LoadXml(DirectCast(sig(0), XmlElement))
        Try
            Return sx.CheckSignature()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Mod-11 check digit of the 43-digit key body (weights 2 to 9 from the right).</summary>
    Private Function DigitoChave(corpo As String) As String
        Dim soma = 0, peso = 2
        For i = corpo.Length - 1 To 0 Step -1
            soma += (AscW(corpo(i)) - 48) * peso
            peso = If(peso = 9, 2, peso + 1)
        Next
        Dim r = soma Mod 11
        Return If(r < 2, "0", (11 - r).ToString())
    End Function

    Private Function Inutilizado(cnpj As String, serie As String, numero As Long) As Boolean
        Dim arq = Arquivo("inut", cnpj & "-" & CInt(Val(serie)) & ".txt")
        If Not File.Exists(arq) Then Return False
        Return File.ReadAllLines(arq).Select(Function(l) l.Split("-"c)).Any(Function(f) numero >= Long.Parse(f(0)) AndAlso numero <= Long.Parse(f(1)))
    End Function

    Private Function Elemento(e As XmlElement, nome As String) As XmlElement
        Return DirectCast(e.GetElementsByTagName(nome, NFe)(0), XmlElement)
    End Function

#End Region

#Region "Operations"

    ''' <summary>enviNFe: checks each NF-e (signature, key, duplicates) and answers with a receipt.</summary>
    Private Function RecebeLote(msg As XmlElement) As String
        Dim protocolos As New StringBuilder
        Dim cUF = ""
        ' Each lote is fully processed here during reception, so a later consReciNFe gets 104 with
        ' every protocol at once; the real service may answer that the lote is still being
        ' processed until it finishes.
        For Each nota As XmlElement In msg.GetElementsByTagName("NFe", NFe)
            Dim inf = Elemento(nota, "infNFe"), ide = Elemento(nota, "ide"), emit = Elemento(nota, "emit")
            Dim chave = inf.GetAttribute("Id").Replace("NFe", "")
            cUF = Texto(ide, "cUF")
            Dim dEmi = Texto(ide, "dEmi")
            Dim corpo = cUF & Mid(dEmi, 3, 2) & Mid(dEmi, 6, 2) & Texto(emit, "CNPJ") & Texto(ide, "mod") & Texto(ide, "serie").PadLeft(3, "0"c) &
                        Texto(ide, "nNF").PadLeft(9, "0"c) & Texto(ide, "tpEmis") & Texto(ide, "cNF").PadLeft(8, "0"c)
            Dim dig = nota.GetElementsByTagName("DigestValue", SignedXml.XmlDsigNamespaceUrl)
            Dim digVal = If(dig.Count = 0, "", dig(0).InnerText)
            Dim cStat As String
            ' Only the signature's cryptographic consistency is checked here, using the key
            ' carried in the signature, while the real service also validates the signer's
            ' certificate and its chain.
            If Not AssinaturaOk(nota) Then
                cStat = "297"
            ElseIf chave.Length <> 44 OrElse chave.Substring(0, 43) <> corpo Then
                cStat = "502"
            ElseIf chave.Substring(43) <> DigitoChave(corpo) OrElse Texto(ide, "cDV") <> chave.Substring(43) Then
                cStat = "253"
            ElseIf File.Exists(Arquivo("nfe", chave & ".xml")) Then
                cStat = "204"
            ElseIf Inutilizado(Texto(emit, "CNPJ"), Texto(ide, "serie"), CLng(Val(Texto(ide, "nNF")))) Then
                cStat = "206"
            Else
                cStat = "100"
            End If
            Dim nProt = If(cStat = "100", "<nProt>" & NovoProtocolo(cUF) & "</nProt><digVal>" & digVal & "</digVal>", "")
            Dim prot = "<protNFe versao=""2.00""><infProt><tpAmb>" & Texto(ide, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic><chNFe>" & chave &
                       "</chNFe><dhRecbto>" & Agora() & "</dhRecbto>" & nProt & Status(cStat) & "</infProt></protNFe>"
            If cStat = "100" Then File.WriteAllText(Arquivo("nfe", chave & ".xml"), prot)
            protocolos.Append(prot)
        Next
        Dim nRec = NovoProtocolo(cUF)
        File.WriteAllText(Arquivo("lotes", nRec & ".xml"), "<cUF>" & cUF & "</cUF>" & protocolos.ToString())
        ' tMed, the expected processing time, is always 1 here, whatever the size of the lote,
        ' unlike the real service, which reports an estimate.
        Return "<retEnviNFe versao=""2.00"" xmlns=""" & NFe & """><tpAmb>" & Texto(msg, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic>" & Status("103") &
               "<cUF>" & cUF & "</cUF><dhRecbto>" & Agora() & "</dhRecbto><infRec><nRec>" & nRec & "</nRec><tMed>1</tMed></infRec></retEnviNFe>"
    End Function

    ''' <summary>consReciNFe: the protocols of a lote received before.</summary>
    Private Function RetornoLote(msg As XmlElement) As String
        Dim nRec = Texto(msg, "nRec")
        Dim lote = Le(Arquivo("lotes", nRec & ".xml"))
        Dim inicio = "<retConsReciNFe versao=""2.00"" xmlns=""" & NFe & """><tpAmb>" & Texto(msg, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic><nRec>" & nRec & "</nRec>"
        If lote Is Nothing Then Return inicio & Status("106") & "</retConsReciNFe>"
        Return inicio & Status("104") & lote & "</retConsReciNFe>"
    End Function

    ''' <summary>consSitNFe: the NF-e's authorization, cancellation and events.</summary>
    Private Function ConsultaSituacao(msg As XmlElement) As String
        Dim chave = Texto(msg, "chNFe")
        Dim prot = Le(Arquivo("nfe", chave & ".xml"))
        Dim sb As New StringBuilder("<retConsSitNFe versao=""2.01"" xmlns=""" & NFe & """><tpAmb>" & Texto(msg, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic>")
        If prot Is Nothing Then Return sb.ToString() & Status("217") & "<cUF>" & Mid(chave, 1, 2) & "</cUF><chNFe>" & chave & "</chNFe></retConsSitNFe>"
        Dim canc = Le(Arquivo("nfe", chave & ".canc"))
        Dim eventos = Directory.GetFiles(Path.GetDirectoryName(Arquivo("nfe", "x")), chave & "-ev-*.xml").OrderBy(Function(f) f).ToList()
        Dim cancelada = canc IsNot Nothing OrElse eventos.Any(Function(f) f.Contains("-ev-110111-"))
        sb.Append(Status(If(cancelada, "101", "100")) & "<cUF>" & Mid(chave, 1, 2) & "</cUF><chNFe>" & chave & "</chNFe>" & prot)
        If canc IsNot Nothing Then sb.Append(canc)
        For Each f In eventos
            sb.Append(File.ReadAllText(f))
        Next
        Return sb.Append("</retConsSitNFe>").ToString()
    End Function

    Private Function Autorizacao(chave As String) As XmlElement
        Dim prot = Le(Arquivo("nfe", chave & ".xml"))
        If prot Is Nothing Then Return Nothing
        Dim d As New XmlDocument
        d.LoadXml(prot.Replace("<protNFe ", "<protNFe xmlns=""" & NFe & """ "))
        Return d.DocumentElement
    End Function

    Private Function Cancelada(chave As String) As Boolean
        Return File.Exists(Arquivo("nfe", chave & ".canc")) OrElse File.Exists(Arquivo("nfe", chave & "-ev-110111-01.xml"))
    End Function

    ''' <summary>cancNFe (2.00 and 1.07): cancels an authorized NF-e whose protocol matches.</summary>
    Private Function Cancela(msg As XmlElement) As String
        Dim chave = Texto(msg, "chNFe")
        Dim aut = Autorizacao(chave)
        Dim cStat As String
        If Not AssinaturaOk(msg) Then
            cStat = "297"
        ElseIf aut Is Nothing Then
            cStat = "217"
        ElseIf Cancelada(chave) Then
            cStat = "218"
        ElseIf Texto(aut, "nProt") <> Texto(msg, "nProt") Then
            cStat = "222"
        Else
            cStat = "101"
        End If
        Dim versao = msg.GetAttribute("versao")
        Dim ret = "<retCancNFe versao=""" & versao & """><infCanc><tpAmb>" & Texto(msg, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic>" & Status(cStat) &
                  "<cUF>" & Mid(chave, 1, 2) & "</cUF><chNFe>" & chave & "</chNFe>"
        If cStat = "101" Then
            ret &= "<dhRecbto>" & Agora() & "</dhRecbto><nProt>" & NovoProtocolo(Mid(chave, 1, 2)) & "</nProt></infCanc></retCancNFe>"
            File.WriteAllText(Arquivo("nfe", chave & ".canc"), ret)
        Else
            ret &= "</infCanc></retCancNFe>"
        End If
        Return ret.Replace("<retCancNFe versao=""" & versao & """>", "<retCancNFe versao=""" & versao & """ xmlns=""" & NFe & """>")
    End Function

    ''' <summary>inutNFe (2.00 and 1.07): inutilizes a free number range.</summary>
    Private Function Inutiliza(msg As XmlElement) As String
        Dim cnpj = Texto(msg, "CNPJ"), serie = Texto(msg, "serie")
        Dim ini = CLng(Val(Texto(msg, "nNFIni"))), fim = CLng(Val(Texto(msg, "nNFFin")))
        Dim autorizadas = Directory.GetFiles(Path.GetDirectoryName(Arquivo("nfe", "x")), "*.xml").Select(Function(f) Path.GetFileNameWithoutExtension(f)).
            Where(Function(c) c.Length = 44 AndAlso c.Substring(6, 14) = cnpj AndAlso CInt(c.Substring(22, 3)) = CInt(Val(serie))).Select(Function(c) CLng(c.Substring(25, 9))).ToList()
        Dim cStat = "102"
        If Not AssinaturaOk(msg) Then
            cStat = "297"
        Else
            For n = ini To fim
                If Inutilizado(cnpj, serie, n) Then cStat = "256" : Exit For
                If autorizadas.Contains(n) Then cStat = "241" : Exit For
            Next
        End If
        Dim ret = "<retInutNFe versao=""" & msg.GetAttribute("versao") & """ xmlns=""" & NFe & """><infInut><tpAmb>" & Texto(msg, "tpAmb") & "</tpAmb><verAplic>STANDIN</verAplic>" &
                  Status(cStat) & "<cUF>" & Texto(msg, "cUF") & "</cUF>"
        If cStat = "102" Then
            File.AppendAllText(Arquivo("inut", cnpj & "-" & CInt(Val(serie)) & ".txt"), ini & "-" & fim & vbLf)
            ret &= "<ano>" & Texto(msg, "ano") & "</ano><CNPJ>" & cnpj & "</CNPJ><mod>" & Texto(msg, "mod") & "</mod><serie>" & serie & "</serie><nNFIni>" & ini &
                   "</nNFIni><nNFFin>" & fim & "</nNFFin><dhRecbto>" & Agora() & "</dhRecbto><nProt>" & NovoProtocolo(Texto(msg, "cUF")) & "</nProt>"
        End If
        Return ret & "</infInut></retInutNFe>"
    End Function

    ''' <summary>envEvento: registers each correction letter (110110) or cancellation (110111).</summary>
    Private Function RecebeEventos(msg As XmlElement) As String
        Dim sb As New StringBuilder
        Dim cOrgao = "", tpAmb = ""
        For Each ev As XmlElement In msg.GetElementsByTagName("evento", NFe)
            Dim inf = Elemento(ev, "infEvento")
            Dim chave = Texto(inf, "chNFe"), tp = Texto(inf, "tpEvento"), seq = CInt(Val(Texto(inf, "nSeqEvento")))
            cOrgao = Texto(inf, "cOrgao")
            tpAmb = Texto(inf, "tpAmb")
            Dim aut = Autorizacao(chave)
            Dim arq = Arquivo("nfe", chave & "-ev-" & tp & "-" & seq.ToString("00") & ".xml")
            Dim cStat As String
            If Not AssinaturaOk(ev) Then
                cStat = "297"
            ElseIf aut Is Nothing Then
                cStat = "217"
            ElseIf chave.Substring(6, 14) <> Texto(inf, "CNPJ") Then
                cStat = "574"
            ElseIf tp = "110111" AndAlso Cancelada(chave) Then
                cStat = "573"
            ElseIf File.Exists(arq) Then
                cStat = "573"
            ElseIf tp = "110111" AndAlso Texto(inf, "nProt") <> Texto(aut, "nProt") Then
                cStat = "222"
            Else
                cStat = "135"
            End If
            Dim ret = "<retEvento versao=""1.00""><infEvento><tpAmb>" & tpAmb & "</tpAmb><verAplic>STANDIN</verAplic><cOrgao>" & cOrgao & "</cOrgao>" &
                      Status(cStat) & "<chNFe>" & chave & "</chNFe><tpEvento>" & tp & "</tpEvento><xEvento>" & Texto(inf, "descEvento") & "</xEvento><nSeqEvento>" & seq & "</nSeqEvento>"
            If cStat = "135" Then
                ret &= "<dhRegEvento>" & Agora() & "</dhRegEvento><nProt>" & NovoProtocolo(cOrgao) & "</nProt></infEvento></retEvento>"
                File.WriteAllText(arq, "<procEventoNFe versao=""1.00"">" & ev.OuterXml.Replace(" xmlns=""" & NFe & """", "") & ret & "</procEventoNFe>")
            Else
                ret &= "</infEvento></retEvento>"
            End If
            sb.Append(ret)
        Next
        Return "<retEnvEvento versao=""1.00"" xmlns=""" & NFe & """><idLote>" & Texto(msg, "idLote") & "</idLote><tpAmb>" & tpAmb & "</tpAmb><verAplic>STANDIN</verAplic><cOrgao>" & cOrgao & "</cOrgao>" &
               Status("128") & sb.ToString() & "</retEnvEvento>"
    End Function

#End Region

End Module
