''' <summary>
''' Prints DANFEs through gSubPrintDanfe to a PDF print queue that writes into ~/PDF, reads the
''' results back with pdftotext and pdfimages, and also tests the drawing helpers, the PDF-printer
''' setup and the phone helper directly. The print settings PrintPreview, FlaPrintPDF, PrintPDFName
''' and FlaPrtDadAdic are written with gFunGravaRegistro before each print and persist between
''' tests, so the two tests that turn a flag on turn it off again in Finally. TextoPdf finds the new
''' PDF by comparing the folder with the list taken before printing, while Palavras takes the newest
''' file.
''' </summary>
Public Class PrintTests
    Private Shared ReadOnly PastaPdf As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    ''' <summary>Waits for a new PDF in vPasta (cups-pdf writes ~/PDF) and returns its text.</summary>
    Public Shared Function TextoPdf(ByVal vPasta As String, ByVal vAntes As IEnumerable(Of String)) As String
        Dim vArquivo As String = Nothing
        For i = 1 To 100
            ' Except leaves only PDFs not present before printing; the loop polls up to 100 times
            ' at 200 ms, about 20 seconds.
            vArquivo = Directory.GetFiles(vPasta, "*.pdf").Except(vAntes).FirstOrDefault()
            If vArquivo IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        ' Gives the queue time to finish writing a file that has only just appeared.
        Threading.Thread.Sleep(1000)
        ' -layout keeps the page's columns, and "-" sends the text to standard output, which is
        ' redirected and read here.
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & vArquivo & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim t = p.StandardOutput.ReadToEnd()
        ' The output is read to the end before waiting, so a full pipe cannot block the process.
        p.WaitForExit()
        Return t
    End Function

    ''' <summary>Prints the DANFE of vSeqReg and returns the text of the PDF the printer queue writes.</summary>
    Private Shared Function Imprime(ByVal vBanco As String, ByVal vSeqReg As Integer) As String
        Directory.CreateDirectory(PastaPdf)
        ' The snapshot is taken before printing so TextoPdf can tell the new file from older ones.
        Dim antes = Directory.GetFiles(PastaPdf, "*.pdf")
        Roda(Function(m)
                 m.gSubPrintDanfe(Servidor, vBanco, "sa", SenhaSa, vSeqReg, False, 1)
                 Return True
             End Function)
        Return TextoPdf(PastaPdf, antes)
    End Function

    <Fact>
    Public Sub DanfeIsPrintedToTheDefaultPrinter()
        Dim seq = Autorizada("dbprt", 401)
        ValvoRio.gFunGravaRegistro("PrintPreview", "0", 1)
        ' Preview and PDF copy are off, so only the default printer prints and a single PDF
        ' appears.
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        Dim texto = Imprime("dbprt", seq)
        Dim ch = Chave("dbprt")
        Assert.Contains("EMPRESA TESTE LTDA", texto)
        Assert.Contains("CLIENTE EXEMPLO SA", texto)
        Assert.Contains("NOTEBOOK", texto)
        ' Formatted with the current culture, the same one the printed DANFE uses, e.g. 3,050.00
        ' under an English culture.
        Assert.Contains(Format(3050, "#,##0.00"), texto)
        ' The first eight characters of the key, printed as two groups of four separated by a
        ' space.
        Assert.Contains(Mid(ch, 1, 4) & " " & Mid(ch, 5, 4), texto)
    End Sub

    <Fact>
    Public Sub PdfPrinterGetsASecondCopyWithTheLogo()
        Dim seq = Autorizada("dbprt2", 403)
        ValvoRio.gFunGravaRegistro("PrintPreview", "0", 1)
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "1", 1)
        ' Turns on the second copy and names its printer "PDF", the queue whose files the test
        ' reads.
        ValvoRio.gFunGravaRegistro("PrintPDFName", "PDF", 1)
        Using logo As New Drawing.Bitmap(120, 60)
            Drawing.Graphics.FromImage(logo).FillEllipse(Drawing.Brushes.Blue, 0, 0, 120, 60)
            ' A 120×60 logo is saved in the working directory; the PDF copy must embed an image of
            ' that size.
            logo.Save("LogoImp.JPG", Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Directory.CreateDirectory(PastaPdf)
        Dim antes = Directory.GetFiles(PastaPdf, "*.pdf")
        Try
            Roda(Function(m)
                     m.gSubPrintDanfe(Servidor, "dbprt2", "sa", SenhaSa, seq, False, 1)
                     Return True
                 End Function)
            Assert.Contains("CLIENTE EXEMPLO SA", TextoPdf(PastaPdf, antes))
            ' After the first file is read, waits up to 50 × 200 ms for the second one to appear.
            For i = 1 To 50
                If Directory.GetFiles(PastaPdf, "*.pdf").Except(antes).Count() = 2 Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Dim novos = Directory.GetFiles(PastaPdf, "*.pdf").Except(antes).ToList()
            Assert.Equal(2, novos.Count)
            Dim p = Process.Start(New ProcessStartInfo("pdfimages", "-list """ & novos(0) & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim imagens = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' pdfimages -list prints one row per image with its width and height, so a 120 by 60
            ' image matches this pattern.
            Assert.Matches("image\s+120\s+60\s", imagens)
        Finally
            ' Runs even when an assertion fails, so later tests neither find the logo nor print an
            ' extra PDF copy.
            File.Delete("LogoImp.JPG")
            ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        End Try
    End Sub

    <Fact>
    Public Sub PreviewShowsTheDanfe()
        Dim seq = Autorizada("dbprev", 404)
        ValvoRio.gFunGravaRegistro("PrintPreview", "1", 1)
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        Dim paginas = 0
        RunSta(Sub() Call New ValvoRio.modEnvia().gSubPrintDanfe(Servidor, "dbprev", "sa", SenhaSa, seq, False, 1),
               Sub(f)
                   Dim pv = TryCast(f, PrintPreviewDialog)
                   ' Only the preview dialog matters here; any other form is left unanswered.
                   If pv Is Nothing Then Exit Sub
                   ' The preview control's rows times columns, expected to be 1 × 1.
                   paginas = pv.PrintPreviewControl.Rows * pv.PrintPreviewControl.Columns
                   ' Closing the dialog lets gSubPrintDanfe return.
                   pv.Close()
               End Sub)
        Assert.Equal(1, paginas)
    End Sub

    <Fact>
    Public Sub DanfeOfAReturnNatureListsTheGroupedItems()
        Dim seq = Autorizada("dbprtdev", 405)
        Using cn = Conecta("dbprtdev")
            ' A nature row for the invoice's CfoOpr 510201, so this invoice is printed under it.
            Insere(cn, "SysNatOperacao", "CodCfo", "510201", "NomCfo", "DEVOLUCAO", "FlaComp", 2, "FlaImp", 1)
            ' items that come from another movement are the ones listed grouped
            Using cmd As New SqlCommand("UPDATE StMovItemVda SET CodMovSeq = @m", cn)
                cmd.Parameters.AddWithValue("@m", 1)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ValvoRio.gFunGravaRegistro("PrintPreview", "0", 1)
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        Dim texto = Imprime("dbprtdev", seq)
        Assert.Contains("NOTEBOOK", texto)
        Assert.Contains("MOUSE", texto)
    End Sub

    ''' <summary>The words of the newest PDF in ~/PDF: page, text, top and height, from pdftotext -bbox.</summary>
    Private Shared Function Palavras() As List(Of Tuple(Of Integer, String, Double, Double))
        ' The newest file by write time, which assumes the print just made has already been
        ' written.
        Dim arq = New DirectoryInfo(PastaPdf).GetFiles("*.pdf").OrderBy(Function(f) f.LastWriteTimeUtc).Last().FullName
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-bbox """ & arq & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim html = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        ' pagina starts at 0 and the first "<page" raises it to 1, so the first page's words carry
        ' 1.
        Dim lista As New List(Of Tuple(Of Integer, String, Double, Double)), pagina = 0
        ' The alternation matches either a page start or a word element, capturing yMin, yMax and
        ' the word while skipping xMax.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<page|yMin=""([\d.]+)"" xMax=""[\d.]+"" yMax=""([\d.]+)"">([^<]*)</word>")
            If m.Value = "<page" Then
                pagina += 1
            Else
                ' InvariantCulture because pdftotext writes a decimal point; e.g. yMin 100.5 and
                ' yMax 108.0 give top 100.5 and height 7.5.
                Dim yMin = Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
                lista.Add(Tuple.Create(pagina, m.Groups(3).Value, yMin, Double.Parse(m.Groups(2).Value, Globalization.CultureInfo.InvariantCulture) - yMin))
            End If
        Next
        Return lista
    End Function

    <Fact>
    Public Sub LongDanfeKeepsItsRowsApartAndInTheirFont()
        Dim seq = Autorizada("dbprtlon", 406)
        Using cn = Conecta("dbprtlon")
            ' FlaComp 1 here, against 2 in the return-nature test.
            Insere(cn, "SysNatOperacao", "CodCfo", "510201", "NomCfo", "VENDA", "FlaComp", 1, "FlaImp", 1)
            ' notebook and mouse come from another movement: grouped lines after the regular rows
            Executa(cn, "UPDATE StMovItemVda SET CodMovSeq = 1")
            ' notes that fit below the grouped lines of no page but the last
            Executa(cn, "UPDATE StMovNotaVda SET ObsCorpNota = '" & String.Join(vbCrLf, Enumerable.Range(1, 56).Select(Function(i) "OBS" & i)) & "'")
            ' ITEM01 to ITEM24 get SeqOrdDoc 11 to 34; ITEM03 alone carries substitution ICMS of 5
            ' on a base of 30.
            For i = 1 To 24
                Insere(cn, "StMovItemVda", "TipMov", "VEND", "SeqEmp", 1, "CodLoj", 1, "CodMov", 1, "CodMat", "P" & Format(i, "00"), "SeqOrdDoc", 10 + i,
                       "Qtde", 1, "VlrUnit", 1.0, "VlrTotal", 1.0, "Descricao", "ITEM" & Format(i, "00"), "CodCfo", "510201", "SitTrib", "010",
                       "VlrIcmsSub", If(i = 3, 5.0, 0.0), "VlrBaseSub", If(i = 3, 30.0, 0.0))
            Next
        End Using
        ValvoRio.gFunGravaRegistro("PrintPreview", "0", 1)
        ValvoRio.gFunGravaRegistro("FlaPrintPDF", "0", 1)
        ' Turns on printing of the additional data so the 56 notes are printed; Finally turns it
        ' off again.
        ValvoRio.gFunGravaRegistro("FlaPrtDadAdic", "1", 1)
        Try
            Imprime("dbprtlon", seq)
        Finally
            ValvoRio.gFunGravaRegistro("FlaPrtDadAdic", "0", 1)
        End Try
        Dim w = Palavras()
        ' (rows near the foot of page 1 fall off the PDF: see the README on DrawString under CUPS)
        Dim itens = w.Where(Function(x) x.Item2 Like "ITEM##").ToDictionary(Function(x) x.Item2)
        ' rows after the one with its substitution-ICMS line keep the items' font
        Assert.Equal(itens("ITEM02").Item4, itens("ITEM06").Item4, 1)
        ' the grouped lines follow the regular rows on the page where these end
        Dim ultimo = itens("ITEM24"), notebook = w.First(Function(x) x.Item2 = "NOTEBOOK")
        ' The notebook's grouped line is on the same page as the last regular row.
        Assert.Equal(ultimo.Item1, notebook.Item1)
        ' A larger top means lower on the page, so the grouped line comes after ITEM24.
        Assert.True(notebook.Item3 > ultimo.Item3, notebook.Item3 & " <= " & ultimo.Item3)
        ' Single shows that each grouped line is printed once, not repeated on later pages.
        Assert.Single(w, Function(x) x.Item2 = "MOUSE")
        Assert.Single(w, Function(x) x.Item2 = "NOTEBOOK")
    End Sub

    <Fact>
    Public Sub CentredLinesAndBarcodeModulesKeepTheirPlaceAndScale()
        Using bmp As New Drawing.Bitmap(400, 100), g = Drawing.Graphics.FromImage(bmp), fonte As New Drawing.Font("DejaVu Sans", 10)
            g.Clear(Drawing.Color.White)
            ' The print helpers get a PrintPageEventArgs around the bitmap's Graphics, so what
            ' they draw can be read back as pixels.
            Dim e As New Drawing.Printing.PrintPageEventArgs(g, New Drawing.Rectangle(0, 0, 400, 100), New Drawing.Rectangle(0, 0, 400, 100), Nothing)
            ' each line of a centred text is centred in the same box
            Dim pos As New Drawing.PointF(100, 0)
            ValvoRio.gfunPrintTexto("A" & vbNewLine & "BBBB", pos, 200, fonte, Drawing.Brushes.Black, "C", e)
            ' pos comes back holding the left edge of the last line centred in the box from 100 to
            ' 300, e.g. 100 + (200 − 40) / 2 = 180 if BBBB measures 40.
            Assert.Equal(100 + (200 - g.MeasureString("BBBB", fonte).Width) / 2, pos.X, 3)

            ' bars and spaces advance by the same module of 0.02 cm
            g.Clear(Drawing.Color.White)
            ' A 44-digit numeric code.
            Dim codigo = "35" & New String("1"c, 42)
            ValvoRio.mSubPrintCodBar128C(codigo, e, 10, 10)
            ' Val of each element of the pattern gives a width in modules, and their sum is the
            ' code's whole width.
            Dim modulos = ValvoRio.mSubFormaCodBarra(codigo).Sum(Function(c) Val(c))
            ' Pixel row 30 crosses the bars, and any pixel with red below 250 counts as drawn.
            Dim colunas = Enumerable.Range(0, 400).Where(Function(x) bmp.GetPixel(x, 30).R < 250).ToList()
            ' E.g. 100 modules give 99 × 0.02 × 39 = 77.22 pixels from the first drawn column to
            ' the last, accepted within ±2.
            Dim largura = (modulos - 1) * 0.02 * 39
            Assert.InRange(colunas.Last() - colunas.First(), largura - 2, largura + 2)
        End Using
    End Sub

    ''' <summary>The caller's own PDF-printer object, with the members mSubIniciaPDF uses.</summary>
    Public Class ImpressoraPdf
        ''' <summary>
        ''' The default matches the printer name the test expects mSubIniciaPDF to give the
        ''' document.
        ''' </summary>
        Public Property NewPrinterName As String = "PDF"
        Public Property PaperSize As Integer
        Public Property DocumentOutputFormat As String
        Public Property DocumentOutputName As String
        Public Property DocumentOutputPath As String
        ''' <summary>
        ''' Returns 0; a plain Object, which has no such method, makes mSubIniciaPDF fail with its
        ''' install message.
        ''' </summary>
        Public Function StartPrinting() As Long
            Return 0
        End Function
    End Class

    <Fact>
    Public Sub PdfPrinterObjectIsPreparedForTheDocument()
        Dim dc As New ImpressoraPdf, doc As New Drawing.Printing.PrintDocument
        Assert.True(Roda(Function(m) m.mSubIniciaPDF(dc, "/tmp/notas", "nota.pdf", doc)))
        Assert.Equal("PDF", doc.PrinterSettings.PrinterName)
        ' PaperSize is turned into text with CStr so that all four values can be compared in a
        ' single array.
        Assert.Equal({"9", "PDF", "nota.pdf", "/tmp/notas"}, {CStr(dc.PaperSize), dc.DocumentOutputFormat, dc.DocumentOutputName, dc.DocumentOutputPath})

        ' an object without StartPrinting: the printer program is not installed
        Mensagens.Clear()
        Assert.False(Roda(Function(m) m.mSubIniciaPDF(New Object(), "/tmp/notas", "nota.pdf", doc)))
        ' Single requires exactly one message box.
        Assert.StartsWith("Precisa ser instalado", Mensagens.Single())
    End Sub

    <Fact>
    Public Sub FirstPhoneIsTheTextBeforeTheSlash()
        Dim m As New ValvoRio.modEnvia()
        Assert.Equal("(11) 2626-3030", m.gFunRetorna1Fone("(11) 2626-3030/2626-3031"))
        ' A number without a slash comes back whole.
        Assert.Equal("(11) 2626-3030", m.gFunRetorna1Fone("(11) 2626-3030"))
    End Sub
End Class
