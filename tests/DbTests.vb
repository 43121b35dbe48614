''' <summary>
''' Tests the database login routine gSubAbreDatabase against freshly created databases, and also
''' the parameter cache and the stored authorized XML. Each test creates its own database with
''' NovoBanco and sets the program's globals (gsUserId, gsSenhaUsuario, gnSeqUsu). It runs the
''' routine through RunSta, whose second delegate deals with each form the code opens. It then
''' closes gDbSys and checks the tables on a separate connection from Conecta. The first test
''' expects the company, the economic group and the Operador role to be seeded with gnSeqUsu left at
''' 0, and the third shows that setup skipped when the login names no database user.
''' </summary>
Public Class DbTests

    <Fact>
    Public Sub SaLoginSeedsTheCompanyAndGrantsTheOperadorRole()
        NovoBanco("dbsa")
        RunSta(Sub() Assert.True(ValvoRio.gSubAbreDatabase()), Sub(f) f.Close())
        ' gSubAbreDatabase leaves its connection open in gDbSys, so the test closes it before
        ' inspecting the tables on its own connection.
        ValvoRio.gDbSys.Close()
        Using cn = Conecta("dbsa")
            Assert.Equal("Empresa", Executa(cn, "SELECT NomEmp FROM SysEmpresa"))
            Assert.Equal("Grupo Economico", Executa(cn, "SELECT NomGrp FROM SysGrupoEconomico"))
            ' The issqlrole = 1 filter counts only roles, so a plain user named Operador would not
            ' satisfy this; exactly one such role must exist.
            Assert.Equal(1, Executa(cn, "SELECT COUNT(*) FROM sysusers WHERE issqlrole = 1 AND name = 'Operador'"))
            ' every table got its grant
            Assert.Equal(Executa(cn, "SELECT COUNT(*) FROM SysObjects WHERE xtype = 'U'"), Executa(cn, "SELECT COUNT(*) FROM Syspermissions"))
        End Using
        ' Unlike the user login in the next test, this login leaves gnSeqUsu at 0 instead of
        ' taking a uid from the database.
        Assert.Equal(0, ValvoRio.gnSeqUsu)
        ' Contains rather than equality: the ini file written in the working directory only has to
        ' hold a Server= line with this server name among its other content.
        Assert.True(File.Exists("PCPMagic.ini") AndAlso File.ReadAllText("PCPMagic.ini").Contains("Server=" & Servidor))
    End Sub

    <Fact>
    Public Sub UserLoginTakesItsIdFromSpHelpuser()
        NovoBanco("dbuser")
        Dim uid As Object
        Using cn = Conecta("dbuser")
            Executa(cn, "CREATE USER vendas WITH PASSWORD = 'v1'")
            ' The uid is read before the login so it can be compared with the gnSeqUsu the routine
            ' sets; CInt is needed because Executa returns an Object.
            uid = Executa(cn, "SELECT uid FROM sysusers WHERE name = 'vendas'")
        End Using
        ValvoRio.gsUserId = "vendas"
        ValvoRio.gsSenhaUsuario = "v1"
        RunSta(Sub() Assert.True(ValvoRio.gSubAbreDatabase()), Sub(f) f.Close())
        ValvoRio.gDbSys.Close()
        Assert.Equal(CInt(uid), ValvoRio.gnSeqUsu)
    End Sub

    <Fact>
    Public Sub LoginThatNamesNoDatabaseUserGetsNoSaRights()
        NovoBanco("dbren")
        Using cn = Conecta("dbren")
            Executa(cn, "CREATE USER vendas WITH PASSWORD = 'v1'")
            ' the database user is renamed; the login keeps its name
            Executa(cn, "ALTER USER vendas WITH NAME = loja")
        End Using
        ' gnSeqUsu is reset so that the NotEqual check below proves this login set it, not a value
        ' left by an earlier test.
        ValvoRio.gnSeqUsu = 0
        ValvoRio.gsUserId = "vendas"
        ValvoRio.gsSenhaUsuario = "v1"
        ' Mensagens is shared by all tests and Responde appends every message box text to it, so
        ' it is emptied first.
        Mensagens.Clear()
        RunSta(Sub() Assert.True(ValvoRio.gSubAbreDatabase()), Sub(f) Responde(f, True))
        Assert.Contains(Mensagens, Function(m) m.Contains("not a user"))
        ' The login still gets a nonzero id although no database user carries its name.
        Assert.NotEqual(0, ValvoRio.gnSeqUsu)
        ValvoRio.gDbSys.Close()
        ' the SA setup did not run
        Using cn = Conecta("dbren")
            Assert.Equal(0, Executa(cn, "SELECT COUNT(*) FROM SysEmpresa"))
        End Using
    End Sub

    <Fact>
    Public Sub ParameterIsStoredAndReturned()
        NovoBanco("dbpar")
        RunSta(Sub()
                   ValvoRio.gSubAbreDatabase()
                   ' A name not yet stored returns the given default and is saved; after
                   ' gSubCargaParametro reloads the cache, the default 9 is ignored and the stored
                   ' 3 comes back.
                   Assert.Equal("3", ValvoRio.gFunPegaParametro("gParTeste", "3"))
                   ValvoRio.gSubCargaParametro()
                   Assert.Equal("3", ValvoRio.gFunPegaParametro("gParTeste", "9"))
                   ' a new name asked twice before the cache is reloaded is stored once
                   Assert.Equal("5", ValvoRio.gFunPegaParametro("gParOutro", "5"))
                   ' The second default, 6, is ignored even though the cache was not reloaded
                   ' between the two calls.
                   Assert.Equal("5", ValvoRio.gFunPegaParametro("gParOutro", "6"))
                   Assert.Equal("3", ValvoRio.gFunPegaParametro("gParTeste", "9"))
                   ' Exactly one row proves the second request did not insert a duplicate.
                   Assert.Equal(1, Executa(ValvoRio.gDbSys, "SELECT COUNT(*) FROM SysParametro WHERE Parametro = 'gParOutro'"))
                   ValvoRio.gDbSys.Close()
               End Sub, Sub(f) f.Close())
    End Sub

    <Fact>
    Public Sub AuthorizedXmlRoundTripsThroughTheDatabase()
        NovoBanco("dbxml")
        ' 100000 characters plus non-ASCII letters, so the round trip checks both a long text and
        ' that the encoding survives the database.
        Dim xml = "<nfeProc>" & New String("x"c, 100000) & "ção</nfeProc>"
        File.WriteAllText("orig.xml", xml)
        ' An old copy from an earlier run is removed so that it cannot satisfy the final
        ' comparison.
        If File.Exists("copia.xml") Then File.Delete("copia.xml")
        RunSta(Sub()
                   ValvoRio.gSubAbreDatabase()
                   ValvoRio.mSubGravaXMLAut(7, "orig.xml")
                   ValvoRio.mSubCriaXMLAut(7, "copia.xml")
                   ValvoRio.gDbSys.Close()
               End Sub, Sub(f) f.Close())
        Assert.Equal(xml, File.ReadAllText("copia.xml"))
    End Sub

    <Fact>
    Public Sub WrongStatementRaisesSqlException()
        NovoBanco("dberr")
        Using cn = Conecta("dberr")
            ' Executa lets the SqlException through unchanged, and its message names the missing
            ' table.
            Dim ex = Assert.Throws(Of SqlException)(Function() Executa(cn, "SELECT Nada FROM TabelaQueNaoExiste"))
            Assert.Contains("TabelaQueNaoExiste", ex.Message)
        End Using
    End Sub
End Class
