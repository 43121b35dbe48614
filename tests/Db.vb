' Test helper: a new database on the SQL Server stand-in, made from the shipped schema script.
Public Module Db
    Public Const Servidor As String = "127.0.0.1,14330"
    Public Const SenhaSa As String = "ValvoRio1"

    Public Function Conecta(ByVal vBanco As String) As SqlConnection
        Dim cn As New SqlConnection("server=" & Servidor & ";User ID=sa;Password=" & SenhaSa & ";database=" & vBanco)
        cn.Open()
        Return cn
    End Function

    Public Function Executa(ByVal cn As SqlConnection, ByVal vSql As String) As Object
        Using cmd As New SqlCommand(vSql, cn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Creates database vNome from sydevikdb.sql and points modDB's globals at it as sa.</summary>
    Public Function NovoBanco(ByVal vNome As String) As String
        Using cn = Conecta("master")
            Try
                Executa(cn, "DROP DATABASE " & vNome)
            Catch ex As SqlException
            End Try
            Executa(cn, "CREATE DATABASE " & vNome)
        End Using
        Using cn = Conecta(vNome)
            For Each lote In Text.RegularExpressions.Regex.Split(File.ReadAllText("sydevikdb.sql"), "^GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
                Executa(cn, lote)
            Next
        End Using
        ValvoRio.gServerName = Servidor
        ValvoRio.gDatabaseName = vNome
        ValvoRio.gsUserId = "sa"
        ValvoRio.gsSenhaUsuario = SenhaSa
        Return vNome
    End Function
End Module
