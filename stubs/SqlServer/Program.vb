' Stand-in for Microsoft SQL Server: a TDS 7.4 server on 127.0.0.1 that System.Data.SqlClient
' connects to unchanged (PRELOGIN answers "encryption not supported"; LOGIN7, SQL batches and the
' RPC that SqlClient sends for a parameterised command). Each batch is run by Engine on SQLite.
'   SqlServer <port> <dataDir> <saPassword>          serves
'   SqlServer --script <dataDir> <database> <file>   creates the database and runs a script (GO separated)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Gives each accepted connection its own background thread, which reads TDS packets, answers
''' PRELOGIN and LOGIN7 with fixed tokens, then loops, running SQL batches and RPC requests through
''' one Engine per connection and writing the results as token streams; the --script mode skips the
''' network and stops at the first error.
''' </summary>
Module Program

    Private dataDir As String
    Private senhaSa As String
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' Latin1_General_CI_AS, LCID 1033
    Private ReadOnly trava As New Object

    Function Main(args As String()) As Integer
        If args.Length = 4 AndAlso args(0) = "--script" Then
            Directory.CreateDirectory(args(1))
            Using e As New Engine(args(1), args(2), True)
                For Each lote In Text.RegularExpressions.Regex.Split(File.ReadAllText(args(3)), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                    For Each r In e.Executa(lote)
                        If r.ErroTexto IsNot Nothing Then
                            Console.Error.WriteLine("Msg " & r.ErroNumero & ": " & r.ErroTexto)
                            Return 1
                        End If
                    Next
                Next
            End Using
            Return 0
        End If
        Dim porta = Integer.Parse(args(0))
        dataDir = args(1)
        senhaSa = args(2)
        Directory.CreateDirectory(dataDir)
        Dim l As New TcpListener(IPAddress.Loopback, porta)
        l.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & porta & ", data in " & dataDir)
        While True
            Dim c = l.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Atende(c)) With {.IsBackground = True}
            t.Start()
        End While
        Return 0
    End Function

    ''' <summary>One client connection, from PRELOGIN to close.</summary>
    Private Sub Atende(c As TcpClient)
        Dim eng As Engine = Nothing
        Try
            Using c
                Dim s = c.GetStream()
                Dim tipo As Byte
                Dim msg = LePacote(s, tipo)
                If tipo <> &H12 Then Return
                Dim pre As New MemoryStream
                ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
                Dim opcoes = {New Byte() {0, 15, 0, 7, &HD0, 0, 0}, New Byte() {1, 2}, New Byte() {2, 0}, New Byte() {3, 0, 0, 0, 0}, New Byte() {4, 0}}
                Dim pos = opcoes.Length * 5 + 1
                For Each o In opcoes
                    pre.WriteByte(o(0)) : pre.WriteByte(CByte(pos >> 8)) : pre.WriteByte(CByte(pos And 255))
                    pre.WriteByte(0) : pre.WriteByte(CByte(o.Length - 1))
                    pos += o.Length - 1
                Next
                pre.WriteByte(&HFF)
                For Each o In opcoes
                    pre.Write(o, 1, o.Length - 1)
                Next
                EnviaPacote(s, pre.ToArray())

                msg = LePacote(s, tipo)
                If tipo <> &H10 Then Return
                Dim usuario = Campo(msg, 40), senha = Senha7(msg), banco = Campo(msg, 68), arquivo = Campo(msg, 82)
                Dim r As New MemoryStream
                Try
                    eng = New Engine(dataDir, If(arquivo <> "", arquivo, banco))
                    If Not eng.Autentica(usuario, senha, senhaSa) Then Throw New TsqlException(18456, "Login failed for user '" & usuario & "'.")
                Catch ex As TsqlException
                    Erro(r, ex.Numero, ex.Message, 14)
                    Done(r, &HFD, 2, 0, 0)
                    EnviaPacote(s, r.ToArray())
                    Return
                End Try
                EnvChange(r, 1, Encoding.Unicode.GetBytes(eng.Banco), True)
                EnvChange(r, 2, Encoding.Unicode.GetBytes("us_english"), True)
                EnvChange(r, 7, Collation, False)
                ' The packet size is always announced as 4096, and EnviaPacote splits replies at
                ' that size whatever LOGIN7 requested, whereas SQL Server grants the client's
                ' requested size within its limits.
                EnvChange(r, 4, Encoding.Unicode.GetBytes("4096"), True)
                Dim ack As New MemoryStream
                ack.WriteByte(1)
                ack.Write({&H74, 0, 0, 4}, 0, 4)
                BVarchar(ack, "Microsoft SQL Server")
                ack.Write({15, 0, 7, &HD0}, 0, 4)
                r.WriteByte(&HAD) : U16(r, ack.Length) : ack.WriteTo(r)
                Done(r, &HFD, 0, 0, 0)
                EnviaPacote(s, r.ToArray())

                While True
                    msg = LePacote(s, tipo)
                    If msg Is Nothing Then Exit While
                    Dim resultados As List(Of Resultado)
                    If tipo = &H1 Then
                        Dim sql = Encoding.Unicode.GetString(msg, CInt(BitConverter.ToUInt32(msg, 0)), msg.Length - CInt(BitConverter.ToUInt32(msg, 0)))
                        ' One lock is shared by every connection, so batches from different
                        ' clients run one at a time, unlike SQL Server, which runs sessions
                        ' concurrently.
                        SyncLock trava
                            resultados = eng.Executa(sql)
                        End SyncLock
                        EnviaPacote(s, Resposta(resultados, False))
                    ElseIf tipo = &H3 Then
                        Dim prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                        Dim sql = LeRpc(msg, prms)
                        SyncLock trava
                            resultados = eng.Executa(sql, prms)
                        End SyncLock
                        EnviaPacote(s, Resposta(resultados, True))
                    ElseIf tipo = &H6 Then
                        Dim a As New MemoryStream
                        Done(a, &HFD, &H20, 0, 0)
                        EnviaPacote(s, a.ToArray())
                    End If
                End While
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If eng IsNot Nothing Then eng.Dispose()
        End Try
    End Sub

#Region "Packets"

    Private Function LePacote(s As Stream, ByRef tipo As Byte) As Byte()
        Dim corpo As New MemoryStream
        Do
            Dim h = LeTudo(s, 8)
            If h Is Nothing Then Return Nothing
            tipo = h(0)
            Dim tam = (CInt(h(2)) << 8) Or h(3)
            Dim d = LeTudo(s, tam - 8)
            If d Is Nothing Then Return Nothing
            corpo.Write(d, 0, d.Length)
            If (h(1) And 1) = 1 Then Exit Do
        Loop
        Return corpo.ToArray()
    End Function

    Private Function LeTudo(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim lido = 0
        While lido < n
            Dim k = s.Read(b, lido, n - lido)
            If k <= 0 Then Return Nothing
            lido += k
        End While
        Return b
    End Function

    Private Sub EnviaPacote(s As Stream, dados As Byte())
        Dim max = 4096 - 8, pos = 0, id As Byte = 1
        Do
            Dim n = Math.Min(max, dados.Length - pos)
            Dim h As Byte() = {4, CByte(If(pos + n >= dados.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, id, 0}
            s.Write(h, 0, 8)
            s.Write(dados, pos, n)
            pos += n
            id = CByte((id + 1) And 255)
        Loop While pos < dados.Length
        s.Flush()
    End Sub

#End Region

#Region "LOGIN7 and RPC"

    Private Function Campo(m As Byte(), pos As Integer) As String
        Dim ofs = BitConverter.ToUInt16(m, pos), n = BitConverter.ToUInt16(m, pos + 2)
        Return Encoding.Unicode.GetString(m, ofs, n * 2)
    End Function

    Private Function Senha7(m As Byte()) As String
        Dim ofs = BitConverter.ToUInt16(m, 44), n = BitConverter.ToUInt16(m, 46)
        Dim b(n * 2 - 1) As Byte
        For i = 0 To b.Length - 1
            Dim x = m(ofs + i) Xor &HA5
            b(i) = CByte(((x And &HF) << 4) Or (x >> 4))
        Next
        Return Encoding.Unicode.GetString(b)
    End Function

    ''' <summary>An RPC request: sp_executesql's statement, and its parameters into prms.</summary>
    Private Function LeRpc(m As Byte(), prms As Dictionary(Of String, Object)) As String
        Dim p = CInt(BitConverter.ToUInt32(m, 0))
        Dim nomeProc As String = Nothing
        ' A procedure given by ID is treated as sp_executesql whatever the ID is, and a named
        ' procedure becomes EXEC text with every value quoted as a string; SQL Server runs the
        ' procedure the ID names and binds typed parameters.
        If BitConverter.ToUInt16(m, p) = &HFFFF Then
            p += 4
        Else
            Dim n = BitConverter.ToUInt16(m, p)
            nomeProc = Encoding.Unicode.GetString(m, p + 2, n * 2)
            p += 2 + n * 2
        End If
        p += 2   ' option flags
        Dim valores As New List(Of KeyValuePair(Of String, Object))
        While p < m.Length
            Dim nn = m(p)
            Dim nome = Encoding.Unicode.GetString(m, p + 1, nn * 2)
            ' The parameter status byte is skipped, so output parameters are never sent back,
            ' whereas SQL Server returns their values in RETURNVALUE tokens.
            p += 1 + nn * 2 + 1
            valores.Add(New KeyValuePair(Of String, Object)(nome, LeValor(m, p)))
        End While
        If nomeProc IsNot Nothing Then
            Return "EXEC " & nomeProc & " " & String.Join(", ", valores.Select(Function(v) v.Key & " = '" & CStr(v.Value).Replace("'", "''") & "'"))
        End If
        For i = 2 To valores.Count - 1
            prms(valores(i).Key) = valores(i).Value
        Next
        Return CStr(valores(0).Value)
    End Function

    Private Function LeValor(m As Byte(), ByRef p As Integer) As Object
        Dim t = m(p) : p += 1
        Select Case t
            Case &H26, &H6D, &H68, &H6F, &H6A, &H6C   ' INTN, FLTN, BITN, DATETIMN, DECIMALN, NUMERICN
                Dim max = m(p) : p += 1
                Dim escala = 0
                If t = &H6A OrElse t = &H6C Then escala = m(p + 1) : p += 2
                Dim n = m(p) : p += 1
                If n = 0 Then Return Nothing
                Dim v As Object
                Select Case t
                    Case &H26 : v = If(n = 8, BitConverter.ToInt64(m, p), If(n = 4, CLng(BitConverter.ToInt32(m, p)), If(n = 2, CLng(BitConverter.ToInt16(m, p)), CLng(m(p)))))
                    Case &H6D : v = If(n = 8, BitConverter.ToDouble(m, p), CDbl(BitConverter.ToSingle(m, p)))
                    Case &H68 : v = CLng(m(p))
                    Case &H6F : v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(m, p)).AddMilliseconds(BitConverter.ToUInt32(m, p + 4) * 10.0 / 3).ToString("yyyy-MM-dd HH:mm:ss.fff")
                    Case Else
                        Dim x As Decimal = 0
                        For i = n - 1 To 1 Step -1
                            x = x * 256 + m(p + i)
                        Next
                        v = CDbl(x / CDec(Math.Pow(10, escala)) * If(m(p) = 1, 1, -1))
                End Select
                p += n
                Return v
            Case &HE7, &HA7, &HEF, &HAF   ' NVARCHAR, VARCHAR, NCHAR, CHAR
                Dim max = BitConverter.ToUInt16(m, p) : p += 2 + 5
                Dim uni = (t = &HE7 OrElse t = &HEF)
                Dim dados As Byte()
                If max = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(m, p) : p += 8
                    If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
                    Dim ms As New MemoryStream
                    Do
                        Dim k = CInt(BitConverter.ToUInt32(m, p)) : p += 4
                        If k = 0 Then Exit Do
                        ms.Write(m, p, k) : p += k
                    Loop
                    dados = ms.ToArray()
                Else
                    Dim k = BitConverter.ToUInt16(m, p) : p += 2
                    If k = &HFFFF Then Return Nothing
                    dados = m.Skip(p).Take(k).ToArray() : p += k
                End If
                Return If(uni, Encoding.Unicode.GetString(dados), Encoding.Latin1.GetString(dados))
            Case &H23, &H63   ' TEXT, NTEXT
                p += 4 + 5
                Dim k = BitConverter.ToInt32(m, p) : p += 4
                If k < 0 Then Return Nothing
                Dim s = If(t = &H63, Encoding.Unicode.GetString(m, p, k), Encoding.Latin1.GetString(m, p, k))
                p += k
                Return s
        End Select
        ' Other parameter types, such as varbinary or uniqueidentifier, throw here and the
        ' connection ends through Atende's handler; SQL Server accepts them.
        Throw New NotSupportedException("RPC parameter type " & t)
    End Function

