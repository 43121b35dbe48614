''' <summary>
''' Drives the invoice event jobs of modEnvia (plain, manual and event-based cancellation, the
''' correction letter, number-range inutilization and the Nivetec protocol fix-up) against invoices
''' that Autorizada first creates and authorizes in a database of their own. Each job runs through
''' Roda, which answers message boxes with Yes and returns the job's Boolean, while the job leaves
''' its text in msg. The tests check that text, the files written under nfe/Autorizados and the
''' columns set in StMovNotaVda and StMovNotaVdaEvento. Every test uses its own database name and
''' invoice number.
''' </summary>
Public Class EventTests
    ''' <summary>
    ''' This justification passes the job's check, whereas the five-letter "curto" in
    ''' ShortJustificationFailsTheSchema is refused with a message naming xJust.
    ''' </summary>
    Private Const Motivo As String = "Cancelamento por erro de digitacao"

    <Fact>
    Public Sub CancelStoresTheCancellationAndRefusesAnUnknownKey()
        Dim seq = Autorizada("dbcanc", 201), msg As String = ""
        ' The lambda captures msg and the job fills it, so after Roda it holds the job's text and
        ' serves as the failure message of Assert.True.
        Assert.True(Roda(Function(m) m.gFunCancelaNFE(Servidor, "dbcanc", "sa", SenhaSa, seq, "1.0", "1", Motivo, msg, 1)), msg)
        Assert.True(File.Exists("nfe/Autorizados/" & Chave("dbcanc") & "-procCancNFe.xml"))
        Using cn = Conecta("dbcanc")
            Assert.Equal(1, Executa(cn, "SELECT FlaCanc FROM StMovNotaVda"))
            Assert.Equal(Motivo, Executa(cn, "SELECT MotCanc FROM StMovNotaVda"))
            Assert.Matches("^1352[0-9]{11}$", CStr(Executa(cn, "SELECT vnProtCanc FROM StMovNotaVda")))
            ' IsType requires the column to come back as a DateTime, not as text.
            Assert.IsType(Of DateTime)(Executa(cn, "SELECT dhRecbtoCanc FROM StMovNotaVda"))
            Assert.Contains("<retCancNFe", CStr(Executa(cn, "SELECT ArqNFeCan FROM StMovNotaVdaNFe")))
            ' The access key is replaced so that the repeated cancellation names a key that has no
            ' authorized invoice, which the job must refuse.
            Executa(cn, "UPDATE StMovNotaVda SET ChaveAcesso = '35000000000000000000000000000000000000000000'")
        End Using
        Assert.False(Roda(Function(m) m.gFunCancelaNFE(Servidor, "dbcanc", "sa", SenhaSa, seq, "1.0", "1", Motivo, msg, 1)))
        Assert.Contains("217-Rejeição", msg)
    End Sub

    <Fact>
    Public Sub ShortJustificationFailsTheSchema()
        Dim seq = Autorizada("dbjust", 202), msg As String = ""
        ' Same invoice and call as the successful cancellation; only the five-letter justification
        ' differs.
        Assert.False(Roda(Function(m) m.gFunCancelaNFE(Servidor, "dbjust", "sa", SenhaSa, seq, "1.0", "1", "curto", msg, 1)))
        Assert.Contains("xJust", msg)
    End Sub

    <Fact>
    Public Sub ManualCancelOnThe107Layout()
        Dim seq = Autorizada("dbman", 203), msg As String = ""
        Dim prot As String
        Using cn = Conecta("dbman")
            ' The manual variant takes the access key and authorization protocol instead of
            ' database and SeqReg, so the protocol is read beforehand.
            prot = CStr(Executa(cn, "SELECT vnProt FROM StMovNotaVda"))
        End Using
        ' The configuration is switched only after Autorizada authorized under 2.00; the
        ' cancellation file must then carry versao 1.07.
        ServiceTests.Configura("1.10")
        Assert.True(Roda(Function(m) m.gFunCancelaNFEMan(Chave("dbman"), prot, Motivo, "35", "1.0", "1", msg, 1)), msg)
        Assert.Contains("101-", msg)
        Assert.Contains("versao=""1.07""", File.ReadAllText("nfe/Autorizados/" & Chave("dbman") & "-procCancNFe.xml"))
    End Sub

    <Fact>
    Public Sub CancelByEventRegistersTheEventAndConsults()
        Dim seq = Autorizada("dbeve", 204), msg As String = ""
        Assert.True(Roda(Function(m) m.gFunCancelaNFeEve(Servidor, "dbeve", "sa", SenhaSa, seq, Motivo, "1.0", msg, 1)), msg)
        Using cn = Conecta("dbeve")
            ' Compared with the string "135", so the stored cStat must come back as text.
            Assert.Equal("135", Executa(cn, "SELECT cStat FROM StMovNotaVdaEvento WHERE tpEvento = '110111'"))
            Assert.Equal(1, Executa(cn, "SELECT FlaOK FROM StMovNotaVdaEvento WHERE tpEvento = '110111'"))
            Assert.Equal(1, Executa(cn, "SELECT FlaCanc FROM StMovNotaVda"))
            ' the consult stores the cancellation's protocol, not the authorization's
            Assert.Equal(Executa(cn, "SELECT nProt FROM StMovNotaVdaEvento WHERE tpEvento = '110111'"), Executa(cn, "SELECT vnProtCanc FROM StMovNotaVda"))
        End Using
        ' The event file name is the access key followed by the event sequence 01.
        Assert.True(File.Exists("nfe/Autorizados/" & Chave("dbeve") & "01-procEventoCancNFe.xml"))
    End Sub

    <Fact>
    Public Sub CorrectionLetterIsRegistered()
        Dim seq = Autorizada("dbcce", 205), msg As String = ""
        Dim seqEve As Integer
        Using cn = Conecta("dbcce")
            Insere(cn, "StMovNotaVdaEvento", "SeqRegNFe", seq, "nSeqEvento", 1, "tpEvento", "110110", "descEvento", "Carta de Correcao",
                   "xCorrecao", "Corrigir o peso bruto para 3,5 kg", "xCondUso", "A Carta de Correcao e disciplinada pelo paragrafo 1o-A do art. 7o do Convenio S/N", "dhEvento", Now)
            ' The database is new to this test, so the highest SeqReg is the event row just
            ' inserted.
            seqEve = CInt(Executa(cn, "SELECT MAX(SeqReg) FROM StMovNotaVdaEvento"))
        End Using

        ' a certificate installed without its private key: the signing error is given
        Process.Start(New ProcessStartInfo("openssl", "req -x509 -newkey rsa:2048 -nodes -days 30 -subj ""/CN=VALVORIO SEM CHAVE"" -keyout semchave.key -outform DER -out semchave.cer") With {.UseShellExecute = False}).WaitForExit()
        Using st As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            ' Add needs the store opened for writing.
            st.Open(OpenFlags.ReadWrite)
            st.Add(New X509Certificate2("semchave.cer"))
        End Using
        ' Pointing the cert setting at the keyless certificate makes the signing step fail.
        ValvoRio.gFunGravaRegistro("cert", "CN=VALVORIO SEM CHAVE", 1)
        Assert.False(Roda(Function(m) m.gFunTransmiteCCe(Servidor, "dbcce", "sa", SenhaSa, seqEve, "1.0", msg, 1)))
        Assert.Contains("Erro na assinatura eletronica", msg)

        ' Switching the setting to the CN=VALVORIO TESTE certificate lets the same event go
        ' through on the second attempt.
        ValvoRio.gFunGravaRegistro("cert", "CN=VALVORIO TESTE", 1)
        Assert.True(Roda(Function(m) m.gFunTransmiteCCe(Servidor, "dbcce", "sa", SenhaSa, seqEve, "1.0", msg, 1)), msg)
        Assert.Contains("135-Evento registrado", msg)
        Using cn = Conecta("dbcce")
            Assert.Equal(1, Executa(cn, "SELECT FlaOK FROM StMovNotaVdaEvento"))
            Assert.Matches("^1352[0-9]{11}$", CStr(Executa(cn, "SELECT nProt FROM StMovNotaVdaEvento")))
        End Using
        Assert.True(File.Exists("nfe/Autorizados/" & Chave("dbcce") & "01-procCCeNFe.xml"))
    End Sub

    <Fact>
    Public Sub FreeRangeIsInutilizedAndAUsedOneRefused()
        Dim seq = Autorizada("dbinu", 206), msg As String = ""
        ' Year as two digits, and the range 900 to 910 holds no invoice, since this database's
        ' only invoice is number 206.
        Assert.True(Roda(Function(m) m.gFunInutilizaNFE(Servidor, "dbinu", "sa", SenhaSa, "1.0", Format(Today, "yy"), "55", "1", "900", "910", "Numeracao pulada por falha do sistema", msg, 1)), msg)
        Assert.Contains("102-", msg)
        ' The pattern expects both numbers padded to nine digits, 000000900 then 000000910, so the
        ' name ends in 900000000910.
        Assert.NotEmpty(Directory.GetFiles("nfe/Autorizados", "*900000000910-procInutNFe.xml"))
        ' This range contains the authorized invoice 206, so the request is refused.
        Assert.False(Roda(Function(m) m.gFunInutilizaNFE(Servidor, "dbinu", "sa", SenhaSa, "1.0", Format(Today, "yy"), "55", "1", "200", "210", "Numeracao pulada por falha do sistema", msg, 1)))
        Assert.Contains("241-", msg)
    End Sub

    <Fact>
    Public Sub NivetecFilesGetTheirProtocol()
        Dim seq = Autorizada("dbniv", 207), msg As String = ""
        Dim ch = Chave("dbniv")
        Directory.CreateDirectory("nfe/Nivetec")
        ' One working copy carries the invoice's real key; the other carries a 44-digit key with
        ' no invoice in the database.
        File.Copy("nfe/Gerados/" & ch & "-nfe.xml", "nfe/Nivetec/" & ch & "-nfe_tmp.xml", True)
        Dim outra = "35" & New String("9"c, 42)
        File.Copy("nfe/Gerados/" & ch & "-nfe.xml", "nfe/Nivetec/" & outra & "-nfe_tmp.xml", True)
        ' A leftover output for the unknown key is removed so the final check reflects this run
        ' only.
        If File.Exists("nfe/Nivetec/" & outra & "-nfe.xml") Then File.Delete("nfe/Nivetec/" & outra & "-nfe.xml")
        Assert.True(Roda(Function(m) m.gFunAcertaNFENivetec(Servidor, "dbniv", "sa", SenhaSa, seq, "1.0", "1", msg)))
        Dim proc = File.ReadAllText("nfe/Nivetec/" & ch & "-nfe.xml")
        ' The job rewrites the working copy as key-nfe.xml wrapped in an nfeProc element that
        ' carries the authorization status.
        Assert.Contains("<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""1.10"">", proc)
        Assert.Contains("<cStat>100</cStat>", proc)
        ' A file whose key has no invoice is left without an -nfe.xml output.
        Assert.False(File.Exists("nfe/Nivetec/" & outra & "-nfe.xml"))
    End Sub
End Class
