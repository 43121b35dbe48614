' Wraps SQL Server access for the application around one shared connection, gDbSys, and a set of
' public globals that describe the current session. gSubAbreDatabase must run first: it opens the
' connection, resolves the user sequence, loads the parameter cache and, for SA, seeds default
' rows and grants rights to the Operador role. Later code reads through gSubOpenDynaset and
' gFunMostra, writes through gSubExecutaSQL, checks rights with gFunPegaHabilitacao and reads
' settings with gFunPegaParametro, which adds any missing setting to both the table and the cache.
' The remaining routines store or restore NFe XML files in StMovNotaVdaNFe and send log lines to a
' web service.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Net.NetworkInformation

Module modDB

   ''' <summary>
   ''' Shared connection opened by gSubAbreDatabase and used by every query and command routine in
   ''' this module.
   ''' </summary>
   Public gDbSys As SqlConnection
   Public gDbNFe As SqlConnection
   ''' <summary>
   ''' Connection string built by gSubAbreDatabase from gServerName, gsUserId, gsSenhaUsuario and
   ''' gDatabaseName.
   ''' </summary>
   Public gConnectSys As String

   Public gFlaNFe As Boolean
   ''' <summary>
   ''' User sequence set by gSubAbreDatabase: 0 for SA, the UserID from sp_helpuser otherwise, or -1
   ''' when no user row is found.
   ''' </summary>
   Public gnSeqUsu As Integer
   Public gnNomFunc As String
   Public gnUserID As Integer
   Public gnFlaEveCli As Integer
   Public gnIdeDep As Integer

   Public gMachineName As String

   Public gnSeqEmp As Integer

   Public gServerName As String
   Public gsUserId As String
   Public gsSenhaUsuario As String
   Public gDatabaseName As String
   Public gDataCorrente As Date
   ''' <summary>
   ''' Message of the last failure seen by gSubExecutaSQL; it is reset to empty at the start of each
   ''' call.
   ''' </summary>
   Public gErroSQL As String

   Public gMacAddress As String

   ''' <summary>
   ''' One cached setting: Parametro holds the name in upper case and Valor holds its text value.
   ''' </summary>
   Structure tyParametro
      Dim Parametro As String
      Dim Valor As String
   End Structure
   ''' <summary>
   ''' Cache of SysParametro sorted by name; filled entries sit at 0 to UBound-1 and the last slot
   ''' is always left empty.
   ''' </summary>
   Public gParametro() As tyParametro

   ''' <summary>
   ''' Returns True and a reader positioned before the first row, or False on failure; SqlExceptions
   ''' are shown in message boxes, while other exceptions only produce False.
   ''' </summary>
   Public Function gSubOpenDynaset(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As SqlDataReader) As Boolean

      Dim vCommand As SqlCommand = Nothing

      ' A reader still open on the same connection would make ExecuteReader fail, so a previous
      ' reader passed in is closed first.
      If Not vQuery Is Nothing AndAlso Not vQuery.IsClosed Then vQuery.Close()

      gSubOpenDynaset = True
      Try
         vCommand = New SqlCommand(vSQL, vDbSys)
         vQuery = vCommand.ExecuteReader()
      Catch e As SqlException
         ShowErrors(e)
         gSubOpenDynaset = False
      Catch ex As Exception
         gSubOpenDynaset = False
      End Try

   End Function
   ''' <summary>
   ''' Only builds the adapter; the query does not run until the caller fills a DataSet or
   ''' DataTable, so SQL errors surface there rather than here.
   ''' </summary>
   Public Function gSubOpenDataAdapter(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As SqlDataAdapter) As Boolean

      gSubOpenDataAdapter = True
      Try
         vQuery = New SqlDataAdapter(vSQL, vDbSys)
      Catch e As SqlException
         ShowErrors(e)
         gSubOpenDataAdapter = False
      Catch ex As Exception
         gSubOpenDataAdapter = False
      End Try

   End Function

   ''' <summary>
   ''' Same steps as gSubOpenDynaset: any open reader passed in is closed, then a forward-only
   ''' reader is returned through vQuery.
   ''' </summary>
   Public Function gSubSnapshot(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As SqlDataReader) As Boolean

      Dim vCommand As SqlCommand = Nothing

      If Not vQuery Is Nothing AndAlso Not vQuery.IsClosed Then vQuery.Close()

      gSubSnapshot = True
      Try
         vCommand = New SqlCommand(vSQL, vDbSys)
         vQuery = vCommand.ExecuteReader()
      Catch e As SqlException
         ShowErrors(e)
         gSubSnapshot = False
      Catch ex As Exception
         gSubSnapshot = False
      End Try

   End Function

   ''' <summary>
   ''' Shows the inner exception, if there is one, and then one message box per SqlError in the
   ''' exception.
   ''' </summary>
   Public Sub ShowErrors(ByVal e As SqlException)

      Dim errorCollection As SqlErrorCollection = e.Errors
      Dim stringBuilder As New StringBuilder()
      Dim myEx As System.Exception

      myEx = e.InnerException
      If Not (myEx Is Nothing) Then
         MessageBox.Show("Inner Exception: " & myEx.ToString(), "Northwind")
      End If

      Dim err As SqlError
      For Each err In errorCollection
         stringBuilder.Append(vbCr & " Message   : " & err.Message)
         stringBuilder.Append(vbCr & " Source    : " & err.Source)

         MessageBox.Show(stringBuilder.ToString(), "Northwind")
         ' Clearing the builder makes each box show only the message and source of the current
         ' error instead of the accumulated text.
         stringBuilder.Remove(0, stringBuilder.Length)
      Next err
   End Sub
   ''' <summary>
   ''' Reads column vCampo by name and returns vDefault when it is NULL; Char and String values are
   ''' right-trimmed, so a fixed-width 'AB  ' comes back as 'AB'.
   ''' </summary>
   Public Function gFunMostra(ByVal vQuery As SqlDataReader, ByVal vCampo As Object, ByVal vDefault As Object) As Object

      If vQuery.IsDBNull(vQuery.GetOrdinal(vCampo)) Then
         gFunMostra = vDefault
      Else
         If VarType(vQuery.GetValue(vQuery.GetOrdinal(vCampo))) = VariantType.Char Or _
            VarType(vQuery.GetValue(vQuery.GetOrdinal(vCampo))) = VariantType.String Then
            gFunMostra = RTrim(vQuery.GetValue(vQuery.GetOrdinal(vCampo)))
         Else
            gFunMostra = vQuery.GetValue(vQuery.GetOrdinal(vCampo))
         End If
      End If

   End Function

   ''' <summary>
   ''' Returns False if the connection cannot be opened, and in that case the registry, the ini
   ''' file, gnSeqUsu and the parameter cache are left untouched.
   ''' </summary>
   Public Function gSubAbreDatabase() As Boolean
      Dim vRet As Integer
      Dim vDir As String
      Dim vQuery As SqlDataReader
      Dim vSQL As String

      vDir = Environment.CurrentDirectory

      'Abrindo a Base de Dados SydeVik
      vQuery = Nothing
      ' A name ending in MDF (any case) is treated as a file path and attached through
      ' AttachDbFilename; any other name is used as the catalog.
      If UCase(Microsoft.VisualBasic.Right(gDatabaseName, 3)) = "MDF" Then
         gConnectSys = "Server=" & gServerName & ";" & _
                       "User ID=" & gsUserId & ";" & _
                       "Password=" & gsSenhaUsuario & ";" & _
                       "AttachDbFilename=" & gDatabaseName & ""
      Else
         gConnectSys = "server=" & gServerName & ";" & _
                       "User ID=" & gsUserId & ";" & _
                       "Password=" & gsSenhaUsuario & ";" & _
                       "database=" & gDatabaseName & ""
      End If

      gSubAbreDatabase = True
      Try
         gDbSys = New SqlConnection(gConnectSys)
         gDbSys.Open()
      Catch e As SqlException
         ShowErrors(e)
         gSubAbreDatabase = False
         Exit Function
      Catch ex As Exception
         MsgBox(ex.Message.ToString)
         gSubAbreDatabase = False
         Exit Function
      End Try

      ' The database name is stored in the registry under a key named after the current directory,
      ' so each working directory keeps its own setting.
      If gDatabaseName <> "" Then
         SaveSetting("PCPMagic", vDir, "Database", gDatabaseName)
      End If

      ' The server name is written to an ini file in the current directory, in the Database
      ' section.
      vRet = WritePrivateProfileString("Database", "Server", gServerName, vDir & "\PCPMagic.ini")

      ' SA gets sequence 0, which later grants every activity and triggers the default-data setup.
      ' If sp_helpuser finds no user, gnSeqUsu is -1, which no habilitation names.
      If Trim(UCase(gsUserId)) = "SA" Then
         gnSeqUsu = 0
      Else
         gnSeqUsu = -1
         ' Quotes in the login are doubled so the name stays a single string literal for
         ' sp_helpuser.
         vSQL = "sp_helpuser '" & Replace(gsUserId, "'", "''") & "'"
         If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
            If vQuery.Read Then
               ' Only the first row returned by sp_helpuser is used.
               gnSeqUsu = vQuery("UserID")
            End If
            vQuery.Close()
         End If
      End If

      gMachineName = System.Environment.MachineName

      ' The cache must be loaded before any gFunPegaParametro call, because that function searches
      ' gParametro first and inserts into SysParametro on a miss.
      Call gSubCargaParametro()

      'Vamos tratar a versao do banco 
      If gnSeqUsu = 0 Then
         Call gSubTrataVersao()
      End If


   End Function

   ''' <summary>
   ''' Both inserts are guarded by IF NOT EXISTS, so repeated runs add nothing once either table
   ''' already has a row.
   ''' </summary>
   Public Sub gSubTrataVersao()

      Dim vSQL As String
      Dim vCR As String = vbCrLf

      vSQL = "" : vSQL = vSQL & "IF NOT EXISTS(SELECT * FROM SysGrupoEconomico) " & vCR
      vSQL = vSQL & "   INSERT INTO SysGrupoEconomico "
      vSQL = vSQL & "      (CodGrp, NomGrp) "
      vSQL = vSQL & "   VALUES "
      vSQL = vSQL & "      ('0001', 'Grupo Economico') "
      Call gSubExecutaSQL(gDbSys, vSQL)

      vSQL = "" : vSQL = vSQL & "IF NOT EXISTS(SELECT * FROM SysEmpresa) " & vCR
      vSQL = vSQL & "   INSERT INTO SysEmpresa "
      vSQL = vSQL & "      (CodEmp, SeqGrp, NomEmp) "
      vSQL = vSQL & "   VALUES "
      ' The new company row refers to SeqGrp 1.
      vSQL = vSQL & "      ('0001', 1, 'Empresa') "
      Call gSubExecutaSQL(gDbSys, vSQL)

      Call mSubVerificaHabilitacao()

   End Sub

   ''' <summary>
   ''' Creates the Operador role when it is missing, then collects GRANT statements for tables,
   ''' views and stored procedures into vPalavra and runs them as one batch.
   ''' </summary>
   Public Sub mSubVerificaHabilitacao()

      Dim vQuery As SqlDataReader
      Dim vCR As String = vbCrLf
      Dim vSQL As String
      Dim vPalavra As String = ""

      vQuery = Nothing
      vSQL = ""
      vSQL = vSQL & "SELECT "
      vSQL = vSQL & "   * "
      vSQL = vSQL & "FROM  "
      vSQL = vSQL & "   SysUsers "
      vSQL = vSQL & "WHERE "
      vSQL = vSQL & "   issqlrole = 1 AND "
      vSQL = vSQL & "   name      = 'Operador' "
      ' The lookup only checks whether a SQL role named Operador exists in SysUsers; its columns
      ' are not read.
      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         If Not vQuery.HasRows Then
            vPalavra = "sp_addrole @rolename = 'Operador' "
         End If
      End If
      vQuery.Close()
      ' Running with vFlaErro False means a failing sp_addrole shows no message box and leaves
      ' gErroSQL empty.
      If vPalavra <> "" Then Call gSubExecutaSQL(gDbSys, vPalavra, False) : vPalavra = ""

      ' User tables (xtype U) that match the permission filter get SELECT, INSERT, UPDATE and
      ' DELETE for Operador.
      vSQL = ""
      vSQL = vSQL & "SELECT "
      vSQL = vSQL & "   SysObjects.name   "
      vSQL = vSQL & "FROM  "
      vSQL = vSQL & "   SysObjects  "
      vSQL = vSQL & "   LEFT JOIN Syspermissions  "
      vSQL = vSQL & "     ON Syspermissions.id = SysObjects.id  "
      vSQL = vSQL & "   LEFT JOIN sysusers "
      vSQL = vSQL & "     ON sysusers.uid = Syspermissions.grantee AND  "
      vSQL = vSQL & "        sysusers.name = 'Operador'  "
      vSQL = vSQL & "WHERE  "
      vSQL = vSQL & "   SysObjects.xtype = 'U' AND "
      vSQL = vSQL & "   ( "
      vSQL = vSQL & "      Syspermissions.actmod is null or  "
      vSQL = vSQL & "      Syspermissions.actmod <> 0  "
      vSQL = vSQL & "   )     "
      vSQL = vSQL & "ORDER BY "
      vSQL = vSQL & "   SysObjects.name "
      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         Do While vQuery.Read
            If gFunMostra(vQuery, "name", "") <> "" Then
               vPalavra = vPalavra + "GRANT SELECT, INSERT, UPDATE, DELETE ON " + gFunMostra(vQuery, "name", "") + " TO Operador " + vCR
            End If
         Loop
      End If
      vQuery.Close()

      ' Views (xtype V) that match the same filter get SELECT only.
      vSQL = ""
      vSQL = vSQL & "SELECT "
      vSQL = vSQL & "   SysObjects.name   "
      vSQL = vSQL & "FROM  "
      vSQL = vSQL & "   SysObjects  "
      vSQL = vSQL & "   LEFT JOIN Syspermissions  "
      vSQL = vSQL & "     ON Syspermissions.id = SysObjects.id  "
      vSQL = vSQL & "   LEFT JOIN sysusers "
      vSQL = vSQL & "     ON sysusers.uid = Syspermissions.grantee AND  "
      vSQL = vSQL & "        sysusers.name = 'Operador'  "
      vSQL = vSQL & "WHERE  "
      vSQL = vSQL & "   SysObjects.xtype = 'V' AND "
      vSQL = vSQL & "   ( "
      vSQL = vSQL & "      Syspermissions.actmod is null or  "
      vSQL = vSQL & "      Syspermissions.actmod <> 0  "
      vSQL = vSQL & "   )     "
      vSQL = vSQL & "ORDER BY "
      vSQL = vSQL & "   SysObjects.name "
      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         Do While vQuery.Read
            If gFunMostra(vQuery, "name", "") <> "" Then
               vPalavra = vPalavra + "GRANT SELECT ON " + gFunMostra(vQuery, "name", "") + " TO Operador " + vCR
            End If
         Loop
      End If
      vQuery.Close()

      ' Stored procedures (xtype P) with base_schema_ver 0 that match the same filter get EXECUTE.
      vSQL = ""
      vSQL = vSQL & "select "
      vSQL = vSQL & "   SysObjects.name    "
      vSQL = vSQL & "from  "
      vSQL = vSQL & "   SysObjects  "
      vSQL = vSQL & "   LEFT JOIN Syspermissions  "
      vSQL = vSQL & "     ON Syspermissions.id = SysObjects.id  "
      vSQL = vSQL & "   LEFT JOIN sysusers "
      vSQL = vSQL & "     ON sysusers.uid = Syspermissions.grantee AND  "
      vSQL = vSQL & "        sysusers.name = 'Operador'  "
      vSQL = vSQL & "WHERE  "
      vSQL = vSQL & "   SysObjects.xtype = 'P' AND  "
      vSQL = vSQL & "   SysObjects.base_schema_ver = 0 AND  "
      vSQL = vSQL & "   ( "
      vSQL = vSQL & "      Syspermissions.actmod is null or  "
      vSQL = vSQL & "      Syspermissions.actmod <> 0  "
      vSQL = vSQL & "   )     "
      vSQL = vSQL & "order by  "
      vSQL = vSQL & "   SysObjects.name     "
      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         Do While vQuery.Read
            If gFunMostra(vQuery, "name", "") <> "" Then
               vPalavra = vPalavra + "GRANT EXECUTE ON " + gFunMostra(vQuery, "name", "") + " TO Operador " + vCR
            End If
         Loop
      End If
      vQuery.Close()

      ' Every GRANT line ends in CRLF, so the whole set runs as a single batch, and it is skipped
      ' when no object matched.
      If Trim(vPalavra) <> "" Then
         Call gSubExecutaSQL(gDbSys, vPalavra, False)
      End If

   End Sub

   ''' <summary>
   ''' Looks vPalavra up in the sorted cache without regard to case; a name that is not found is
   ''' inserted into SysParametro with vDefault, added to the cache, and vDefault is returned.
   ''' </summary>
   Public Function gFunPegaParametro(ByVal vPalavra As String, ByVal vDefault As String) As String

      Dim i As Integer
      Dim vFlaAchei As Integer = -1
      Dim vSQL As String

      'Vou procurar nas variaveis de memoria
      For i = 0 To UBound(gParametro) - 1
         If gParametro(i).Parametro = UCase(vPalavra) Then
            vFlaAchei = i
            Exit For
         ElseIf gParametro(i).Parametro > UCase(vPalavra) Then
            vFlaAchei = -1
            Exit For
         End If
      Next

      ' After an Exit For on a match, i still points at the matching entry.
      If vFlaAchei >= 0 Then
         gFunPegaParametro = gParametro(i).Valor
      Else
         ' The third column of the new SysParametro row is stored as an empty string.
         vSQL = "INSERT INTO SysParametro VALUES ('" & _
                Replace(Trim(vPalavra), "'", "''") & "','" & _
                Replace(Trim(vDefault), "'", "''") & "','')"
         Call gSubExecutaSQL(gDbSys, vSQL)
         ' The new name takes slot i, where the search stopped, so the cache stays in order.
         ReDim Preserve gParametro(UBound(gParametro) + 1)
         ' Example: with the cache A, C, a miss on B stops at i = 1; the array grows to four
         ' slots, one element (C) moves from slot 1 to 2, and B fills slot 1.
         Array.Copy(gParametro, i, gParametro, i + 1, UBound(gParametro) - 1 - i)
         gParametro(i).Parametro = UCase(Trim(vPalavra))
         gParametro(i).Valor = Trim(vDefault)
         gFunPegaParametro = vDefault
      End If

   End Function

   ''' <summary>
   ''' Runs a statement without results and returns True on success; on failure it copies the SQL to
   ''' the clipboard and returns False.
   ''' </summary>
   Public Function gSubExecutaSQL(ByVal vDbSys As SqlConnection, ByVal vSQL As String, Optional ByVal vFlaErro As Boolean = True) As Boolean

      Dim vCommand As SqlCommand = Nothing

      gErroSQL = ""
      gSubExecutaSQL = True
      Try

         vCommand = New SqlCommand(vSQL, vDbSys)
         vCommand.ExecuteNonQuery()
         vCommand.Dispose()
         vCommand = Nothing

      Catch e As SqlException
         Clipboard.SetText(vSQL)
         ' vFlaErro only controls SqlExceptions; any other exception always sets gErroSQL and
         ' shows a message box.
         If vFlaErro Then
            gErroSQL = e.Message
            MsgBox(e.Message)
         End If
         vCommand.Dispose()
         vCommand = Nothing
         gSubExecutaSQL = False
      Catch ex As Exception
         Clipboard.SetText(vSQL)
         gErroSQL = ex.Message
         MsgBox(ex.Message)
         vCommand.Dispose()
         vCommand = Nothing
         gSubExecutaSQL = False
      End Try

   End Function

   ''' <summary>
   ''' Returns -1 (VB True) when the current user has a habilitation for activity code vAtiv and 0
   ''' otherwise; SA is always -1.
   ''' </summary>
   Public Function gFunPegaHabilitacao(ByVal vAtiv As String, Optional ByVal vEmp As Long = 0) As Integer

      Dim vQuery As SqlDataReader = Nothing
      Dim vSQL As String

      On Error Resume Next
      If gnSeqUsu = 0 Then
         gFunPegaHabilitacao = -1
         Exit Function
      End If

      ' With no company given, habilitations for every company count; with vEmp set, only rows for
      ' that company or for company 0 count.
      If vEmp = 0 Then

         vSQL = ""
         vSQL = vSQL & "SELECT Count(*) as Valor "
         vSQL = vSQL & "FROM SegAtividade "
         vSQL = vSQL & "     RIGHT JOIN SegHabilitacao"
         vSQL = vSQL & "       ON SegAtividade.SeqReg = SegHabilitacao.SeqSer AND "
         ' The user sequence is concatenated as digits, so the Trim only removes the leading space
         ' that numeric-to-string conversion adds.
         vSQL = vSQL & "          SegHabilitacao.SeqUsu = " & Trim(gnSeqUsu) & "  "
         vSQL = vSQL & "WHERE SegAtividade.CodAtv = '" & Replace(vAtiv, "'", "''") & "' "

      Else

         vSQL = ""
         vSQL = vSQL & "SELECT Count(*) as Valor "
         vSQL = vSQL & "FROM SegAtividade "
         vSQL = vSQL & "     RIGHT JOIN SegHabilitacao"
         vSQL = vSQL & "       ON SegAtividade.SeqReg = SegHabilitacao.SeqSer AND "
         vSQL = vSQL & "          SegHabilitacao.SeqUsu = " & Trim(gnSeqUsu) & " AND "
         vSQL = vSQL & "          ( SegHabilitacao.SeqEmp = " & Trim(vEmp) & " OR SegHabilitacao.SeqEmp = 0 ) "
         vSQL = vSQL & "WHERE SegAtividade.CodAtv = '" & Replace(vAtiv, "'", "''") & "' "

      End If

      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         If vQuery.Read Then
            ' Any count above zero grants access, however many habilitations match.
            If gFunMostra(vQuery, "Valor", 0) <> 0 Then
               gFunPegaHabilitacao = -1
            Else
               gFunPegaHabilitacao = 0
            End If
         Else
            gFunPegaHabilitacao = 0
         End If
         vQuery.Close()
      Else
         gFunPegaHabilitacao = 0
      End If

   End Function

   ''' <summary>
   ''' Rebuilds gParametro from SysParametro ordered by name; if the query fails, the cache is left
   ''' with only the empty slot.
   ''' </summary>
   Public Sub gSubCargaParametro()

      Dim vQuery As SqlDataReader
      Dim vSQL As String

      vQuery = Nothing

      ' Starting from a single empty slot, each row grows the array by one and fills the slot just
      ' before the new last one, so after n rows UBound is n.
      ReDim gParametro(0)

      vSQL = "SELECT * FROM Sysparametro ORDER BY Parametro"
      If gSubOpenDynaset(gDbSys, vSQL, vQuery) Then
         Do While vQuery.Read

            ReDim Preserve gParametro(UBound(gParametro) + 1)
            gParametro(UBound(gParametro) - 1).Parametro = UCase(gFunMostra(vQuery, "Parametro", ""))
            gParametro(UBound(gParametro) - 1).Valor = gFunMostra(vQuery, "Valor", "")

         Loop
         vQuery.Close()
      End If

   End Sub

   ''' <summary>
   ''' Turns 'field=value' pairs separated by ';' plus Chr(0) into SQL text; vUpdate = 0 gives '( a,
   ''' b ) VALUES ( 1, 2 ) ' and any other value gives 'a = 1 ,b = 2'.
   ''' </summary>
   Public Function gFunInsertUpdate2(ByVal vsTexto As String, ByVal vUpdate As Integer) As String

      Dim i As Integer
      Dim vCampo() As String
      Dim vValor() As String
      Dim vTexto As String
      Dim vSQL As String

      vSQL = ""
      vTexto = vsTexto
      ReDim vCampo(0)
      ReDim vValor(0)
      ' Pairs are stored from index 1 on, and slot 0 of both arrays stays unused; each pair is
      ' split at its first '=' and both halves are trimmed.
      Do While InStr(vTexto, ";" & Chr(0)) > 0
         ReDim Preserve vCampo(UBound(vCampo) + 1)
         ReDim Preserve vValor(UBound(vValor) + 1)
         Dim vPalavra As String = Mid(vTexto, 1, InStr(vTexto, ";" & Chr(0)) - 1)
         vTexto = Mid(vTexto, InStr(vTexto, ";" & Chr(0)) + 2)
         vCampo(UBound(vCampo)) = Trim(Mid(vPalavra, 1, InStr(vPalavra, "=") - 1))
         vValor(UBound(vCampo)) = Trim(Mid(vPalavra, InStr(vPalavra, "=") + 1))
      Loop
      ' A trailing pair with no separator after it is kept too, but its halves are not trimmed.
      If Trim(vTexto) <> "" Then
         ReDim Preserve vCampo(UBound(vCampo) + 1)
         ReDim Preserve vValor(UBound(vValor) + 1)
         vCampo(UBound(vCampo)) = Mid(vTexto, 1, InStr(vTexto, "=") - 1)
         vValor(UBound(vCampo)) = Mid(vTexto, InStr(vTexto, "=") + 1)
      End If

      If vUpdate = 0 Then
         vSQL = "( "
         For i = 1 To UBound(vCampo)
            vSQL = vSQL & vCampo(i) & ", "
         Next
         vSQL = Mid(vSQL, 1, Len(vSQL) - 2) & " ) VALUES ( "
         For i = 1 To UBound(vCampo)
            ' Values are copied as given, so callers must supply quotes for text values.
            vSQL = vSQL & vValor(i) & ", "
         Next
         vSQL = Mid(vSQL, 1, Len(vSQL) - 2) & " ) "
      Else
         For i = 1 To UBound(vCampo)
            vSQL = vSQL & vCampo(i) & " = " & vValor(i) & " ,"
         Next
         ' Removing the last two characters drops the trailing ' ,' that the loop leaves after the
         ' final pair.
         vSQL = Mid(vSQL, 1, Len(vSQL) - 2)
      End If

      gFunInsertUpdate2 = vSQL

   End Function
   ''' <summary>
   ''' Doubles every single quote so the text can sit inside a SQL string literal: O'Neil becomes
   ''' O''Neil.
   ''' </summary>
   Public Function gFunTrataAspa(ByVal vPalavra As String) As String

      Dim vTexto As String = ""
      Dim vPala As String = vPalavra
      Dim vPos As Long = 1

      Do While InStr(vPala, "'", CompareMethod.Text) > 0
         vPos = InStr(vPala, "'", CompareMethod.Text)
         ' The text up to and including the quote is copied with one more quote added, and the
         ' search goes on in the rest of the string.
         vTexto = vTexto & Mid(vPala, 1, vPos) & "'"
         vPala = Mid(vPala, vPos + 1)
         vPos = vPos + 2
      Loop
      vTexto = vTexto & vPala
      gFunTrataAspa = vTexto

   End Function

   ''' <summary>
   ''' Sends vLog to the web service together with the MAC address and machine name, filling either
   ''' global first if it is still empty.
   ''' </summary>
   Public Sub mSubGravaLog(ByVal vLog As String)

      Dim WsXML As New ValvoRio.br.com.sydevik.www.validaempresa

      If gMacAddress = "" Then
         gMacAddress = gFunGetMacAddress()
      End If

      If gMachineName = "" Then
         gMachineName = System.Environment.MachineName
      End If

      ' Any exception from the web service call is ignored, so logging never interrupts the
      ' caller.
      Try
         WsXML.gravalog(gMacAddress, "", vLog, "ValvoRio", gMachineName)
      Catch ex As Exception
      End Try

   End Sub

   ''' <summary>
   ''' Returns the first non-empty physical address in the order the interfaces are listed, as hex
   ''' digits without separators; if none is found it returns Nothing, which VB treats as equal to
   ''' an empty string.
   ''' </summary>
   Public Function gFunGetMacAddress() As String

      Try
         Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
         Dim nic As NetworkInterface = Nothing
         Dim vMac As String = ""

         For Each nic In nics
            vMac = nic.GetPhysicalAddress.ToString
            If vMac <> "" Then
               gFunGetMacAddress = vMac
               Exit Function
            End If
         Next
         nic = Nothing

      Catch ex As Exception
         MsgBox(ex.ToString)
      End Try

   End Function

   ''' <summary>
   ''' Reads the whole file as text and stores it in ArqNFeAut of the StMovNotaVdaNFe row for
   ''' vSeqReg, inserting the row when none exists.
   ''' </summary>
   Public Sub mSubGravaXMLAut(ByVal vSeqReg As Integer, ByVal vNomArq As String)

      Dim objReader As System.IO.StreamReader
      Dim objData As SqlCommand
      Dim vXML As String
      Dim vSQL As String

      objReader = System.IO.File.OpenText(vNomArq)
      vXML = objReader.ReadToEnd()
      objReader.Close()

      objData = New SqlCommand()

      vSQL = ""
      ' Only the numeric key is concatenated into the SQL; the XML goes through the @arqNfe
      ' parameter, so quotes in it need no escaping.
      vSQL = vSQL & "IF NOT EXISTS (SELECT * FROM StMovNotaVdaNFe WHERE SeqReg = " & Trim(vSeqReg) & ") "
      vSQL = vSQL & "   INSERT INTO StMovNotaVdaNFe (SeqReg, ArqNFeAut) VALUES (" & Trim(vSeqReg) & ", @arqNfe) "
      vSQL = vSQL & "ELSE "
      vSQL = vSQL & "   UPDATE StMovNotaVdaNFe SET ArqNFeAut = @arqNfe "
      vSQL = vSQL & "   WHERE SeqReg = " & Trim(vSeqReg) & " "

      objData.CommandText = vSQL
      ' The parameter is declared as Text so XML of any length fits.
      objData.Parameters.Add("@arqNfe", SqlDbType.Text)
      objData.Parameters("@arqNfe").Value = vXML
      objData.Connection = gDbSys

      objData.ExecuteNonQuery()
      objData = Nothing

      vXML = Nothing
      objReader = Nothing

   End Sub
   ''' <summary>
   ''' Same upsert as mSubGravaXMLAut, but the file is stored in ArqNFeCan.
   ''' </summary>
   Public Sub mSubGravaXMLCan(ByVal vSeqReg As Integer, ByVal vNomArq As String)

      Dim objReader As System.IO.StreamReader
      Dim objData As SqlCommand
      Dim vXML As String
      Dim vSQL As String

      objReader = System.IO.File.OpenText(vNomArq)
      vXML = objReader.ReadToEnd()
      objReader.Close()

      objData = New SqlCommand()

      vSQL = ""
      vSQL = vSQL & "IF NOT EXISTS (SELECT * FROM StMovNotaVdaNFe WHERE SeqReg = " & Trim(vSeqReg) & ") "
      vSQL = vSQL & "   INSERT INTO StMovNotaVdaNFe (SeqReg, ArqNFeCan) VALUES (" & Trim(vSeqReg) & ", @arqNfe) "
      vSQL = vSQL & "ELSE "
      vSQL = vSQL & "   UPDATE StMovNotaVdaNFe SET ArqNFeCan = @arqNfe "
      vSQL = vSQL & "   WHERE SeqReg = " & Trim(vSeqReg) & " "

      objData.CommandText = vSQL
      objData.Parameters.Add("@arqNfe", SqlDbType.Text)
      objData.Parameters("@arqNfe").Value = vXML
      objData.Connection = gDbSys

      objData.ExecuteNonQuery()
      objData = Nothing

      vXML = Nothing
      objReader = Nothing

   End Sub

   ''' <summary>
   ''' Writes ArqNFeAut for vSeqReg to vNomArq, but only when that file does not exist yet; an
   ''' existing file is never overwritten.
   ''' </summary>
   Public Sub mSubCriaXMLAut(ByVal vSeqReg As Integer, ByVal vNomArq As String)

      Dim objWriter As System.IO.StreamWriter
      Dim objData As SqlCommand
      Dim vXML As String
      Dim vSQL As String

      If Dir(vNomArq) = "" Then

         objData = New SqlCommand()

         vSQL = "SELECT ArqNFeAut FROM StMovNotaVdaNFe  "
         vSQL = vSQL & " WHERE SeqReg = " & Trim(vSeqReg) & " "

         objData.CommandText = vSQL
         objData.Connection = gDbSys

         Dim vRet As Object
         vRet = objData.ExecuteScalar()

         ' ExecuteScalar gives Nothing when no row matches and DBNull when the column is NULL;
         ' TryCast turns both into Nothing, so no file is created in either case.
         vXML = TryCast(vRet, String)
         If Not vXML Is Nothing Then
            objWriter = System.IO.File.CreateText(vNomArq)
            objWriter.Write(vXML)
            objWriter.Close()
         End If

         objData = Nothing
         vXML = Nothing

      End If

   End Sub

End Module
