' Prints the DANFE for a sales note and emails its authorized XML files to customers, both keyed
' by the note's SeqReg in StMovNotaVda. gSubPrintDanfe copies the connection arguments into shared
' globals and reads its settings through gFunPegaRegistro. It then writes the authorized XML via
' mSubCriaXMLAut and drives a PrintDocument whose events go to mSubBeginPrintDanfe, mSubPrintDanfe
' and mSubEndPrintDanfe, optionally also producing a PDF. mSubEnviaEmail uses the same globals and
' folder layout to find the <ChaveAcesso>-nfe.xml, event and PDF files, or the cancellation XML
' for a cancelled note, and sends them to each address in a semicolon-separated list. Both methods
' assign the globals before gSubAbreDatabase opens gDbSys.
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Partial Public Class modEnvia

    ''' <summary>
    ''' vContig and vSeqReg reach printing only through the module fields mnContig and mnSeqRegImp,
    ''' since the event handlers receive just the standard print event arguments.
    ''' </summary>
    Public Sub gSubPrintDanfe(ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, ByVal vSeqReg As Integer, ByVal vContig As Boolean, Optional ByVal vSeqEmp As Integer = 1)

        Dim lDsRs As SqlDataReader

        Dim lsChaveAcesso As String = ""
        Dim lsXml As String
        Dim lnPreview As Integer
        Dim lnPrintPDF As Integer
        Dim lsPrintPDFName As String
        Dim lsPath As String
        Dim lsPathPDF As String
        Dim lsArqXml As String

        ' Set first because the Path lookup below passes gnSeqEmp as the company, while every
        ' other setting here is read for company 1.
        gnSeqEmp = vSeqEmp

        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase

        ' Val turns a missing or non-numeric margin into 0; the remaining flags are assigned as
        ' returned.
        gMargTop = Val(gFunPegaRegistro("MargTop", "0", 1))
        gMargEsq = Val(gFunPegaRegistro("MargEsq", "0", 1))
        mnTipAmb = gFunPegaRegistro("TipAmb", "2", 1)
        mnFlaImpDescricao = gFunPegaRegistro("FlaImpDescricao", "0", 1)
        mnFlaImpFatura = gFunPegaRegistro("FlaImpFatura", "1", 1)
        mnFlaFaturaVista = gFunPegaRegistro("FlaFaturaVista", "1", 1)
        mnFlaPrtNfFrete = gFunPegaRegistro("FlaPrtNfFrete", "0", 1)
        mnFlaPrtFreCanh = gFunPegaRegistro("FlaPrtFreCanh", "0", 1)
        mnFlaPrtDtaSai = gFunPegaRegistro("FlaPrtDtaSai", "1", 1)
        mnFlaPrtDadAdic = gFunPegaRegistro("FlaPrtDadAdic", "0", 1)

        ' PrintPreview 1 shows a preview dialog and anything else prints directly. FlaPrintPDF 1
        ' prints to the printer named by PrintPDFName, 2 uses the COM converter, and any other
        ' value makes no PDF.
        lnPreview = Val(gFunPegaRegistro("PrintPreview", "1", 1))
        lnPrintPDF = Val(gFunPegaRegistro("FlaPrintPDF", "0", 1))
        lsPrintPDFName = gFunPegaRegistro("PrintPDFName", "", 1)
        lsPath = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\ValvoRio", gnSeqEmp)
        lsPathPDF = gFunPegaRegistro("PathPDF", "", 1)
        lsArqXml = ""
        mnContig = vContig

        ' Gerados, Autorizados and Temporario are ensured on every call; Autorizados must exist
        ' before mSubCriaXMLAut writes into it below and before mSubEnviaEmail reads from it.
        If Not Directory.Exists(lsPath + "\Gerados") Then
            My.Computer.FileSystem.CreateDirectory((lsPath + "\Gerados"))
        End If
        If Not Directory.Exists(lsPath + "\Autorizados") Then
            My.Computer.FileSystem.CreateDirectory((lsPath + "\Autorizados"))
        End If
        If Not Directory.Exists(lsPath + "\Temporario") Then
            My.Computer.FileSystem.CreateDirectory((lsPath + "\Temporario"))
        End If

        gSubAbreDatabase()

        lDsRs = Nothing

        lsXml = ""
        lsXml = lsXml + "SELECT "
        lsXml = lsXml + "   A.CodNot, "
        lsXml = lsXml + "   A.ChaveAcesso "
        lsXml = lsXml + "FROM "
        lsXml = lsXml + "   StMovNotaVda A "
        lsXml = lsXml + "WHERE "
        ' Trim on the Integer converts it to text, e.g. 125 gives "125".
        lsXml = lsXml + "   A.SeqReg = " + Trim(vSeqReg) + " "

        If gSubOpenDynaset(gDbSys, lsXml, lDsRs) Then
            ' When no row matches, lsArqXml stays empty and no XML is written, but printing still
            ' proceeds with an empty key, so the document is named just "-nfe".
            If lDsRs.Read = True Then
                lsChaveAcesso = gFunMostra(lDsRs, "ChaveAcesso", "")
                lsArqXml = Trim(gFunMostra(lDsRs, "ChaveAcesso", "")) + "-nfe.xml"
            End If
            lDsRs.Close()
        End If

        If lsArqXml <> "" Then
            ' The file name <ChaveAcesso>-nfe.xml under Autorizados is the same one mSubEnviaEmail
            ' requires before it sends anything.
            mSubCriaXMLAut(vSeqReg, lsPath + "\Autorizados\" + lsArqXml)
        End If

        ' The database is closed here, before any printing starts.
        gDbSys.Close()

        ' From here on, a runtime error skips its statement and continues. Err is checked only
        ' once, after the page setup, so later PDF and print errors surface only through their own
        ' checks.
        On Error Resume Next
        Dim lrPrintDocument As New Drawing.Printing.PrintDocument

        ' IsValid is false when no usable default printer exists; the sub then stops before any
        ' handler is attached.
        If lrPrintDocument.PrinterSettings.IsValid = False Then
            MsgBox("Não há uma impressora definida para impressão da DANFE")
            Exit Sub
        End If

        mnSeqRegImp = vSeqReg
        lrPrintDocument.DefaultPageSettings.Landscape = False

        If Err.Number <> 0 Then
            MsgBox(Err.Description)
            Exit Sub
        End If

        ' One PrintDocument is reused for the PDF pass and for the final print or preview, so each
        ' Print call raises the begin, page and end events again.
        AddHandler lrPrintDocument.BeginPrint, AddressOf mSubBeginPrintDanfe
        AddHandler lrPrintDocument.PrintPage, AddressOf mSubPrintDanfe
        AddHandler lrPrintDocument.EndPrint, AddressOf mSubEndPrintDanfe

        ' Created for any nonzero flag, although only mode 2 writes into it here.
        If lnPrintPDF <> 0 Then
            If Not Directory.Exists(lsPath + "\PDF") Then
                My.Computer.FileSystem.CreateDirectory((lsPath + "\PDF"))
            End If
        End If

        lrPrintDocument.DocumentName = lsChaveAcesso + "-nfe"

        If lnPrintPDF = 1 Then
            Dim lsPrinterName As String
            ' The printer name is saved and restored after the PDF pass, so the preview or print
            ' below goes back to the original printer.
            lsPrinterName = lrPrintDocument.PrinterSettings.PrinterName
            lrPrintDocument.PrinterSettings.PrinterName = lsPrintPDFName
            lrPrintDocument.Print()
            lrPrintDocument.PrinterSettings.PrinterName = lsPrinterName
        ElseIf lnPrintPDF = 2 Then
            Dim lsPrinterNameDefault As String
            lsPrinterNameDefault = lrPrintDocument.PrinterSettings.PrinterName

            Dim dc As Object
            ' If the COM class cannot be created, On Error Resume Next skips this and each later
            ' call on dc, including the assignment to lsArqPS. lsArqPS then stays Nothing and
            ' leads to the install message.
            dc = CreateObject("Neevia.docCreator")
            ' PDF
            dc.setParameter("DocumentOutputFormat", "PDF")
            ' Output name <ChaveAcesso>-nfe in lsPath\PDF\ matches the
            ' lsPath\PDF\<ChaveAcesso>-nfe.pdf path that mSubEnviaEmail attaches from when PathPDF
            ' is empty.
            dc.setParameter("DocumentOutputName", lsChaveAcesso + "-nfe")
            dc.setParameter("DocumentOutputFolder", lsPath + "\PDF\")

            lrPrintDocument.PrinterSettings.PrinterName = "Neevia docCreator"

            Dim lsArqPS As String
            Dim lnErr As Integer
            lsArqPS = dc.getParameter("TempDir") + dc.GUID + ".ps"
            If lsArqPS = Nothing Then
                MsgBox("Precisa ser instalado o programa " + Chr(34) + "NEEVIA DocCreator v4.0" + Chr(34) + " para a geração do arquivo PDF ")
            Else
                ' The pages are written to a temporary PostScript file built from the converter's
                ' TempDir and GUID; that file is fed to create and deleted afterwards.
                lrPrintDocument.PrinterSettings.PrintFileName = lsArqPS
                lrPrintDocument.PrinterSettings.PrintToFile = True
                lrPrintDocument.Print()

                dc.setInputDocument(lsArqPS)

                ' A nonzero lnErr is treated as failure by the If below.
                lnErr = dc.create
                dc.fileDelete(lsArqPS)

                dc = Nothing

                If lnErr Then
                    MsgBox("Não foi possível gerar o arquivo PDF")
                End If
                ' PrintToFile is reset so the preview or direct print below reaches the real
                ' printer.
                lrPrintDocument.PrinterSettings.PrintToFile = False
            End If

            lrPrintDocument.PrinterSettings.PrinterName = lsPrinterNameDefault
        End If

        ' This runs after any PDF mode too, so the DANFE is also previewed or printed whenever a
        ' PDF is made.
        If lnPreview = 1 Then
            Dim lrPreview As New System.Windows.Forms.PrintPreviewDialog
            lrPreview.Document = lrPrintDocument

            lrPreview.WindowState = System.Windows.Forms.FormWindowState.Maximized

            ' Zoom 1.0 shows the page at full size inside the maximized dialog.
            lrPreview.PrintPreviewControl.Zoom = 1.0
            lrPreview.Text = "Impressão de DANFE"

            lrPreview.ShowDialog()
        Else
            lrPrintDocument.Print()
        End If

    End Sub

    ''' <summary>
    ''' Each recipient parsed from vEMail gets its own MailMessage and SmtpClient, so one failed
    ''' address doesn't stop the rest. A missing file or setting ends the whole sub with a message
    ''' box instead of throwing.
    ''' </summary>
    Public Sub mSubEnviaEmail(ByVal vEMail As String, ByVal vServer As String, ByVal vDataBase As String, ByVal vLogin As String, ByVal vSenha As String, ByVal vSeqReg As Integer, Optional ByVal vSeqEmp As Integer = 1)

        ' Set before the SMTP lookups below, which read their settings for this company.
        gnSeqEmp = vSeqEmp

        Dim lDsRs As SqlDataReader

        Dim lsSmtpServer As String = gFunPegaRegistro("SMTP_SERVER", "", gnSeqEmp)
        Dim lsSmtpPort As String = gFunPegaRegistro("SMTP_PORT", "", gnSeqEmp)
        Dim lsSmtpLogin As String = gFunPegaRegistro("SMTP_LOGIN", "", gnSeqEmp)
        Dim lsSmtpSenha As String = gFunPegaRegistro("SMTP_SENHA", "", gnSeqEmp)
        ' SMTP_SSL is compared as the text "1"; any other value, including the default "0", sends
        ' without SSL.
        Dim lsSmtpSSL As String = gFunPegaRegistro("SMTP_SSL", "0", gnSeqEmp)
        Dim lsEmailFrom As String = gFunPegaRegistro("EMAIL_FROM", "", gnSeqEmp)
        Dim lsRzEmp As String = ""
        Dim lsNomCli As String = ""

        Dim lsNumNota As String = ""
        Dim lsChaveAcesso As String = ""

        Dim lsAssunto As String = ""
        Dim lsMensagem As String = ""

        Dim lbCancelada As Boolean = False

        lDsRs = Nothing

        If Trim(vEMail) = "" Then
            MsgBox("Email não preenchido")
            Exit Sub
        End If

        ' These checks run before the globals are set and the database is opened, so a missing
        ' configuration never reaches the database.
        If lsSmtpServer = "" Or lsSmtpLogin = "" Or lsEmailFrom = "" Then
            MsgBox("Servidor de E-Mail não configurado, entre na opção - Tabelas, Parametros de NFe, aba EMail e entre com os dados do servidor de E-Mail.")
            Exit Sub
        End If

        gsUserId = vLogin
        gServerName = vServer
        gsSenhaUsuario = vSenha
        gDatabaseName = vDataBase

        gSubAbreDatabase()

        Dim lsSqlStm As String

        lsSqlStm = ""
        lsSqlStm = lsSqlStm + "SELECT "
        lsSqlStm = lsSqlStm + "   A.RazSoc "
        lsSqlStm = lsSqlStm + "FROM "
        lsSqlStm = lsSqlStm + "   SysEmpresa A "
        lsSqlStm = lsSqlStm + "WHERE "
        ' Str puts a leading space before non-negative numbers, e.g. 1 gives " 1", which SQL
        ' ignores.
        lsSqlStm = lsSqlStm + "   A.SeqReg = " + Str(gnSeqEmp) + " "

        If gSubOpenDynaset(gDbSys, lsSqlStm, lDsRs) Then
            If lDsRs.Read = True Then
                lsRzEmp = gFunMostra(lDsRs, "RazSoc", "")
            End If
            lDsRs.Close()
        End If

        lsSqlStm = ""
        lsSqlStm = lsSqlStm + "SELECT "
        lsSqlStm = lsSqlStm + "   C.NomCli, "
        lsSqlStm = lsSqlStm + "   A.CodNot, "
        lsSqlStm = lsSqlStm + "   A.FlaCanc, "
        lsSqlStm = lsSqlStm + "   A.ChaveAcesso "
        lsSqlStm = lsSqlStm + "FROM "
        lsSqlStm = lsSqlStm + "   StMovNotaVda A "
        lsSqlStm = lsSqlStm + "   LEFT JOIN StCliente C "
        lsSqlStm = lsSqlStm + "      ON C.SeqReg = A.SeqCli "
        lsSqlStm = lsSqlStm + "WHERE "
        lsSqlStm = lsSqlStm + "   A.SeqReg = " + Trim(vSeqReg) + " "

        If gSubOpenDynaset(gDbSys, lsSqlStm, lDsRs) Then
            ' If no row matches, the note counts as not cancelled and has an empty key, so the
            ' file check below looks for "-nfe.xml" and stops unless such a file exists.
            If lDsRs.Read = True Then
                lsNomCli = gFunMostra(lDsRs, "NomCli", "")
                lsNumNota = gFunMostra(lDsRs, "CodNot", "")
                lsChaveAcesso = gFunMostra(lDsRs, "ChaveAcesso", "")
                ' Only a FlaCanc of 1 marks the note cancelled; any other value takes the normal
                ' path.
                If gFunMostra(lDsRs, "FlaCanc", 0) = 1 Then
                    lbCancelada = True
                Else
                    lbCancelada = False
                End If
            End If
            lDsRs.Close()
        End If

        Dim lsPath As String = gFunPegaRegistro("Path", My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\ValvoRio", gnSeqEmp)
        ' PathPDF is read for company 1 while Path uses gnSeqEmp, the same way gSubPrintDanfe
        ' reads them.
        Dim lsPathPDF As String = gFunPegaRegistro("PathPDF", "", 1)

        Dim lsArqXml As String
        Dim lsArqPDF As String

        If Not lbCancelada Then

            lsArqXml = lsChaveAcesso + "-nfe" + ".xml"
            lsArqPDF = lsChaveAcesso + "-nfe" + ".pdf"

            ' Dir returns an empty string when the file is absent, so the XML written by
            ' gSubPrintDanfe must already exist before mail can be sent.
            If Dir((lsPath + "\Autorizados\" + lsArqXml)) = "" Then
                MsgBox("Arquivo " + lsArqXml + " Não encontrado, envio de Email cancelado")
                Exit Sub
            End If

            Dim lsEMailTMP As String = vEMail
            ' The loop depends on gFunPegaPalDelimitado returning each next ";"-separated entry of
            ' lsEMailTMP and an empty string once none remain.
            Dim lsEMail As String = gFunPegaPalDelimitado(lsEMailTMP, ";")
            While lsEMail <> ""
                lsAssunto = "Envio da NF-e numero " + lsNumNota + " emitida por " + lsRzEmp + " [" + Trim(lsNomCli) + "]"
                lsMensagem = ""
                lsMensagem = lsMensagem + "Prezado Cliente, " + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + "Você está recebendo a Nota Fiscal Eletrônica número " + lsNumNota + " de " + lsRzEmp + ". " + vbCrLf
                lsMensagem = lsMensagem + "Além disso, junto com a mercadoria seguirá o DANFE (Documento Auxiliar da Nota Fiscal Eletrônica), impresso em papel que acompanha o transporte das mesmas. " + vbCrLf
                lsMensagem = lsMensagem + "Anexo à este e-mail você está recebendo também o arquivo XML da Nota Fiscal Eletrônica. Este arquivo deve ser armazenado eletronicamente por sua empresa pelo prazo de 05 (cinco) anos, conforme previsto na legislação tributária (Art. 173 do Código Tributário Nacional e § 4º da Lei 5.172 de 25/10/1966). " + vbCrLf
                lsMensagem = lsMensagem + "O DANFE em papel pode ser arquivado para apresentação ao fisco quando solicitado. Todavia, se sua empresa também for emitente de NF-e, o arquivamento eletrônico do XML de seus fornecedores é obrigatório, sendo passível de fiscalização." + vbCrLf
                lsMensagem = lsMensagem + "Para se certificar que esta NF-e é válida, queira por favor consultar sua autenticidade no site nacional do projeto NF-e (www.nfe.fazenda.gov.br), utilizando a chave de acesso contida no DANFE." + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + "Atenciosamente," + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + lsRzEmp

                ' These checks repeat for each address; a missing port ends the sub at the first
                ' recipient, before anything is sent.
                If lsSmtpServer = "" Then
                    MsgBox("Servidor de SMTP não configurado")
                    Exit Sub
                End If

                If lsSmtpPort = "" Then
                    MsgBox("Porta de SMTP não configurado")
                    Exit Sub
                End If

                If lsEmailFrom = "" Then
                    MsgBox("Email origem, não configurado")
                    Exit Sub
                End If

                Dim lrMail As New System.Net.Mail.MailMessage()

                lrMail.From = New System.Net.Mail.MailAddress(lsEmailFrom)

                lrMail.Subject = lsAssunto
                lrMail.Body = lsMensagem
                lrMail.Priority = System.Net.Mail.MailPriority.Normal
                ' The authorized XML is always the first attachment; event and PDF files follow
                ' only when they exist on disk.
                lrMail.Attachments.Add(New System.Net.Mail.Attachment(lsPath + "\Autorizados\" + lsArqXml))

                lsSqlStm = ""
                lsSqlStm = lsSqlStm + "SELECT "
                lsSqlStm = lsSqlStm + "   A.ChaveAcesso, "
                lsSqlStm = lsSqlStm + "   B.* "
                lsSqlStm = lsSqlStm + "FROM "
                lsSqlStm = lsSqlStm + "   StMovNotaVdaEvento B "
                lsSqlStm = lsSqlStm + "   LEFT JOIN StMovNotaVda A ON A.SeqReg = B.SeqRegNFe  "
                lsSqlStm = lsSqlStm + "WHERE "
                lsSqlStm = lsSqlStm + "   B.SeqRegNFe = " + Trim(vSeqReg) + " "

                ' Each event row of the note adds <ChaveAcesso><nSeqEvento as two
                ' digits>-procCCeNFe.xml if it exists, e.g. key K with event 3 gives
                ' K03-procCCeNFe.xml. This query runs again for every recipient.
                If gSubOpenDynaset(gDbSys, lsSqlStm, lDsRs) Then
                    Dim lsArqCCe As String
                    Dim lsArqCCeDir As Object
                    While lDsRs.Read = True

                        lsArqCCe = gFunMostra(lDsRs, "ChaveAcesso", "") + Format(gFunMostra(lDsRs, "nSeqEvento", 0), "00")
                        lsArqCCeDir = lsArqCCe + "-procCCeNFe.xml"
                        If Dir((lsPath + "\Autorizados\" + lsArqCCeDir)) <> "" Then
                            lrMail.Attachments.Add(New System.Net.Mail.Attachment((lsPath + "\Autorizados\" + lsArqCCeDir)))
                        End If

                    End While
                    lDsRs.Close()
                End If

                ' An empty PathPDF means the lsPath\PDF folder filled by gSubPrintDanfe's mode 2;
                ' otherwise the PDF is taken from PathPDF itself. A missing PDF is skipped, not
                ' treated as an error.
                If lsPathPDF = "" Then
                    If Dir((lsPath + "\PDF\" + lsArqPDF)) <> "" Then
                        lrMail.Attachments.Add(New System.Net.Mail.Attachment((lsPath + "\PDF\" + lsArqPDF)))
                    End If
                Else
                    If Dir((lsPathPDF + "\" + lsArqPDF)) <> "" Then
                        lrMail.Attachments.Add(New System.Net.Mail.Attachment((lsPathPDF + "\" + lsArqPDF)))
                    End If
                End If

                Dim lrSmtpClient As New System.Net.Mail.SmtpClient()

                If Trim(lsSmtpLogin) <> "" Then
                    lrSmtpClient.Credentials = New System.Net.NetworkCredential(lsSmtpLogin, lsSmtpSenha)
                End If

                If Trim(lsSmtpPort) <> "" Then
                    ' The string is assigned to the Integer Port through VB's implicit conversion,
                    ' e.g. "587" becomes 587.
                    lrSmtpClient.Port = lsSmtpPort
                End If

                If lsSmtpSSL = "1" Then
                    lrSmtpClient.EnableSsl = True
                Else
                    lrSmtpClient.EnableSsl = False
                End If

                lrSmtpClient.Host = lsSmtpServer

                ' A malformed address or a failed send is shown and the loop moves on to the next
                ' address, so the other recipients still get their mail.
                Try
                    lrMail.To.Add(New System.Net.Mail.MailAddress(lsEMail))
                    lrSmtpClient.Send(lrMail)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                ' Disposing the message also releases the attachment files it opened, before the
                ' next recipient opens them again.
                lrMail.Dispose()

                lsEMail = gFunPegaPalDelimitado(lsEMailTMP, ";")
            End While
        Else

            ' A value of zero after the query means no cancellation event was found, which selects
            ' the procCancNFe file name below.
            Dim lnNumSeqEvento As Integer = 0

            lsArqXml = ""

            lsSqlStm = ""
            lsSqlStm = lsSqlStm + "SELECT "
            lsSqlStm = lsSqlStm + "   nSeqEvento "
            lsSqlStm = lsSqlStm + "FROM "
            lsSqlStm = lsSqlStm + "   StMovNotaVdaEvento "
            lsSqlStm = lsSqlStm + "WHERE "
            lsSqlStm = lsSqlStm + "   SeqRegNFe = " + Str(vSeqReg) + " AND "
            ' Only rows whose descEvento is 'Cancelamento' are read, and only the first returned
            ' row is used.
            lsSqlStm = lsSqlStm + "   descEvento = 'Cancelamento' "

            If gSubOpenDynaset(gDbSys, lsSqlStm, lDsRs) Then
                If lDsRs.Read = True Then
                    lnNumSeqEvento = gFunMostra(lDsRs, "nSeqEvento", 0)
                End If
                lDsRs.Close()
            End If

            ' Example: key K with no event gives K-procCancNFe.xml, and with nSeqEvento 1 it gives
            ' K01-procEventoCancNFe.xml. Either file must exist, or nothing is sent.
            If lnNumSeqEvento = 0 Then
                lsArqXml = lsChaveAcesso + "-procCancNFe.xml"

                If Dir((lsPath + "\Autorizados\" + lsArqXml)) = "" Then
                    MsgBox("Arquivo " + lsArqXml + " Não encontrado, envio de Email cancelado")
                    Exit Sub
                End If
            Else
                lsArqXml = Trim(lsChaveAcesso) + Format(lnNumSeqEvento, "00") + "-procEventoCancNFe.xml"

                If Dir((lsPath + "\Autorizados\" + lsArqXml)) = "" Then
                    MsgBox("Arquivo " + lsArqXml + " Não encontrado, envio de Email cancelado")
                    Exit Sub
                End If
            End If
            Dim lsEMailTMP As String = vEMail
            Dim lsEMail As String = gFunPegaPalDelimitado(lsEMailTMP, ";")
            While lsEMail <> ""
                ' A cancellation mail carries only the cancellation XML, with no event, PDF or
                ' note XML attachments.
                lsAssunto = "Envio do Cancelamento da NF-e numero " + lsNumNota + " emitida por " + lsRzEmp
                lsMensagem = ""
                lsMensagem = lsMensagem + "Prezado Cliente, " + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + "Segue anexo o arquivo XML referente ao Cancelamento da Nota Fiscal eletrônica de número " + lsNumNota + "," + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + "Atenciosamente," + vbCrLf
                lsMensagem = lsMensagem + vbCrLf
                lsMensagem = lsMensagem + lsRzEmp

                If lsSmtpServer = "" Then
                    MsgBox("Servidor de SMTP não configurado")
                    Exit Sub
                End If

                If lsSmtpPort = "" Then
                    MsgBox("Porta de SMTP não configurado")
                    Exit Sub
                End If

                If lsEmailFrom = "" Then
                    MsgBox("Email origem, não configurado")
                    Exit Sub
                End If

                Dim lrMail As New System.Net.Mail.MailMessage()

                lrMail.From = New System.Net.Mail.MailAddress(lsEmailFrom)

                lrMail.Subject = lsAssunto
                lrMail.Body = lsMensagem
                lrMail.Priority = System.Net.Mail.MailPriority.Normal
                lrMail.Attachments.Add(New System.Net.Mail.Attachment(lsPath + "\Autorizados\" + lsArqXml))

                Dim lrSmtpClient As New System.Net.Mail.SmtpClient()

                If Trim(lsSmtpLogin) <> "" Then
                    lrSmtpClient.Credentials = New System.Net.NetworkCredential(lsSmtpLogin, lsSmtpSenha)
                End If

                If Trim(lsSmtpPort) <> "" Then
                    lrSmtpClient.Port = lsSmtpPort
                End If

                If lsSmtpSSL = "1" Then
                    lrSmtpClient.EnableSsl = True
                Else
                    lrSmtpClient.EnableSsl = False
                End If

                lrSmtpClient.Host = lsSmtpServer

                ' As in the normal branch, a bad address or failed send is shown and the loop
                ' continues with the next address.
                Try
                    lrMail.To.Add(New System.Net.Mail.MailAddress(lsEMail))
                    lrSmtpClient.Send(lrMail)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                lrMail.Dispose()

                lsEMail = gFunPegaPalDelimitado(lsEMailTMP, ";")
            End While
        End If

    End Sub

End Class