#End Region

#Region "Tokens"

    Private Sub U16(s As Stream, v As Integer)
        s.WriteByte(CByte(v And 255)) : s.WriteByte(CByte((v >> 8) And 255))
    End Sub

    Private Sub BVarchar(s As Stream, t As String)
        s.WriteByte(CByte(t.Length))
        Dim b = Encoding.Unicode.GetBytes(t)
        s.Write(b, 0, b.Length)
    End Sub

    Private Sub EnvChange(s As MemoryStream, tipo As Byte, novo As Byte(), texto As Boolean)
        Dim n = If(texto, novo.Length \ 2, novo.Length)
        s.WriteByte(&HE3) : U16(s, 1 + 1 + novo.Length + 1)
        s.WriteByte(tipo) : s.WriteByte(CByte(n)) : s.Write(novo, 0, novo.Length) : s.WriteByte(0)
    End Sub

    Private Sub Done(s As Stream, token As Byte, status As Integer, cmd As Integer, linhas As Long)
        s.WriteByte(token) : U16(s, status) : U16(s, cmd)
        s.Write(BitConverter.GetBytes(linhas), 0, 8)
    End Sub

    Private Sub Erro(s As Stream, numero As Integer, texto As String, classe As Byte)
        Dim e As New MemoryStream
        e.Write(BitConverter.GetBytes(numero), 0, 4)
        e.WriteByte(1) : e.WriteByte(classe)
        U16(e, texto.Length)
        Dim b = Encoding.Unicode.GetBytes(texto)
        e.Write(b, 0, b.Length)
        BVarchar(e, "VALVORIO") : BVarchar(e, "")
        ' The line number is always 1 and the server name is fixed, while SQL Server reports the
        ' line in the batch where the error arose.
        e.Write(BitConverter.GetBytes(1), 0, 4)
        s.WriteByte(&HAA) : U16(s, CInt(e.Length)) : e.WriteTo(s)
    End Sub

    ''' <summary>The token stream for a batch's results.</summary>
    Private Function Resposta(rs As List(Of Resultado), rpc As Boolean) As Byte()
        Dim s As New MemoryStream
        Dim doneTok As Byte = If(rpc, &HFF, &HFD)
        Dim falhou = False
        For Each r In rs
            If r.ErroTexto IsNot Nothing Then
                Erro(s, r.ErroNumero, r.ErroTexto, 16)
                Done(s, doneTok, &H3, 0, 0)
                falhou = True
                Continue For
            End If
            If r.Colunas IsNot Nothing Then Linhas(s, r)
            Done(s, doneTok, If(r.Contagem >= 0, &H11, &H1), If(r.Colunas IsNot Nothing, &HC1, &HC3), Math.Max(0, r.Contagem))
        Next
        If rpc Then
            s.WriteByte(&H79) : s.Write(BitConverter.GetBytes(0), 0, 4)
            Done(s, &HFE, If(falhou, 2, 0), &HE0, 0)
        Else
            Done(s, &HFD, If(falhou, 2, 0), 0, 0)
        End If
        Return s.ToArray()
    End Function

    Private Sub Linhas(s As Stream, r As Resultado)
        s.WriteByte(&H81) : U16(s, r.Colunas.Count)
        For Each c In r.Colunas
            ' Every column is flagged nullable, and any type but the five listed is described as
            ' nvarchar(max), so the source column's real type, length and flags are not reported
            ' as SQL Server would.
            s.Write(BitConverter.GetBytes(0), 0, 4) : U16(s, 9)   ' user type; nullable, updateable unknown
            Select Case c.Tipo
                Case "int" : s.WriteByte(&H26) : s.WriteByte(4)
                Case "bigint" : s.WriteByte(&H26) : s.WriteByte(8)
                Case "float" : s.WriteByte(&H6D) : s.WriteByte(8)
                Case "decimal" : s.WriteByte(&H6A) : s.WriteByte(17) : s.WriteByte(38) : s.WriteByte(CByte(c.Escala))
                Case "datetime" : s.WriteByte(&H6F) : s.WriteByte(8)
                Case Else : s.WriteByte(&HE7) : U16(s, &HFFFF) : s.Write(Collation, 0, 5)
            End Select
            BVarchar(s, c.Nome)
        Next
        For Each l In r.Linhas
            s.WriteByte(&HD1)
            For i = 0 To r.Colunas.Count - 1
                Dim v = l(i)
                Select Case r.Colunas(i).Tipo
                    Case "int"
                        If v Is Nothing Then s.WriteByte(0) Else s.WriteByte(4) : s.Write(BitConverter.GetBytes(CInt(v)), 0, 4)
                    Case "bigint"
                        If v Is Nothing Then s.WriteByte(0) Else s.WriteByte(8) : s.Write(BitConverter.GetBytes(CLng(v)), 0, 8)
                    Case "float"
                        If v Is Nothing Then s.WriteByte(0) Else s.WriteByte(8) : s.Write(BitConverter.GetBytes(CDbl(v)), 0, 8)
                    Case "decimal"
                        If v Is Nothing Then
                            s.WriteByte(0)
                        Else
                            Dim d = CDec(v)
                            s.WriteByte(17) : s.WriteByte(If(d < 0, CByte(0), CByte(1)))
                            Dim x = Math.Abs(Decimal.Round(d * CDec(Math.Pow(10, r.Colunas(i).Escala))))
                            Dim bits = Decimal.GetBits(x)
                            For k = 0 To 2
                                s.Write(BitConverter.GetBytes(bits(k)), 0, 4)
                            Next
                            s.Write(BitConverter.GetBytes(0), 0, 4)
                        End If
                    Case "datetime"
                        If v Is Nothing Then
                            s.WriteByte(0)
                        Else
                            Dim d = CDate(v)
                            Dim dias = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                            s.WriteByte(8) : s.Write(BitConverter.GetBytes(dias), 0, 4)
                            s.Write(BitConverter.GetBytes(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))), 0, 4)
                        End If
                    Case Else
                        If v Is Nothing Then
                            s.Write(BitConverter.GetBytes(&HFFFFFFFFFFFFFFFFUL), 0, 8)
                        Else
                            Dim b = Encoding.Unicode.GetBytes(CStr(v))
                            s.Write(BitConverter.GetBytes(CULng(b.Length)), 0, 8)
                            If b.Length > 0 Then s.Write(BitConverter.GetBytes(b.Length), 0, 4) : s.Write(b, 0, b.Length)
                            s.Write(BitConverter.GetBytes(0), 0, 4)
                        End If
                End Select
            Next
        Next
    End Sub

#End Region

End Module
