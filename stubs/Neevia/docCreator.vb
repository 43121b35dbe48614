' Stand-in for the Neevia docCreator COM object (ProgId "Neevia.docCreator") that gSubPrintDanfe
' creates with CreateObject when FlaPrintPDF is 2. Called members only: it turns the PostScript
' file that the DANFE was printed to into a PDF with Ghostscript (gs, Debian's ghostscript).
' Under Mono, CreateObject finds this class by its ProgId once the host has loaded the assembly.
<Runtime.InteropServices.ProgId("Neevia.docCreator")>
Public Class docCreator
    Private ReadOnly parametros As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private entrada As String

    ''' <summary>A new unique name for each object, used by the caller for its temporary file.</summary>
    Public ReadOnly Property GUID As String = System.Guid.NewGuid().ToString("N")

    Public Sub setParameter(ByVal nome As String, ByVal valor As String)
        parametros(nome) = valor
    End Sub

    ''' <summary>TempDir is the system's temporary folder (with its separator); others as set.</summary>
    Public Function getParameter(ByVal nome As String) As String
        If nome.Equals("TempDir", StringComparison.OrdinalIgnoreCase) Then Return Path.GetTempPath()
        Dim v As String = Nothing
        parametros.TryGetValue(nome, v)
        Return v
    End Function

    Public Sub setInputDocument(ByVal arquivo As String)
        entrada = arquivo
    End Sub

    ''' <summary>Writes DocumentOutputFolder\DocumentOutputName.pdf from the input; 0 on success.</summary>
    Public Function create() As Integer
        If entrada Is Nothing OrElse Not File.Exists(entrada) Then Return 1
        Dim pasta = getParameter("DocumentOutputFolder").Replace("\", "/")
        Directory.CreateDirectory(pasta)
        Dim saida = Path.Combine(pasta, getParameter("DocumentOutputName") & ".pdf")
        Dim gs = Process.Start(New ProcessStartInfo("gs", "-q -dBATCH -dNOPAUSE -dSAFER -sDEVICE=pdfwrite -sOutputFile=""" & saida & """ """ & entrada & """") With {.UseShellExecute = False})
        gs.WaitForExit()
        Return If(gs.ExitCode = 0 AndAlso File.Exists(saida), 0, 1)
    End Function

    Public Sub fileDelete(ByVal arquivo As String)
        If File.Exists(arquivo) Then File.Delete(arquivo)
    End Sub
End Class
