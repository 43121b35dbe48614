' Helper routines for this partial class: closing a shared data connection when printing ends,
' turning schema validation messages into class-level error fields, computing a modulo-11 check
' digit, building an error text headed by environment and version, trimming a phone string at a
' slash, and preparing a late-bound PDF printer object so a PrintDocument prints into a file.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Schema
Imports System.Security.Cryptography.X509Certificates
Imports System.Drawing.Printing
Partial Public Class modEnvia

    ''' <summary>
    ''' Its signature matches the PrintDocument EndPrint event, so it can be attached there to close
    ''' gDbSys once the document finishes printing.
    ''' </summary>
    Public Sub mSubEndPrintDanfe(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        gDbSys.Close()
    End Sub
    ''' <summary>
    ''' Errors and warnings both set mbErrCen, and each new message replaces msErroStrCen, so only
    ''' the last message survives.
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case XmlSeverityType.Error
                mbErrCen = True
                msErroStrCen = "Error: " + e.Message
            Case XmlSeverityType.Warning
                mbErrCen = True
                msErroStrCen = "Warning: " + e.Message
        End Select
    End Sub

    Public Function mFunDigVerMod11(ByVal vTexto As String) As String
        Dim xNum As Integer
        Dim xDV As Integer
        Dim wMult As Integer
        Dim xSoma As Integer
        Dim xResto As Integer

        ' Weights run 4,3,2, then wrap to 9 and fall again. Example "9": 9*4=36, 36 mod 11=3,
        ' 11-3=8, giving "8".
        wMult = 4 : xSoma = 0 : xDV = 0

        For xNum = 1 To Microsoft.VisualBasic.Len(vTexto)
            ' Val yields 0 for a non-digit, which then adds nothing but still uses up a weight.
            xSoma = xSoma + (wMult * Val(Mid(vTexto, xNum, 1)))
            wMult = wMult - 1
            If wMult = 1 Then
                wMult = 9
            End If
        Next
        xResto = xSoma Mod 11

        ' Remainders 0 and 1 both map to digit 0, so the result is always one character. An empty
        ' string gives "0".
        If xResto = 0 Or xResto = 1 Then
            xResto = 0
        Else
            xResto = 11 - xResto
        End If
        mFunDigVerMod11 = Format(xResto, "0")
    End Function
    Function gFunMsgErro(ByVal vErro As String, ByVal vAmb As String, ByVal vVersao As String) As String
        Dim mStr As String = ""
        ' Only "2" selects the homologation label; any other value, including empty, is labelled
        ' production.
        If vAmb = "2" Then
            mStr = mStr & "Ambiente de Homologação" + Chr(13) + Chr(10)
        Else
            mStr = mStr & "Ambiente de Produção" + Chr(13) + Chr(10)
        End If
        mStr = mStr & "Versão:" & vVersao & Chr(13) + Chr(10)
        mStr = mStr + vErro
        gFunMsgErro = mStr
    End Function

    Public Function gFunRetorna1Fone(ByVal rsValor As String) As String
        Dim nPos As Long
        Dim mRetorno As String = ""

        ' The scan starts at position 6, so a slash in the first five characters is ignored.
        ' Example "1234-5678/9999" returns "1234-5678"; with no slash the input is returned
        ' unchanged.
        For nPos = 6 To Len(rsValor)
            If Mid(rsValor, nPos, 1) = "/" Then
                gFunRetorna1Fone = Mid(rsValor, 1, nPos - 1)
                Exit Function
            End If
        Next
        gFunRetorna1Fone = rsValor
    End Function
    Public Function mSubIniciaPDF(ByVal vDC As Object, ByVal vPath As String, ByVal vFileName As String, ByRef vPrint As System.Drawing.Printing.PrintDocument) As Boolean
        '.....................................................................................................................................................................................-----
        '   PRECISA CONFIGURAR O "PrintUI" para não fazer perguntas de diretório e permitir a definição do diretório
        '.....................................................................................................................................................................................-----
        On Error Resume Next
        Dim mRetorno As Long
        mRetorno = vDC.StartPrinting
        ' On Error Resume Next stays active, so a failing late-bound call shows up only through
        ' Err.Number. Later assignment failures are skipped silently and the function still
        ' returns True.
        If Err.Number Then
            MsgBox("Precisa ser instalado o programa ""NEEVIA Doc Creator"" para a geração do arquivo PDF ")
            Return False
        End If

        ' Any nonzero return code from StartPrinting is treated as failure.
        If mRetorno Then
            MsgBox("Error while calling StartPrinting method!!! " & Trim(mRetorno))
            Return False
        End If
        ' Pointing the PrintDocument at the printer that vDC reports routes the printed output to
        ' that object's file output.
        vPrint.PrinterSettings.PrinterName = vDC.NewPrinterName
        vDC.PaperSize = 9
        vDC.DocumentOutputFormat = "PDF"
        vDC.DocumentOutputName = vFileName

        '.....................................................................................................................................................................................-----
        '   PRECISA CONFIGURAR O "PrintUI" para não fazer perguntas de diretório e permitir a definição do diretório
        '.....................................................................................................................................................................................-----
        vDC.DocumentOutputPath = vPath
        Return True
    End Function
End Class
