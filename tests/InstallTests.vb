Public Class InstallTests

    ''' <summary>Runs the custom action as the setup does, answering its question with vSim.</summary>
    Private Shared Function Instala(ByVal vSim As Boolean, Optional ByVal vLogWeb As String = Nothing) As Exception
        ServiceTests.Configura("2.00")
        If vLogWeb IsNot Nothing Then ValvoRio.My.MySettings.Default("ValvoRio_br_com_sydevik_www_validaempresa") = vLogWeb
        Dim erro As Exception = Nothing
        RunSta(Sub()
                   ' what the setup program does with the assembly's RunInstaller(True) classes
                   Dim estado As New Collections.Hashtable
                   Dim inst As New ValvoRio.Installer1
                   inst.Context = New Configuration.Install.InstallContext(Nothing, {"/targ=" & Path.GetFullPath("inst") & "/"})
                   Try
                       inst.Install(estado)
                       inst.Commit(estado)
                   Catch ex As Exception
                       erro = ex
                       inst.Rollback(estado)
                   End Try
               End Sub, Sub(f) Responde(f, vSim))
        Return erro
    End Function

    Private Shared Function LogWeb() As String
        Return File.ReadAllText(Path.Combine(If(Environment.GetEnvironmentVariable("STANDIN_DATA"), "/tmp/valvorio"), "ws", "gravalog.log"))
    End Function

    <Fact>
    Public Sub YesGoesOnWithoutSqlServerAndLogsEachStep()
        Assert.Null(Instala(True))
        Assert.Contains("CNPJ=INSTALL | log=Não tem MSSQL$SYDEVIK Instalado", LogWeb())
        Assert.Contains("log=Continuou sem o SQL Server Instalado", LogWeb())
    End Sub

    <Fact>
    Public Sub UnreachableWebLogStopsNoStep()
        Assert.Null(Instala(True, "http://127.0.0.1:9/webservice/validaempresa.asmx"))
    End Sub

    <Fact>
    Public Sub NoRollsTheSetupBack()
        ' Install fails, so the setup rolls back: with the code's InstallException where the help
        ' address opens, with Process.Start's own error where Mono finds no URL handler.
        Assert.NotNull(Instala(False))
        Assert.Contains("log=Desistiu da instalação", LogWeb())
    End Sub
End Class
