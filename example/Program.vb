' The ERP's part: creates ValvoRio.modEnvia and calls one public job per verb with the arguments
' given on the command line, then prints the result and the message.
Module Program

    <STAThread()>
    Function Main(ByVal a() As String) As Integer
        If a.Length = 0 Then
            Console.WriteLine("verbs: settings, import, cadastro, transmit, consult, cancel, cancelman, canceleve, cce, inutiliza, acerta, print, email, emailcce, install")
            Return 2
        End If
        Dim o As Object = New ValvoRio.modEnvia
        Dim ok As Object = True
        Dim msg As String = ""
        Select Case a(0)
            Case "settings" ' [seqEmp]
                o.mSubCriaParametros(Arg(a, 1, 1))
            Case "import" ' server db login pwd [path]
                o.mSubImportaNFe(a(1), a(2), a(3), a(4), Arg(a, 5, ""))
            Case "cadastro" ' UF CNPJ verPro [cUF] [seqEmp]
                ok = o.gFunDadosCadastrais(a(1), a(2), a(3), msg, Arg(a, 4, "35"), Arg(a, 5, 1))
            Case "transmit" ' server db login pwd seqReg verPro tpEmis [seqEmp]
                ok = o.gFunTransmiteNFE(a(1), a(2), a(3), a(4), a(5), a(6), a(7), msg, False, Arg(a, 8, 1))
            Case "consult" ' server db login pwd seqReg verPro tpEmis [seqEmp]
                ok = o.gFunConsultaNFE(a(1), a(2), a(3), a(4), a(5), a(6), a(7), msg, Arg(a, 8, 1))
            Case "cancel" ' server db login pwd seqReg verPro tpEmis motCanc [seqEmp]
                ok = o.gFunCancelaNFE(a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), msg, Arg(a, 9, 1))
            Case "cancelman" ' chave nProt motCanc cUF verPro tpEmis [seqEmp]
                ok = o.gFunCancelaNFEMan(a(1), a(2), a(3), a(4), a(5), a(6), msg, Arg(a, 7, 1))
            Case "canceleve" ' server db login pwd seqReg motivo verPro [seqEmp]
                ok = o.gFunCancelaNFeEve(a(1), a(2), a(3), a(4), a(5), a(6), a(7), msg, Arg(a, 8, 1))
            Case "cce" ' server db login pwd seqRegEvento verPro [seqEmp]
                ok = o.gFunTransmiteCCe(a(1), a(2), a(3), a(4), a(5), a(6), msg, Arg(a, 7, 1))
            Case "inutiliza" ' server db login pwd verPro ano modelo serie numIni numFim motivo [seqEmp]
                ok = o.gFunInutilizaNFE(a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), a(9), a(10), a(11), msg, Arg(a, 12, 1))
            Case "acerta" ' server db login pwd seqReg verPro tpEmis
                ok = o.gFunAcertaNFENivetec(a(1), a(2), a(3), a(4), a(5), a(6), a(7), msg)
            Case "print" ' server db login pwd seqReg contig(0/1) [seqEmp]
                o.gSubPrintDanfe(a(1), a(2), a(3), a(4), a(5), a(6) = "1", Arg(a, 7, 1))
            Case "email" ' emails server db login pwd seqReg [seqEmp]
                o.mSubEnviaEmail(a(1), a(2), a(3), a(4), a(5), a(6), Arg(a, 7, 1))
            Case "emailcce" ' emails server db login pwd seqRegEvento [seqEmp]
                ok = o.mSubEnviaEmailCCe(a(1), a(2), a(3), a(4), a(5), a(6), Arg(a, 7, 1))
            Case "install" ' targ: the setup's custom action, run as the setup program runs it
                Dim estado As New Collections.Hashtable
                For Each t In GetType(ValvoRio.modEnvia).Assembly.GetTypes()
                    Dim r = CType(Attribute.GetCustomAttribute(t, GetType(ComponentModel.RunInstallerAttribute)), ComponentModel.RunInstallerAttribute)
                    If r Is Nothing OrElse Not r.RunInstaller Then Continue For
                    Dim inst As Configuration.Install.Installer = Activator.CreateInstance(t)
                    inst.Context = New Configuration.Install.InstallContext(Nothing, {"/targ=" & a(1)})
                    Try
                        inst.Install(estado)
                        inst.Commit(estado)
                    Catch ex As Exception
                        inst.Rollback(estado)
                        ok = False
                        msg = ex.Message
                    End Try
                Next
            Case Else
                Console.WriteLine("unknown verb " & a(0))
                Return 2
        End Select
        Console.WriteLine(ok)
        Console.WriteLine(msg)
        Return If(CBool(ok), 0, 1)
    End Function

    Private Function Arg(ByVal a() As String, ByVal i As Integer, ByVal vDefault As Object) As Object
        If a.Length > i Then Return a(i)
        Return vDefault
    End Function
End Module
