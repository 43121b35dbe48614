Public Class PrintTests
    Private Shared ReadOnly PastaPdf As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    Private Shared Function Chave(ByVal vBanco As String) As String
        Using cn = Conecta(vBanco)
            Return CStr(Executa(cn, "SELECT ChaveAcesso FROM StMovNotaVda"))
        End Using
    End Function

    ''' <summary>Waits for a new PDF in vPasta (cups-pdf writes ~/PDF) and returns its text.</summary>
    Public Shared Function TextoPdf(ByVal vPasta As String, ByVal vAntes As IEnumerable(Of String)) As String
        Dim vArquivo As String = Nothing
        For i = 1 To 100
            vArquivo = Directory.GetFiles(vPasta, "*.pdf").Except(vAntes).FirstOrDefault()
            If vArquivo IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Threading.Thread.Sleep(1000)
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & vArquivo & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim t = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return t
    End Function

    <Fact>
    Public Sub DanfeIsPrintedToTheDefaultPrinter()
        Dim seq = Autorizada("dbprt", 401)
        ValvoRio.gFunGravaRegistro("PrintPreview", "0", 1)
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        Directory.CreateDirectory(PastaPdf)
        Dim antes = Directory.GetFiles(PastaPdf, "*.pdf")
        Roda(Function(m)
                 m.gSubPrintDanfe(Servidor, "dbprt", "sa", SenhaSa, seq, False, 1)
                 Return True
             End Function)
        Dim texto = TextoPdf(PastaPdf, antes)
        Dim ch = Chave("dbprt")
        Assert.Contains("EMPRESA TESTE LTDA", texto)
        Assert.Contains("CLIENTE EXEMPLO SA", texto)
        Assert.Contains("NOTEBOOK", texto)
        Assert.Contains(Format(3050, "#,##0.00"), texto)
        Assert.Contains(Mid(ch, 1, 4) & " " & Mid(ch, 5, 4), texto)
    End Sub
End Class
