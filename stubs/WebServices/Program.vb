' Stand-in for the tax authority's NF-e web services and the web-log service (validaempresa):
' one HTTP SOAP server on 127.0.0.1. It answers SOAP 1.2 (document/literal bare, nfeDadosMsg) and
' SOAP 1.1 (the 1.0x string methods and gravalog) from what it holds: a taxpayer registry read from
' a data file, and a log file that gravalog appends to.
'   WebServices <port> <stateDir> <registryFile>
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module Program

    Private Const NFe As String = "http://www.portalfiscal.inf.br/nfe"
    Private estado As String
    Private cadastro As String

    Sub Main(args As String())
        estado = args(1)
        cadastro = args(2)
        Directory.CreateDirectory(estado)
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        l.Start()
        Console.WriteLine("Web services stand-in on 127.0.0.1:" & args(0) & ", state in " & estado)
        While True
            Dim ctx = l.GetContext()
            Try
                Atende(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                ctx.Response.StatusCode = 500
                ctx.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Atende(ctx As HttpListenerContext)
        Dim req As New XmlDocument With {.PreserveWhitespace = True}
        req.Load(ctx.Request.InputStream)
        Dim env = req.DocumentElement
        Dim soap = env.NamespaceURI
        Dim corpo = env.GetElementsByTagName("Body", soap)(0)
        Dim op = DirectCast(corpo.FirstChild, XmlElement)
        While op IsNot Nothing AndAlso op.NodeType <> XmlNodeType.Element
            op = op.NextSibling
        End While
        Dim resposta As String
        If op.LocalName = "nfeDadosMsg" Then
            ' SOAP 1.2, bare: the message is the child of nfeDadosMsg; the operation is in the action.
            Dim ns = op.NamespaceURI
            Dim servico = ns.Substring(ns.LastIndexOf("/") + 1)
            Dim msg = DirectCast(op.SelectSingleNode("*"), XmlElement)
            Dim r = Responde(servico, msg)
            resposta = "<" & Operacao(servico) & "Result xmlns=""" & ns & """>" & r & "</" & Operacao(servico) & "Result>"
        ElseIf op.NamespaceURI = "http://tempuri.org/" Then
            Dim campos = op.ChildNodes.OfType(Of XmlElement).Select(Function(e) e.LocalName & "=" & e.InnerText)
            File.AppendAllText(Path.Combine(estado, "gravalog.log"), Date.Now.ToString("s") & " " & op.LocalName & " " & String.Join(" | ", campos) & vbLf)
            resposta = "<" & op.LocalName & "Response xmlns=""http://tempuri.org/"" />"
        Else
            ' SOAP 1.1 wrapped string methods of the 1.0x layouts: nfeCabecMsg and nfeDadosMsg as text.
            Dim dados As New XmlDocument
            dados.LoadXml(op.Item("nfeDadosMsg", op.NamespaceURI).InnerText)
            Dim ns = op.NamespaceURI
            Dim r = Responde(ns.Substring(ns.LastIndexOf("/") + 1), dados.DocumentElement)
            resposta = "<" & op.LocalName & "Response xmlns=""" & ns & """><" & op.LocalName & "Result>" & Net.WebUtility.HtmlEncode(r) & "</" & op.LocalName & "Result></" & op.LocalName & "Response>"
        End If
        Dim texto = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & soap & """><soap:Body>" & resposta & "</soap:Body></soap:Envelope>"
        Dim b = Encoding.UTF8.GetBytes(texto)
        ctx.Response.ContentType = If(soap.Contains("2003"), "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    Private Function Operacao(servico As String) As String
        Select Case servico
            Case "CadConsultaCadastro2" : Return "consultaCadastro2"
        End Select
        Return servico
    End Function

    ''' <summary>The service's answer (its message XML) to one request message.</summary>
    Private Function Responde(servico As String, msg As XmlElement) As String
        Select Case servico
            Case "CadConsultaCadastro2", "CadConsultaCadastro"
                Return ConsultaCadastro(msg)
        End Select
        Throw New NotSupportedException(servico)
    End Function

    Private Function Texto(e As XmlElement, nome As String) As String
        Dim n = e.GetElementsByTagName(nome, NFe)
        Return If(n.Count = 0, "", n(0).InnerText)
    End Function

    Private Function ConsultaCadastro(msg As XmlElement) As String
        Dim versao = msg.GetAttribute("versao")
        Dim uf = Texto(msg, "UF")
        Dim doc = Texto(msg, "CNPJ") & Texto(msg, "CPF")
        Dim tag = If(Texto(msg, "CNPJ") <> "", "CNPJ", "CPF")
        Dim achados = File.ReadAllLines(cadastro).Where(Function(l) Not l.StartsWith("#")).Select(Function(l) l.Split(";"c)).
            Where(Function(c) c.Length >= 5 AndAlso c(0) = uf AndAlso c(1) = doc).ToList()
        Dim sb As New StringBuilder
        sb.Append("<retConsCad versao=""" & versao & """ xmlns=""" & NFe & """><infCons><verAplic>STANDIN</verAplic>")
        If achados.Count = 0 Then
            sb.Append("<cStat>259</cStat><xMotivo>Rejeição: " & tag & " da consulta não cadastrado como contribuinte na UF</xMotivo>")
        Else
            sb.Append("<cStat>111</cStat><xMotivo>Consulta cadastro com uma ocorrência</xMotivo>")
        End If
        sb.Append("<UF>" & uf & "</UF><" & tag & ">" & doc & "</" & tag & "><dhCons>" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss") & "</dhCons>")
        For Each c In achados
            sb.Append("<infCad><IE>" & c(2) & "</IE><" & tag & ">" & c(1) & "</" & tag & "><UF>" & c(0) & "</UF><cSit>" & c(4) & "</cSit><xNome>" & Net.WebUtility.HtmlEncode(c(3)) & "</xNome></infCad>")
        Next
        sb.Append("</infCons></retConsCad>")
        Return sb.ToString()
    End Function
End Module
