''' <summary>
''' Tests mSubImportaNFe, which reads a folder of authorized invoice XMLs and cancellations into a
''' database holding only a company. Three invoices are authorized in their own databases, one under
''' another CNPJ, and the second is cancelled. Their files and that cancellation are copied to imp,
''' with the first invoice edited to add IPI, an ST margin and a second NCM. Importa drives the
''' frmImportaXML dialog from RunSta's form handler and reports the rejected files. The test then
''' checks the rows written, and that importing the same folder again adds none.
''' </summary>
Public Class ImportTests

    ''' <summary>Opens the import dialog on vPasta, presses "Importa na Base" and returns the rejected files' statuses.</summary>
    Private Shared Function Importa(ByVal vPasta As String, Optional ByRef vMarcadas As String = "") As List(Of String)
        ' importou marks whether the dialog has already been handled once; the first appearance is
        ' inspected and imported, and any later one only gets Button1 clicked.
        Dim rejeitados As New List(Of String), importou = False, marcadas = ""
        RunSta(Sub() Call New ValvoRio.modEnvia().mSubImportaNFe(Servidor, "dbimp", "sa", SenhaSa, Path.GetFullPath(vPasta)),
               Sub(f)
                   Dim d = TryCast(f, ValvoRio.frmImportaXML)
                   If d Is Nothing Then
                       ' Any form other than the import dialog is a message box, answered Yes.
                       Responde(f, True)
                   ElseIf Not importou Then
                       importou = True
                       For Each i As ListViewItem In d.lstArquivosInv.Items
                           ' Each rejected file is reported as its name and the status in the
                           ' second column, e.g. "key-nfe.xml: CNPJ Divergente do CNPJ do
                           ' Emissor".
                           rejeitados.Add(i.Text & ": " & i.SubItems(1).Text)
                       Next
                       ' "Marcar todas" off, then on again
                       For Each estado In {False, True}
                           d.chkCheckAll.Checked = estado
                           ' Appends checked/total after each state, giving "0/3 " then "3/3 ",
                           ' the "0/3 3/3 " the test expects.
                           marcadas &= d.lstArquivos.CheckedItems.Count & "/" & d.lstArquivos.Items.Count & " "
                       Next
                       ' clicked from the message loop, so that the timer goes on answering its message boxes
                       d.BeginInvoke(New Action(AddressOf d.cmdImpArq.PerformClick))
                   Else
                       d.Button1.PerformClick()
                   End If
               End Sub)
        ' The optional ByRef parameter hands the checkbox counts back to callers that want them.
        vMarcadas = marcadas
        Return rejeitados
    End Function

    <Fact>
    Public Sub ImportWritesTheInvoicesTheCancellationAndRefusesAnotherCompany()
        ' The third invoice is issued under another CNPJ than the one given to dbimp's company, so
        ' the import must reject it.
        Dim s1 = Autorizada("dbsrc1", 301), s2 = Autorizada("dbsrc2", 302), s3 = Autorizada("dbsrc3", 303, "11222333000181")
        Dim msg As String = ""
        ' Cancelling before the copy makes the procCancNFe file available to import with its
        ' invoice.
        Assert.True(Roda(Function(m) m.gFunCancelaNFE(Servidor, "dbsrc2", "sa", SenhaSa, s2, "1.0", "1", "Cancelamento por erro de digitacao", msg, 1)), msg)
        Dim k1 = Chave("dbsrc1"), k2 = Chave("dbsrc2"), k3 = Chave("dbsrc3")
        ' The folder is rebuilt so files from earlier runs cannot enter the import.
        If Directory.Exists("imp") Then Directory.Delete("imp", True)
        Directory.CreateDirectory("imp")
        For Each k In {k1, k2, k3}
            File.Copy("nfe/Autorizados/" & k & "-nfe.xml", "imp/" & k & "-nfe.xml")
        Next
        File.Copy("nfe/Autorizados/" & k2 & "-procCancNFe.xml", "imp/" & k2 & "-procCancNFe.xml")
        ' the first invoice's notebook gets IPI and an ST margin; its mouse, of another NCM, has neither
        Dim a1 = "imp/" & k1 & "-nfe.xml"
        ' Only the item groups change: the notebook gets an MVA and an IPI of 10% on 3000 (300),
        ' and the mouse gets NCM 84716053. The invoice totals are untouched, so VlrTotal stays
        ' 3000 + 50 = 3050.
        File.WriteAllText(a1, File.ReadAllText(a1).Replace("<vICMS>540.00</vICMS></ICMS00></ICMS>",
            "<vICMS>540.00</vICMS><pMVAST>40.00</pMVAST></ICMS00></ICMS><IPI><cEnq>999</cEnq><IPITrib><CST>50</CST><vBC>3000.00</vBC><pIPI>10.00</pIPI><vIPI>300.00</vIPI></IPITrib></IPI>").
            Replace("<xProd>MOUSE</xProd><NCM>84713012</NCM>", "<xProd>MOUSE</xProd><NCM>84716053</NCM>"))
        ' dbimp is created after the source databases and given only the company, with the default
        ' CNPJ and state SP.
        NovoBanco("dbimp")
        Using cn = Conecta("dbimp")
            Insere(cn, "SysEmpresa", "CodEmp", "0001", "SeqGrp", 1, "NomEmp", "Empresa", "DocCGC", CNPJ, "EndUFE", "SP")
        End Using

        Dim marcadas As String = ""
        Dim rejeitados = Importa("imp", marcadas)
        Assert.Equal("0/3 3/3 ", marcadas)
        Assert.Contains(k3 & "-nfe.xml: CNPJ Divergente do CNPJ do Emissor", rejeitados)
        Using cn = Conecta("dbimp")
            ' Two invoices, the first and the cancelled one; the other company's invoice is
            ' refused.
            Assert.Equal(2, Executa(cn, "SELECT COUNT(*) FROM StMovNotaVda"))
            Assert.Equal(1, Executa(cn, "SELECT FlaCanc FROM StMovNotaVda WHERE ChaveAcesso = '" & k2 & "'"))
            Assert.Equal(0, Executa(cn, "SELECT COUNT(*) FROM StMovNotaVda WHERE ChaveAcesso = '" & k3 & "'"))
            ' Invoice number 301 is stored six digits wide.
            Assert.Equal("000301", Executa(cn, "SELECT CodNot FROM StMovNotaVda WHERE ChaveAcesso = '" & k1 & "'"))
            Assert.Equal(99, Executa(cn, "SELECT StatusNFE FROM StMovNotaVda WHERE ChaveAcesso = '" & k1 & "'"))
            ' Both imported invoices share one customer, so a single row.
            Assert.Equal(1, Executa(cn, "SELECT COUNT(*) FROM StCliente"))
            ' Notebook and mouse are matched across the two invoices, giving two products.
            Assert.Equal(2, Executa(cn, "SELECT COUNT(*) FROM StCadPro"))
            ' Two invoices of two items each.
            Assert.Equal(4, Executa(cn, "SELECT COUNT(*) FROM StMovItemVda"))
            Assert.Equal(3050D, CDec(Executa(cn, "SELECT VlrTotal FROM StMovNotaVda WHERE ChaveAcesso = '" & k1 & "'")))
            Assert.Contains("<retCancNFe", CStr(Executa(cn, "SELECT ArqNFeCan FROM StMovNotaVdaNFe WHERE ArqNFeCan IS NOT NULL")))
            ' IPI and MVA stay with the notebook
            Assert.Equal(1, Executa(cn, "SELECT COUNT(*) FROM StMovItemVda WHERE PerIPI <> 0"))
            ' The mouse's new classification, 8471.60.53, is created with no IPI rate.
            Assert.Equal(0, Executa(cn, "SELECT COUNT(*) FROM SysClasFiscal WHERE AliIPI <> 0 AND CodClasExt = '8471.60.53'"))
            Assert.Equal(1, Executa(cn, "SELECT COUNT(*) FROM SysClasEst"))
        End Using

        ' the same files again add no invoice
        Importa("imp")
        Using cn = Conecta("dbimp")
            Assert.Equal(2, Executa(cn, "SELECT COUNT(*) FROM StMovNotaVda"))
            Assert.Equal(4, Executa(cn, "SELECT COUNT(*) FROM StMovItemVda"))
        End Using
    End Sub
End Class
