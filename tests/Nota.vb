' Test helper: an invoice written into the tables as the ERP writes it, and the answers to the
' job's Yes/No questions.
Public Module Nota
    Public Const CNPJ As String = "12345678000195"
    ''' <summary>The texts of the message boxes answered by Responde.</summary>
    Public Mensagens As New List(Of String)

    ''' <summary>INSERT INTO vTabela with the column/value pairs as parameters.</summary>
    Public Sub Insere(ByVal cn As SqlConnection, ByVal vTabela As String, ByVal ParamArray vPares() As Object)
        Dim cols As New List(Of String), prms As New List(Of String)
        Using cmd As New SqlCommand()
            For i = 0 To vPares.Length - 1 Step 2
                cols.Add(CStr(vPares(i)))
                prms.Add("@p" & i)
                cmd.Parameters.AddWithValue("@p" & i, vPares(i + 1))
            Next
            cmd.CommandText = "INSERT INTO " & vTabela & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", prms) & ")"
            cmd.Connection = cn
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A new database holding company 1 (SP) and invoice number vNumero with two items; returns its SeqReg.</summary>
    Public Function NotaNoBanco(ByVal vBanco As String, Optional ByVal vNumero As Integer = 123, Optional ByVal vCNPJ As String = CNPJ) As Integer
        NovoBanco(vBanco)
        Using cn = Conecta(vBanco)
            Insere(cn, "SysEmpresa", "CodEmp", "0001", "SeqGrp", 1, "NomEmp", "Empresa", "RazSoc", "EMPRESA TESTE LTDA", "DocCGC", vCNPJ, "DocIES", "111222333444",
                   "EndNom", "RUA DAS FLORES", "EndNum", "10", "EndBai", "CENTRO", "EndCid", "SAO PAULO", "EndUFE", "SP", "EndCEP", "01001000", "NumTelEmp", "1133334444")
            Insere(cn, "StCliente", "CodCgcCpf", "98765432000198", "NomCli", "CLIENTE EXEMPLO", "RazSoc", "CLIENTE EXEMPLO SA", "CodReg", "555666777888",
                   "EndNom", "AV BRASIL", "EndNum", "500", "EndBai", "JARDIM", "EndCid", "CAMPINAS", "EndUF", "SP", "EndCEP", "13010000", "NumTel", "1932221111")
            Insere(cn, "SysClasFiscal", "CodClas", "01", "CodClasExt", "8471.30.12")
            Insere(cn, "StCadPro", "CodPrd", "0000001", "CodInt", "NB-01", "Descricao", "NOTEBOOK", "UN", "UN", "ClasFis", "01", "SitTrib", "000")
            Insere(cn, "StCadPro", "CodPrd", "0000002", "CodInt", "MS-02", "Descricao", "MOUSE", "UN", "UN", "ClasFis", "01", "SitTrib", "000")
            Insere(cn, "StMovNotaVda", "SeqEmp", 1, "CodLoj", 1, "CodMov", 1, "CodNot", Format(vNumero, "000000"), "CodSerie", "001", "NatOperacao", "VENDA DE MERCADORIA",
                   "DtaEnt", Today, "TipNot", "0", "SeqCli", 1, "CfoOpr", "510201", "FreCta", "1", "FreQtd", 2, "FreEsp", "CAIXA", "PesLiq", 2.5, "PesBru", 3.0,
                   "VlrBaseICM", 3050.0, "VlrICMS", 549.0, "VlrBruVenda", 3050.0, "VlrTotal", 3050.0, "ObsNota", "Pedido 77", "StatusNFE", 0, "FlaCanc", 0)
            For i = 1 To 2
                Insere(cn, "StMovItemVda", "TipMov", "VEND", "SeqEmp", 1, "CodLoj", 1, "CodMov", 1, "CodMat", Format(i, "0000000"), "SeqOrdDoc", i,
                       "Qtde", i, "VlrUnit", If(i = 1, 3000.0, 25.0), "VlrTotal", If(i = 1, 3000.0, 50.0), "Descricao", If(i = 1, "NOTEBOOK", "MOUSE"),
                       "ClasFis", "01", "CodCfo", "510201", "SitTrib", "000", "VlrBase", If(i = 1, 3000.0, 50.0), "PerICMS", 18.0, "VlrICMS", If(i = 1, 540.0, 9.0))
            Next
            Dim seq = CInt(Executa(cn, "SELECT MAX(SeqReg) FROM StMovNotaVda"))
            ' two duplicates: the later one as the import writes them, the earlier one in StMovFatura
            Insere(cn, "FinOprRecCobr", "SeqEmp", 1, "CodLoj", 1, "CodRec", "NF" & Format(seq, "00000000"), "CodSeq", 1, "SeuNum", "123/2", "Data", Today.AddDays(60), "Valor", 1525.0)
            Insere(cn, "StMovFatura", "SeqNot", seq, "SeuNum", "123/1", "Data", Today.AddDays(30), "Valor", 1525.0)
            Return seq
        End Using
    End Function

    ''' <summary>The access key of the invoice in database vBanco.</summary>
    Public Function Chave(ByVal vBanco As String) As String
        Using cn = Conecta(vBanco)
            Return CStr(Executa(cn, "SELECT ChaveAcesso FROM StMovNotaVda"))
        End Using
    End Function

    ''' <summary>Runs a job of modEnvia on an STA thread, answering its questions with vSim.</summary>
    Public Function Roda(ByVal vJob As Func(Of ValvoRio.modEnvia, Boolean), Optional ByVal vSim As Boolean = True) As Boolean
        Dim ok As Boolean
        RunSta(Sub() ok = vJob(New ValvoRio.modEnvia()), Sub(f) Responde(f, vSim))
        Return ok
    End Function

    ''' <summary>An invoice in a new database, authorized by the transmit job; returns its SeqReg.</summary>
    Public Function Autorizada(ByVal vBanco As String, ByVal vNumero As Integer, Optional ByVal vCNPJ As String = CNPJ) As Integer
        ServiceTests.Configura("2.00")
        Dim seq = NotaNoBanco(vBanco, vNumero, vCNPJ), msg As String = ""
        Assert.True(Roda(Function(m) m.gFunTransmiteNFE(Servidor, vBanco, "sa", SenhaSa, seq, "1.0", "1", msg, False, 1)), msg)
        Return seq
    End Function

    ''' <summary>Answers a message box: Yes (or OK) when vSim, else No.</summary>
    Public Sub Responde(ByVal f As Form, ByVal vSim As Boolean)
        Dim texto = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If texto IsNot Nothing AndAlso f.Tag Is Nothing Then
            f.Tag = "lida"
            Mensagens.Add(CStr(texto.GetValue(f)))
        End If
        For Each b In f.Controls.OfType(Of Button)()
            Dim t = b.Text.Replace("&", "")
            If t = If(vSim, "Yes", "No") OrElse t = "OK" Then
                b.PerformClick()
                Exit Sub
            End If
        Next
    End Sub
End Module
