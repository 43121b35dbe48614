' Cancels an issued electronic invoice. It builds a cancellation request XML from the access key,
' protocol number and reason, signs it, checks it against a schema and sends it to a cancellation
' web service. The single function runs in a fixed order: input checks, then the service address
' and environment from registry settings, then the request file in a Temporario folder, signing
' with a certificate found by name, the schema check and the service call. The version setting
' chooses a 2.00 path, which passes an XML element and a header object, or a 1.07 path, which
' passes header and body as strings. On an accepted reply it writes a combined request-plus-reply
' document into Autorizados and validates that document too.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security.Permissions


Partial Public Class modEnvia

    ''' <summary>
    ''' Returns True only when the reply's cStat is 101 or 218. vMsgErro is set on every exit path,
    ''' success included, and each message is passed through gFunMsgErro. vSeqEmp selects the
    ''' per-company registry entries for the folder and certificate.
    ''' </summary>
    Public Function gFunCancelaNFEMan(ByVal vChaveAcesso As String, ByVal vNumProt As String, ByVal vMotCanc As String, ByVal vcUF As String, ByVal vVerPro As String, ByVal vtpEmis As String, ByRef vMsgErro As String, Optional ByVal vSeqEmp As Integer = 1) As Boolean

        Dim wPath As String
        Dim wPathArq As String
        Dim wMensagemCanc As String
        Dim wXMLPedido As String
        Dim wCertificado As X509Certificate2
        Dim wArquivo As String
        Dim nfeDadosMsg As Object = Nothing
        Dim wRetorno As Integer
        Dim wStreamPedido As StreamReader
        Dim wSchema As String
        Dim wMinXML As String
        Dim wCabecalho As String

        ' Kept in the shared gnSeqEmp so the registry reads and writes below use this company's
        ' entries.
        gnSeqEmp = vSeqEmp

        ' Required fields are checked before any file or network work. A blank or whitespace-only
        ' reason, key or protocol ends the call with False.
        If Trim(vMotCanc) = "" Then
            gFunCancelaNFEMan = False
            vMsgErro = "O Motivo para exclusão deve ser preenchido"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        If Trim(vChaveAcesso) = "" Then
            gFunCancelaNFEMan = False
            vMsgErro = "Chave de acesso inválido"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        If Trim(vNumProt) = "" Then
            gFunCancelaNFEMan = False
            vMsgErro = "Protocolo inválido"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If


        ' Emission types "1" and "3" each read a different registry key for the service address,
        ' with a built-in default when the key is absent. Any other type is rejected.
        If vtpEmis = "1" Then
            gURL_NfeCancelamento = gFunPegaRegistro("NfeCancelamento", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeCancelamento2.asmx", 1)
        ElseIf vtpEmis = "3" Then
            gURL_NfeCancelamento = gFunPegaRegistro("NfeCancelamento_SCAN", "https://hom.nfe.fazenda.gov.br/SCAN/NfeCancelamento2/NfeCancelamento2.asmx", 1)
        Else
            gFunCancelaNFEMan = False
            vMsgErro = "Tipo de Emissão inválida"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        ' Application folder, used later to locate the schemas subfolder.
        wPath = My.Application.Info.DirectoryPath

        ' The base working folder comes from the company's registry entry. Its Temporario
        ' subfolder holds the request file through signing, validation and sending.
        wPathArq = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)
        wMensagemCanc = ""
        wSchema = ""

        If Not Directory.Exists(wPathArq) Then
            My.Computer.FileSystem.CreateDirectory(wPathArq)
        End If
        If Not Directory.Exists(wPathArq + "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory(wPathArq + "\Temporario")
        End If

        ' Environment and layout version are read from company 1's settings, not from vSeqEmp.
        ' Environment "2" needs the user's confirmation before anything is written or sent.
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
        mnVersao = gFunPegaRegistro("Versao", "2.00", 1)

        If mnTipAmb = "2" AndAlso MsgBox("Emissão em ambiente de Homologação, somente para testes, caso quiser emitir em ambiente de produção entre na opção Parametro de NFe e mude para ambiente de produção, deseja continuar ?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            gFunCancelaNFEMan = False
            vMsgErro = "Cancelado pelo usuário"
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        wCertificado = New X509Certificate2
        wArquivo = ""

        ' The request file is named after the key, so key K gives "K-ped-can.xml". A second
        ' cancellation of the same key overwrites it.
        wMensagemCanc = Trim(vChaveAcesso & "-ped-can.xml")

        Dim settings As New XmlWriterSettings()
        settings.Encoding = Encoding.UTF8
        settings.Indent = True
        settings.IndentChars = New String(" ", 2)
        ' No XML declaration is written, so the text read back later is only the cancNFe element.
        ' That lets it be embedded unchanged inside procCancNFe.
        settings.OmitXmlDeclaration = True
        Dim objWriter As XmlWriter = XmlWriter.Create(wPathArq + "\Temporario\" + wMensagemCanc, settings)
        ' Builds cancNFe > infCanc with tpAmb, xServ, chNFe, nProt and xJust. The Id attribute is
        ' "ID" followed by the key, and infCanc is the element the signer is told to sign.
        objWriter.WriteStartElement("cancNFe", "http://www.portalfiscal.inf.br/nfe")
        If mnVersao = "2.00" Then
            objWriter.WriteAttributeString("versao", "2.00")
        Else
            objWriter.WriteAttributeString("versao", "1.07")
        End If
        objWriter.WriteStartElement("infCanc")
        objWriter.WriteAttributeString("Id", "ID" & vChaveAcesso)
        objWriter.WriteStartElement("tpAmb")
        objWriter.WriteString(mnTipAmb)
        objWriter.WriteEndElement()
        objWriter.WriteStartElement("xServ")
        objWriter.WriteString("CANCELAR")
        objWriter.WriteEndElement()
        objWriter.WriteStartElement("chNFe")
        objWriter.WriteString(vChaveAcesso)
        objWriter.WriteEndElement()
        objWriter.WriteStartElement("nProt")
        objWriter.WriteString(vNumProt)
        objWriter.WriteEndElement()

        objWriter.WriteStartElement("xJust")
        ' The reason goes through gFunRetHTML before it is written as element text.
        objWriter.WriteString(gFunRetHTML(vMotCanc))
        objWriter.WriteEndElement()


        ' Closes infCanc, then cancNFe. The writer must be closed before the same file is opened
        ' again for reading.
        objWriter.WriteEndElement()
        objWriter.WriteEndElement()
        objWriter.Flush()
        objWriter.Close()
        wStreamPedido = File.OpenText(wPathArq + "\Temporario\" + wMensagemCanc)
        wXMLPedido = wStreamPedido.ReadToEnd()
        wStreamPedido.Close()

        Dim assinaNfe As New AssinaXML.AssinaturaDigital
        Dim wCert As New AssinaXML.Certificado
        Dim wNome As String

        wNome = ""
        ' An empty stored name means no certificate has been saved for this company yet. BuscaNome
        ' reports problems through wArquivo. A non-empty wArquivo ends the call and clears the
        ' stored name.
        wNome = gFunPegaRegistro("cert", "", gnSeqEmp)

        wCertificado = wCert.BuscaNome(wNome, wArquivo)
        If wArquivo <> "" Then
            gFunGravaRegistro("cert", "", gnSeqEmp)
            gFunCancelaNFEMan = False
            vMsgErro = "Erro na assinatura eletronica: " + wArquivo
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        ' A non-zero return stops here with the signing error.
        wRetorno = assinaNfe.Assinar(wXMLPedido, "infCanc", wCertificado)

        ' On success the signed XML replaces the unsigned file at the same path, so validation and
        ' sending both use the signed version.
        If wRetorno = 0 Then
            Dim sw As StreamWriter = File.CreateText(wPathArq + "\Temporario\" + wMensagemCanc)
            sw.Write(assinaNfe.XMLStringAssinado)
            sw.Close()
        Else
            gFunCancelaNFEMan = False
            vMsgErro = gFunMsgErro("Erro na assinatura eletronica do XML", mnTipAmb, vVerPro)
            Exit Function
        End If

        'salva certificado já usado para essa empresa.
        If wNome = "" Then
            ' After a successful signing, the Subject of a newly chosen certificate is remembered
            ' for this company.
            wNome = wCertificado.Subject
            gFunGravaRegistro("cert", wNome, gnSeqEmp)
        End If

        'pelo schema cancNFe verifica o seu XML e retorna se houver erro

        If mnVersao = "2.00" Then
            ' Schema paths are relative to the application folder.
            wSchema = "schemas\v2.00\cancNFe_v2.00.xsd"
        Else
            wSchema = "schemas\cancNFe_v1.07.xsd"
        End If

        ' msErroStrCen carries the validator's message into vMsgErro.
        If mFunValidaXML(wPathArq + "\Temporario\" + wMensagemCanc, wPath + "\" & wSchema) = False Then
            gFunCancelaNFEMan = False
            vMsgErro = "Erro na validação do XML (" + wSchema + "): " + msErroStrCen
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            Exit Function
        End If

        If mnVersao = "2.00" Then
            ' On the 2.00 path the client gets the certificate for the connection and a header
            ' holding the UF code and data version.
            nfeDadosMsg = New NfeCancelamento2()
            nfeDadosMsg.ClientCertificates.Add(wCertificado)
            Dim cabec As New nfeCabecMsg
            cabec.cUF = vcUF
            cabec.versaoDados = "2.00"
            nfeDadosMsg.nfeCabecMsgValue = cabec
        Else
            ' On the 1.07 path the header is built as a string, and the signed file text is read
            ' back to send as the message body.
            wCabecalho = mFunCriaCabecalho("1.02", "1.07")
            wStreamPedido = File.OpenText(wPathArq + "\Temporario\" + wMensagemCanc)
            wMinXML = wStreamPedido.ReadToEnd()
            wStreamPedido.Close()
            nfeDadosMsg = New NfeCancelamento()
            nfeDadosMsg.ClientCertificates.Add(wCertificado)
        End If


        Dim wRetornoWS As String = String.Empty

        Try

            Dim retornoXML As XmlDocument = New XmlDocument
            Dim retornoXMLString As Object
            Dim retorno As String
            Dim retMotivo As String


            ' On the 2.00 path the root element of the signed document is sent and the returned
            ' object is queried directly. On the 1.07 path the string reply is parsed into an
            ' XmlDocument. Both are then read through late binding.
            If mnVersao = "2.00" Then
                retornoXMLString = New Object()

                retornoXML.Load(wPathArq + "\Temporario\" + wMensagemCanc)


                retornoXMLString = nfeDadosMsg.nfeCancelamentoNF2(retornoXML.DocumentElement)
            Else
                retornoXMLString = New XmlDocument()

                wRetornoWS = nfeDadosMsg.nfeCancelamentoNF(wCabecalho, wMinXML)
                retornoXMLString.LoadXml(wRetornoWS)
            End If

            ' Only the first cStat and first xMotivo are read. A reply missing either raises an
            ' exception, which is handled below as a send error.
            retorno = retornoXMLString.GetElementsByTagName("cStat").Item(0).InnerText
            retMotivo = retornoXMLString.GetElementsByTagName("xMotivo").Item(0).InnerText

            ' Any value other than 101 or 218 returns False, with "cStat-xMotivo" as the message.
            If retorno = "101" Or retorno = "218" Then
                gFunCancelaNFEMan = True

                vMsgErro = retorno & "-" & retMotivo
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)


                Dim retornoInnerXml As String
                Dim wRetornoXML As String

                retornoInnerXml = retornoXMLString.InnerXml
                wRetornoXML = Trim(vChaveAcesso) & "-procCancNFe.xml"

                ' Narrows the reply to its infCanc part, from which single fields are taken below.
                retornoInnerXml = gFunPegaXML(retornoInnerXml, "infCanc")

                ' The signed request is read again so the saved document holds exactly what was
                ' sent.
                wStreamPedido = File.OpenText(wPathArq + "\Temporario\" + wMensagemCanc)
                wMinXML = wStreamPedido.ReadToEnd()
                wStreamPedido.Close()

                ' The output "K-procCancNFe.xml" in Autorizados holds the signed request followed
                ' by a retCancNFe rebuilt from eight reply fields in a fixed order, all joined as
                ' strings.
                Dim swRet As StreamWriter = File.CreateText(wPathArq + "\Autorizados\" + wRetornoXML)

                swRet.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
                If mnVersao = "2.00" Then
                    swRet.Write("<procCancNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""2.00"">")
                    swRet.Write(wMinXML)
                    swRet.Write("<retCancNFe versao=""2.00"">")
                Else
                    swRet.Write("<procCancNFe xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.07"">")
                    swRet.Write(wMinXML)
                    swRet.Write("<retCancNFe versao=""1.07"">")
                End If

                swRet.Write("<infCanc>")
                swRet.Write(gFunPegaXML(retornoInnerXml, "tpAmb"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "verAplic"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "cStat"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "xMotivo"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "cUF"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "chNFe"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "dhRecbto"))
                swRet.Write(gFunPegaXML(retornoInnerXml, "nProt"))
                swRet.Write("</infCanc>")
                swRet.Write("</retCancNFe>")
                swRet.Write("</procCancNFe>")

                swRet.Close()

                If mnVersao = "2.00" Then
                    wSchema = "schemas\v2.00\procCancNFe_v2.00.xsd"
                Else
                    wSchema = "schemas\procCancNFe_v1.07.xsd"
                End If

                ' A failed check of the saved document only shows a message box. The function
                ' still returns True.
                If mFunValidaXML(wPathArq + "\Autorizados\" + wRetornoXML, wPath + "\" & wSchema) = False Then
                    MsgBox("Erro na validação do XML (" + wSchema + "): " + msErroStrCen)
                End If
            Else
                gFunCancelaNFEMan = False
                vMsgErro = retorno & "-" & retMotivo
                vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
            End If
        Catch ex As Exception
            ' Any exception while sending, parsing or saving returns False with the exception
            ' text. This includes one raised while saving after an accepted reply, which turns the
            ' earlier True back to False.
            gFunCancelaNFEMan = False
            vMsgErro = "Envio Retorno : " & ex.Message
            vMsgErro = gFunMsgErro(vMsgErro, mnTipAmb, vVerPro)
        End Try
    End Function
End Class
