''' <summary>
''' Checks invoice transmission and consultation end to end. Each test seeds its own database with
''' NotaNoBanco under a distinct invoice number, calls the library through Transmite or Consulta,
''' then inspects table columns through Conecta and Executa and files under nfe/.
''' ServiceTests.Configura must run first so the service addresses and the data folder are set. The
''' tests cover an authorized invoice, a duplicate, a stored key with a bad check digit, rebuilding
''' files by consulting, and an unknown key.
''' </summary>
Public Class TransmitTests

    ''' <summary>
    ''' The message goes through the local msg because a lambda in Visual Basic cannot capture a
    ''' ByRef parameter such as vMsg.
    ''' </summary>
    Private Shared Function Transmite(ByVal vBanco As String, ByVal vSeqReg As Integer, ByRef vMsg As String) As Boolean
        Dim msg As String = ""
        Dim ok = Roda(Function(m) m.gFunTransmiteNFE(Servidor, vBanco, "sa", SenhaSa, vSeqReg, "1.0", "1", msg, False, 1))
        vMsg = msg
        Return ok
    End Function

    ''' <summary>
    ''' Same shape as Transmite, calling gFunConsultaNFE instead.
    ''' </summary>
    Public Shared Function Consulta(ByVal vBanco As String, ByVal vSeqReg As Integer, ByRef vMsg As String) As Boolean
        Dim msg As String = ""
        Dim ok = Roda(Function(m) m.gFunConsultaNFE(Servidor, vBanco, "sa", SenhaSa, vSeqReg, "1.0", "1", msg, 1))
        vMsg = msg
        Return ok
    End Function

    <Fact>
    Public Sub TransmitAuthorizesTheInvoiceAndWritesItsNfeProc()
        ServiceTests.Configura("2.00")
        Dim seq = NotaNoBanco("dbtx", 123)
        Dim msg As String = ""
        Assert.True(Transmite("dbtx", seq, msg), msg)
        Assert.Contains("100-Autorizado o uso da NF-e", msg)
        Using cn = Conecta("dbtx")
            Dim chave = CStr(Executa(cn, "SELECT ChaveAcesso FROM StMovNotaVda"))
            Assert.Equal(99, Executa(cn, "SELECT StatusNFE FROM StMovNotaVda"))
            ' The protocol is expected as 15 digits starting with 1352.
            Assert.Matches("^1352[0-9]{11}$", CStr(Executa(cn, "SELECT vnProt FROM StMovNotaVda")))
            ' The invoice number is padded to nine digits inside the key: 123 gives "000000123",
            ' and 124 gives "000000124" in the next test.
            Assert.StartsWith("35" & Format(Today, "yyMM") & CNPJ & "55001000000123", chave)
            Dim proc = File.ReadAllText("nfe/Autorizados/" & chave & "-nfe.xml")
            Assert.Contains("<xProd>MOUSE</xProd>", proc)
            Assert.Contains("<protNFe", proc)
            ' Two installments of 1525.00 due 30 and 60 days from today, each numbered
            ' invoice/installment, such as 123/2.
            Assert.Contains("<cobr><dup><nDup>123/1</nDup><dVenc>" & Format(Today.AddDays(30), "yyyy-MM-dd") & "</dVenc><vDup>1525.00</vDup></dup>" & _
                            "<dup><nDup>123/2</nDup><dVenc>" & Format(Today.AddDays(60), "yyyy-MM-dd") & "</dVenc><vDup>1525.00</vDup></dup></cobr>", proc)
            ' The stored column must equal the written file exactly.
            Assert.Equal(proc, Executa(cn, "SELECT ArqNFeAut FROM StMovNotaVdaNFe"))
        End Using

        ' the same invoice again is a duplicate
        Assert.False(Transmite("dbtx", seq, msg))
        ' Sending the same seq a second time must be refused as a duplicate.
        Assert.Contains("204-Rejeição: Duplicidade de NF-e", msg)
    End Sub

    <Fact>
    Public Sub InvoiceWithAWrongStoredKeyIsRefused()
        ServiceTests.Configura("2.00")
        Dim seq = NotaNoBanco("dbkey", 124)
        Using cn = Conecta("dbkey")
            Using cmd As New SqlCommand("UPDATE StMovNotaVda SET ChaveAcesso = @c", cn)
                ' The stored key is overwritten before transmitting, and the service must refuse
                ' it with code 253.
                cmd.Parameters.AddWithValue("@c", "35" & Format(Today, "yyMM") & CNPJ & "550010000001241123456780")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim msg As String = ""
        Assert.False(Transmite("dbkey", seq, msg))
        Assert.Contains("253-Rejeição: Digito Verificador", msg)
    End Sub

    <Fact>
    Public Sub ConsultOfTheAuthorizedInvoiceRebuildsItsFiles()
        ServiceTests.Configura("2.00")
        Dim seq = NotaNoBanco("dbcons", 125)
        Dim msg As String = ""
        Assert.True(Transmite("dbcons", seq, msg), msg)
        Dim chave As String
        Using cn = Conecta("dbcons")
            chave = CStr(Executa(cn, "SELECT ChaveAcesso FROM StMovNotaVda"))
            ' Clearing the stored XML, status, protocol and both files leaves the consult to
            ' restore all of them, as the assertions below require.
            Executa(cn, "UPDATE StMovNotaVdaNFe SET ArqNFeAut = NULL")
            Executa(cn, "UPDATE StMovNotaVda SET StatusNFE = 0, vnProt = NULL")
        End Using
        File.Delete("nfe/Autorizados/" & chave & "-nfe.xml")
        File.Delete("nfe/Gerados/" & chave & "-nfe.xml")

        ' consult: 100, the XML rebuilt through the transmit job (answer Yes), nfeProc stored
        Assert.True(Consulta("dbcons", seq, msg), msg)
        Assert.True(File.Exists("nfe/Gerados/" & chave & "-nfe.xml"))
        Using cn = Conecta("dbcons")
            Assert.Equal(99, Executa(cn, "SELECT StatusNFE FROM StMovNotaVda"))
            Assert.NotNull(Executa(cn, "SELECT vnProt FROM StMovNotaVda"))
            Assert.Contains("<protNFe", CStr(Executa(cn, "SELECT ArqNFeAut FROM StMovNotaVdaNFe")))
        End Using
    End Sub

    <Fact>
    Public Sub ConsultOfAnUnknownKeyGivesTheServiceRefusal()
        ServiceTests.Configura("2.00")
        Dim seq = NotaNoBanco("dbunk", 126)
        Using cn = Conecta("dbunk")
            Using cmd As New SqlCommand("UPDATE StMovNotaVda SET ChaveAcesso = @c", cn)
                ' The key for invoice 126 ends in "1000000010", and the consult must fail with
                ' code 217.
                cmd.Parameters.AddWithValue("@c", "35" & Format(Today, "yyMM") & CNPJ & "55001000000126100000001" & "0")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim msg As String = ""
        Assert.False(Consulta("dbunk", seq, msg))
        ' msg is passed as the message, so a failure shows the full answer.
        Assert.True(msg.Contains("217-Rejeição: NF-e não consta na base de dados da SEFAZ"), msg)
    End Sub
End Class
