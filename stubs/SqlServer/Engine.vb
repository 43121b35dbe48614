' Stand-in for Microsoft SQL Server (the engine): runs T-SQL batches, parsed with ScriptDom, on a
' SQLite file, one file per database. Control flow (IF, WHILE, BEGIN/END, DECLARE, SET,
' SELECT @v =), the system procedures and catalogue the project uses are interpreted here; every
' query is rewritten to SQLite (string "+", getdate, dateadd, CONVERT/CAST, SUBSTRING, ascii,
' dbo. names, user functions) and run there.
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

''' <summary>One column of a result: its name and the SQL type it is sent with.</summary>
Public Class Coluna
    Public Nome As String
    Public Tipo As String   ' int, bigint, float, decimal, datetime, nvarchar
    Public Escala As Integer
End Class

''' <summary>What one statement gives back: rows, a row count, or an error.</summary>
Public Class Resultado
    Public Colunas As List(Of Coluna)
    Public Linhas As New List(Of Object())
    Public Contagem As Long = -1
    Public ErroNumero As Integer
    Public ErroTexto As String
End Class

''' <summary>A T-SQL error with its number; Continua is True where SQL Server goes on with the batch.</summary>
Public Class TsqlException
    Inherits Exception
    Public Numero As Integer
    Public Continua As Boolean
    Public Sub New(numero As Integer, texto As String, Optional continua As Boolean = False)
        MyBase.New(texto)
        Me.Numero = numero
        Me.Continua = continua
    End Sub
End Class

Public Class Engine
    Implements IDisposable

    Private ReadOnly cn As SqliteConnection
    Private ReadOnly dataDir As String
    Private ReadOnly vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly tiposVar As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private saida As List(Of Resultado)
    Public ReadOnly Banco As String

    ''' <summary>Opens database vBanco (a name, or a file path for AttachDbFilename).</summary>
    Public Sub New(vDataDir As String, vBanco As String, Optional vCria As Boolean = False)
        dataDir = vDataDir
        Banco = NomeBanco(vBanco)
        Dim arq = Path.Combine(dataDir, Banco & ".db")
        If Not vCria AndAlso Not File.Exists(arq) AndAlso Banco <> "master" Then
            Throw New TsqlException(4060, "Cannot open database """ & vBanco & """ requested by the login. The login failed.")
        End If
        cn = New SqliteConnection("Data Source=" & arq)
        cn.Open()
        Registra()
        Exec("CREATE TABLE IF NOT EXISTS SysObjects (id INTEGER PRIMARY KEY AUTOINCREMENT, name varchar(128) COLLATE TSQL, xtype char(2), base_schema_ver int DEFAULT 0, corpo text);" &
             "CREATE TABLE IF NOT EXISTS sysusers (uid INTEGER PRIMARY KEY AUTOINCREMENT, name varchar(128) COLLATE TSQL, issqlrole int, senha varchar(128), login varchar(128) COLLATE TSQL);" &
             "CREATE TABLE IF NOT EXISTS Syspermissions (id int, grantee int, actadd int, actmod int)")
    End Sub

    Public Shared Function NomeBanco(vBanco As String) As String
        If String.IsNullOrEmpty(vBanco) Then Return "master"
        Return Path.GetFileNameWithoutExtension(vBanco.Replace("\", "/")).ToLowerInvariant()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        cn.Dispose()
    End Sub

    ''' <summary>A login: sa with the server's password, or the login of a user of this database.</summary>
    Public Function Autentica(vUsuario As String, vSenha As String, vSenhaSa As String) As Boolean
        If vUsuario.Equals("sa", StringComparison.OrdinalIgnoreCase) Then Return vSenha = vSenhaSa
        Return Escalar("SELECT COUNT(*) FROM sysusers WHERE issqlrole = 0 AND login = @n AND senha = @s",
                       New Object() {"@n", vUsuario, "@s", vSenha}) > 0
    End Function

#Region "Batches"

    ''' <summary>Runs one batch; vParams are the RPC parameters (name with @, value).</summary>
    Public Function Executa(vSql As String, Optional vParams As Dictionary(Of String, Object) = Nothing) As List(Of Resultado)
        saida = New List(Of Resultado)
        ' Variables are cleared once per call, so a variable declared before a GO separator stays
        ' visible after it here. SQL Server scopes variables to a single batch.
        vars.Clear()
        tiposVar.Clear()
        If vParams IsNot Nothing Then
            For Each p In vParams
                vars(p.Key) = p.Value
            Next
        End If
        Dim erros As IList(Of ParseError) = Nothing
        Dim script = New TSql160Parser(True).Parse(New StringReader(vSql), erros)
        If erros.Count > 0 Then
            saida.Add(New Resultado With {.ErroNumero = 102, .ErroTexto = "Incorrect syntax: " & erros(0).Message & " (line " & erros(0).Line & ")"})
            Return saida
        End If
        Try
            For Each lote In DirectCast(script, TSqlScript).Batches
                For Each st In lote.Statements
                    Roda(st)
                Next
            Next
        Catch ex As TsqlException
            ' Here a SQLite error, such as a UNIQUE (2627) or NOT NULL (515) violation, ends the
            ' whole call. SQL Server by default ends only the failing statement and runs the rest
            ' of the batch.
            saida.Add(New Resultado With {.ErroNumero = ex.Numero, .ErroTexto = ex.Message})
        End Try
        For Each r In saida.Where(Function(x) x.ErroTexto IsNot Nothing)
            Console.Error.WriteLine("Msg " & r.ErroNumero & ": " & r.ErroTexto & vbLf & "   in: " & vSql.Trim())
        Next
        Return saida
    End Function

    Private Sub Roda(st As TSqlStatement)
        Try
            RodaComando(st)
        Catch ex As SqliteException
            Throw New TsqlException(Traduz(ex), ex.Message.Replace("SQLite Error " & ex.SqliteErrorCode & ": ", ""))
        Catch ex As TsqlException When ex.Continua
            saida.Add(New Resultado With {.ErroNumero = ex.Numero, .ErroTexto = ex.Message})
        End Try
    End Sub

    Private Shared Function Traduz(ex As SqliteException) As Integer
        If ex.Message.Contains("no such table") Then Return 208
        If ex.Message.Contains("no such column") Then Return 207
        If ex.Message.Contains("UNIQUE") Then Return 2627
        If ex.Message.Contains("NOT NULL") Then Return 515
        Return 50000
    End Function

    Private Sub RodaComando(st As TSqlStatement)
        Select Case True
            Case TypeOf st Is BeginEndBlockStatement
                For Each s In DirectCast(st, BeginEndBlockStatement).StatementList.Statements
                    Roda(s)
                Next
            Case TypeOf st Is IfStatement
                Dim se = DirectCast(st, IfStatement)
                If Condicao(se.Predicate) Then
                    Roda(se.ThenStatement)
                ElseIf se.ElseStatement IsNot Nothing Then
                    Roda(se.ElseStatement)
                End If
            Case TypeOf st Is WhileStatement
                Dim w = DirectCast(st, WhileStatement)
                Dim n = 0
                While Condicao(w.Predicate)
                    n += 1
                    ' SQL Server sets no limit on WHILE iterations. Here a loop that passes 100000
                    ' iterations raises error 50000.
                    If n > 100000 Then Throw New TsqlException(50000, "WHILE loop did not end")
                    Roda(w.Statement)
                End While
            Case TypeOf st Is DeclareVariableStatement
                For Each d In DirectCast(st, DeclareVariableStatement).Declarations
                    ' Only the base type name is kept, so a declared length or scale is ignored. A
                    ' value assigned to a varchar(3) variable is not cut to three characters, as
                    ' SQL Server would cut it.
                    tiposVar(d.VariableName.Value) = d.DataType.Name.BaseIdentifier.Value.ToLowerInvariant()
                    vars(d.VariableName.Value) = If(d.Value Is Nothing, Nothing, Valor(d.Value))
                    vars(d.VariableName.Value) = Ajusta(d.VariableName.Value, vars(d.VariableName.Value))
                Next
            Case TypeOf st Is SetVariableStatement
                Dim s = DirectCast(st, SetVariableStatement)
                vars(s.Variable.Name) = Ajusta(s.Variable.Name, Valor(s.Expression))
            Case TypeOf st Is SelectStatement
                Seleciona(DirectCast(st, SelectStatement))
            Case TypeOf st Is InsertStatement, TypeOf st Is UpdateStatement, TypeOf st Is DeleteStatement
                saida.Add(New Resultado With {.Contagem = Exec(Render(st))})
            Case TypeOf st Is CreateTableStatement
                CriaTabela(DirectCast(st, CreateTableStatement))
            Case TypeOf st Is CreateFunctionStatement
                Dim f = DirectCast(st, CreateFunctionStatement)
                Exec("INSERT INTO SysObjects (name, xtype, corpo) VALUES (@n, 'FN', @c)",
                     New Object() {"@n", f.Name.BaseIdentifier.Value, "@c", Texto(f)})
                Registra()
            Case TypeOf st Is ExecuteStatement
                Procedimento(DirectCast(st, ExecuteStatement).ExecuteSpecification)
            Case TypeOf st Is GrantStatement
                Concede(DirectCast(st, GrantStatement))
            Case TypeOf st Is CreateUserStatement
                Dim u = DirectCast(st, CreateUserStatement)
                Dim senha = ""
                For Each o In u.UserOptions
                    If TypeOf o Is LiteralPrincipalOption Then senha = DirectCast(o, LiteralPrincipalOption).Value.Value
                Next
                Exec("INSERT INTO sysusers (name, issqlrole, senha, login) VALUES (@n, 0, @s, @n)", New Object() {"@n", u.Name.Value, "@s", senha})
            Case TypeOf st Is AlterUserStatement
                ' WITH NAME renames the database user; its login keeps the old name
                Dim u = DirectCast(st, AlterUserStatement)
                For Each o In u.UserOptions.OfType(Of IdentifierPrincipalOption)().Where(Function(x) x.OptionKind = PrincipalOptionKind.Name)
                    Exec("UPDATE sysusers SET name = @novo WHERE issqlrole = 0 AND name = @n", New Object() {"@n", u.Name.Value, "@novo", o.Identifier.Value})
                Next
            Case TypeOf st Is CreateDatabaseStatement
                Dim nome = NomeBanco(DirectCast(st, CreateDatabaseStatement).DatabaseName.Value)
                If File.Exists(Path.Combine(dataDir, nome & ".db")) Then Throw New TsqlException(1801, "Database '" & nome & "' already exists. Choose a different database name.")
                Using novo As New Engine(dataDir, nome, True)
                End Using
            Case TypeOf st Is DropDatabaseStatement
                For Each b In DirectCast(st, DropDatabaseStatement).Databases
                    SqliteConnection.ClearAllPools()
                    ' File.Delete ignores a missing file, so dropping a database that does not
                    ' exist raises nothing here. SQL Server raises error 3701.
                    File.Delete(Path.Combine(dataDir, NomeBanco(b.Value) & ".db"))
                Next
            ' SET options such as NOCOUNT, and USE, are ignored here. Row counts are still
            ' returned and the connection stays on its own database, unlike SQL Server.
            Case TypeOf st Is PredicateSetStatement, TypeOf st Is UseStatement
            Case Else
                Throw New TsqlException(50000, "Statement not supported by the stand-in: " & st.GetType().Name)
        End Select
    End Sub

    ''' <summary>SELECT: a result set, or, with @v = items, the last row's values into the variables.</summary>
    Private Sub Seleciona(st As SelectStatement)
        Dim q = TryCast(st.QueryExpression, QuerySpecification)
        If q IsNot Nothing AndAlso q.SelectElements.Count > 0 AndAlso TypeOf q.SelectElements(0) Is SelectSetVariable Then
            Dim r = Consulta(Render(st))
            If r.Linhas.Count > 0 Then
                Dim ultima = r.Linhas(r.Linhas.Count - 1)
                For i = 0 To q.SelectElements.Count - 1
                    Dim v = DirectCast(q.SelectElements(i), SelectSetVariable).Variable.Name
                    vars(v) = Ajusta(v, ultima(i))
                Next
            End If
        Else
            saida.Add(Consulta(Render(st)))
        End If
    End Sub

    ''' <summary>Gives a value the type its variable was declared with.</summary>
    Private Function Ajusta(vNome As String, v As Object) As Object
        If v Is Nothing OrElse Not tiposVar.ContainsKey(vNome) Then Return v
        Select Case tiposVar(vNome)
            Case "int", "smallint", "tinyint", "bigint"
                ' Val turns a non-numeric string into 0, and CLng rounds to even, so 'abc' gives 0
                ' and 12.7 gives 13. SQL Server raises a conversion error for 'abc' and truncates
                ' 12.7 to 12.
                Return CLng(Val(v.ToString()))
            Case "char", "varchar", "nchar", "nvarchar", "text"
                Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Select
        Return v
    End Function

    Private Function Condicao(b As BooleanExpression) As Boolean
        Return Escalar("SELECT CASE WHEN " & Render(b) & " THEN 1 ELSE 0 END") = 1
    End Function

    Private Function Valor(e As ScalarExpression) As Object
        Dim r = Consulta("SELECT " & Render(e))
        Return r.Linhas(0)(0)
    End Function

#End Region

#Region "Procedures, grants, tables"

    Private Sub Procedimento(es As ExecuteSpecification)
        Dim pr = TryCast(es.ExecutableEntity, ExecutableProcedureReference)
        Dim nome = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value.ToLowerInvariant()
        Dim args As New List(Of Object)
        For Each p In pr.Parameters
            args.Add(Valor(p.ParameterValue))
        Next
        Select Case nome
            Case "sp_addrole"
                If Escalar("SELECT COUNT(*) FROM sysusers WHERE name = @n", New Object() {"@n", args(0)}) > 0 Then
                    Throw New TsqlException(15023, "User, group, or role '" & args(0) & "' already exists in the current database.", True)
                End If
                Exec("INSERT INTO sysusers (name, issqlrole) VALUES (@n, 1)", New Object() {"@n", args(0)})
            Case "sp_helpuser"
                Dim r = Consulta("SELECT name AS UserName, 'public' AS RoleName, login AS LoginName, '" & Banco & "' AS DefDBName, 'dbo' AS DefSchemaName, uid AS UserID, NULL AS SID FROM sysusers WHERE issqlrole = 0 AND name = @n", New Object() {"@n", args(0)})
                If r.Linhas.Count = 0 Then Throw New TsqlException(15198, "The name supplied (" & args(0) & ") is not a user, role, or aliased login.", True)
                saida.Add(r)
            Case Else
                Throw New TsqlException(2812, "Could not find stored procedure '" & nome & "'.")
        End Select
    End Sub

    Private Sub Concede(g As GrantStatement)
        For Each quem In g.Principals
            Dim uid = Escalar("SELECT COALESCE(MAX(uid), 0) FROM sysusers WHERE name = @n", New Object() {"@n", quem.Identifier.Value})
            If uid = 0 Then Throw New TsqlException(15151, "Cannot find the user '" & quem.Identifier.Value & "', because it does not exist or you do not have permission.")
            Dim obj = g.SecurityTargetObject.ObjectName.MultiPartIdentifier
            Dim id = Escalar("SELECT COALESCE(MAX(id), 0) FROM SysObjects WHERE name = @n", New Object() {"@n", obj.Identifiers(obj.Count - 1).Value})
            If id = 0 Then Throw New TsqlException(15151, "Cannot find the object '" & obj.Identifiers(obj.Count - 1).Value & "', because it does not exist or you do not have permission.")
            ' Every permission named in a GRANT is stored the same way (actadd 1), so SELECT and
            ' EXECUTE grants are not told apart. SQL Server records each permission.
            Exec("DELETE FROM Syspermissions WHERE id = @i AND grantee = @g; INSERT INTO Syspermissions VALUES (@i, @g, 1, 0)", New Object() {"@i", id, "@g", uid})
        Next
    End Sub

    ''' <summary>CREATE TABLE on SQLite: the declared types stay, IDENTITY becomes an autoincrement
    ''' key, strings compare like SQL Server, datetimes are stored in one form.</summary>
    Private Sub CriaTabela(ct As CreateTableStatement)
        Dim nome = ct.SchemaObjectName.BaseIdentifier.Value
        Dim cols As New List(Of String)
        Dim datas As New List(Of String)
        For Each c In ct.Definition.ColumnDefinitions
            Dim tipo = Texto(c.DataType)
            Dim base = c.DataType.Name.BaseIdentifier.Value.ToLowerInvariant()
            Dim linha = "[" & c.ColumnIdentifier.Value & "] " & tipo
            If c.IdentityOptions IsNot Nothing Then
                linha = "[" & c.ColumnIdentifier.Value & "] INTEGER PRIMARY KEY AUTOINCREMENT"
            Else
                If base.Contains("char") OrElse base.Contains("text") Then linha &= " COLLATE TSQL"
                If base.Contains("date") Then datas.Add(c.ColumnIdentifier.Value)
                For Each k In c.Constraints
                    linha &= " " & Render(k)
                Next
                If c.DefaultConstraint IsNot Nothing Then linha &= " DEFAULT (" & Render(c.DefaultConstraint.Expression) & ")"
            End If
            cols.Add(linha)
        Next
        For Each k In ct.Definition.TableConstraints
            cols.Add(Render(k))
        Next
        Exec("CREATE TABLE [" & nome & "] (" & String.Join(", ", cols) & ")")
        For Each d In datas
            Exec("CREATE TRIGGER [" & nome & "_" & d & "_i] AFTER INSERT ON [" & nome & "] WHEN NEW.[" & d & "] IS NOT NULL BEGIN UPDATE [" & nome & "] SET [" & d & "] = tsql_dt(NEW.[" & d & "]) WHERE rowid = NEW.rowid; END;" &
                 "CREATE TRIGGER [" & nome & "_" & d & "_u] AFTER UPDATE OF [" & d & "] ON [" & nome & "] WHEN NEW.[" & d & "] IS NOT NULL BEGIN UPDATE [" & nome & "] SET [" & d & "] = tsql_dt(NEW.[" & d & "]) WHERE rowid = NEW.rowid; END")
        Next
        Exec("INSERT INTO SysObjects (name, xtype) VALUES (@n, 'U')", New Object() {"@n", nome})
    End Sub

#End Region

#Region "Rewriting to SQLite"

    Private Class Coletor
        Inherits TSqlFragmentVisitor
        Public Itens As New List(Of TSqlFragment)
        Public Overrides Sub Visit(node As TSqlFragment)
            If Especial(node) Then Itens.Add(node)
        End Sub
    End Class

    Private Shared Function Especial(n As TSqlFragment) As Boolean
        Select Case True
            Case TypeOf n Is BinaryExpression
                Return DirectCast(n, BinaryExpression).BinaryExpressionType = BinaryExpressionType.Add
            Case TypeOf n Is FunctionCall, TypeOf n Is ConvertCall, TypeOf n Is CastCall, TypeOf n Is SelectSetVariable,
                 TypeOf n Is LeftFunctionCall, TypeOf n Is RightFunctionCall
                Return True
            Case TypeOf n Is SchemaObjectName
                Return DirectCast(n, SchemaObjectName).SchemaIdentifier IsNot Nothing
            Case TypeOf n Is StringLiteral
                Return DirectCast(n, StringLiteral).IsNational
        End Select
        Return False
    End Function

    ''' <summary>The fragment's own text.</summary>
    Private Shared Function Texto(f As TSqlFragment) As String
        Dim sb As New Text.StringBuilder
        For i = f.FirstTokenIndex To f.LastTokenIndex
            sb.Append(f.ScriptTokenStream(i).Text)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>The fragment's text with each T-SQL-only construct inside it rewritten for SQLite.</summary>
    Private Function Render(f As TSqlFragment) As String
        If Especial(f) Then Return Reescreve(f)
        Dim col As New Coletor
        f.AcceptChildren(col)
        Dim sb As New Text.StringBuilder
        Dim i = f.FirstTokenIndex
        For Each n In col.Itens.Where(Function(x) x.FirstTokenIndex >= 0).OrderBy(Function(x) x.FirstTokenIndex).ThenByDescending(Function(x) x.LastTokenIndex)
            If n.FirstTokenIndex < i Then Continue For
            While i < n.FirstTokenIndex
                sb.Append(f.ScriptTokenStream(i).Text)
                i += 1
            End While
            sb.Append(Reescreve(n))
            i = n.LastTokenIndex + 1
        Next
        While i <= f.LastTokenIndex
            sb.Append(f.ScriptTokenStream(i).Text)
            i += 1
        End While
        ' ScriptDom starts an EXISTS predicate that heads a WHILE at its "(".
        If TypeOf f Is ExistsPredicate AndAlso f.ScriptTokenStream(f.FirstTokenIndex).TokenType <> TSqlTokenType.Exists Then sb.Insert(0, "EXISTS ")
        Return sb.ToString()
    End Function

    Private Function Reescreve(n As TSqlFragment) As String
        Select Case True
            Case TypeOf n Is BinaryExpression
                Dim b = DirectCast(n, BinaryExpression)
                Return "tsql_add(" & Render(b.FirstExpression) & ", " & Render(b.SecondExpression) & ")"
            Case TypeOf n Is ConvertCall
                Return Converte(DirectCast(n, ConvertCall).DataType, Render(DirectCast(n, ConvertCall).Parameter))
            Case TypeOf n Is CastCall
                Return Converte(DirectCast(n, CastCall).DataType, Render(DirectCast(n, CastCall).Parameter))
            Case TypeOf n Is SelectSetVariable
                Return Render(DirectCast(n, SelectSetVariable).Expression)
            Case TypeOf n Is SchemaObjectName
                Return Texto(DirectCast(n, SchemaObjectName).BaseIdentifier)
            Case TypeOf n Is StringLiteral
                Return "'" & DirectCast(n, StringLiteral).Value.Replace("'", "''") & "'"
            Case TypeOf n Is LeftFunctionCall
                Return "tsql_left(" & String.Join(", ", DirectCast(n, LeftFunctionCall).Parameters.Select(Function(p) Render(p))) & ")"
            Case TypeOf n Is RightFunctionCall
                Return "tsql_right(" & String.Join(", ", DirectCast(n, RightFunctionCall).Parameters.Select(Function(p) Render(p))) & ")"
        End Select
        Dim f = DirectCast(n, FunctionCall)
        Dim args = f.Parameters.Select(Function(p) Render(p)).ToList()
        Dim nome = f.FunctionName.Value
        Select Case nome.ToLowerInvariant()
            Case "getdate" : Return "tsql_now()"
            Case "dateadd" : Return "tsql_dateadd('" & Texto(f.Parameters(0)).Trim() & "', " & args(1) & ", " & args(2) & ")"
            Case "substring" : nome = "substr"
            Case "ascii" : nome = "unicode"
            ' SQLite's length counts characters, while SQL Server's DATALENGTH counts bytes, which
            ' is two per character for nvarchar.
            Case "datalength" : nome = "length"
            Case "isnull" : nome = "ifnull"
            Case "len", "right", "left", "replicate" : nome = "tsql_" & nome.ToLowerInvariant()
        End Select
        Dim distinto = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
        Return nome & "(" & distinto & String.Join(", ", args) & ")"
    End Function

    ''' <summary>
    ''' The target's length and CONVERT's style argument are dropped, so CONVERT(varchar(3), x) does
    ''' not truncate and date styles are not applied. A CAST of a non-numeric string AS INTEGER
    ''' gives 0 in SQLite, where SQL Server raises a conversion error.
    ''' </summary>
    Private Shared Function Converte(t As DataTypeReference, expr As String) As String
        Dim nome = t.Name.BaseIdentifier.Value.ToLowerInvariant()
        If nome.Contains("int") Then Return "CAST(" & expr & " AS INTEGER)"
        If nome.Contains("char") OrElse nome.Contains("text") Then Return "CAST(" & expr & " AS TEXT)"
        If nome.Contains("date") Then Return "tsql_dt(" & expr & ")"
        Return "CAST(" & expr & " AS REAL)"
    End Function

#End Region

#Region "SQLite"

    ''' <summary>The functions and collation that the rewritten SQL calls.</summary>
    Private Sub Registra()
        cn.CreateCollation("TSQL", Function(a As String, b As String) String.Compare(a.TrimEnd(), b.TrimEnd(), StringComparison.OrdinalIgnoreCase))
        cn.CreateFunction("tsql_add", Function(a As Object, b As Object) Soma(a, b))
        cn.CreateFunction("tsql_now", Function() DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
        cn.CreateFunction("tsql_dt", Function(a As Object) If(a Is Nothing, Nothing, Data(a).ToString("yyyy-MM-dd HH:mm:ss.fff")))
        cn.CreateFunction("tsql_dateadd", Function(p As String, n As Long, d As Object) SomaData(p, n, d))
        cn.CreateFunction("tsql_len", Function(a As String) If(a Is Nothing, Nothing, CType(a.TrimEnd().Length, Object)))
        cn.CreateFunction("tsql_right", Function(a As String, n As Integer) If(a Is Nothing, Nothing, a.Substring(Math.Max(0, a.Length - n))))
        cn.CreateFunction("tsql_left", Function(a As String, n As Integer) If(a Is Nothing, Nothing, a.Substring(0, Math.Min(a.Length, n))))
        cn.CreateFunction("tsql_replicate", Function(a As String, n As Integer) If(a Is Nothing, Nothing, String.Concat(Enumerable.Repeat(a, Math.Max(0, n)))))
        ' user functions (CREATE FUNCTION ... RETURNS ... AS BEGIN RETURN expr END)
        Dim funcs As New List(Of String())
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "SELECT name, corpo FROM SysObjects WHERE xtype = 'FN'"
            Try
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        funcs.Add(New String() {rd.GetString(0), rd.GetString(1)})
                    End While
                End Using
            Catch ex As SqliteException
            End Try
        End Using
        For Each fn In funcs
            RegistraFuncao(fn(0), fn(1))
        Next
    End Sub

    Private Sub RegistraFuncao(nome As String, corpo As String)
        Dim erros As IList(Of ParseError) = Nothing
        Dim script = DirectCast(New TSql160Parser(True).Parse(New StringReader(corpo), erros), TSqlScript)
        Dim f = DirectCast(script.Batches(0).Statements(0), CreateFunctionStatement)
        Dim nomes = f.Parameters.Select(Function(p) p.VariableName.Value).ToArray()
        Dim retorno As ScalarExpression = Nothing
        Dim corpos As New Stack(Of TSqlStatement)(f.StatementList.Statements)
        While corpos.Count > 0
            Dim s = corpos.Pop()
            If TypeOf s Is ReturnStatement Then retorno = DirectCast(s, ReturnStatement).Expression
            If TypeOf s Is BeginEndBlockStatement Then DirectCast(s, BeginEndBlockStatement).StatementList.Statements.ToList().ForEach(Sub(x) corpos.Push(x))
        End While
        Dim sql = "SELECT " & Render(retorno)
        cn.CreateFunction(nome, Function(args As Object()) As Object
                                    Using cmd = cn.CreateCommand()
                                        cmd.CommandText = sql
                                        For i = 0 To nomes.Length - 1
                                            cmd.Parameters.AddWithValue(nomes(i), If(args(i), DBNull.Value))
                                        Next
                                        Dim v = cmd.ExecuteScalar()
                                        Return If(TypeOf v Is DBNull, Nothing, v)
                                    End Using
                                End Function)
    End Sub

    Private Shared Function Soma(a As Object, b As Object) As Object
        If a Is Nothing OrElse b Is Nothing Then Return Nothing
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
        If TypeOf a Is String AndAlso TypeOf b Is Long OrElse TypeOf b Is String AndAlso TypeOf a Is Long Then
            Dim x As Long
            Dim s = If(TypeOf a Is String, CStr(a), CStr(b))
            If Not Long.TryParse(s.Trim(), x) Then Throw New Exception("Conversion failed when converting the varchar value '" & s & "' to data type int.")
            Return x + If(TypeOf a Is String, CLng(b), CLng(a))
        End If
        Return Convert.ToDouble(a, Globalization.CultureInfo.InvariantCulture) + Convert.ToDouble(b, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared ReadOnly FormatosData As String() = {"yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm", "yyyyMMdd HH:mm:ss.fff",
        "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm"}

    Private Shared Function Data(a As Object) As DateTime
        If TypeOf a Is DateTime Then Return a
        Dim d As DateTime
        ' Only the formats listed above are accepted. Strings that SQL Server takes, such as ISO
        ' 8601 with milliseconds after a T, or dates with slashes, raise a conversion error here.
        If DateTime.TryParseExact(CStr(a).Trim(), FormatosData, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
        Throw New Exception("Conversion failed when converting date and/or time from character string.")
    End Function

    Private Shared Function SomaData(p As String, n As Long, d As Object) As Object
        If d Is Nothing Then Return Nothing
        Dim x = Data(d)
        Select Case p.ToLowerInvariant()
            Case "mi", "n", "minute" : x = x.AddMinutes(n)
            Case "hh", "hour" : x = x.AddHours(n)
            Case "ss", "s", "second" : x = x.AddSeconds(n)
            Case "dd", "d", "day" : x = x.AddDays(n)
            Case "mm", "m", "month" : x = x.AddMonths(n)
            ' Any other datepart, such as week, quarter or millisecond, leaves the date unchanged
            ' here, while SQL Server supports them.
            Case "yy", "yyyy", "year" : x = x.AddYears(n)
        End Select
        Return x.ToString("yyyy-MM-dd HH:mm:ss.fff")
    End Function

    Private Sub Parametros(cmd As SqliteCommand, extras As Object())
        For Each v In vars
            If cmd.CommandText.IndexOf(v.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then cmd.Parameters.AddWithValue(v.Key, If(v.Value, DBNull.Value))
        Next
        If extras IsNot Nothing Then
            For i = 0 To extras.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(extras(i)), If(extras(i + 1), DBNull.Value))
            Next
        End If
    End Sub

    Private Function Exec(sql As String, Optional extras As Object() = Nothing) As Long
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Parametros(cmd, extras)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function Escalar(sql As String, Optional extras As Object() = Nothing) As Long
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Parametros(cmd, extras)
            Return Convert.ToInt64(cmd.ExecuteScalar())
        End Using
    End Function

    Private ReadOnly tiposTabela As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The declared type of a table's column, as CREATE TABLE wrote it.</summary>
    Private Function TipoDeclarado(tabela As String, coluna As String) As String
        If Not tiposTabela.ContainsKey(tabela) Then
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
                cmd.Parameters.AddWithValue("@t", tabela)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        d(rd.GetString(0)) = rd.GetString(1).ToLowerInvariant()
                    End While
                End Using
            End Using
            tiposTabela(tabela) = d
        End If
        Dim t As String = Nothing
        tiposTabela(tabela).TryGetValue(coluna, t)
        Return t
    End Function

    ''' <summary>Runs a query and types each column as SQL Server would: from the column's
    ''' declared type, else from the values.</summary>
    Private Function Consulta(sql As String, Optional extras As Object() = Nothing) As Resultado
        Dim r As New Resultado With {.Colunas = New List(Of Coluna)}
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Parametros(cmd, extras)
            Using rd = cmd.ExecuteReader()
                Dim decl As New List(Of String)
                Dim esquema = rd.GetSchemaTable()
                For i = 0 To rd.FieldCount - 1
                    Dim tb = TryCast(esquema.Rows(i)("BaseTableName"), String)
                    Dim cl = TryCast(esquema.Rows(i)("BaseColumnName"), String)
                    decl.Add(If(String.IsNullOrEmpty(tb), Nothing, TipoDeclarado(tb, cl)))
                    r.Colunas.Add(New Coluna With {.Nome = rd.GetName(i)})
                Next
                While rd.Read()
                    Dim linha(rd.FieldCount - 1) As Object
                    For i = 0 To rd.FieldCount - 1
                        linha(i) = If(rd.IsDBNull(i), Nothing, rd.GetValue(i))
                    Next
                    r.Linhas.Add(linha)
                End While
                For i = 0 To r.Colunas.Count - 1
                    Tipa(r, i, decl(i))
                Next
            End Using
        End Using
        r.Contagem = r.Linhas.Count
        Return r
    End Function

    Private Shared Sub Tipa(r As Resultado, i As Integer, decl As String)
        Dim c = r.Colunas(i)
        If decl Is Nothing Then
            Dim valores = r.Linhas.Select(Function(l) l(i)).Where(Function(v) v IsNot Nothing).ToList()
            ' Computed columns are typed from their values. So getdate() and DATEADD, which return
            ' strings here, come back as nvarchar rather than datetime. A column of only NULLs is
            ' also nvarchar, where SQL Server types it from the expression.
            If valores.Count = 0 OrElse valores.Any(Function(v) TypeOf v Is String) Then
                decl = "varchar"
            ElseIf valores.All(Function(v) TypeOf v Is Long) Then
                decl = If(valores.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), "int", "bigint")
            Else
                decl = "float"
            End If
        End If
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case True
            Case decl.StartsWith("bigint") : c.Tipo = "bigint"
            Case decl.Contains("int") : c.Tipo = "int"
            Case decl.Contains("date") : c.Tipo = "datetime"
            Case decl.StartsWith("decimal"), decl.StartsWith("numeric"), decl.Contains("money")
                c.Tipo = "decimal"
                c.Escala = If(decl.Contains("money"), 4, If(decl.Contains(","), CInt(Val(decl.Substring(decl.IndexOf(",") + 1))), 0))
            Case decl.Contains("float"), decl.Contains("real") : c.Tipo = "float"
            Case Else : c.Tipo = "nvarchar"
        End Select
        For Each l In r.Linhas
            If l(i) Is Nothing Then Continue For
            Select Case c.Tipo
                Case "int" : l(i) = CInt(Convert.ToInt64(l(i), inv))
                Case "bigint" : l(i) = Convert.ToInt64(l(i), inv)
                Case "float" : l(i) = Convert.ToDouble(l(i), inv)
                ' Math.Round on a decimal rounds half to even, so 2.345 at scale 2 gives 2.34. SQL
                ' Server rounds half away from zero, giving 2.35.
                Case "decimal" : l(i) = Math.Round(Convert.ToDecimal(l(i), inv), c.Escala)
                Case "datetime" : l(i) = Data(l(i))
                Case Else : l(i) = Convert.ToString(l(i), inv)
            End Select
        Next
    End Sub

#End Region

End Class
