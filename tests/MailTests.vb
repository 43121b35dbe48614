''' <summary>
''' Checks the mail jobs of modEnvia against a local SMTP server whose received messages are read
''' back as files. ConfiguraSmtp writes the server, port, login and sender settings with
''' gFunGravaRegistro before each send. Recebidas picks the delivered files whose X-RcptTo header
''' names a recipient, and the tests look for the attached file names inside them.
''' </summary>
Public Class MailTests
    ''' <summary>
    ''' Taken from the STANDIN_DATA environment variable, falling back to a fixed folder when it is
    ''' unset.
    ''' </summary>
    Private Shared ReadOnly PastaMail As String = Path.Combine(If(Environment.GetEnvironmentVariable("STANDIN_DATA"), "/tmp/valvorio"), "mail", "new")

    Private Shared Sub ConfiguraSmtp()
        For Each p In {"SMTP_SERVER=127.0.0.1", "SMTP_PORT=2525", "SMTP_LOGIN=nfe", "SMTP_SENHA=nfe", "SMTP_SSL=0", "EMAIL_FROM=nfe@empresa.example"}
            ' Each pair is split at "=", and none of these values contains another "=".
            ValvoRio.gFunGravaRegistro(p.Split("="c)(0), p.Split("="c)(1), 1)
        Next
    End Sub

    ''' <summary>The messages that reached the SMTP server for vDestino.</summary>
    Private Shared Function Recebidas(ByVal vDestino As String) As List(Of String)
        ' A missing folder means nothing has been delivered yet, so an empty list is returned
        ' instead of letting GetFiles fail.
        If Not Directory.Exists(PastaMail) Then Return New List(Of String)
        ' Matching the header text picks out the messages addressed to vDestino among all
        ' delivered files.
        Return Directory.GetFiles(PastaMail).Select(Function(f) File.ReadAllText(f)).Where(Function(t) t.Contains("X-RcptTo: " & vDestino)).ToList()
    End Function

    <Fact>
    Public Sub InvoiceIsMailedToEachAddressWithItsXml()
        Dim seq = Autorizada("dbmail", 501)
        ConfiguraSmtp()
        Dim ch = Chave("dbmail")
        Roda(Function(m)
                 ' a malformed address in the list: the others still get their mail
                 m.mSubEnviaEmail("cliente1@dest.example;sem-arroba;cliente2@dest.example", Servidor, "dbmail", "sa", SenhaSa, seq, 1)
                 ' mSubEnviaEmail is a Sub, so the lambda returns True to fit Roda's Func(Of
                 ' modEnvia, Boolean).
                 Return True
             End Function)
        For Each d In {"cliente1@dest.example", "cliente2@dest.example"}
            ' Single requires exactly one message per valid address, so splitting the list must
            ' not send duplicates.
            Dim msg = Assert.Single(Recebidas(d))
            Assert.Contains(ch & "-nfe.xml", msg)
        Next
    End Sub

    <Fact>
    Public Sub CancelledInvoiceSendsItsCancellation()
        Dim seq = Autorizada("dbmailc", 502), msg As String = ""
        ' The invoice is cancelled first so that the mail carries the procCancNFe file.
        Assert.True(Roda(Function(m) m.gFunCancelaNFE(Servidor, "dbmailc", "sa", SenhaSa, seq, "1.0", "1", "Cancelamento por erro de digitacao", msg, 1)), msg)
        ConfiguraSmtp()
        Dim ch = Chave("dbmailc")
        Roda(Function(m)
                 m.mSubEnviaEmail("cancelada@dest.example", Servidor, "dbmailc", "sa", SenhaSa, seq, 1)
                 Return True
             End Function)
        Assert.Contains(ch & "-procCancNFe.xml", Assert.Single(Recebidas("cancelada@dest.example")))
    End Sub

    <Fact>
    Public Sub CorrectionLetterIsMailed()
        Dim seq = Autorizada("dbmailcce", 503), msg As String = ""
        Dim seqEve As Integer, ch As String
        Using cn = Conecta("dbmailcce")
            Insere(cn, "StMovNotaVdaEvento", "SeqRegNFe", seq, "nSeqEvento", 1, "tpEvento", "110110", "descEvento", "Carta de Correcao",
                   "xCorrecao", "Corrigir o peso bruto para 3,5 kg", "xCondUso", "A Carta de Correcao e disciplinada pelo paragrafo 1o-A do art. 7o do Convenio S/N", "dhEvento", Now)
            seqEve = CInt(Executa(cn, "SELECT MAX(SeqReg) FROM StMovNotaVdaEvento"))
            ' The key is read here so the expected attachment name can be built.
            ch = CStr(Executa(cn, "SELECT ChaveAcesso FROM StMovNotaVda"))
        End Using
        ' The correction letter must be transmitted before mailing so that its procCCeNFe file
        ' exists.
        Assert.True(Roda(Function(m) m.gFunTransmiteCCe(Servidor, "dbmailcce", "sa", SenhaSa, seqEve, "1.0", msg, 1)), msg)
        ConfiguraSmtp()
        ' Unlike mSubEnviaEmail, this job's Boolean result is passed straight through Roda.
        Assert.True(Roda(Function(m) m.mSubEnviaEmailCCe("cce@dest.example", Servidor, "dbmailcce", "sa", SenhaSa, seqEve, 1)))
        Assert.Contains(ch & "01-procCCeNFe.xml", Assert.Single(Recebidas("cce@dest.example")))
    End Sub

    <Fact>
    Public Sub BlankAddressGivesTheJobsMessage()
        ConfiguraSmtp()
        Mensagens.Clear()
        Roda(Function(m)
                 ' The address holds only a space, which the job treats as not filled in.
                 m.mSubEnviaEmail(" ", Servidor, "dbmail", "sa", SenhaSa, 1, 1)
                 Return True
             End Function)
        ' Equal on the whole list proves this was the only message box shown.
        Assert.Equal({"Email não preenchido"}, Mensagens)
    End Sub
End Class
