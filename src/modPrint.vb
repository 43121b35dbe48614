Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Imports System.Windows.Forms
Module modPrint
    ''' <summary>
    ''' Returns the height of the text as gfunPrintTexto would lay it out: the sum of each line's
    ''' measured height. With vTruncate it returns only the first line's height, and an empty text
    ''' gives 0.
    ''' </summary>
    Public Function gfunGetHeight(ByVal vTexto As String, ByVal vWidth As Integer, ByVal vFont As Font, ByVal vBrush As Brush, ByVal vAlign As String, ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal vTruncate As Boolean = False) As Single
        Dim vvTexto As String
        Dim vTamanho As SizeF
        Dim vPosY As Single
        Dim vImp As String

        vvTexto = vTexto
        vTamanho = New SizeF

        vPosY = 0
        ' A vWidth of 0 means no wrapping, so only explicit line breaks split the text.
        If vWidth <> 0 Then
            vvTexto = mSubQuebraTexto(vvTexto, vWidth, vFont, e)
        End If


        Do While vvTexto <> ""
            If InStr(vvTexto, vbNewLine) > 0 Then
                vImp = Mid(vvTexto, 1, InStr(vvTexto, vbNewLine) - 1)
                vvTexto = Mid(vvTexto, InStr(vvTexto, vbNewLine) + 2)
            Else
                vImp = vvTexto
                vvTexto = ""
            End If

            vTamanho = e.Graphics.MeasureString(vImp, vFont)

            vPosY = vPosY + vTamanho.Height
            If vTruncate Then
                gfunGetHeight = vPosY
                Exit Function
            End If
        Loop

        gfunGetHeight = vPosY
    End Function
    ''' <summary>
    ''' Draws the text line by line starting at vPos. On return vPos.Y is the top of the last line,
    ''' not the point below it.
    ''' </summary>
    Public Sub gfunPrintTexto(ByVal vTexto As String, ByRef vPos As PointF, ByVal vWidth As Integer, ByVal vFont As Font, ByVal vBrush As Brush, ByVal vAlign As String, ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal vTruncate As Boolean = False)
        Dim vvTexto As String
        Dim vTamanho As SizeF
        Dim vPosX As Single
        Dim vImp As String

        vvTexto = vTexto
        vTamanho = New SizeF
        vPosX = vPos.X

        If vWidth <> 0 Then
            vvTexto = mSubQuebraTexto(vvTexto, vWidth, vFont, e)
        End If


        Do While vvTexto <> ""
            If InStr(vvTexto, vbNewLine) > 0 Then
                vImp = Mid(vvTexto, 1, InStr(vvTexto, vbNewLine) - 1)
                vvTexto = Mid(vvTexto, InStr(vvTexto, vbNewLine) + 2)
            Else
                vImp = vvTexto
                vvTexto = ""
            End If

            vTamanho = e.Graphics.MeasureString(vImp, vFont)

            If vAlign = "C" Then
                ' With vWidth 0, "C" centres on vPos.X and "R" ends at vPos.X. Any other vAlign
                ' prints left-aligned.
                vPos.X = vPosX + ((vWidth - vTamanho.Width) / 2)
                e.Graphics.DrawString(vImp, vFont, vBrush, vPos)
            ElseIf vAlign = "R" Then
                vPos.X = vPosX + (vWidth - vTamanho.Width)
                e.Graphics.DrawString(vImp, vFont, vBrush, vPos)
            Else
                e.Graphics.DrawString(vImp, vFont, vBrush, vPos)
            End If

            If vvTexto <> "" Then
                vPos.Y = vPos.Y + vTamanho.Height
            End If

            ' With vTruncate only the first line is printed.
            If vTruncate Then Exit Sub
        Loop
    End Sub


    ''' <summary>
    ''' Moves vPos the same way gfunPrintTexto does but draws nothing.
    ''' </summary>
    Public Sub gfunPrintTextoDum(ByVal vTexto As String, ByRef vPos As PointF, ByVal vWidth As Integer, ByVal vFont As Font, ByVal vBrush As Brush, ByVal vAlign As String, ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal vTruncate As Boolean = False)
        Dim vvTexto As String
        Dim vTamanho As SizeF
        Dim vPosX As Single
        Dim vImp As String

        vvTexto = vTexto
        vTamanho = New SizeF
        vPosX = vPos.X

        If vWidth <> 0 Then
            vvTexto = mSubQuebraTexto(vvTexto, vWidth, vFont, e)
        End If


        Do While vvTexto <> ""
            If InStr(vvTexto, vbNewLine) > 0 Then
                vImp = Mid(vvTexto, 1, InStr(vvTexto, vbNewLine) - 1)
                vvTexto = Mid(vvTexto, InStr(vvTexto, vbNewLine) + 2)
            Else
                vImp = vvTexto
                vvTexto = ""
            End If

            vTamanho = e.Graphics.MeasureString(vImp, vFont)

            If vAlign = "C" Then
                vPos.X = vPosX + ((vWidth - vTamanho.Width) / 2)
            ElseIf vAlign = "R" Then
                vPos.X = vPosX + (vWidth - vTamanho.Width)
            End If

            If vvTexto <> "" Then
                vPos.Y = vPos.Y + vTamanho.Height
            End If

            If vTruncate Then Exit Sub
        Loop
    End Sub


    ''' <summary>
    ''' Returns how many leading characters of vFrase go on a line of width vWidth. If the whole
    ''' phrase fits, it returns the full length, which is 0 for an empty string.
    ''' </summary>
    Function gFunPegaComp(ByVal vFrase As String, ByVal vWidth As Integer, ByVal vFont As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Integer
        Dim vVetorImp As SizeF
        Dim i, j As Integer 'Loop para sua frase
        Dim Pos As Long
        vVetorImp = New SizeF
        vVetorImp = e.Graphics.MeasureString(vFrase, vFont)
        If vVetorImp.Width <= vWidth Then
            gFunPegaComp = VB.Len(vFrase)
            Exit Function
        End If

        'Calcula a quandidade maxima de letras que cabem na linha
        vVetorImp = e.Graphics.MeasureString(" ", vFont)
        ' The upper bound is the width divided by the width of one space. For example, 200 / 4
        ' gives 50 characters, and the loop then shrinks from there.
        Pos = Int(vWidth / vVetorImp.Width)

        If Pos > VB.Len(vFrase) Then Pos = VB.Len(vFrase)

        For j = Pos To 1 Step -1
            vVetorImp = e.Graphics.MeasureString(VB.Mid(vFrase, 1, j), vFont)
            If vVetorImp.Width <= vWidth Then
                ' The break goes after the last space inside the fitting prefix, so that space
                ' stays at the end of this line.
                If VB.InStr(VB.Mid(vFrase, 1, j), " ") > 0 Then
                    For i = j To 1 Step -1
                        If VB.Mid(vFrase, i, 1) = " " Then
                            gFunPegaComp = i
                            Exit Function 'Se Tiver espaco
                        End If
                    Next i
                Else 'Se nao tiver espaco na posicao do comprimento maximo encontrado e menor que o  comprimento max. indicado
                    gFunPegaComp = j
                    Exit Function  'Retorna j como o comprimento ideal do texto
                End If
            End If

        Next j
        ' This is reached when no prefix fits, and it returns Pos, which is 0 when a single space
        ' is wider than vWidth.
        gFunPegaComp = Pos
    End Function
    ''' <summary>
    ''' Splits the text into lines no wider than vCompr, joined by vbNewLine. Explicit line breaks
    ''' in the input are kept.
    ''' </summary>
    Function mSubQuebraTexto(ByVal vTexto As String, ByVal vCompr As Integer, ByVal vFont As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As String
        Dim vComp As Long
        Dim vTextoAux As String
        Dim vTextoImp As String

        vTextoAux = ""
        Do While vTexto <> ""
            'Coloca o texto esxpecifico no iesimo indice de vetor texto
            If InStr(vTexto, vbNewLine) > 0 Then 'aTexto = aTexto & vbNewLine -> Indica que quer nova linha
                vTextoImp = VB.Mid(vTexto, 1, InStr(vTexto, vbNewLine) - 1) 'Pega este pedaco de texto do inicio ate antes do \n
                ' The +2 skips both characters of vbNewLine (CR LF).
                vTexto = VB.Mid(vTexto, InStr(vTexto, vbNewLine) + 2) 'armazena o restante do texto alem de \n
                ' A vComp of 0 or the full length leaves the segment whole on one line.
                vComp = gFunPegaComp(vTextoImp, vCompr, vFont, e) 'Testa a posicao para quebra de linha
                'se a posicao minima de quebra de linha for menor que o comprimento maximo da string
                If vComp <> VB.Len(vTextoImp) And vComp > 0 Then 'retorna pos menor que o String -1 se nao funcionar
                    ' The part that did not fit is pushed back in front of the remaining text so
                    ' that it is wrapped again on the next pass.
                    vTexto = VB.Mid(vTextoImp, vComp + 1) & vbNewLine & vTexto 'Insere vTexto comecando em vTextoImp da posicao vComp + \n variavel para comparacao isolada
                    vTextoImp = VB.Mid(vTextoImp, 1, vComp)  'Configura  vTextoImp do inicio ate vComp que sao as ultimas letras que cabem em uma linha
                End If
            Else
                vTextoImp = vTexto 'vTextoImp := vTexto -> NAO EXISTE \n, ULTIMAS PALAVRAS
                vTexto = ""

                vComp = gFunPegaComp(vTextoImp, vCompr, vFont, e)
                'se a posicao minima de quebra de linha for menor que o comprimento maximo da string
                If vComp <> VB.Len(vTextoImp) And vComp > 0 Then 'retorna pos menor que o String -1 se nao funcionar
                    vTexto = VB.Mid(vTextoImp, vComp + 1)
                    vTextoImp = VB.Mid(vTextoImp, 1, vComp)
                End If
            End If

            'gera um Texto final da cada linha
            If VB.Trim(vTextoAux) = "" Then
                ' While the result is still blank, each new line replaces it, so leading blank or
                ' whitespace-only lines are dropped.
                vTextoAux = vTextoImp
            Else
                vTextoAux = vTextoAux & vbNewLine & vTextoImp
            End If
        Loop

        mSubQuebraTexto = vTextoAux
    End Function
    Function gFunTwips2Pixel() As Integer

        ' This is a fixed constant and is not read from the printer.
        gFunTwips2Pixel = 14
    End Function


    Function gCen2Pix() As Integer

        ' This is a fixed scale factor used by the logo width threshold and the barcode sizes.
        gCen2Pix = 39
    End Function
    Sub mSubPrintLogo(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal vTop As Integer, ByVal vLeft As Integer, Optional ByVal vMaxHeight As Integer = 0, Optional ByVal vMaxWidth As Integer = 0, Optional ByVal vSeqEmp As Integer = 1)
        Dim vPicLogo As PictureBox
        Dim vArquivo, vPath As String
        Dim vAltura, vLargura As Integer
        Dim vRetangulo As Rectangle

        vPicLogo = New PictureBox()
        vPath = My.Application.Info.DirectoryPath
        vArquivo = "LogoImp"
        ' For example, vSeqEmp 2 gives LogoImp002.JPG, and 1 or less gives LogoImp.JPG.
        If vSeqEmp > 1 Then vArquivo = vArquivo & Format(vSeqEmp, "000")
        vArquivo = vArquivo & ".JPG"

        ' Dir returns "" when the file is absent, and then nothing is drawn.
        If VB.Dir(vPath & "\" & vArquivo, FileAttribute.Normal).ToString <> "" Then 'se existir a imagem no diretorio de instalação do app NET
            vPicLogo.Load(System.IO.Path.Combine(vPath, vArquivo)) 'carrega a imagem na Picture box
            mSubConvBitmap(vPicLogo) 'converte imagem jpg em bitmap
            vPicLogo.SizeMode = PictureBoxSizeMode.AutoSize 'define o tamanho da imagem ao tamanho real
            ' The sizes are read after the bitmap conversion and AutoSize. If vMaxHeight and
            ' vMaxWidth are both 0, vRetangulo keeps a width and height of zero.
            vAltura = vPicLogo.Height 'recupera altura real da imagem
            vLargura = vPicLogo.Width 'recupera a largura real da imagem
            'Se exisir altura máxima definida por parametro
            If vMaxHeight <> 0 Then
                'Se altura maxima definida for menor que a altura real
                If vAltura > vMaxHeight Then
                    vRetangulo.Height = vMaxHeight 'define altura maxima recebida por parametro
                    'define a largura proporcional a altura máxima definida pela parametro
                    vRetangulo.Width = (vLargura * vMaxHeight) / vAltura
                Else
                    vRetangulo.Height = vPicLogo.Height ' define a altura da impressão com a altura real
                    vRetangulo.Width = vPicLogo.Width 'define a largura da impressão com a largura real
                End If
            End If
            'Se exisir largura máxima definida por parametro
            If vMaxWidth <> 0 Then
                ' The width limit applies only when the image is wider than 2.8*39 = 109.2,
                ' whatever vMaxWidth is. When both limits are set, this block runs last and its
                ' size wins.
                If vLargura > (2.8 * gCen2Pix) Then
                    vRetangulo.Width = vMaxWidth 'define largura maxima recebida por parametro
                    'define altura proporcional à larguma maxima definida por parâmetro
                    vRetangulo.Height = (vAltura * vMaxWidth) / vLargura
                Else
                    vRetangulo.Width = vPicLogo.Width 'define largura da impressão com a largura real
                    vRetangulo.Height = vPicLogo.Height 'define altura da impressão com a altura real
                End If
            End If
            vRetangulo.X = vLeft 'define posição horizontal
            vRetangulo.Y = vTop 'define posição vertical
            'imprime imagem convertida para bitmap no contexto de impressao respeitando tamanhoe e posição 
            e.Graphics.DrawImage(vPicLogo.Image, vRetangulo)
            vPicLogo.Image.Dispose()
        End If
        vPicLogo.Dispose()
    End Sub
    'Sub que converte uma imagem Jpeg em bitmap antes de ser impressa em pictureBox
    Sub mSubConvBitmap(ByVal vPicture As PictureBox)
        ' Create a Bitmap object.
        Dim bitmap1 As Bitmap
        Dim gr As Graphics

        ' Recupera imagem do pictureBox
        Dim img As Image = vPicture.Image
        ' The copy is drawn at the original pixel size and replaces the picture box image.
        bitmap1 = New Bitmap(img.Width, img.Height)
        gr = Graphics.FromImage(bitmap1)

        ' Desenha a figura no tamanho real
        gr.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel)
        ' Libera recursos da classe gr
        gr.Dispose()

        ' Atribui o bitmap para a imagem do pictureBox
        vPicture.Image = bitmap1
        img.Dispose()
    End Sub

    Function mSubFormaCodBarra(ByVal vCodigo As String) As String
        ' Each entry lists run widths that alternate bar, space, bar and so on, starting with a
        ' bar, as read by mSubPrintCodBar128C.
        Dim vVetCode(110) As String
        Dim vCodBar As String
        Dim vVlrAux As Integer
        Dim vPos As Integer
        Dim vDvAux As Integer

        vCodBar = ""

        vVetCode(0) = "212222"
        vVetCode(1) = "222122"
        vVetCode(2) = "222221"
        vVetCode(3) = "121223"
        vVetCode(4) = "121322"
        vVetCode(5) = "131222"
        vVetCode(6) = "122213"
        vVetCode(7) = "122312"
        vVetCode(8) = "132212"
        vVetCode(9) = "221213"
        vVetCode(10) = "221312"
        vVetCode(11) = "231212"
        vVetCode(12) = "112232"
        vVetCode(13) = "122132"
        vVetCode(14) = "122231"
        vVetCode(15) = "113222"
        vVetCode(16) = "123122"
        vVetCode(17) = "123221"
        vVetCode(18) = "223211"
        vVetCode(19) = "221132"
        vVetCode(20) = "221231"
        vVetCode(21) = "213212"
        vVetCode(22) = "223112"
        vVetCode(23) = "312131"
        vVetCode(24) = "311222"
        vVetCode(25) = "321122"
        vVetCode(26) = "321221"
        vVetCode(27) = "312212"
        vVetCode(28) = "322112"
        vVetCode(29) = "322211"
        vVetCode(30) = "212123"
        vVetCode(31) = "212321"
        vVetCode(32) = "232121"
        vVetCode(33) = "111323"
        vVetCode(34) = "131123"
        vVetCode(35) = "131321"
        vVetCode(36) = "112313"
        vVetCode(37) = "132113"
        vVetCode(38) = "132311"
        vVetCode(39) = "211313"
        vVetCode(40) = "231113"
        vVetCode(41) = "231311"
        vVetCode(42) = "112133"
        vVetCode(43) = "112331"
        vVetCode(44) = "132131"
        vVetCode(45) = "113123"
        vVetCode(46) = "113321"
        vVetCode(47) = "133121"
        vVetCode(48) = "313121"
        vVetCode(49) = "211331"
        vVetCode(50) = "231131"
        vVetCode(51) = "213113"
        vVetCode(52) = "213311"
        vVetCode(53) = "213131"
        vVetCode(54) = "311123"
        vVetCode(55) = "311321"
        vVetCode(56) = "331121"
        vVetCode(57) = "312113"
        vVetCode(58) = "312311"
        vVetCode(59) = "332111"
        vVetCode(60) = "314111"
        vVetCode(61) = "221411"
        vVetCode(62) = "431111"
        vVetCode(63) = "111224"
        vVetCode(64) = "111422"
        vVetCode(65) = "121124"
        vVetCode(66) = "121421"
        vVetCode(67) = "141122"
        vVetCode(68) = "141221"
        vVetCode(69) = "112214"
        vVetCode(70) = "112412"
        vVetCode(71) = "122114"
        vVetCode(72) = "122411"
        vVetCode(73) = "142112"
        vVetCode(74) = "142211"
        vVetCode(75) = "241211"
        vVetCode(76) = "221114"
        vVetCode(77) = "413111"
        vVetCode(78) = "241112"
        vVetCode(79) = "134111"
        vVetCode(80) = "111242"
        vVetCode(81) = "121142"
        vVetCode(82) = "121241"
        vVetCode(83) = "114212"
        vVetCode(84) = "124112"
        vVetCode(85) = "124211"
        vVetCode(86) = "411212"
        vVetCode(87) = "421112"
        vVetCode(88) = "421211"
        vVetCode(89) = "212141"
        vVetCode(90) = "214121"
        vVetCode(91) = "412121"
        vVetCode(92) = "111143"
        vVetCode(93) = "111341"
        vVetCode(94) = "131141"
        vVetCode(95) = "114113"
        vVetCode(96) = "114311"
        vVetCode(97) = "411113"
        vVetCode(98) = "411311"
        vVetCode(99) = "113141"
        vVetCode(100) = "114131"
        vVetCode(101) = "311141"
        vVetCode(102) = "411131"
        vVetCode(103) = "211412"
        vVetCode(104) = "211214"
        vVetCode(105) = "211232"
        vVetCode(110) = "2331112"

        ' vVlrAux is the position weight in this loop and is then reused to hold the check value.
        vVlrAux = 1
        vDvAux = 105
        ' Code 128 check value: start at 105 (Start C) and add each two-digit pair times its
        ' 1-based position. For "1234": 105 + 12*1 + 34*2 = 185, and 185 Mod 103 = 82, so entry 82
        ' becomes the check symbol.
        For vPos = 1 To Len(vCodigo) Step 2
            '== 105 é o código de inicio C
            vDvAux = vDvAux + (VB.Val(VB.Mid(vCodigo, vPos, 2)) * vVlrAux)
            'incrementa o peso
            vVlrAux = vVlrAux + 1
        Next

        'calcula o digito verificador
        vVlrAux = vDvAux Mod 103

        'concatena o codigo com o de inicio 105 (C)
        For vPos = 1 To Len(vCodigo) Step 2
            ' Each pair becomes one symbol, so the code is expected to hold an even number of
            ' digits. A pair that Val cannot read as a number gives index 0.
            vCodBar = vCodBar & vVetCode(CInt(VB.Val(VB.Mid(vCodigo, vPos, 2))))
        Next

        'acrescenta o digito verificador e o fim de barra
        vCodBar = vVetCode(105) & vCodBar & vVetCode(vVlrAux) & vVetCode(110)
        ' The order is the Start C pattern, the data symbols, the check symbol and then the stop
        ' pattern in entry 110, the only seven-width entry. Indexes 106 to 109 are never set.
        mSubFormaCodBarra = vCodBar
    End Function
    'esta função não foi criada pela Microsoft
    Sub mSubPrintCodBar128C(ByVal vCodBarra As String, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal vX As Single, ByVal vY As Single)
        Dim vPen As Pen
        Dim vPosPen As Single
        Dim vPosFim As Single
        Dim i As Integer
        Dim j As Integer
        Dim vCodAux As String

        vCodAux = mSubFormaCodBarra(vCodBarra)

        vPen = New Pen(System.Drawing.Color.FromArgb(255, 0, 0, 0), 1)
        vPosPen = vX
        ' The bar height is 1.2*39 = 46.8 page units below vY.
        vPosFim = vY + (1.2 * gCen2Pix)

        For i = 1 To Len(vCodAux)
            If i Mod 2 = 1 Then
                vPen.Dispose()
                vPen = New Pen(System.Drawing.Color.FromArgb(255, 0, 0, 0), 1)
                For j = 1 To VB.Val(Mid(vCodAux, i, 1))
                    e.Graphics.DrawLine(vPen, vPosPen, vY, vPosPen, vPosFim)
                    vPosPen = vPosPen + (0.02 * gCen2Pix)
                Next
            Else
                vPosPen = vPosPen + VB.Val(Mid(vCodAux, i, 1)) * (0.02 * gCen2Pix)
            End If
        Next
        vPen.Dispose()
    End Sub

End Module
