''' <summary>
''' Scans a chosen folder for NFe XML files, sorts them into importable and rejected lists, and
''' writes the checked ones into the customer, sales note, billing, product and fiscal-class tables.
''' cmdImporta_Click sets mnPath and calls mSubImportaXML, which makes two passes over the folder:
''' the first handles files with an infNFe element and the second handles files with an infCanc
''' element. Each pass validates a file with mFunValidaXML against an XSD under the application's
''' schemas folder. Every importable row carries its file name in Tag, an action code in column 8
''' and a SeqReg in column 9, and cmdImpArq_Click reads these back to choose between full insertion,
''' attaching the authorized file, or marking a cancellation. mFunValidaXML and
''' ValidationEventHandler share mbErrCen and msErroStrCen, and both list-building and import open
''' gDbSys at their start and close it at their end.
''' </summary>
Public Class frmImportaXML
    ''' <summary>
    ''' Validation failure flag: ValidationEventHandler sets it to True on any error or warning
    ''' event, and mFunValidaXML clears it before each Validate call and reads it afterwards.
    ''' </summary>
    Dim mbErrCen As Boolean
    ''' <summary>
    ''' Text of the last validation event or exception. Each event overwrites it, so only the most
    ''' recent message survives; mSubImportaXML reads it to label a file that failed its schema.
    ''' </summary>
    Dim msErroStrCen As String
    ''' <summary>
    ''' Folder being scanned and imported. Files are always opened as mnPath &amp; "\" &amp; name,
    ''' and an empty value makes cmdImpArq_Click refuse to run.
    ''' </summary>
    Public mnPath As String = ""


    ''' <summary>
    ''' Rebuilds lstArquivos with importable files and lstArquivosInv with rejected files plus a
    ''' reason text. mnPath must be set before the call. gDbSys is opened here and closed at the
    ''' end, and the buttons, list and check-all box stay disabled while the folder is scanned.
    ''' </summary>
    Public Sub mSubImportaXML()
        Dim vPath As String
        Dim vCNPJEmiXML As String
        Dim vTipoAmb As Integer, vTipoAmbXML As Integer
        Dim vVlrProd As Single, vVlrTot As Single
        Dim vSerie As String
        Dim vNumNota As String
        Dim vDataEmi As String
        Dim vNomCliXML As String
        Dim vXmlDoc As Xml.XmlDocument
        Dim vNode As Xml.XmlNode
        Dim vNodeTmp As Xml.XmlNode
        Dim vSeqReg As Integer = 0
        Dim vSQL As String
        Dim vDbRs As SqlClient.SqlDataReader = Nothing
        Dim vResp As Integer
        Dim vChaAce As String
        Dim vVerXML As String
        Dim vArquivo As String = ""

        'inicialização de variaveis
        vSQL = ""
        vSeqReg = 0

        ' Both lists are cleared first, so a rescan replaces earlier results instead of appending
        ' to them.
        Me.lstArquivosInv.Items.Clear()
        Me.lstArquivos.Items.Clear()

        ' Application folder; the relative XSD paths chosen below are joined to it, so the schemas
        ' folder must sit next to the executable.
        vPath = My.Application.Info.DirectoryPath
        vResp = 0
        vChaAce = ""
        gSubAbreDatabase()

        ' Reads the company CNPJ from SysEmpresa. Only the first row is read, and that value is
        ' what every file's emitter CNPJ must equal before the file can be imported.
        vSQL = ""
        vSQL &= "SELECT "
        vSQL &= "   SysEmpresa.DocCGC "
        vSQL &= "FROM "
        vSQL &= "   SysEmpresa "
        vSQL &= "   LEFT JOIN SysEstado  "
        vSQL &= "      ON SysEstado.UF = SysEmpresa.EndUFE "

        If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
            If vDbRs.Read Then
                vCNPJEmiXML = gFunMostra(vDbRs, "DocCGC", "")
            End If
            vDbRs.Close()
        End If

        ' Dir with a pattern starts an enumeration of matching names, and each later Dir() without
        ' arguments returns the next name, with "" at the end. An empty folder gets a message and
        ' returns before any control is disabled.
        vArquivo = Dir(Me.mnPath & "\*.xml")
        If vArquivo = "" Then
            MsgBox("Não foi encontrado arquivo NFe")
            Exit Sub
        End If
        ' Controls are disabled during the scan so no import can start while the lists are being
        ' rebuilt; they are re-enabled after the second pass.
        cmdImpArq.Enabled = False
        Me.cmdImporta.Enabled = False
        Me.lstArquivos.Enabled = False
        Me.chkCheckAll.Enabled = False

        While vArquivo <> ""
            vXmlDoc = New Xml.XmlDocument
            ' With no resolver, loading the file does not fetch external DTDs or entities
            ' referenced by it.
            vXmlDoc.XmlResolver = Nothing
            Dim vArqXSD As String

            ' Per-file values are reset at the top of each iteration so a file lacking an element
            ' never shows the previous file's data in its row.
            vVlrProd = 0
            vSerie = ""
            vNumNota = ""
            vDataEmi = ""
            vNomCliXML = ""

            vChaAce = ""
            vVlrTot = 0
            vTipoAmb = 0
            vVerXML = ""
            vResp = 0


            ' From this point on, a runtime error in this procedure, including one raised inside a
            ' called function that has no handler of its own, skips to the next statement;
            ' Err.Number right after Load tells whether the file parsed.
            On Error Resume Next

            vXmlDoc.Load(Me.mnPath & "\" & vArquivo)

            ' A file that cannot be parsed goes to the rejected list with the parser's message as
            ' its reason.
            If Err.Number <> 0 Then
                Dim vLstItem As New ListViewItem
                Dim vLstItemSub As ListViewItem.ListViewSubItem

                vLstItem.Text = vArquivo

                vLstItemSub = New ListViewItem.ListViewSubItem
                vLstItemSub.Text = Err.Description
                vLstItem.SubItems.Add(vLstItemSub)

                Me.lstArquivosInv.Items.Add(vLstItem)
            Else
                ' When the file has no infNFe element the lookup yields Nothing and the attribute
                ' read raises an error that the active Resume Next skips, so vChaAce keeps its
                ' empty value and the file ends up as "Não é uma NFe".
                vNode = vXmlDoc.GetElementsByTagName("infNFe").Item(0)

                ' The Id attribute carries the access key with a three-character prefix that is
                ' removed further down; versao chooses which schema set validates the file.
                vChaAce = mFunRetAtribute(vNode, "Id")
                vVerXML = mFunRetAtribute(vNode, "versao")

                If vChaAce <> "" Then
                    ' Only the exact text "2.00" selects the v2.00 schemas folder; any other
                    ' value, including an empty one, falls back to the older schema file.
                    If vVerXML = "2.00" Then
                        vArqXSD = "schemas\v2.00\procNFe_v2.00.xsd"
                    Else
                        vArqXSD = "schemas\procNFe_v1.10.xsd"
                    End If

                    ' The file must validate against the processed-note schema (note plus
                    ' protocol). Passing sets vResp to 2 only as a "passed" marker; the database
                    ' checks below replace it with the real action code.
                    If mFunValidaXML(Me.mnPath & "\" & vArquivo, vPath & "\" & vArqXSD) Then
                        vResp = 2
                    End If
                    ' A failed file is rejected with the captured schema message when there is
                    ' one, and with a generic "not an authorized NFe" text otherwise.
                    If vResp = 0 Then
                        Dim vLstItem As New ListViewItem
                        Dim vLstItemSub As ListViewItem.ListViewSubItem

                        vLstItem.Text = vArquivo

                        vLstItemSub = New ListViewItem.ListViewSubItem
                        If msErroStrCen <> "" Then
                            vLstItemSub.Text = "Erro Schema: " & msErroStrCen
                        Else
                            vLstItemSub.Text = "Não é NFe com autorização"
                        End If

                        vLstItem.SubItems.Add(vLstItemSub)
                        Me.lstArquivosInv.Items.Add(vLstItem)

                    End If
                    If vResp <> 0 Then
                        ' Mid from position 4 keeps everything after the first three characters,
                        ' so an Id of length n becomes a key of length n minus 3, which is the
                        ' form stored in ChaveAcesso.
                        vChaAce = Mid(vChaAce, 4)
                        vNode = vXmlDoc.GetElementsByTagName("emit").Item(0)
                        ' The emitter's CNPJ text must equal the company CNPJ exactly, character
                        ' for character, so any difference in formatting sends the file to the
                        ' rejected list as a divergent CNPJ.
                        If vCNPJEmiXML = gFunRetText(vNode, "CNPJ") Then
                            vSQL = ""
                            vSQL &= "SELECT "
                            vSQL &= "   SeqReg "
                            vSQL &= "FROM "
                            vSQL &= "   StMovNotaVda "
                            vSQL &= "WHERE  "
                            vSQL &= "   ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' "

                            ' First lookup by access key. An unknown key becomes action 1 (new
                            ' note); a stored key keeps its SeqReg and action 0 so its stored
                            ' files can be checked next. A failed query also leaves action 0.
                            If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                                If vDbRs.Read Then
                                    vSeqReg = gFunMostra(vDbRs, "SeqReg", 0)
                                    vResp = 0
                                Else
                                    vResp = 1
                                    ' For action 1 the value placed in column 9 is not used later:
                                    ' cmdImpArq_Click looks SeqReg up again by access key after
                                    ' inserting the note.
                                    vSeqReg = 9
                                End If
                                vDbRs.Close()
                            Else
                                vResp = 0
                            End If

                            ' Second lookup for notes already stored. The query joins the note to
                            ' its StMovNotaVdaNFe row and asks whether the authorized-file column
                            ' is filled for this key.
                            If vResp = 0 Then
                                vSQL = ""
                                vSQL &= "SELECT "
                                vSQL &= "   StMovNotaVdaNFe.SeqReg "
                                vSQL &= "FROM "
                                vSQL &= "   StMovNotaVda "
                                vSQL &= "   LEFT JOIN StMovNotaVdaNFe "
                                vSQL &= "      ON StMovNotaVdaNFe.SeqReg = StMovNotaVda.SeqReg "
                                vSQL &= "WHERE  "
                                vSQL &= "   StMovNotaVda.ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' AND "
                                If vResp = 1 Then
                                    vSQL &= "   StMovNotaVdaNFe.ArqNFeGer IS NOT NULL "
                                Else
                                    vSQL &= "   StMovNotaVdaNFe.ArqNFeAut IS NOT NULL "
                                End If

                                ' No matching row means the stored note has no authorized file
                                ' yet, and the action becomes 3 (attach the file). A row found
                                ' leaves 0, meaning there is nothing left to import.
                                If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                                    If Not vDbRs.Read Then
                                        If vResp = 1 Then
                                            vResp = 2
                                        Else
                                            vResp = 3
                                        End If
                                    End If
                                    vDbRs.Close()
                                End If
                            End If
                            ' tpAmb is read before the branch because both outcomes use it: it
                            ' picks the label and default check state for listed rows, and the
                            ' rejection reason for rows with nothing to do.
                            vNode = vXmlDoc.GetElementsByTagName("ide").Item(0)
                            vTipoAmb = Val(gFunRetText(vNode, "tpAmb"))
                            ' A non-zero action puts the file in the importable list with series,
                            ' number, date, customer name and the two totals shown as columns 2 to
                            ' 7.
                            If vResp <> 0 Then
                                vSerie = gFunRetText(vNode, "serie")
                                vNumNota = gFunRetText(vNode, "nNF")
                                vDataEmi = gFunRetText(vNode, "dEmi")

                                vNode = vXmlDoc.GetElementsByTagName("dest").Item(0)

                                vNomCliXML = gFunRetText(vNode, "xNome")
                                vNode = vXmlDoc.GetElementsByTagName("total").Item(0)
                                ' The totals come from total/ICMSTot; Val reads only a period as
                                ' the decimal separator, so "1234.50" yields 1234.5 whatever the
                                ' machine's culture.
                                vNode = gFunRetXML(vNode, "ICMSTot")
                                vVlrProd = Val(gFunRetText(vNode, "vProd"))
                                vVlrTot = Val(gFunRetText(vNode, "vNF"))

                                vNode = vXmlDoc.GetElementsByTagName("total").Item(0)


                                Dim vLstItem As New ListViewItem
                                Dim vLstItemSub As ListViewItem.ListViewSubItem

                                vLstItem.Text = vArquivo
                                ' Tag keeps the file name for cmdImpArq_Click; rows in
                                ' lstArquivosInv never get a Tag because they cannot be imported.
                                vLstItem.Tag = vArquivo

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                ' Action 1 reads "Inclusão", or "Inclusão (amb.teste)" when tpAmb
                                ' is not 1; action 2 reads "Grava Arq NFe"; action 3 reads "Grava
                                ' Arq Prot".
                                If vResp = 1 Then
                                    If vTipoAmb = 1 Then
                                        vLstItemSub.Text = "Inclusão"
                                    Else
                                        vLstItemSub.Text = "Inclusão (amb.teste)"
                                    End If
                                ElseIf vResp = 2 Then
                                    vLstItemSub.Text = "Grava Arq NFe"
                                ElseIf vResp = 3 Then
                                    vLstItemSub.Text = "Grava Arq Prot"
                                End If
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vSerie
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vNumNota
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vDataEmi
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vNomCliXML
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                ' Format uses the current culture's separators, so 1234.5 appears
                                ' as "1,234.50" under an English culture and "1.234,50" under a
                                ' Portuguese one.
                                vLstItemSub.Text = Format(vVlrProd, "#,##0.00")
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = Format(vVlrTot, "#,##0.00")
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                ' Column 8 holds the action code as text; cmdImpArq_Click turns it
                                ' back into a number with Val. The column order here must match
                                ' the indexes read there.
                                vLstItemSub.Text = vResp
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                ' Column 9 holds the SeqReg found by the first lookup, read back
                                ' by cmdImpArq_Click for action 3.
                                vLstItemSub.Text = vSeqReg
                                vLstItem.SubItems.Add(vLstItemSub)

                                ' Only rows with tpAmb 1 are pre-checked; other rows are listed
                                ' but stay unchecked unless the user ticks them or uses the
                                ' check-all box.
                                If vTipoAmb = 1 Then
                                    vLstItem.Checked = True
                                End If

                                Me.lstArquivos.Items.Add(vLstItem)

                            Else
                                ' Action 0 means nothing to import. The reason depends on tpAmb: a
                                ' value other than 1 reports the note as not issued in production,
                                ' and 1 reports it as already in the database.
                                If vTipoAmb <> 1 Then

                                    Dim vLstItem As New ListViewItem
                                    Dim vLstItemSub As ListViewItem.ListViewSubItem

                                    vLstItem.Text = vArquivo

                                    vLstItemSub = New ListViewItem.ListViewSubItem
                                    vLstItemSub.Text = "NFe não foi emitido em produção"

                                    vLstItem.SubItems.Add(vLstItemSub)
                                    Me.lstArquivosInv.Items.Add(vLstItem)

                                Else

                                    Dim vLstItem As New ListViewItem
                                    Dim vLstItemSub As ListViewItem.ListViewSubItem

                                    vLstItem.Text = vArquivo

                                    vLstItemSub = New ListViewItem.ListViewSubItem
                                    vLstItemSub.Text = "Ja existe na Base de dados"

                                    vLstItem.SubItems.Add(vLstItemSub)
                                    Me.lstArquivosInv.Items.Add(vLstItem)

                                End If

                            End If

                        Else
                            ' Emitter CNPJ differs from the company CNPJ, so the file is rejected
                            ' without any database lookup.
                            Dim vLstItem As New ListViewItem
                            Dim vLstItemSub As ListViewItem.ListViewSubItem

                            vLstItem.Text = vArquivo

                            vLstItemSub = New ListViewItem.ListViewSubItem
                            vLstItemSub.Text = "CNPJ Divergente do CNPJ do Emissor"

                            vLstItem.SubItems.Add(vLstItemSub)

                            Me.lstArquivosInv.Items.Add(vLstItem)
                        End If
                    End If

                Else
                    ' Reached when the infNFe Id attribute is missing or empty.
                    Dim vLstItem As New ListViewItem
                    Dim vLstItemSub As ListViewItem.ListViewSubItem

                    vLstItem.Text = vArquivo

                    vLstItemSub = New ListViewItem.ListViewSubItem
                    vLstItemSub.Text = "Não é uma NFe"

                    vLstItem.SubItems.Add(vLstItemSub)
                    Me.lstArquivosInv.Items.Add(vLstItem)

                End If

            End If
            ' The document is released and DoEvents lets the form repaint and show each row as it
            ' is added during a long scan.
            vXmlDoc = Nothing
            System.Windows.Forms.Application.DoEvents()

            vArquivo = Dir()
        End While

        ' Second pass over the same folder for cancellation files, restarting the Dir enumeration.
        ' Files without an infCanc element keep an empty key and are not listed again, because the
        ' first pass already placed them.
        vArquivo = Dir(Me.mnPath & "\*.xml")
        While vArquivo <> ""
            Dim vArqXSD As String

            vXmlDoc = New Xml.XmlDocument
            vXmlDoc.XmlResolver = Nothing
            vChaAce = ""
            vVerXML = ""
            vResp = 0
            vTipoAmbXML = 0

            On Error Resume Next
            vXmlDoc.Load(Me.mnPath & "\" & vArquivo)

            If Err.Number = 0 Then
                ' The cancellation key comes from the infCanc Id attribute and the schema version
                ' from the cancNFe versao attribute; a missing element leaves the value empty
                ' through the active Resume Next.
                vNodeTmp = vXmlDoc.GetElementsByTagName("infCanc").Item(0)
                vChaAce = mFunRetAtribute(vNodeTmp, "Id")

                vNodeTmp = vXmlDoc.GetElementsByTagName("cancNFe").Item(0)
                vVerXML = mFunRetAtribute(vNodeTmp, "versao")
                vResp = 0

                If vChaAce <> "" Then
                    If vVerXML = "2.00" Then
                        vArqXSD = "schemas\v2.00\procCancNFe_v2.00.xsd"
                    Else
                        vArqXSD = "schemas\procCancNFe_v1.07.xsd"
                    End If
                    ' The processed-cancellation schema is tried first and gives 2; failing that,
                    ' the bare cancellation-request schema gives 1. Either non-zero result accepts
                    ' the file, and the database check below then replaces the value.
                    If mFunValidaXML(Me.mnPath & "\" & vArquivo, vPath & "\" & vArqXSD) Then
                        vResp = 2
                    End If

                    If vResp = 0 Then
                        If vVerXML = "2.00" Then
                            vArqXSD = "schemas\v2.00\cancNFe_v2.00.xsd"
                        Else
                            vArqXSD = "schemas\cancNFe_v1.07.xsd"
                        End If
                        vResp = 0
                        If mFunValidaXML(Me.mnPath & "\" & vArquivo, vPath & "\" & vArqXSD) Then
                            vResp = 1
                        End If
                    End If

                    If vResp <> 0 Then
                        ' Mid from position 3 drops the first two characters of the cancellation
                        ' Id, leaving the key in the same form as ChaveAcesso.
                        vChaAce = Mid(vChaAce, 3)
                        vNodeTmp = vXmlDoc.GetElementsByTagName("emit").Item(0)
                        ' Here the emitter CNPJ is taken from the key itself: Mid(vChaAce, 7, 14)
                        ' returns the 14 characters starting at position 7, and that text must
                        ' equal the company CNPJ.
                        If vCNPJEmiXML = Mid(vChaAce, 7, 14) Then

                            vSQL = ""
                            vSQL &= "SELECT "
                            vSQL &= "   SeqReg "
                            vSQL &= "FROM "
                            vSQL &= "   StMovNotaVda "
                            vSQL &= "WHERE  "
                            vSQL &= "   ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' AND "
                            vSQL &= "   FlaCanc = 1 "

                            ' A stored note already flagged FlaCanc = 1 gives 0 (nothing to do).
                            ' Otherwise the action is 9, even when the key is not stored at all or
                            ' the query fails.
                            If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                                If vDbRs.Read Then
                                    vResp = 0
                                Else
                                    vResp = 9
                                End If
                                vDbRs.Close()
                            Else
                                vResp = 9
                            End If

                            vNodeTmp = vXmlDoc.GetElementsByTagName("infCanc").Item(0)
                            ' tpAmb here comes from infCanc and only decides whether the listed
                            ' row starts checked.
                            vTipoAmbXML = Val(gFunRetText(vNodeTmp, "tpAmb"))

                            If vResp = 9 Then

                                ' The row uses the same column layout as the first pass so that
                                ' columns 8 and 9 line up: the key sits in column 5, the action in
                                ' 8, and column 9 stays empty, which Val reads as 0.
                                Dim vLstItem As New ListViewItem
                                Dim vLstItemSub As ListViewItem.ListViewSubItem

                                vLstItem.Text = vArquivo
                                vLstItem.Tag = vArquivo


                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = "Cancelamento"
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vChaAce
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = vResp
                                vLstItem.SubItems.Add(vLstItemSub)


                                vLstItemSub = New ListViewItem.ListViewSubItem
                                vLstItemSub.Text = ""
                                vLstItem.SubItems.Add(vLstItemSub)

                                If vTipoAmbXML = 1 Then
                                    vLstItem.Checked = True
                                End If

                                Me.lstArquivos.Items.Add(vLstItem)

                            Else
                                ' Only action 0 reaches this branch: the cancellation is already
                                ' recorded.
                                If vResp = 0 Then

                                    Dim vLstItem As New ListViewItem
                                    Dim vLstItemSub As ListViewItem.ListViewSubItem

                                    vLstItem.Text = vArquivo

                                    vLstItemSub = New ListViewItem.ListViewSubItem
                                    vLstItemSub.Text = "Ja existe na Base de dados"

                                    vLstItem.SubItems.Add(vLstItemSub)
                                    Me.lstArquivosInv.Items.Add(vLstItem)
                                End If
                            End If
                        Else
                            Dim vLstItem As New ListViewItem
                            Dim vLstItemSub As ListViewItem.ListViewSubItem

                            vLstItem.Text = vArquivo

                            vLstItemSub = New ListViewItem.ListViewSubItem
                            vLstItemSub.Text = "CNPJ Divergente do CNPJ do Emissor"

                            vLstItem.SubItems.Add(vLstItemSub)

                            Me.lstArquivosInv.Items.Add(vLstItem)
                        End If
                    End If
                End If

            End If
            System.Windows.Forms.Application.DoEvents()
            vArquivo = Dir()
        End While

        'Botoes
        cmdImpArq.Enabled = True
        ' The controls disabled before the first pass are re-enabled here, and the connection
        ' opened at the start is closed.
        Me.cmdImporta.Enabled = True
        Me.lstArquivos.Enabled = True
        Me.chkCheckAll.Enabled = True

        gDbSys.Close()

    End Sub
    ''' <summary>
    ''' Lets the user pick any XML file and uses its folder as mnPath, then rescans. Cancelling
    ''' shows a message and leaves mnPath and both lists as they were.
    ''' </summary>
    Private Sub cmdImporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImporta.Click

        OpenFileDialog1.Title = "Selecione o diretório onde se encontra a NFe"
        OpenFileDialog1.Filter = "Arquivo NFe|*.xml"
        ' The pattern in FileName fills the name box, so the user can confirm a folder without
        ' choosing a specific file.
        OpenFileDialog1.FileName = "*.xml"


        ' A fixed default folder is offered only when it exists on this machine; otherwise the
        ' dialog opens at its usual location.
        If System.IO.Directory.Exists("C:\DPEC\Autorizados") = True Then
            OpenFileDialog1.InitialDirectory = "C:\DPEC\Autorizados"
        End If


        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' mnPath comes from gFunGetPathName applied to the chosen file name, and
            ' mSubImportaXML then scans that folder.
            Me.mnPath = gFunGetPathName(OpenFileDialog1.FileName)
        Else
            MsgBox("Operação cancelada")
            Exit Sub
        End If

        mSubImportaXML()
    End Sub
    ''' <summary>
    ''' Scans the node's attribute collection in order, comparing Name exactly (case-sensitive and
    ''' including any prefix), and returns the first match's value, or "" when none matches. A
    ''' Nothing node raises an error when Attributes is read.
    ''' </summary>
    Public Function mFunRetAtribute(ByVal vIde As Xml.XmlNode, ByVal vNome As String) As String
        Dim n As Integer
        For n = 0 To vIde.Attributes.Count - 1
            If vIde.Attributes(n).Name = vNome Then
                mFunRetAtribute = vIde.Attributes(n).Value
                Exit Function
            End If
        Next
        mFunRetAtribute = ""
    End Function

    ''' <summary>
    ''' Requires exactly one element named Signature anywhere in Doc; none or more than one throws
    ''' CryptographicException. Otherwise it binds SignedXml to Doc, loads that element and returns
    ''' the result of CheckSignature with the given RSA key. Null arguments throw ArgumentException.
    ''' </summary>
    Public Function VerifyXml(ByVal Doc As System.Xml.XmlDocument, ByVal Key As System.Security.Cryptography.RSA) As Boolean
        ' Check arguments.
        If (Doc Is Nothing) Then
            Throw New ArgumentException("Doc")
        End If
        If (Key Is Nothing) Then
            Throw New ArgumentException("Key")
        End If
        ' Create a new SignedXml object and pass it
        ' the XML document class.
        Dim signedDoc As New System.Security.Cryptography.Xml.SignedXml(Doc)
        ' Find the "Signature" node and create a new
        ' XmlNodeList object.
        Dim nodeList As System.Xml.XmlNodeList = Doc.GetElementsByTagName("Signature")
        ' Throw an exception if no signature was found.
        If nodeList.Count <= 0 Then
            ' GetElementsByTagName matches by qualified name across the whole document, so a
            ' Signature element nested anywhere in the tree counts toward the total.
            Throw New System.Security.Cryptography.CryptographicException("Verification failed: No Signature was found in the document.")
        End If
        ' Only one signature is supported for the
        ' entire XML document.  Throw an exception 
        ' if more than one signature was found.
        If nodeList.Count >= 2 Then
            Throw New System.Security.Cryptography.CryptographicException("Verification failed: More that one signature was found for the document.")
        End If
        ' Load the first <signature> node.  
        signedDoc.LoadXml(CType(nodeList(0), System.Xml.XmlElement))
        ' Check the signature and return the result.
        Return signedDoc.CheckSignature(Key)
    End Function
    ''' <summary>
    ''' Searches the current user's personal ("My") store and returns the first certificate whose
    ''' Subject equals the argument. An unmatched subject throws CryptographicException after the
    ''' store is closed.
    ''' </summary>
    Public Function GetCertificateBySubject(ByVal CertificateSubject As String) As System.Security.Cryptography.X509Certificates.X509Certificate2
        ' Check the args.
        If Nothing = CertificateSubject Then
            ' In Visual Basic a string compared with Nothing is equal to "", so an empty subject
            ' also throws here.
            Throw New System.ArgumentNullException("CertificateSubject")
        End If
        ' Load the certificate from the certificate store.
        Dim cert As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing
        ' OpenExistingOnly makes Open fail when the store does not exist instead of creating it.
        Dim store As New System.Security.Cryptography.X509Certificates.X509Store("My", System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        Try
            ' Open the store.
            store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.OpenExistingOnly)

            ' Get the certs from the store.
            Dim CertCol As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = store.Certificates
            Dim hCert As System.Security.Cryptography.X509Certificates.X509Certificate2
            ' Find the certificate we are looking for.
            Dim CertEnum As System.Security.Cryptography.X509Certificates.X509Certificate2Enumerator = CertCol.GetEnumerator()
            While CertEnum.MoveNext()
                hCert = CertEnum.Current

                ' Plain string equality against the full distinguished name, such as "CN=Name,
                ' O=Org", so the text must match exactly, including order, spacing and case; the
                ' first match ends the search.
                If hCert.Subject = CertificateSubject Then
                    ' We found it.
                    cert = hCert

                    Exit While
                End If
            End While

            ' Check to see if we found the cert we were looking for.
            If cert Is Nothing Then
                ' We didn't find the cert.
                Throw New System.Security.Cryptography.CryptographicException("The certificate could not be found.")
            End If
        Finally
            ' Close the store.
            store.Close()
        End Try

        ' The certificate found is returned after the Finally block closes the store.
        Return cert
    End Function
    ''' <summary>
    ''' Loads the file into a fresh document, attaches the XSD under the NFe namespace and validates
    ''' it. Returns True only when Validate raised no exception and no error or warning event
    ''' arrived. The shared fields it resets are what the caller reads to label a rejected file.
    ''' </summary>
    Public Function mFunValidaXML(ByVal vNomArqXML As String, ByVal vNomArqXSD As String) As Boolean
        Dim vDocument As New Xml.XmlDocument
        Dim vHandler As Xml.Schema.ValidationEventHandler
        ' With no resolver, loading the file does not fetch external DTDs or entities.
        vDocument.XmlResolver = Nothing
        vDocument.Load(vNomArqXML)
        ' The first argument must equal the schema's target namespace; otherwise the elements are
        ' not matched to this schema.
        vDocument.Schemas.Add("http://www.portalfiscal.inf.br/nfe", vNomArqXSD)
        ' Validation events go to ValidationEventHandler, which records them in the shared fields
        ' instead of letting Validate throw for each problem.
        vHandler = New Xml.Schema.ValidationEventHandler(AddressOf ValidationEventHandler)

        ' Both shared fields are cleared before Validate so a previous file's outcome cannot carry
        ' over to this one.
        mbErrCen = False
        msErroStrCen = ""
        ' Load and Schemas.Add above run before this handler is in place, so their errors reach
        ' the caller; from here on, an exception from Validate is captured and reported as a
        ' failure.
        On Error Resume Next
        vDocument.Validate(vHandler)
        If Err.Number <> 0 Then
            ' Err.Description becomes the failure text shown by the caller.
            msErroStrCen = Err.Description
            Return False
        End If

        If mbErrCen Then
            ' When the message contains the NFe namespace followed by a colon, everything before
            ' that colon is dropped. With the 35-character prefix found at position 20, Mid starts
            ' at 20 + 35 - 1 = 54, which is the colon itself, so the text kept starts with ":".
            If InStr(msErroStrCen, "http://www.portalfiscal.inf.br/nfe:") > 0 Then
                msErroStrCen = Mid(msErroStrCen, InStr(msErroStrCen, "http://www.portalfiscal.inf.br/nfe:") + Len("http://www.portalfiscal.inf.br/nfe:") - 1)
            End If
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Errors and warnings are treated alike: both set the failure flag and replace the stored
    ''' message, prefixed with "Error: " or "Warning: ".
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case Xml.Schema.XmlSeverityType.Error
                mbErrCen = True
                msErroStrCen = "Error: " & e.Message
            Case Xml.Schema.XmlSeverityType.Warning
                mbErrCen = True
                msErroStrCen = "Warning: " & e.Message
        End Select
    End Sub

    ''' <summary>
    ''' Sets every item's Checked to the box's state, including rows that were left unchecked as
    ''' test-environment notes and rows already imported.
    ''' </summary>
    Private Sub chkCheckAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCheckAll.CheckedChanged
        Dim vContLista As Integer
        If Me.chkCheckAll.Checked Then
            For vContLista = 0 To (Me.lstArquivos.Items.Count - 1)
                lstArquivos.Items(vContLista).Checked = True
            Next vContLista
        Else
            For vContLista = 0 To (Me.lstArquivos.Items.Count - 1)
                lstArquivos.Items(vContLista).Checked = False
            Next vContLista
        End If
    End Sub

    ''' <summary>
    ''' Imports every checked row in lstArquivos, choosing the work by the action code in column 8:
    ''' 1 inserts the customer, note, billing, fiscal class, product and item rows; 3 attaches the
    ''' authorized file to an existing note; 9 marks a note cancelled. mSubImportaXML must have
    ''' filled the list, and mnPath must still point at the same folder.
    ''' </summary>
    Private Sub cmdImpArq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImpArq.Click
        Dim vContImp As Integer, vCont As Integer, vContTot As Integer

        ' Refuses to run with an empty list or no folder; nothing is opened in either case.
        If Me.lstArquivos.Items.Count = 0 Then
            MsgBox("Não foi carregado os itens")
            Exit Sub
        End If
        If Me.mnPath = "" Then
            MsgBox("Não foi selecionado o diretorio de importação")
            Exit Sub
        End If

        gSubAbreDatabase()

        Dim vDbRs As SqlClient.SqlDataReader = Nothing
        Dim vXMLDoc As New Xml.XmlDocument
        Dim vAcao As Integer, vCNPJCPFCliXML As String, vNomCliXML As String, vVerXML As String
        Dim vTipCliXML As Integer
        Dim vCodMov As Integer, vSeqReg As Integer
        Dim vChaAce As String
        Dim vArquivo As String
        Dim vSQL As String
        Dim vSQLCampos As String
        Dim vCodCFOP As String
        Dim vDataEmi As String
        Dim vEndUF As String
        Dim vPerMVA As Single

        Dim vNode As Xml.XmlNode
        Dim vNodeCobr As Xml.XmlNode
        Dim vNodeTot As Xml.XmlNode
        Dim vNodeIPI As Xml.XmlNode
        Dim vNodeImposto As Xml.XmlNode
        Dim vNodeAdi As Xml.XmlNode
        Dim vPerAliSN As Single, vPerIPI As Single
        Dim vCFOP As String, vCST As String, vOrig As String, vCodInt As String
        Dim vCcMov As Boolean
        Dim vVlrICMSSubCpa As Single, vVlrBaseSubCpa As Single, vVlrCredICMSSN As Single, vVlrProdCab As Single
        Dim vSoma As Single

        vSQL = ""
        vSQLCampos = ""
        vChaAce = ""
        vTipCliXML = 0
        vEndUF = ""
        cmdImpArq.Enabled = False
        Me.cmdImporta.Enabled = False
        Me.lstArquivos.Enabled = False
        Me.chkCheckAll.Enabled = False

        ' Rows are visited by index and unchecked rows are skipped, so the user's ticks decide
        ' what is imported.
        For vContImp = 0 To (Me.lstArquivos.Items.Count - 1)
            If Me.lstArquivos.Items(vContImp).Checked Then

                ' File name from Tag, action from column 8 and SeqReg from column 9, all written
                ' by mSubImportaXML. Column 9 is empty on cancellation rows, so Val gives 0 there.
                vArquivo = Me.lstArquivos.Items(vContImp).Tag
                vAcao = Val(Me.lstArquivos.Items(vContImp).SubItems(8).Text)
                vSeqReg = Val(Me.lstArquivos.Items(vContImp).SubItems(9).Text)
                vSQL = ""
                vSQLCampos = ""

                vXMLDoc = New Xml.XmlDocument
                vXMLDoc.XmlResolver = Nothing
                ' The file is read again from disk, so it must still exist in mnPath; there is no
                ' error handler in this procedure to catch a failed Load.
                vXMLDoc.Load(Me.mnPath & "\" & vArquivo)

                If vAcao = 1 Then
                    ' The status column is updated before the work starts, so the user sees which
                    ' row is being processed.
                    Me.lstArquivos.Items(vContImp).SubItems(1).Text = "Incluindo"

                    vChaAce = ""
                    vTipCliXML = 0
                    vEndUF = ""

                    vNode = vXMLDoc.GetElementsByTagName("infNFe").Item(0)
                    vChaAce = mFunRetAtribute(vNode, "Id")
                    ' The same three-character strip as in the scan, so the key matches the value
                    ' the scan used.
                    vChaAce = Mid(vChaAce, 4)
                    vVerXML = mFunRetAtribute(vNode, "versao")

                    vNode = vXMLDoc.GetElementsByTagName("dest").Item(0)
                    ' The customer is identified by CPF when present (vTipCliXML 0) and by CNPJ
                    ' otherwise (vTipCliXML 1); a customer without IE is set back to 0 further
                    ' down.
                    If gFunRetText(vNode, "CPF") <> "" Then
                        vCNPJCPFCliXML = gFunRetText(vNode, "CPF")
                        vTipCliXML = 0
                    Else
                        vCNPJCPFCliXML = gFunRetText(vNode, "CNPJ")
                        vTipCliXML = 1
                    End If

                    vNomCliXML = gFunRetText(vNode, "xNome")

                    vSQLCampos = ""
                    ' Each field is written as "Column = value;" followed by Chr(0), and
                    ' gFunInsertUpdate2 receives the whole Chr(0)-separated list to build the
                    ' INSERT.
                    vSQLCampos = vSQLCampos & "CodCgcCpf = '" & gFunTrataAspa(vCNPJCPFCliXML) & "';" & Chr(0)
                    ' NomCli keeps only the first 50 characters of the name, while RazSoc gets the
                    ' whole name.
                    vSQLCampos = vSQLCampos & "NomCli = '" & gFunTrataAspa(Mid(vNomCliXML, 1, 50)) & "';" & Chr(0)
                    vSQLCampos = vSQLCampos & "RazSoc = '" & gFunTrataAspa(vNomCliXML) & "';" & Chr(0)
                    vSQLCampos = vSQLCampos & "CodReg = '" & gFunTrataAspa(gFunRetText(vNode, "IE")) & "';" & Chr(0)

                    If gFunRetText(vNode, "ISUF") <> "" Then
                        vSQLCampos = vSQLCampos & "Suframa = '" & gFunTrataAspa(gFunRetText(vNode, "ISUF")) & "';" & Chr(0)
                    End If

                    If gFunRetText(vNode, "IE") = "" Then
                        vTipCliXML = 0
                    End If

                    vNode = gFunRetXML(vNode, "enderDest")
                    ' Streets longer than 40 characters are split: a 45-character street with
                    ' number "12" stores characters 1-40 in EndNom and characters 41-45 plus " 12"
                    ' in EndNum.
                    If Len(gFunRetText(vNode, "xLgr")) > 40 Then
                        vSQLCampos = vSQLCampos & "EndNom = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "xLgr"), 1, 40)) & "';" & Chr(0)
                        vSQLCampos = vSQLCampos & "EndNum = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "xLgr"), 41) & " " & gFunRetText(vNode, "nro")) & "';" & Chr(0)
                    Else
                        vSQLCampos = vSQLCampos & "EndNom = '" & gFunTrataAspa(gFunRetText(vNode, "xLgr")) & "';" & Chr(0)
                        vSQLCampos = vSQLCampos & "EndNum = '" & gFunTrataAspa(gFunRetText(vNode, "nro")) & "';" & Chr(0)
                    End If

                    vSQLCampos = vSQLCampos & "EndBai = '" & gFunTrataAspa(gFunRetText(vNode, "xBairro")) & "';" & Chr(0)
                    vSQLCampos = vSQLCampos & "EndCid = '" & gFunTrataAspa(gFunRetText(vNode, "xMun")) & "';" & Chr(0)
                    vSQLCampos = vSQLCampos & "EndUF  = '" & gFunTrataAspa(gFunRetText(vNode, "UF")) & "';" & Chr(0)
                    vSQLCampos = vSQLCampos & "EndCEP = '" & gFunTrataAspa(gFunRetText(vNode, "CEP")) & "';" & Chr(0)

                    ' Country name and code are stored only when cPais differs from that one code;
                    ' otherwise both columns are left out of the insert.
                    If gFunRetText(vNode, "cPais") <> "1058" Then
                        vSQLCampos = vSQLCampos & "EndPai = '" & gFunTrataAspa(gFunRetText(vNode, "xPais")) & "';" & Chr(0)
                        vSQLCampos = vSQLCampos & "CodPais = '" & gFunTrataAspa(gFunRetText(vNode, "cPais")) & "';" & Chr(0)
                    End If
                    vSQLCampos = vSQLCampos & "NumTel = '" & gFunTrataAspa(gFunRetText(vNode, "fone")) & "';" & Chr(0)

                    ' The destination UF is kept for the per-state MVA rows written for each item
                    ' further down.
                    vEndUF = gFunRetText(vNode, "UF")

                    vSQL = ""

                    ' The customer is inserted only when no row with the same CPF/CNPJ exists, or
                    ' with the same name when the document number is empty; an existing customer
                    ' is not updated.
                    If vCNPJCPFCliXML = "" Then

                        vSQL = vSQL & "IF NOT EXISTS (SELECT * FROM StCliente WHERE RazSoc = '" & gFunTrataAspa(vNomCliXML) & "') "

                    Else
                        vSQL = vSQL & "IF NOT EXISTS (SELECT * FROM StCliente WHERE CodCgcCpf = '" & gFunTrataAspa(vCNPJCPFCliXML) & "') "
                    End If

                    vSQL = vSQL & "INSERT INTO StCliente " & gFunInsertUpdate2(vSQLCampos, 0)

                    ' On failure the error is logged and shown, and the import goes on with the
                    ' next statement.
                    If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                        Call mSubGravaLog("Importa XML (StCliente) " & gErroSQL)
                        MsgBox("Erro na gravação")
                    End If

                    vNode = vXMLDoc.GetElementsByTagName("infNFe").Item(0)
                    If Not vNode Is Nothing Then
                        vNode = gFunRetXML(vNode, "ide")
                        vDataEmi = gFunRetText(vNode, "dEmi")

                        vSQLCampos = ""
                        ' @CodMov and @SeqCli are left as bare names so they resolve to the T-SQL
                        ' variables declared in the batch built below.
                        vSQLCampos &= "SeqEmp = 1 ;" & Chr(0)
                        vSQLCampos &= "CodLoj = 1 ;" & Chr(0)
                        vSQLCampos &= "CodMov = @CodMov ;" & Chr(0)
                        vSQLCampos &= "SeqAlt = 0 ;" & Chr(0)
                        ' Note number padded to six digits: nNF "123" becomes "000123".
                        vSQLCampos &= "CodNot = '" & Format(Val(gFunRetText(vNode, "nNF")), "000000") & "' ;" & Chr(0)
                        vSQLCampos &= "ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' ;" & Chr(0)
                        ' A series of 0 or an empty one is stored as ''; otherwise it is padded to
                        ' three digits, so "1" becomes "001".
                        If Val(gFunRetText(vNode, "serie")) = 0 Then
                            vSQLCampos &= "CodSerie = '' ;" & Chr(0)
                        Else
                            vSQLCampos &= "CodSerie = '" & Format(Val(gFunRetText(vNode, "serie")), "000") & "' ;" & Chr(0)
                        End If
                        vSQLCampos &= "cNF = '" & gFunTrataAspa(gFunRetText(vNode, "cNF")) & "' ;" & Chr(0)
                        vSQLCampos &= "NatOperacao = '" & gFunTrataAspa(gFunRetText(vNode, "natOp")) & "' ;" & Chr(0)
                        ' The emission date is parsed with DateValue and written as yyyyMMdd
                        ' followed by a space inside the quotes.
                        vSQLCampos &= "DtaEnt = '" & Format(DateValue(gFunRetText(vNode, "dEmi")), "yyyyMMdd") & " ' ;" & Chr(0)
                        If gFunRetText(vNode, "dSaiEnt") <> "" Then
                            vSQLCampos &= "DtaSai = '" & Format(DateValue(gFunRetText(vNode, "dSaiEnt")), "yyyyMMdd") & " ' ;" & Chr(0)
                        End If
                        ' tpNF "0" stores TipNot '1', and any other value stores '0'.
                        If gFunRetText(vNode, "tpNF") = "0" Then
                            vSQLCampos &= "TipNot = '1' ;" & Chr(0)
                        Else
                            vSQLCampos &= "TipNot = '0' ;" & Chr(0)
                        End If
                        vSQLCampos &= "FlaNFComp = 0 ;" & Chr(0)
                        ' FlaModoVenda is 1 only for a customer with CNPJ and IE; the CPF case and
                        ' the no-IE case give 0.
                        vSQLCampos &= "FlaModoVenda = " & Trim(vTipCliXML) & " ;" & Chr(0)
                        vSQLCampos &= "CodPed = '' ;" & Chr(0)
                        vSQLCampos &= "CfoOpr = '' ;" & Chr(0)
                        vSQLCampos &= "SeqVend = 0 ;" & Chr(0)
                        vSQLCampos &= "SeqCli = @SeqCli ;" & Chr(0)
                        vSQLCampos &= "SeqLojDest = 1 ;" & Chr(0)
                        ' Contingency justification and its date-time are written only when dhCont
                        ' is present.
                        If gFunRetText(vNode, "dhCont") <> "" Then
                            vSQLCampos &= "ContxJust = '" & gFunTrataAspa(gFunRetText(vNode, "xJust")) & "' ;" & Chr(0)
                            vSQLCampos &= "ContdhCont = '" & Format(DateValue(gFunRetText(vNode, "dhCont")), "yyyyMMdd") & " " & Format(TimeValue(gFunRetText(vNode, "dhCont")), "HH:mm:ss") & "' ;" & Chr(0)
                        End If
                        ' FlaRetira is 1 only when there is no entrega block and a retirada block
                        ' exists; an entrega block always gives 0.
                        vNode = vXMLDoc.GetElementsByTagName("infNFe").Item(0)
                        vNode = gFunRetXML(vNode, "entrega")
                        If vNode Is Nothing Then
                            vNode = vXMLDoc.GetElementsByTagName("infNFe").Item(0)
                            vNode = gFunRetXML(vNode, "retirada")
                            If vNode Is Nothing Then
                                vSQLCampos &= "FlaRetira = 0 ;" & Chr(0)
                            Else
                                vSQLCampos &= "FlaRetira = 1 ;" & Chr(0)
                            End If
                        Else
                            vSQLCampos &= "FlaRetira = 0 ;" & Chr(0)
                        End If
                        ' vNode is now the entrega block when present, otherwise the retirada
                        ' block, otherwise Nothing, and the *PEnt address columns come from
                        ' whichever was found.
                        If Not vNode Is Nothing Then
                            If gFunRetText(vNode, "CNPJ") <> "" Then
                                vSQLCampos &= "CodCgcCpfPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "CNPJ")) & "' ;" & Chr(0)
                            ElseIf gFunRetText(vNode, "CPF") <> "" Then
                                vSQLCampos &= "CodCgcCpfPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "CPF")) & "' ;" & Chr(0)
                            End If
                            vSQLCampos &= "EndNomPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "xLgr")) & "' ;" & Chr(0)
                            vSQLCampos &= "EndNumPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "nro")) & "' ;" & Chr(0)
                            vSQLCampos &= "EndBaiPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "xBairro")) & "' ;" & Chr(0)
                            vSQLCampos &= "EndCidPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "xMun")) & "' ;" & Chr(0)
                            vSQLCampos &= "EndUFPEnt = '" & gFunTrataAspa(gFunRetText(vNode, "UF")) & "' ;" & Chr(0)
                        End If

                        vNode = vXMLDoc.GetElementsByTagName("total").Item(0)
                        vNode = gFunRetXML(vNode, "ICMSTot")
                        ' Str(Val(...)) always writes a period as the decimal separator and a
                        ' leading space for positives: "1234.50" becomes " 1234.5", which the SQL
                        ' text accepts under any culture.
                        vSQLCampos &= "VlrBaseICM = " & Str(Val(gFunRetText(vNode, "vBC"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrICMS = " & Str(Val(gFunRetText(vNode, "vICMS"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrBaseICMSSub = " & Str(Val(gFunRetText(vNode, "vBCST"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrICMSSub = " & Str(Val(gFunRetText(vNode, "vST"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrBruVenda = " & Str(Val(gFunRetText(vNode, "vProd"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrFrete = " & Str(Val(gFunRetText(vNode, "vFrete"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrSeguro = " & Str(Val(gFunRetText(vNode, "vSeg"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrDesc = " & Str(Val(gFunRetText(vNode, "vDesc"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrIPI = " & Str(Val(gFunRetText(vNode, "vIPI"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrOutros = " & Str(Val(gFunRetText(vNode, "vOutro"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrTotal = " & Str(Val(gFunRetText(vNode, "vNF"))) & " ;" & Chr(0)
                        vSQLCampos &= "VlrISS = 0 ;" & Chr(0)
                        vSQLCampos &= "VlrCusto = 0 ;" & Chr(0)
                        vSQLCampos &= "FlaExporta = 0 ;" & Chr(0)
                        vSQLCampos &= "VlrPerFin = 0 ;" & Chr(0)
                        vSQLCampos &= "VlrAcrDesFin = 0 ;" & Chr(0)
                        vNode = vXMLDoc.GetElementsByTagName("transp").Item(0)
                        ' modFrete "0" stores FreCta '1', and any other value, including a missing
                        ' one, stores '2'.
                        If gFunRetText(vNode, "modFrete") = "0" Then
                            vSQLCampos &= "FreCta = '1' ;" & Chr(0)
                        Else
                            vSQLCampos &= "FreCta = '2' ;" & Chr(0)
                        End If
                        ' Carrier, vehicle and volume data are written only when their blocks
                        ' exist; esp, marca and nVol are cut to 30 characters.
                        vNode = gFunRetXML(vNode, "transporta")
                        If Not vNode Is Nothing Then
                            vSQLCampos &= "FreCGCCPF = '" & gFunTrataAspa(gFunRetText(vNode, "CNPJ")) & "' ;" & Chr(0)
                            vSQLCampos &= "FreNom = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "xNome"), 1, 50)) & "' ;" & Chr(0)
                            vSQLCampos &= "FreIE = '" & gFunTrataAspa(gFunRetText(vNode, "IE")) & "' ;" & Chr(0)
                            vSQLCampos &= "FreRazSoc = '" & gFunTrataAspa(gFunRetText(vNode, "xNome")) & "' ;" & Chr(0)
                            vSQLCampos &= "FreEndNom = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "xEnder"), 1, 40)) & "' ;" & Chr(0)
                            vSQLCampos &= "FreEndMun = '" & gFunTrataAspa(gFunRetText(vNode, "xMun")) & "' ;" & Chr(0)
                            vSQLCampos &= "FreEndUF = '" & gFunTrataAspa(gFunRetText(vNode, "UF")) & "' ;" & Chr(0)
                        End If

                        vNode = vXMLDoc.GetElementsByTagName("transp").Item(0)
                        vNode = gFunRetXML(vNode, "veicTransp")
                        If Not vNode Is Nothing Then
                            vSQLCampos &= "FrePlaca = '" & gFunTrataAspa(gFunRetText(vNode, "placa")) & "' ;" & Chr(0)
                            vSQLCampos &= "FreUfPlaca = '" & gFunTrataAspa(gFunRetText(vNode, "UF")) & "' ;" & Chr(0)
                        End If

                        vNode = vXMLDoc.GetElementsByTagName("transp").Item(0)
                        vNode = gFunRetXML(vNode, "vol")
                        If Not vNode Is Nothing Then
                            vSQLCampos &= "FreQtd = " & Str(Val(gFunRetText(vNode, "qVol"))) & " ;" & Chr(0)
                            vSQLCampos &= "FreEsp = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "esp"), 1, 30)) & "' ;" & Chr(0)
                            vSQLCampos &= "FreMarca = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "marca"), 1, 30)) & "' ;" & Chr(0)
                            vSQLCampos &= "FreNum = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "nVol"), 1, 30)) & "' ;" & Chr(0)
                            vSQLCampos &= "PesLiq = " & Str(Val(gFunRetText(vNode, "pesoL"))) & " ;" & Chr(0)
                            vSQLCampos &= "PesBru = " & Str(Val(gFunRetText(vNode, "pesoB"))) & " ;" & Chr(0)
                        End If
                        ' Additional notes go to ObsNota only when infAdic exists.
                        vNode = vXMLDoc.GetElementsByTagName("infAdic").Item(0)
                        If Not vNode Is Nothing Then
                            vSQLCampos &= "ObsNota = '" & gFunTrataAspa(gFunRetText(vNode, "infCpl")) & "' ;" & Chr(0)
                        End If

                        ' Protocol data comes from infProt; MotivoNFE joins cStat and xMotivo with
                        ' a hyphen.
                        vNode = vXMLDoc.GetElementsByTagName("infProt").Item(0)

                        vSQLCampos &= "StatusNFE = 99" & " ;" & Chr(0)
                        vSQLCampos &= "MotivoNFE = '" & gFunTrataAspa(gFunRetText(vNode, "cStat") & "-" & gFunRetText(vNode, "xMotivo")) & "' ;" & Chr(0)
                        vSQLCampos &= "vnProt = '" & gFunTrataAspa(gFunRetText(vNode, "nProt")) & "' ;" & Chr(0)
                        vSQLCampos &= "digVal = '" & gFunTrataAspa(gFunRetText(vNode, "digVal")) & "' ;" & Chr(0)
                        ' dhRecbto is split into date and time by DateValue and TimeValue and
                        ' rewritten as "yyyyMMdd HH:mm:ss".
                        vSQLCampos &= "dhRecbto = '" & Format(DateValue(gFunRetText(vNode, "dhRecbto")), "yyyyMMdd") & " " & Format(TimeValue(gFunRetText(vNode, "dhRecbto")), "HH:mm:ss") & "' ;" & Chr(0)
                        vSQLCampos &= "versaoXML = '" & gFunTrataAspa(vVerXML) & "' ;" & Chr(0)

                        vSQLCampos &= "DtaEdt = getdate() ;" & Chr(0)
                        vSQLCampos &= "DtaAdi = getdate() ;" & Chr(0)
                        vSQLCampos &= "CodGrpDB = 'D8' ;" & Chr(0)

                        vSQL = ""

                        ' The whole header insert runs only when the key is not yet stored, so
                        ' importing the same file again adds no second note.
                        vSQL &= "IF NOT EXISTS (SELECT * FROM StMovNotaVda WHERE ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' ) "
                        vSQL &= "   BEGIN "
                        vSQL &= "   DECLARE @CodMov int "
                        vSQL &= "   DECLARE @SeqCli int "
                        ' CodMov is the highest code for company 1 / store 1 plus one: a maximum
                        ' of 41 gives 42, and an empty table gives COALESCE(NULL, 0) + 1 = 1.
                        vSQL &= "   SELECT @CodMov = MAX(CodMov) FROM StMovNotaVda WHERE SeqEmp = 1 AND CodLoj = 1 "
                        vSQL &= "   SELECT @CodMov = COALESCE(@CodMov,0) + 1 "

                        ' @SeqCli is looked up with the same key used for the customer insert
                        ' above, so it points at the customer just inserted or already present.
                        If vCNPJCPFCliXML = "" Then
                            vSQL &= "  SELECT @SeqCli = SeqReg FROM StCliente WHERE RazSoc = '" & gFunTrataAspa(vNomCliXML) & "' "
                        Else
                            vSQL &= "  SELECT @SeqCli = SeqReg FROM StCliente WHERE CodCgcCpf = '" & gFunTrataAspa(vCNPJCPFCliXML) & "' "
                        End If

                        vSQL &= "   INSERT INTO StMovNotaVda " & gFunInsertUpdate2(vSQLCampos, 0)
                        vSQL &= "   END "

                        If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                            Call mSubGravaLog("Importa XML (StMovNotaVda) " & gErroSQL)
                            MsgBox("Erro na gravação")
                        End If
                        ' SeqReg and CodMov are read back by key whether the insert ran or the
                        ' note already existed; both stay 0 when no row is found.
                        vSeqReg = 0
                        vCodMov = 0
                        vSQL = "SELECT SeqReg, CodMov FROM StMovNotaVda WHERE ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' "
                        If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                            If vDbRs.Read Then
                                vSeqReg = gFunMostra(vDbRs, "SeqReg", 0)
                                vCodMov = gFunMostra(vDbRs, "CodMov", 0)
                            End If
                            vDbRs.Close()
                        End If

                        ' The authorized file is handed to mSubGravaXMLAut even when no SeqReg was
                        ' found.
                        Call mSubGravaXMLAut(vSeqReg, Me.mnPath & "\" & vArquivo)

                        ' Billing, products and items are written only when the note row was found
                        ' with both codes.
                        If vSeqReg <> 0 And vCodMov <> 0 Then
                            vNodeCobr = vXMLDoc.GetElementsByTagName("cobr").Item(0)
                            If Not vNodeCobr Is Nothing Then

                                vSoma = 0

                                ' Only cobr children named fat or dup are written. CodSeq is the
                                ' child's position, so a fat at position 0 followed by two dups
                                ' gives 0, 1 and 2.
                                For vCont = 0 To vNodeCobr.ChildNodes.Count - 1
                                    If vNodeCobr.ChildNodes(vCont).Name = "dup" Or vNodeCobr.ChildNodes(vCont).Name = "fat" Then
                                        vNode = vNodeCobr.ChildNodes(vCont)
                                        vSQLCampos = ""
                                        vSQLCampos &= "SeqEmp = 1 ;" & Chr(0)
                                        vSQLCampos &= "CodLoj = 1 ;" & Chr(0)
                                        ' The receivable key is "NF" plus SeqReg in eight digits:
                                        ' SeqReg 1234 gives 'NF00001234'.
                                        vSQLCampos &= "CodRec = 'NF" & Format(vSeqReg, "00000000") & "' ;" & Chr(0)
                                        vSQLCampos &= "CodSeq = " & Str(vCont) & " ;" & Chr(0)

                                        If vNodeCobr.ChildNodes(vCont).Name = "dup" Then
                                            vSQLCampos &= "SeuNum = '" & gFunTrataAspa(gFunRetText(vNode, "nDup")) & "' ;" & Chr(0)
                                            ' A dup without a due date falls back to the note's
                                            ' emission date.
                                            If gFunRetText(vNode, "dVenc") = "" Then
                                                vSQLCampos &= "Data   = '" & Format(DateValue(vDataEmi), "yyyyMMdd") & "' ;" & Chr(0)
                                            Else
                                                vSQLCampos &= "Data   = '" & Format(DateValue(gFunRetText(vNode, "dVenc")), "yyyyMMdd") & "' ;" & Chr(0)
                                            End If
                                            vSQLCampos &= "Valor = " & Str(Val(gFunRetText(vNode, "vDup"))) & " ;" & Chr(0)
                                            ' vSoma adds the vDup of every dup and, below, the
                                            ' vLiq of a fat; the total is written to VlrFatura
                                            ' after the loop.
                                            vSoma = vSoma + Val(gFunRetText(vNode, "vDup"))

                                        ElseIf vNodeCobr.ChildNodes(vCont).Name = "fat" Then
                                            vSQLCampos &= "SeuNum = '" & gFunTrataAspa(gFunRetText(vNode, "nFat")) & "' ;" & Chr(0)
                                            vSQLCampos &= "Data   = '" & Format(DateValue(vDataEmi), "yyyyMMdd") & "' ;" & Chr(0)
                                            vSQLCampos &= "Valor = " & Str(Val(gFunRetText(vNode, "vLiq"))) & " ;" & Chr(0)
                                            vSoma = vSoma + Val(gFunRetText(vNode, "vLiq"))

                                        End If
                                        ' CodCli uses @SeqCli, which each parcel batch declares
                                        ' and looks up again because every batch runs on its own.
                                        vSQLCampos &= "CodCli = @SeqCli ;" & Chr(0)
                                        vSQLCampos &= "FlaTipo = 2 ;" & Chr(0)

                                        vSQL = ""

                                        ' A parcel is inserted only when its (company, store,
                                        ' CodRec, CodSeq) is not present, so a rerun skips parcels
                                        ' already written.
                                        vSQL &= "IF NOT EXISTS (SELECT * FROM FinOprRecCobr WHERE SeqEmp = 1 AND CodLoj = 1 AND CodRec = 'NF" & Format(vSeqReg, "00000000") & "' AND CodSeq = " & Str(vCont) & " ) "
                                        vSQL &= "   BEGIN "
                                        vSQL &= "   DECLARE @SeqCli int "
                                        If vCNPJCPFCliXML = "" Then
                                            vSQL &= "  SELECT @SeqCli = SeqReg FROM StCliente WHERE RazSoc = '" & gFunTrataAspa(vNomCliXML) & "' "
                                        Else
                                            vSQL &= "  SELECT @SeqCli = SeqReg FROM StCliente WHERE CodCgcCpf = '" & gFunTrataAspa(vCNPJCPFCliXML) & "' "
                                        End If
                                        vSQL &= "   INSERT INTO FinOprRecCobr " & gFunInsertUpdate2(vSQLCampos, 0)
                                        vSQL &= "   END "

                                        If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                            Call mSubGravaLog("Importa XML (FinOprRecCobr)" & gErroSQL)
                                            MsgBox("Erro na gravação")
                                        End If
                                    End If
                                Next vCont

                                Dim vSQLTmp As String
                                vSQLTmp = ""
                                ' The note's VlrFatura is set to the billing sum; this runs only
                                ' when a cobr block exists.
                                vSQLTmp &= "UPDATE StMovNotaVda SET VlrFatura = " & Str(vSoma) & _
                                " WHERE SeqReg = " & Trim(vSeqReg) & " "

                                If Not gSubExecutaSQL(gDbSys, vSQLTmp, True) Then
                                    Call mSubGravaLog("Importa XML (StMovNotaVda2) " & gErroSQL)
                                    MsgBox("Erro na gravação")
                                End If

                            End If

                            vCodCFOP = ""
                            vCFOP = ""
                            vCST = ""
                            vOrig = ""

                            vVlrProdCab = 0
                            vVlrBaseSubCpa = 0
                            vVlrICMSSubCpa = 0
                            vPerAliSN = 0
                            vVlrCredICMSSN = 0
                            vPerIPI = 0

                            ' vCcMov stays True only until the first det is processed, so the
                            ' note's CfoOpr and import-declaration fields come from the first item
                            ' alone.
                            vCcMov = True

                            vNodeTot = vXMLDoc.GetElementsByTagName("infNFe").Item(0)

                            ' Walks all children of infNFe and handles only those named det;
                            ' vContTot is the child's position among all infNFe children, and it
                            ' also numbers the item rows.
                            For vContTot = 0 To vNodeTot.ChildNodes.Count - 1
                                If vNodeTot.ChildNodes(vContTot).Name = "det" Then
                                    vNode = vNodeTot.ChildNodes(vContTot)

                                    'prod
                                    vNode = gFunRetXML(vNode, "prod")
                                    ' vCodCFOP holds the item's NCM here, not its CFOP; the real
                                    ' CFOP is read later into vCFOP.
                                    vCodCFOP = gFunRetText(vNode, "NCM")

                                    vNode = vNodeTot.ChildNodes(vContTot)
                                    vNode = gFunRetXML(vNode, "imposto")

                                    ' The IPI and MVA rates are the item's own, 0 when it has none.
                                    vPerIPI = 0
                                    vPerMVA = 0
                                    ' pIPI is read only from IPI/IPITrib; items with another IPI
                                    ' group keep a rate of 0.
                                    vNodeIPI = gFunRetXML(vNode, "IPI")
                                    If Not vNodeIPI Is Nothing Then
                                        vNodeIPI = gFunRetXML(vNodeIPI, "IPITrib")
                                        If Not vNodeIPI Is Nothing Then

                                            If gFunRetText(vNodeIPI, "pIPI") <> "" Then
                                                vPerIPI = Val(gFunRetText(vNodeIPI, "pIPI"))
                                            End If
                                        End If
                                    End If

                                    If vCodCFOP <> "" Then
                                        ' An eight-character code is dotted as 4.2.2: "84713012"
                                        ' becomes "8471.30.12"; other lengths are stored
                                        ' unchanged.
                                        If Len(vCodCFOP) = 8 Then
                                            vCodCFOP = Mid(vCodCFOP, 1, 4) & "." & Mid(vCodCFOP, 5, 2) & "." & Mid(vCodCFOP, 7, 2)
                                        End If

                                        vSQLCampos = ""
                                        ' CodClas is the two-character code the batch computes
                                        ' into @dig1 and @dig2.
                                        vSQLCampos &= "CodClas = @dig1+@dig2 ;" & Chr(0)
                                        vSQLCampos &= "CodClasExt = '" & gFunTrataAspa(vCodCFOP) & "' ;" & Chr(0)

                                        If vPerIPI <> 0 Then
                                            vSQLCampos &= "AliIPI = " & Str(vPerIPI) & " ;" & Chr(0)
                                        End If

                                        vSQL = ""
                                        vSQL &= "IF NOT EXISTS (SELECT * FROM SysClasFiscal WHERE CodClasExt = '" & gFunTrataAspa(vCodCFOP) & "') "
                                        vSQL &= "   BEGIN "
                                        vSQL &= "   DECLARE @dig1 char(1) "
                                        vSQL &= "   DECLARE @dig2 char(1) "
                                        ' Finds the first free two-character code starting at
                                        ' "01": the second character runs 0-9, and after 9 it
                                        ' wraps to 0 while the first advances, with 9 followed by
                                        ' "A" and then the next ASCII letters. So with codes 01 to
                                        ' 09 taken, the next code is "10".
                                        vSQL &= "   SELECT @dig1 = '0', @dig2 = '1' "
                                        vSQL &= "   WHILE EXISTS (SELECT * FROM SysClasFiscal WHERE CodClas = @dig1 + @dig2) "
                                        vSQL &= "      BEGIN "
                                        vSQL &= "      IF @dig2 = '9' "
                                        vSQL &= "         BEGIN "
                                        vSQL &= "         SELECT @dig2 = '0' "
                                        vSQL &= "         IF @dig1 = '9' "
                                        vSQL &= "            SELECT @dig1 = 'A' "
                                        vSQL &= "         ELSE "
                                        vSQL &= "            SELECT @dig1 = char(ascii(@dig1)+1) "
                                        vSQL &= "         END "
                                        vSQL &= "      ELSE "
                                        vSQL &= "         SELECT @dig2 = char(ascii(@dig2)+1) "
                                        vSQL &= "      END "
                                        vSQL &= "   INSERT INTO SysClasFiscal " & gFunInsertUpdate2(vSQLCampos, 0)
                                        vSQL &= "   END "

                                        ' A fiscal class is created only when its dotted code is
                                        ' not yet in SysClasFiscal; AliIPI is set only when the
                                        ' item's IPI rate is non-zero.
                                        If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                            Call mSubGravaLog("Importa XML (SysClasFiscal) " & gErroSQL)
                                            MsgBox("Erro na gravação")
                                        End If

                                    End If

                                    vNode = vNodeTot.ChildNodes(vContTot)

                                    vNode = gFunRetXML(vNode, "prod")
                                    ' Products are matched by their first 20 characters of cProd,
                                    ' so two codes that differ only after character 20 share one
                                    ' product.
                                    vCodInt = Mid(gFunRetText(vNode, "cProd"), 1, 20)

                                    vSQLCampos = ""
                                    ' @CodPrd and @CodFis are filled by the batch below; ClasFis
                                    ' links the product to the fiscal class found by its dotted
                                    ' code, or '' when the item has no NCM.
                                    vSQLCampos &= "CodPrd = @CodPrd ;" & Chr(0)
                                    vSQLCampos &= "Descricao = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "xProd"), 1, 100)) & "';" & Chr(0)
                                    vSQLCampos &= "UN = '" & gFunTrataAspa(Mid(gFunRetText(vNode, "uTrib"), 1, 3)) & "';" & Chr(0)
                                    vSQLCampos &= "Preco_Vend = " & Str(Val(gFunRetText(vNode, "vUnTrib"))) & ";" & Chr(0)
                                    vSQLCampos &= "DtPreco_Vend = getdate() ;" & Chr(0)
                                    vSQLCampos &= "DT_INC = getdate() ;" & Chr(0)
                                    vSQLCampos &= "PesoUnit = 0 ;" & Chr(0)
                                    vSQLCampos &= "CodInt = '" & gFunTrataAspa(vCodInt) & "';" & Chr(0)
                                    vSQLCampos &= "FlaInt = 0 ;" & Chr(0)
                                    vSQLCampos &= "ClasFis = @CodFis ;" & Chr(0)
                                    vSQLCampos &= "FlaNaoMov = 0 ;" & Chr(0)
                                    vSQLCampos &= "FlaComPreco = 0 ;" & Chr(0)

                                    vNode = vNodeTot.ChildNodes(vContTot)
                                    vNode = gFunRetXML(vNode, "imposto")
                                    vNode = gFunRetXML(vNode, "ICMS")
                                    ' The first child of ICMS is the item's ICMS group, whose
                                    ' element name varies with the tax situation; orig, CST and
                                    ' CSOSN are read from it.
                                    vNode = vNode.ChildNodes(0)

                                    If gFunRetText(vNode, "orig") <> "" Then
                                        vOrig = gFunRetText(vNode, "orig")
                                    ElseIf gFunRetText(vNode, "Orig") <> "" Then
                                        vOrig = gFunRetText(vNode, "Orig")
                                    End If

                                    ' vOrig is finally taken from the lowercase orig element,
                                    ' replacing whatever the two checks above chose.
                                    vOrig = gFunRetText(vNode, "orig")

                                    ' CST is preferred; CSOSN is used when CST is absent.
                                    If gFunRetText(vNode, "CST") <> "" Then
                                        vCST = gFunRetText(vNode, "CST")
                                    ElseIf gFunRetText(vNode, "CSOSN") <> "" Then
                                        vCST = gFunRetText(vNode, "CSOSN")
                                    End If

                                    ' SitTrib is orig followed by the code, written only for the
                                    ' listed codes: orig "0" with CSOSN "102" gives "0102"; any
                                    ' other code stores ''.
                                    If vCST = "00" Or vCST = "10" Or vCST = "20" Or vCST = "60" Or vCST = "101" Or vCST = "102" Or _
                                       vCST = "201" Or vCST = "202" Or vCST = "500" Then
                                        vSQLCampos &= "SitTrib = '" & gFunTrataAspa(vOrig & vCST) & "' ;" & Chr(0)
                                    Else
                                        vSQLCampos &= "SitTrib = '' ;" & Chr(0)
                                    End If

                                    vSQL = ""
                                    vSQL &= "IF NOT EXISTS (SELECT * FROM StCadPro WHERE CodInt = '" & gFunTrataAspa(vCodInt) & "') "
                                    vSQL &= "  BEGIN "
                                    vSQL &= "  DECLARE @CodPrd char(10) "
                                    vSQL &= "  DECLARE @CodFis char(2) "
                                    vSQL &= "  select @CodPrd = MAX(CodPrd) from StCadPro "
                                    ' The new CodPrd is the highest existing code, cast to an
                                    ' integer, plus one, passed to dbo.gFunPreencheZero with 7.
                                    vSQL &= "  select @CodPrd = dbo.gFunPreencheZero(COALESCE(CAST(@CodPrd AS INT),0)+1,7) "
                                    If vCodCFOP <> "" Then
                                        vSQL &= "  select @CodFis = CodClas from SysClasFiscal WHERE CodClasExt = '" & gFunTrataAspa(vCodCFOP) & "' "
                                    Else
                                        vSQL &= "  select @CodFis = '' "
                                    End If
                                    vSQL &= "  INSERT INTO StCadPro " & gFunInsertUpdate2(vSQLCampos, 0)
                                    vSQL &= "  END "

                                    If vCST = "00" Or vCST = "10" Or vCST = "20" Or vCST = "60" Or vCST = "101" Or vCST = "102" Or _
                                       vCST = "201" Or vCST = "202" Or vCST = "500" Then
                                        ' For a product that already exists with a blank SitTrib,
                                        ' the same value is filled in, but a non-blank SitTrib is
                                        ' never overwritten.
                                        vSQL &= "IF EXISTS (SELECT * FROM StCadPro WHERE CodInt = '" & gFunTrataAspa(vCodInt) & "' AND LTRIM(COALESCE(SitTrib,'')) = '' ) "
                                        vSQL &= "   UPDATE StCadPro SET SitTrib = '" & gFunTrataAspa(vOrig & vCST) & "' WHERE CodInt = '" & gFunTrataAspa(vCodInt) & "' "

                                    End If

                                    If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                        Call mSubGravaLog("Importa XML (StCadPro)" & gErroSQL)
                                        MsgBox("Erro na gravação")
                                    End If


                                    vNode = vNodeTot.ChildNodes(vContTot)
                                    vNode = gFunRetXML(vNode, "prod")
                                    vCFOP = gFunRetText(vNode, "CFOP")

                                    ' mFunProcuraCFOP turns the XML CFOP into a SysNatOperacao
                                    ' code that matches the item's CST where possible, creating a
                                    ' placeholder when none exists.
                                    vCFOP = mFunProcuraCFOP(vCFOP, vCST)

                                    ' Only the first det updates the header's CfoOpr.
                                    If vCcMov = True Then
                                        vSQL = ""
                                        vSQL = vSQL & "UPDATE "
                                        vSQL = vSQL & "  StMovNotaVda "
                                        vSQL = vSQL & "SET "
                                        vSQL = vSQL & "   CfoOpr = '" & gFunTrataAspa(vCFOP) & "' "
                                        vSQL = vSQL & "WHERE "
                                        vSQL = vSQL & "  SeqReg = " & Trim(vSeqReg) & " "

                                        If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                            Call mSubGravaLog("Importa XML (StMovNotaVda3) " & gErroSQL)
                                            MsgBox("Erro na gravação")
                                        End If

                                    End If

                                    vNode = vNodeTot.ChildNodes(vContTot)
                                    vNode = gFunRetXML(vNode, "prod")


                                    vSQLCampos = ""
                                    vSQLCampos &= "TipMov = 'VEND' ;" & Chr(0)
                                    vSQLCampos &= "SeqEmp = 1 ;" & Chr(0)
                                    vSQLCampos &= "CodLoj = 1 ;" & Chr(0)
                                    ' Item rows hang off the header's CodMov; CodMatSeq, CodSeqInc
                                    ' and SeqOrdDoc all take the det's child position.
                                    vSQLCampos &= "CodMov = " & Str(vCodMov) & " ;" & Chr(0)
                                    vSQLCampos &= "CodMat = @CodMat ;" & Chr(0)
                                    vSQLCampos &= "CodVar = '000' ;" & Chr(0)
                                    vSQLCampos &= "CodMovSeq = 0 ;" & Chr(0)
                                    ' If the first det is the fourth child of infNFe, its
                                    ' CodMatSeq is 3, so item numbers follow element positions and
                                    ' do not start at 0 or 1.
                                    vSQLCampos &= "CodMatSeq = " & Str(vContTot) & " ;" & Chr(0)
                                    vSQLCampos &= "CodSeqInc = " & Str(vContTot) & " ;" & Chr(0)
                                    vSQLCampos &= "SeqOrdDoc = " & Str(vContTot) & " ;" & Chr(0)
                                    vSQLCampos &= "SeqAlt = 0 ;" & Chr(0)
                                    vSQLCampos &= "Qtde = " & Str(Val(gFunRetText(vNode, "qCom"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrUnit = " & Str(Val(gFunRetText(vNode, "vUnCom"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrSemDesc = " & Str(Val(gFunRetText(vNode, "vUnCom"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrTabela = " & Str(Val(gFunRetText(vNode, "vUnCom"))) & " ;" & Chr(0)
                                    ' The same vUnCom feeds VlrUnit, VlrSemDesc and VlrTabela, and
                                    ' VlrTotal is the XML vProd.
                                    vSQLCampos &= "VlrTotal = " & Str(Val(gFunRetText(vNode, "vProd"))) & " ;" & Chr(0)
                                    vSQLCampos &= "Descricao = '" & gFunTrataAspa(gFunRetText(vNode, "xProd")) & "' ;" & Chr(0)

                                    vSQLCampos &= "ClasFis = @ClaFis ;" & Chr(0)
                                    vSQLCampos &= "VlrDesconto = " & Str(Val(gFunRetText(vNode, "vDesc"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrFrete = " & Str(Val(gFunRetText(vNode, "vFrete"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrSeguro = " & Str(Val(gFunRetText(vNode, "vSeg"))) & " ;" & Chr(0)
                                    vSQLCampos &= "VlrOutro = " & Str(Val(gFunRetText(vNode, "vOutro"))) & " ;" & Chr(0)
                                    vSQLCampos &= "CodCfo = '" & gFunTrataAspa(vCFOP) & "' ;" & Chr(0)
                                    ' indTot "1" or a missing indTot gives FlaNaoTot 0; any other
                                    ' present value gives 1.
                                    If gFunRetText(vNode, "indTot") <> "" Then
                                        If Val(gFunRetText(vNode, "indTot")) = 1 Then
                                            vSQLCampos &= "FlaNaoTot = 0 ;" & Chr(0)
                                        Else
                                            vSQLCampos &= "FlaNaoTot = 1 ;" & Chr(0)
                                        End If
                                    Else
                                        vSQLCampos &= "FlaNaoTot = 0 ;" & Chr(0)
                                    End If

                                    ' The products sum feeds the header's VlrProduto in the final
                                    ' update after the loop.
                                    vVlrProdCab = vVlrProdCab + Val(gFunRetText(vNode, "vProd"))

                                    vNode = vNodeTot.ChildNodes(vContTot)

                                    vNode = gFunRetXML(vNode, "prod")
                                    vNodeImposto = gFunRetXML(vNode, "DI")

                                    ' With an import declaration, the header gets the declaration
                                    ' data (first item only), and the item gets the fields of the
                                    ' first adi block.
                                    If Not vNodeImposto Is Nothing Then
                                        If vCcMov = True Then
                                            vSQL = ""
                                            vSQL = vSQL & "UPDATE "
                                            vSQL = vSQL & "   StMovNotaVda "
                                            vSQL = vSQL & "SET "
                                            vSQL = vSQL & "  ImpNumDI = '" & gFunTrataAspa(gFunRetText(vNodeImposto, "nDI")) & "' ,"
                                            vSQL = vSQL & "  ImpLocDes = '" & gFunTrataAspa(gFunRetText(vNodeImposto, "xLocDesemb")) & "' ,"
                                            vSQL = vSQL & "  ImpUFDes = '" & gFunTrataAspa(gFunRetText(vNodeImposto, "UFDesemb")) & "' ,"
                                            If gFunRetText(vNodeImposto, "dDI") <> "" Then
                                                vSQL = vSQL & "  ImpDtaDI = '" & Format(DateValue(gFunRetText(vNodeImposto, "dDI")), "yyyyMMdd") & "' ,"
                                            End If
                                            If gFunRetText(vNodeImposto, "dDesemb") <> "" Then
                                                vSQL = vSQL & "  ImpDtaDes = '" & Format(DateValue(gFunRetText(vNodeImposto, "dDesemb")), "yyyyMMdd") & "' ,"
                                            End If
                                            vSQL = vSQL & "  ImpCodExp = '" & gFunTrataAspa(gFunRetText(vNodeImposto, "cExportador")) & "' "
                                            vSQL = vSQL & "WHERE "
                                            vSQL = vSQL & "  SeqReg = " & Trim(vSeqReg) & " "

                                            If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                                Call mSubGravaLog("Importa XML (StMovNotaVda4) " & gErroSQL)
                                                MsgBox("Erro na gravação")
                                            End If

                                        End If

                                        vNodeAdi = gFunRetXML(vNodeImposto, "adi")
                                        vSQLCampos = vSQLCampos & "ImpNumAdi = '" & gFunTrataAspa(gFunRetText(vNodeAdi, "nAdicao")) & "' ;" & Chr(0)
                                        vSQLCampos = vSQLCampos & "ImpNumSeq = '" & gFunTrataAspa(gFunRetText(vNodeAdi, "nSeqAdic")) & "' ;" & Chr(0)
                                        vSQLCampos = vSQLCampos & "ImpDesDI = " & Str(Val(gFunRetText(vNodeAdi, "vDescDI"))) & " ;" & Chr(0)
                                        vSQLCampos = vSQLCampos & "ImpCodFab = '" & gFunTrataAspa(gFunRetText(vNodeAdi, "cFabricante")) & "' ;" & Chr(0)
                                    End If

                                    vNode = vNodeTot.ChildNodes(vContTot)

                                    vNode = gFunRetXML(vNode, "imposto")
                                    vNode = gFunRetXML(vNode, "ICMS")

                                    vNode = vNode.ChildNodes(0)

                                    ' Unlike the product's SitTrib, the item's SitTrib is written
                                    ' for any CST or CSOSN, taking orig plus the code.
                                    If gFunRetText(vNode, "CST") <> "" Then
                                        vSQLCampos = vSQLCampos & "SitTrib = '" & gFunTrataAspa(gFunRetText(vNode, "orig") & gFunRetText(vNode, "CST")) & "' ;" & Chr(0)
                                    ElseIf gFunRetText(vNode, "CSOSN") <> "" Then
                                        vSQLCampos = vSQLCampos & "SitTrib = '" & gFunTrataAspa(gFunRetText(vNode, "orig") & gFunRetText(vNode, "CSOSN")) & "' ;" & Chr(0)
                                    End If

                                    If gFunRetText(vNode, "vBC") <> "" Then
                                        vSQLCampos = vSQLCampos & "VlrBase = " & Str(Val(gFunRetText(vNode, "vBC"))) & " ;" & Chr(0)
                                    End If
                                    If gFunRetText(vNode, "pICMS") <> "" Then
                                        vSQLCampos = vSQLCampos & "PerICMS = " & Str(Val(gFunRetText(vNode, "pICMS"))) & " ;" & Chr(0)
                                    End If
                                    If gFunRetText(vNode, "vICMS") <> "" Then
                                        vSQLCampos = vSQLCampos & "VlrICMS = " & Str(Val(gFunRetText(vNode, "vICMS"))) & " ;" & Chr(0)
                                    End If
                                    ' pMVAST is written to the item and also kept in vPerMVA for
                                    ' the per-state MVA insert below.
                                    If gFunRetText(vNode, "pMVAST") <> "" Then
                                        vSQLCampos = vSQLCampos & "VlrMVA = " & Str(Val(gFunRetText(vNode, "pMVAST"))) & " ;" & Chr(0)
                                    End If
                                    If gFunRetText(vNode, "pICMSST") <> "" Then
                                        vSQLCampos = vSQLCampos & "AliICMSST = " & Str(Val(gFunRetText(vNode, "pICMSST"))) & " ;" & Chr(0)
                                    End If

                                    If gFunRetText(vNode, "pMVAST") <> "" Then
                                        vPerMVA = Val(gFunRetText(vNode, "pMVAST"))
                                    End If

                                    ' For CST 60 the ST base and value go to the *SubCpa columns
                                    ' and into the header totals; other codes write
                                    ' VlrBaseSub/VlrIcmsSub and add only the retained
                                    ' vBCSTRet/vICMSSTRet to the SubCpa totals.
                                    If gFunRetText(vNode, "CST") = "60" Then
                                        If gFunRetText(vNode, "vBCST") <> "" Then
                                            vSQLCampos = vSQLCampos & "VlrBaseSubCpa = " & Str(Val(gFunRetText(vNode, "vBCST"))) & " ;" & Chr(0)
                                            vVlrBaseSubCpa = vVlrBaseSubCpa + Val(gFunRetText(vNode, "vBCST"))
                                        End If

                                        If gFunRetText(vNode, "vICMSST") <> "" Then
                                            vSQLCampos = vSQLCampos & "vlrICMSSubCpa = " & Str(Val(gFunRetText(vNode, "vICMSST"))) & " ;" & Chr(0)
                                            vVlrICMSSubCpa = vVlrICMSSubCpa + Val(gFunRetText(vNode, "vICMSST"))

                                        End If

                                    Else

                                        If gFunRetText(vNode, "vBCST") <> "" Then
                                            vSQLCampos = vSQLCampos & "VlrBaseSub = " & Str(Val(gFunRetText(vNode, "vBCST"))) & " ;" & Chr(0)
                                        End If
                                        If gFunRetText(vNode, "vICMSST") <> "" Then
                                            vSQLCampos = vSQLCampos & "VlrIcmsSub = " & Str(Val(gFunRetText(vNode, "vICMSST"))) & " ;" & Chr(0)
                                        End If
                                        If gFunRetText(vNode, "vBCSTRet") <> "" Then
                                            vSQLCampos = vSQLCampos & "VlrBaseSubCpa = " & Str(Val(gFunRetText(vNode, "vBCSTRet"))) & " ;" & Chr(0)
                                            vVlrBaseSubCpa = vVlrBaseSubCpa + Val(gFunRetText(vNode, "vBCSTRet"))
                                        End If
                                        If gFunRetText(vNode, "vICMSSTRet") <> "" Then
                                            vSQLCampos = vSQLCampos & "vlrICMSSubCpa = " & Str(Val(gFunRetText(vNode, "vICMSSTRet"))) & " ;" & Chr(0)
                                            vVlrICMSSubCpa = vVlrICMSSubCpa + Val(gFunRetText(vNode, "vICMSSTRet"))
                                        End If

                                    End If

                                    ' The header's SN credit rate is the last rate seen among the
                                    ' items, while the SN credit value is summed over all of them.
                                    If gFunRetText(vNode, "pCredSN") <> "" Then
                                        vSQLCampos = vSQLCampos & "AliICMSCreSN = " & Str(Val(gFunRetText(vNode, "pCredSN"))) & " ;" & Chr(0)
                                        vPerAliSN = Val(gFunRetText(vNode, "pCredSN"))
                                    End If
                                    If gFunRetText(vNode, "vCredICMSSN") <> "" Then
                                        vSQLCampos = vSQLCampos & "VlrIcmsCreSN = " & Str(Val(gFunRetText(vNode, "vCredICMSSN"))) & " ;" & Chr(0)
                                        vVlrCredICMSSN = vVlrCredICMSSN + Val(gFunRetText(vNode, "vCredICMSSN"))
                                    End If

                                    If vPerIPI <> 0 Then
                                        vSQLCampos = vSQLCampos & "PerIPI = " & Str(vPerIPI) & " ;" & Chr(0)
                                    End If

                                    vSQLCampos &= "PerDesc = 0 ;" & Chr(0)
                                    vSQLCampos &= "PerNeg = 100 ;" & Chr(0)
                                    vSQLCampos &= "DtaAdi = GETDATE() ;" & Chr(0)
                                    vSQLCampos &= "FlaDesLiv = 0 ;" & Chr(0)
                                    vSQLCampos &= "FlaServ = 0 ;" & Chr(0)
                                    vSQLCampos &= "CodTab = 1 ;" & Chr(0)
                                    vSQLCampos &= "FatorMult = 1 ;" & Chr(0)

                                    vSQL = ""
                                    ' @CodMat comes from the product matched by CodInt, inserted
                                    ' earlier in this iteration when missing; @ClaFis comes from
                                    ' the fiscal class of the item's dotted code.
                                    vSQL = vSQL & "DECLARE @CodMat char(10) "
                                    vSQL = vSQL & "DECLARE @ClaFis char(2) "
                                    vSQL = vSQL & "SELECT @CodMat = CodPrd FROM StCadPro WHERE CodInt = '" & gFunTrataAspa(vCodInt) & "'"

                                    If vCodCFOP <> "" Then
                                        vSQL = vSQL & "  select @ClaFis = CodClas from SysClasFiscal WHERE CodClasExt = '" & gFunTrataAspa(vCodCFOP) & "' "
                                    Else
                                        vSQL = vSQL & "  select @ClaFis = '' "
                                    End If

                                    ' The item is inserted only when no row has the same key, so
                                    ' rerunning the same note adds no duplicate items.
                                    vSQL = vSQL & "IF NOT EXISTS ( "
                                    vSQL = vSQL & "   SELECT * FROM StMovItemVda WHERE "
                                    vSQL = vSQL & "      TipMov = 'VEND' AND "
                                    vSQL = vSQL & "      SeqEmp = 1 AND "
                                    vSQL = vSQL & "      CodLoj = 1 AND "
                                    vSQL = vSQL & "      CodMov = " & Str(vCodMov) & " AND "
                                    vSQL = vSQL & "      CodMat = @CodMat AND "
                                    vSQL = vSQL & "      CodVar = '000' AND "
                                    vSQL = vSQL & "      CodMovSeq = 0 AND "
                                    vSQL = vSQL & "      CodMatSeq = " & Str(vContTot) & " AND "
                                    vSQL = vSQL & "      CodSeqInc = " & Str(vContTot) & " "
                                    vSQL = vSQL & "   ) "
                                    vSQL = vSQL & "   INSERT INTO StMovItemVda " & gFunInsertUpdate2(vSQLCampos, 0)


                                    ' An MVA row for this fiscal class and destination UF is added
                                    ' when the rate is non-zero, the UF is known and not "EX", the
                                    ' class is non-empty and no row exists yet, so the first rate
                                    ' seen for a class/UF pair stays.
                                    If vPerMVA <> 0 And vEndUF <> "" And vEndUF <> "EX" Then
                                        vSQL = vSQL & "IF NOT EXISTS (SELECT * FROM SysClasEst WHERE CodClas = @ClaFis AND UF = '" & gFunTrataAspa(vEndUF) & "') AND COALESCE(@ClaFis, '') <> '' "
                                        vSQL = vSQL & "   INSERT INTO SysClasEst (CodClas, UF, VlrMVA) VALUES (@ClaFis, '" & gFunTrataAspa(vEndUF) & "', " & Str(vPerMVA) & " )"
                                    End If

                                    If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                        Call mSubGravaLog("Importa XML (SysClasEst) " & gErroSQL)
                                        MsgBox("Erro na gravação")
                                    End If

                                    ' After the first det, the header-level updates in this loop
                                    ' stop running.
                                    vCcMov = False

                                End If
                            Next vContTot

                            ' Writes the summed products value, ST totals and SN credit figures to
                            ' the header once all items are done.
                            vSQL = ""
                            vSQL = vSQL & "UPDATE "
                            vSQL = vSQL & "  StMovNotaVda "
                            vSQL = vSQL & "SET "
                            vSQL = vSQL & "   VlrProduto = " & Str(vVlrProdCab) & ", "
                            vSQL = vSQL & "   VlrBaseSubCpa = " & Str(vVlrBaseSubCpa) & ", "
                            vSQL = vSQL & "   VlrIcmsSubCpa = " & Str(vVlrICMSSubCpa) & ", "
                            vSQL = vSQL & "   AliICMSCreSN = " & Str(vPerAliSN) & ", "
                            vSQL = vSQL & "   VlrICMSCreSN = " & Str(vVlrCredICMSSN) & " "
                            vSQL = vSQL & "WHERE "
                            vSQL = vSQL & "  SeqReg = " & Trim(vSeqReg) & " "

                            If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                Call mSubGravaLog("Importa XML (StMovNotaVda5) " & gErroSQL)
                                MsgBox("Erro na gravação")
                            End If


                        End If

                    End If

                    ' The row is marked done, unchecked and given action 99, which matches no
                    ' branch, so checking it again and rerunning does nothing to it.
                    Me.lstArquivos.Items(vContImp).SubItems(1).Text = "Incluido (OK)"
                    Me.lstArquivos.Items(vContImp).Checked = False
                    Me.lstArquivos.Items(vContImp).Selected = True
                    Me.lstArquivos.Items(vContImp).SubItems(8).Text = 99
                    System.Windows.Forms.Application.DoEvents()

                ElseIf vAcao = 3 Then

                    ' Action 3 only hands the file to mSubGravaXMLAut with the SeqReg found during
                    ' the scan.
                    Call mSubGravaXMLAut(vSeqReg, Me.mnPath & "\" & vArquivo)

                    Me.lstArquivos.Items(vContImp).SubItems(1).Text = "Incluido (OK)"
                    Me.lstArquivos.Items(vContImp).Checked = False
                    Me.lstArquivos.Items(vContImp).Selected = True
                    Me.lstArquivos.Items(vContImp).SubItems(8).Text = 99
                    System.Windows.Forms.Application.DoEvents()

                ElseIf vAcao = 9 Then

                    ' Action 9 reads the cancellation key and justification from infCanc.
                    vChaAce = ""
                    vNode = vXMLDoc.GetElementsByTagName("infCanc").Item(0)
                    vChaAce = mFunRetAtribute(vNode, "Id")
                    ' Same two-character strip as in the scan.
                    vChaAce = Mid(vChaAce, 3)

                    If vChaAce <> "" Then
                        Dim vMotCancXML As String
                        vMotCancXML = gFunRetText(vNode, "xJust")

                        ' Flags the note as cancelled and stores the justification; a key with no
                        ' stored note changes no row.
                        vSQL = ""
                        vSQL = vSQL & "UPDATE "
                        vSQL = vSQL & "   stMovNotaVda "
                        vSQL = vSQL & "SET "
                        vSQL = vSQL & "   FlaCanc = 1, "
                        vSQL = vSQL & "   MotCanc = '" & gFunTrataAspa(vMotCancXML) & "' "
                        vSQL = vSQL & "WHERE "
                        vSQL = vSQL & "   ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' "

                        If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                            Call mSubGravaLog("Importa XML (StMovNotaVda6)" & gErroSQL)
                        End If

                        vSQL = ""
                        vSQL = vSQL & "SELECT "
                        vSQL = vSQL & "   SeqReg "
                        vSQL = vSQL & "FROM "
                        vSQL = vSQL & "   StMovNotaVda "
                        vSQL = vSQL & "WHERE  "
                        vSQL = vSQL & "   ChaveAcesso = '" & gFunTrataAspa(vChaAce) & "' "

                        ' vSeqReg starts from column 9, which is 0 for cancellation rows, so when
                        ' the key is not stored it stays 0 and no file is attached.
                        If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                            If vDbRs.Read Then
                                vSeqReg = gFunMostra(vDbRs, "SeqReg", 0)
                            End If
                            vDbRs.Close()
                        End If

                        If vSeqReg <> 0 Then

                            Call mSubGravaXMLCan(vSeqReg, Me.mnPath & "\" & vArquivo)

                        End If

                        ' The row is marked done only when the key was non-empty; otherwise it
                        ' stays checked with its original action.
                        Me.lstArquivos.Items(vContImp).SubItems(1).Text = "Cancelado (OK)"
                        Me.lstArquivos.Items(vContImp).Checked = False
                        Me.lstArquivos.Items(vContImp).Selected = True
                        Me.lstArquivos.Items(vContImp).SubItems(8).Text = 99
                        System.Windows.Forms.Application.DoEvents()

                    End If

                End If
                vXMLDoc = Nothing
            End If
        Next vContImp
        cmdImpArq.Enabled = True
        Me.cmdImporta.Enabled = True
        Me.lstArquivos.Enabled = True
        Me.chkCheckAll.Enabled = True
        ' Disposes and closes the shared connection and clears gDbSys; the next run opens it again
        ' through gSubAbreDatabase.
        gDbSys.Dispose()
        gDbSys.Close()

        gDbSys = Nothing
        ' This message appears after the loop whatever the individual statements returned; each
        ' failure was already logged and shown as it happened.
        MsgBox("Importação efetuada com sucesso")

    End Sub
    ''' <summary>
    ''' Resolves a CFOP prefix to a code in SysNatOperacao with three queries of decreasing
    ''' strictness: same prefix, same CST and flagged as default; then same prefix and same CST;
    ''' then just the prefix. When all three find nothing, it inserts prefix &amp; "01" named "(A
    ''' DEFINIR)" and returns that code.
    ''' </summary>
    Function mFunProcuraCFOP(ByVal vCodCFOP As String, ByVal vCodCST As String) As String
        Dim vCodCFOPRet As String
        Dim vDbRs As SqlClient.SqlDataReader = Nothing
        Dim vSQL As String

        vSQL = ""
        vSQL &= "SELECT "
        vSQL &= "   CodCfo "
        vSQL &= "FROM "
        vSQL &= "   SysNatOperacao "
        vSQL &= "WHERE "
        ' LIKE with a trailing % matches any code that starts with the value: "5102" matches
        ' "510201" and "510299". With several matches, the reader's first row is taken, since no
        ' ORDER BY fixes which one that is.
        vSQL &= "   CodCfo like '" & gFunTrataAspa(vCodCFOP) & "%' AND "
        vSQL &= "   CST = '" & gFunTrataAspa(vCodCST) & "' AND "
        vSQL &= "   FlaPadrao = 1 "

        If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
            If vDbRs.Read Then
                vCodCFOPRet = gFunMostra(vDbRs, "CodCfo", "")
                vDbRs.Close()
            Else
                vDbRs.Close()

                vSQL = ""
                vSQL &= "SELECT "
                vSQL &= "   CodCfo "
                vSQL &= "FROM "
                vSQL &= "   SysNatOperacao "
                vSQL &= "WHERE "
                vSQL &= "   CodCfo like '" & gFunTrataAspa(vCodCFOP) & "%' AND "
                vSQL &= "   CST = '" & gFunTrataAspa(vCodCST) & "' "

                If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                    If vDbRs.Read Then
                        vCodCFOPRet = gFunMostra(vDbRs, "CodCfo", "")
                        vDbRs.Close()
                    Else
                        vDbRs.Close()

                        vSQL = ""
                        vSQL &= "SELECT "
                        vSQL &= "   CodCfo "
                        vSQL &= "FROM "
                        vSQL &= "   SysNatOperacao "
                        vSQL &= "WHERE "
                        vSQL &= "   CodCfo like '" & gFunTrataAspa(vCodCFOP) & "%' "

                        If gSubOpenDynaset(gDbSys, vSQL, vDbRs) Then
                            If vDbRs.Read Then
                                vCodCFOPRet = gFunMostra(vDbRs, "CodCfo", "")
                                vDbRs.Close()
                            Else
                                vDbRs.Close()
                                ' Placeholder fallback: CFOP "5102" inserts "510201", and that
                                ' same code is returned even when the insert fails.
                                vSQL = "INSERT INTO SysNatOperacao (CodCfo, NomCfo) VALUES ('" & gFunTrataAspa(vCodCFOP) & "01', '(A DEFINIR)' ) "
                                If Not gSubExecutaSQL(gDbSys, vSQL, True) Then
                                    Call mSubGravaLog("Importa XML (SysNatOperacao)" & gErroSQL)
                                    MsgBox("Erro na gravação")
                                End If

                                vCodCFOPRet = vCodCFOP & "01"

                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Returns the code from the first query that found a row, or the placeholder code.
        mFunProcuraCFOP = vCodCFOPRet

    End Function

    ''' <summary>
    ''' Closes the form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Me.Close()

    End Sub
End Class
