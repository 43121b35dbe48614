' Mails an electronic correction-letter XML file and provides helpers for the same fiscal-document
' workflow: building a message header string, pausing, validating XML against an XSD and preparing
' state before a print job. The send routine puts connection details in shared globals, opens the
' database, reads the company name and the event row, finds the authorized event XML on disk and
' mails it to each address in a semicolon-separated list. The validation routine and the
' print-start handler work through shared fields (mbErrCen, msErroStrCen, mnSeqRegImp and the
' print counters) rather than parameters, so those fields must be set or read around each call.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Xpath
Imports System.Xml.XPath.XPathException
Imports System.Xml.XPath.XPathExpression
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Environment
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Net
Imports System.Security.Cryptography.Pkcs
Imports System.Net.Mail


Partial Public Class modEnvia

    ''' <summary>
    ''' Returns True only when the event file exists and every address was sent without an
    ''' exception. Each early exit shows a message box and returns False. vSeqEmp selects the
    ''' company whose settings are read.
    ''' </summary>
    Public Function mSubEnviaEmailCCe(ByVal vEMail As String, _
                                        ByVal vServer As String, _
                                        ByVal vDataBase As String, _
                                        ByVal vLogin As String, _
                                        ByVal vSenha As String, _
                                        ByVal vSeqReg As Integer, _
                                        Optional ByVal vSeqEmp As Integer = 1) As Boolean


        ' Stored in the shared gnSeqEmp, so every registry read below uses this company number,
        ' and so does any code that runs later.
        gnSeqEmp = vSeqEmp

        Dim lsSmtp As String
        Dim lsSmtpPort As String
        Dim lsUserName As String
        Dim lsPassword As String
        Dim lsEMailFrom As String
        Dim lsSSl As String

        Dim lsNomEmp As String

        Dim lsChaveNfe As String
        Dim lsChaveAcesso As String

        Dim lsNomArqPDF As System.Object
        Dim lsPathPdf As String

        Dim lsSubject As String
        Dim lsBody As String

        Dim lsCodNot As String

        Dim lrDcto As SqlClient.SqlDataReader

        Dim lsTo As String
        Dim lsEmail As String

        ' SMTP settings come from per-company registry entries; SSL defaults to "0" when unset.
        lsSmtp = gFunPegaRegistro("SMTP_SERVER", "", gnSeqEmp)
        lsSmtpPort = gFunPegaRegistro("SMTP_PORT", "", gnSeqEmp)
        lsUserName = gFunPegaRegistro("SMTP_LOGIN", "", gnSeqEmp)
        lsPassword = gFunPegaRegistro("SMTP_SENHA", "", gnSeqEmp)
        lsSSl = gFunPegaRegistro("SMTP_SSL", "0", gnSeqEmp)
        lsEMailFrom = gFunPegaRegistro("EMAIL_FROM", "", gnSeqEmp)

        lsNomEmp = ""

        lsChaveNfe = ""
        lsChaveAcesso = ""

        lsSubject = ""
        lsBody = ""

        lsCodNot = ""

        lrDcto = Nothing


        If Trim(vEMail) = "" Then
            mSubEnviaEmailCCe = False
            MsgBox("Email não preenchido")
            Exit Function
        End If

        ' The port is not checked here; the loop below checks it before the first send.
        If lsSmtp = "" Or _
           lsUserName = "" Or _
           lsEMailFrom = "" Then
            mSubEnviaEmailCCe = False
            MsgBox("Servidor de E-Mail não configurado, entre na opção - Tabelas, Parametros de NFe, aba EMail e entre com os dados do servidor de E-Mail.")
            Exit Function
        End If

        ' gSubAbreDatabase takes no arguments, so these globals must be assigned before it is
        ' called.
        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase
        gSubAbreDatabase()

        Dim lsSql As String

        lsSql = ""
        lsSql = lsSql & "SELECT "
        lsSql = lsSql & "   A.RazSoc "
        lsSql = lsSql & "FROM "
        lsSql = lsSql & "   SysEmpresa A "

        ' Only the first SysEmpresa row is read; with no row, the company name stays empty in the
        ' subject and body.
        If gSubOpenDynaset(gDbSys, lsSql, lrDcto) Then
            If lrDcto.Read Then

                lsNomEmp = gFunMostra(lrDcto, "RazSoc", "")

            End If
            lrDcto.Close()
        End If



        lsSql = ""
        lsSql = lsSql & "SELECT "
        lsSql = lsSql & "   A.CodNot, "
        lsSql = lsSql & "   A.FlaCanc, "
        lsSql = lsSql & "   A.ChaveAcesso, "
        lsSql = lsSql & "   B.* "
        lsSql = lsSql & "FROM "
        lsSql = lsSql & "   StMovNotaVdaEvento B "
        ' The LEFT JOIN keeps the event row even when no matching note exists, leaving CodNot and
        ' ChaveAcesso empty.
        lsSql = lsSql & "   LEFT JOIN StMovNotaVda A ON A.SeqReg = B.SeqRegNFe "
        lsSql = lsSql & "WHERE "
        lsSql = lsSql & "   B.SeqReg = " & Trim(vSeqReg) & " "

        If gSubOpenDynaset(gDbSys, lsSql, lrDcto) Then
            If lrDcto.Read Then

                lsCodNot = gFunMostra(lrDcto, "CodNot", "")
                lsChaveNfe = gFunMostra(lrDcto, "ChaveAcesso", "")
                ' Example: key K with nSeqEvento 3 gives "K03", so the attachment is
                ' "K03-procCCeNFe.xml". With no event row the name is just "-procCCeNFe.xml".
                lsChaveAcesso = gFunMostra(lrDcto, "ChaveAcesso", "") & Format(gFunMostra(lrDcto, "nSeqEvento", 0), "00")
            End If
            lrDcto.Close()
        End If

        Dim lsPathXML As String

        ' The base folder defaults to an application folder under Program Files; the event file
        ' must be in its Autorizados subfolder.
        lsPathXML = gFunPegaRegistro("Path", FileIO.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)

        lsPathPdf = gFunPegaRegistro("PathPDF", "", 1)

        lsNomArqPDF = lsChaveAcesso & "-procCCeNFe.xml"

        ' Dir returns "" when no file matches, so sending stops before any mail connection is
        ' made.
        If Dir(lsPathXML & "\Autorizados\" & lsNomArqPDF) = "" Then
            mSubEnviaEmailCCe = False
            MsgBox("Arquivo " & lsNomArqPDF & " Não encontrado, envio de Email cancelado")
            Exit Function
        End If

        lsTo = vEMail

        ' The loop ends only when gFunPegaPalDelimitado returns an empty string; each pass handles
        ' the one address it returned from lsTo.
        lsEmail = gFunPegaPalDelimitado(lsTo, ";")

        Dim lbEnviadoSucessoMail As Boolean

        lbEnviadoSucessoMail = True

        Do While lsEmail <> ""
            lsSubject = "Envio da CCe-e Referente NFe. " & _
                        lsCodNot & " emitida por " & lsNomEmp

            lsBody = ""
            lsBody = lsBody & "Prezado Cliente, " & vbCrLf
            lsBody = lsBody & vbCrLf

            lsBody = lsBody & "Você está recebendo a carta de Correção Eletrônica referente a NFe " & _
                              lsCodNot & " de " & lsNomEmp & ". " & vbCrLf

            lsBody = lsBody & "Anexo à este e-mail você está recebendo o arquivo XML da Carta de Correção Eletrônica. " & _
                              "Este arquivo deve ser armazenado eletronicamente por sua empresa pelo prazo de 05 (cinco) anos, " & _
                              "conforme previsto na legislação tributária (Art. 173 do Código Tributário Nacional e § 4º da Lei 5.172 de 25/10/1966). " & _
                              vbCrLf


            lsBody = lsBody & "Para se certificar que esta NF-e é válida, queira por favor consultar sua autenticidade no site nacional do projeto NF-e" & _
                                    " (www.nfe.fazenda.gov.br), utilizando a chave de acesso: " & lsChaveNfe & "." & vbCrLf


            lsBody = lsBody & vbCrLf

            lsBody = lsBody & vbCrLf
            lsBody = lsBody & "Atenciosamente," & vbCrLf
            lsBody = lsBody & vbCrLf

            lsBody = lsBody & lsNomEmp


            ' These settings do not change inside the loop, so a failing check stops on the first
            ' pass, before any send, and the function returns False.
            If lsSmtp = "" Then
                lbEnviadoSucessoMail = False
                MsgBox("Servidor de SMTP não configurado")
                Exit Do
            End If

            If lsSmtpPort = "" Then
                lbEnviadoSucessoMail = False
                MsgBox("Porta de SMTP não configurado")
                Exit Do
            End If

            If lsEMailFrom = "" Then
                lbEnviadoSucessoMail = False
                MsgBox("Email origem, não configurado")
                Exit Do
            End If

            ' A new message is built for each address, so each recipient gets a copy addressed
            ' only to them.
            Dim lsMsg As New System.Net.Mail.MailMessage()

            lsMsg.From = New System.Net.Mail.MailAddress(lsEMailFrom)

            lsMsg.Subject = lsSubject
            lsMsg.Body = lsBody
            lsMsg.Priority = System.Net.Mail.MailPriority.Normal

            ' The attachment opens the file; disposing the message below releases it before the
            ' next pass attaches it again.
            lsMsg.Attachments.Add(New System.Net.Mail.Attachment(lsPathXML & "\Autorizados\" & lsNomArqPDF))

            Dim Emailclient As New System.Net.Mail.SmtpClient()

            'Change the Credentials from here only...
            If Trim(lsUserName) <> "" Then
                Emailclient.Credentials = New System.Net.NetworkCredential(lsUserName, lsPassword)
            End If

            If Trim(lsSmtpPort) <> "" Then
                ' The string setting is converted to the integer port implicitly, which Option
                ' Strict Off allows.
                Emailclient.Port = lsSmtpPort
            End If

            ' Only the exact value "1" turns SSL on; anything else, including the "0" default,
            ' leaves it off.
            If lsSSl = "1" Then
                Emailclient.EnableSsl = True
            Else
                Emailclient.EnableSsl = False
            End If

            Emailclient.Host = lsSmtp

            ' A malformed address or a failed send does not stop the loop, so the remaining
            ' addresses are still tried. The function returns False if any of them failed.
            Try
                lsMsg.To.Add(New System.Net.Mail.MailAddress(lsEmail))
                Emailclient.Send(lsMsg)
            Catch ex As Exception
                lbEnviadoSucessoMail = False
                MsgBox(ex.Message)
            End Try
            lsMsg.Dispose()


            lsEmail = gFunPegaPalDelimitado(lsTo, ";")
        Loop

        ' lbEnviadoSucessoMail starts True and is only ever cleared, so a single failure makes the
        ' result False.
        mSubEnviaEmailCCe = lbEnviadoSucessoMail


    End Function

    ''' <summary>
    ''' Builds a cabecMsg element in the fiscal namespace, with a versao attribute and a versaoDados
    ''' child. It writes the element to a temporary file, reads the file back as text and deletes
    ''' it.
    ''' </summary>
    Public Function mFunCriaCabecalho(ByVal vVersao As String, ByVal vVersaoDados As String)
        Dim lsStr As String

        Dim lrArq As StreamReader

        Dim lsPath As String

        lsPath = gFunPegaRegistro("Path", FileIO.SpecialDirectories.ProgramFiles & "\ValvoRio", gnSeqEmp)

        Dim lXmlEscCab As System.Xml.XmlTextWriter

        ' The file name is fixed and the Temporario folder must already exist; the file is deleted
        ' before the function returns.
        lXmlEscCab = New System.Xml.XmlTextWriter(lsPath & "\Temporario\cabec.xml", System.Text.Encoding.UTF8)

        ' WriteStartDocument adds an XML declaration, so the returned text begins with it. With
        ' Formatting set to None, the element follows on one line, e.g. versions "1.00" and "2.00"
        ' give versao="1.00" and <versaoDados>2.00</versaoDados>.
        lXmlEscCab.WriteStartDocument()
        lXmlEscCab.Formatting = System.Xml.Formatting.None 'Sem Quebra de linhas
        lXmlEscCab.Indentation = 0

        lXmlEscCab.WriteStartElement("cabecMsg")
        lXmlEscCab.WriteAttributeString("xmlns", "http://www.portalfiscal.inf.br/nfe")
        lXmlEscCab.WriteAttributeString("versao", vVersao)

        lXmlEscCab.WriteStartElement("versaoDados")
        lXmlEscCab.WriteString(vVersaoDados)
        lXmlEscCab.WriteEndElement()

        lXmlEscCab.WriteEndElement()
        lXmlEscCab.Flush()
        lXmlEscCab.Close()

        ' OpenText reads as UTF-8 and skips the byte-order mark the UTF-8 writer emitted, so the
        ' string starts at the declaration.
        lrArq = System.IO.File.OpenText(lsPath & "\Temporario\cabec.xml")

        lsStr = lrArq.ReadToEnd

        lrArq.Close()

        Kill(lsPath & "\Temporario\cabec.xml")

        Return lsStr


    End Function

    ''' <summary>
    ''' Blocks the calling thread by polling the clock until vTempo seconds have passed since the
    ''' call; a zero or negative value returns at once.
    ''' </summary>
    Public Sub mSubPausa(ByVal vTempo As Integer)

        Dim lStart As Date = Now
        Do While Now < DateAdd(DateInterval.Second, vTempo, lStart)  ' Segundos de Espera
        Loop

    End Sub

    ''' <summary>
    ''' Loads the XML with external resolution disabled, adds the XSD for the fiscal namespace and
    ''' validates. Returns False if the validation handler flagged a problem, leaving the message in
    ''' msErroStrCen.
    ''' </summary>
    Public Function mFunValidaXML(ByVal vNomArqXML As String, ByVal vNomArqXSD As String) As Boolean


        Dim lXmlDoc As XmlDocument

        lXmlDoc = New XmlDocument
        lXmlDoc.XmlResolver = Nothing
        lXmlDoc.Load(vNomArqXML)

        lXmlDoc.Schemas.Add("http://www.portalfiscal.inf.br/nfe", vNomArqXSD)

        Dim handler As System.Xml.Schema.ValidationEventHandler

        handler = AddressOf ValidationEventHandler

        ' These are reset before validating because the result reads them after Validate returns;
        ' otherwise they would carry over from an earlier call.
        mbErrCen = False
        msErroStrCen = ""

        lXmlDoc.Validate(handler)

        If mbErrCen Then

            If InStr(msErroStrCen, "http://www.portalfiscal.inf.br/nfe:") > 0 Then
                ' Trims the message to start at the colon after the namespace prefix, because the
                ' start index adds the prefix length minus one. For example, "...nfe:infNFe..."
                ' becomes ":infNFe...".
                msErroStrCen = Mid(msErroStrCen, InStr(msErroStrCen, "http://www.portalfiscal.inf.br/nfe:") + Len("http://www.portalfiscal.inf.br/nfe:") - 1)
            End If
            mFunValidaXML = False
        Else
            mFunValidaXML = True
        End If

    End Function



    ''' <summary>
    ''' Matches the PrintDocument BeginPrint event signature. mnSeqRegImp must already hold the
    ''' note's SeqReg, since it selects the status row.
    ''' </summary>
    Public Sub mSubBeginPrintDanfe(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)

        Dim lrDcto As SqlClient.SqlDataReader

        gSubAbreDatabase()

        lrDcto = Nothing

        Dim lsSql As String


        lsSql = ""
        lsSql = lsSql & "SELECT "
        lsSql = lsSql & "   A.StatusNFE  "
        lsSql = lsSql & "FROM "
        lsSql = lsSql & "   StMovNotaVda A "
        lsSql = lsSql & "WHERE "
        lsSql = lsSql & "   A.SeqReg = " & Trim(mnSeqRegImp) & " "

        If gSubOpenDynaset(gDbSys, lsSql, lrDcto) Then

            If lrDcto.Read Then
                ' A status below 5 prints as a draft: 4 sets gParImpRasc True, while 5 or more
                ' sets it False. With no row, the flag keeps its previous value.
                If gFunMostra(lrDcto, "StatusNFE", 0) < 5 Then
                    gParImpRasc = True
                Else
                    gParImpRasc = False
                End If
            End If

            lrDcto.Close()
        End If


        ' Decimal places and the additional-data flag are reloaded for each job, with defaults 2,
        ' 0 and 1 when unset.
        gParNfeDecVlrUnit = gFunPegaParametro("gParNfeDecVlrUnit", "2")

        gParNfeDecICMS = gFunPegaParametro("gParNfeDecICMS", "0")

        gParNfeImpDadAdic = gFunPegaParametro("gParNfeImpDadAdic", "1")


        ' Page counters, the correction-letter flags and the event sequence are reset, so no state
        ' carries over from a previous print job.
        mnSeqOrdImp = "0"
        msDescComp = ""
        mnQtdPag = 0
        mnIndPag = 0

        mnTemCCe = False
        mnFlaImpCCe = False

        mnSeqEvento = 0

    End Sub


End Class
