Public Class ServiceTests

    ''' <summary>Points the settings at the web-services stand-in, with a data folder of the test's.</summary>
    Public Shared Sub Configura(ByVal vVersao As String)
        For Each s In {"NfeConsultaCadastro", "NfeConsulta", "NfeCancelamento", "NfeInutilizacao", "RecepcaoEvento", "NfeRecepcao", "NfeRetRecepcao"}
            ValvoRio.gFunGravaRegistro(s, "http://127.0.0.1:8765/" & s & ".asmx", 1)
        Next
        ValvoRio.gFunGravaRegistro("Versao", vVersao, 1)
        ValvoRio.gFunGravaRegistro("TipAmb", "1", 1)
        ' GetFullPath resolves "nfe" against the working directory, the same folder TransmitTests
        ' reads through relative "nfe/..." paths.
        ValvoRio.gFunGravaRegistro("Path", Path.GetFullPath("nfe"), 1)
        ValvoRio.gFunGravaRegistro("cert", "CN=VALVORIO TESTE", 1)
        ' Under the xunit runner's AppDomain, Mono reads no .config for the library's settings;
        ' the host reads it from its ValvoRioHost.exe.config.
        ValvoRio.My.MySettings.Default("ValvoRio_br_com_sydevik_www_validaempresa") = "http://127.0.0.1:8765/webservice/validaempresa.asmx"
    End Sub

    <Fact>
    Public Sub RegisteredCnpjGivesTheRegistryAnswer()
        Configura("2.00")
        Dim ret As String = ""
        ' ret is also the assertion message, so a failed call shows the text it returned.
        Assert.True(New ValvoRio.modEnvia().gFunDadosCadastrais("SP", "12345678000195", "1.0", ret, "35", 1), ret)
        Assert.Contains("<cStat>111</cStat>", ret)
        Assert.Contains("EMPRESA TESTE LTDA", ret)
    End Sub

    <Fact>
    Public Sub UnknownCnpjGivesTheServiceRefusalOnThe101Layout()
        Configura("1.10")
        Dim ret As String = ""
        Assert.False(New ValvoRio.modEnvia().gFunDadosCadastrais("SP", "11111111000111", "1.0", ret, "35", 1))
        Assert.Contains("259-Rejeição: CNPJ da consulta não cadastrado", ret)
    End Sub

    <Fact>
    Public Sub EmptyCnpjFailsTheSchema()
        Configura("2.00")
        Dim ret As String = ""
        Assert.False(New ValvoRio.modEnvia().gFunDadosCadastrais("SP", "", "1.0", ret, "35", 1))
        ' The failure names the schema file of the version set by Configura("2.00").
        Assert.Contains("Erro na validação do XML (schemas\v2.00\consCad_v2.00.xsd)", ret)
        Assert.Contains("CPF", ret)
    End Sub

    <Fact>
    Public Sub WebLogReachesTheStandIn()
        Configura("2.00")
        ' A fresh Guid makes the mark unique, so older lines in the log cannot satisfy the
        ' assertion.
        Dim marca = "teste " & Guid.NewGuid().ToString()
        ValvoRio.mSubGravaLog(marca)
        ' The log folder comes from STANDIN_DATA, falling back to /tmp/valvorio when the variable
        ' is unset.
        Dim log = Path.Combine(If(Environment.GetEnvironmentVariable("STANDIN_DATA"), "/tmp/valvorio"), "ws", "gravalog.log")
        Assert.Contains(marca, File.ReadAllText(log))
    End Sub
End Class
