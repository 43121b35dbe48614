' Prints the NF-e invoice document for the note whose SeqReg is held in mnSeqRegImp, one page per
' PrintPage event, and asks for further pages through e.HasMorePages. When mnQtdPag is 0, a
' pre-pass first measures the item values to size the table columns. It then lays out the items,
' grouped lines, notes and correction events without drawing them, to count the pages. Each page
' draws the frame and headers, and page one adds the recipient, totals, transport, installments
' and additional data. Items fill the rest of the page, leaving resume points in mnSeqOrdImp or
' msDescComp, and correction events then print one per page, tracked by mnSeqEvento.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class modEnvia

    ''' <summary>
    ''' Handles one PrintPage event. mnIndPag advances on entry, so every block marked as
    ''' first-page-only runs on the first call of a run. Each early exit closes the reader, stores
    ''' where to resume and sets e.HasMorePages to True; reaching the end sets it to False.
    ''' Positions are multiples of gCen2Pix() added to mnLef and mnTop. After each print helper call
    ''' the code reads mpPct.Y back and treats it as the bottom of the text just placed, which is
    ''' how row heights are found. Progress is kept in class fields, so a run relies on mnIndPag and
    ''' mnQtdPag starting at 0.
    ''' </summary>
    Public Sub mSubPrintDanfe(sender As Object, e As PrintPageEventArgs)

        Dim mnQtdCas2 As Integer
        Dim mnQtdCas As Integer
        ' One reader serves every query in turn. Each block closes it before the next
        ' gSubOpenDynaset call reuses the variable, and the page-break exits close it before
        ' leaving. Any new early exit added inside a query block must close it the same way.
        Dim RdoCab As SqlDataReader = Nothing
        ' Note-level rate read from AliICMSNF in the header query. It is the ICMS-ST percentage
        ' shown in each item's additional-data line, so the same rate appears on every item line
        ' of the note.
        Dim mnAliICMSNF As Single
        Dim mvDV As String
        Dim msCodCla As String
        Dim msChave As String
        Dim msAuxChv As String
        Dim msCNF As String
        Dim msCNPJCPFEnt As String
        Dim msCodNot As String
        Dim msSerieNf As String
        Dim msCodIBGE As String
        Dim mnVlrDes As Single
        Dim fonte As Font
        ' Entry date of the note. Besides being printed, its day of month supplies two digits of
        ' the contingency code.
        Dim mdDtaEnt As Date
        Dim msEndNomEnt As String
        Dim msDes_Estado As String
        ' Grouped-lines mode from the header query. With 0, only regular items print. With 1, the
        ' regular items print and are followed by lines grouped per product, whose values are
        ' added to the note total. With 2, only the grouped lines print, and their sum replaces
        ' both the product total and the note total.
        Dim mnFlaTotDev As Integer
        ' SysNatOperacao.FlaImp for the note's CFOP. It is passed to the frame routine, and the
        ' value 1 selects the totals-row layout that includes the VlrII field.
        Dim mnFlaImpFat As Integer
        Dim mnFlaImpFam As Integer
        Dim mbNaoAutorizada As Boolean
        Dim msFonte As String
        ' Scratch value for the projected bottom of a row or of the notes block. It is tested
        ' against the bottom of the item box before anything of that row is drawn, so a page never
        ' ends with half a row.
        Dim mnY As Single
        Dim msDocIES As String
        Dim mnLef As Single
        ' Top origin of the page. CInt rounds it to whole device units, while mnLef keeps its
        ' fractional part.
        Dim mnTop As Integer
        Dim msObs As String
        Dim mnParImpNumProd As Integer
        Dim mnQtdCas3 As Integer
        ' Target point handed to every print helper. X and Y are set before each call, and Y is
        ' read back afterwards to learn how far the text reached.
        Dim mpPct As New PointF
        ' Set to 1 here and not changed in this method, so the correction-event count at the end
        ' of the pre-pass runs every time the pre-pass runs.
        Dim mnAuxCCe As Integer
        Dim mnQtdFat As Integer
        Dim sSql As String = ""
        Dim msEmp_EstEnt As String
        Dim msTex As String
        ' Series digit fed into the contingency code. It is fixed here and does not follow the
        ' note's CodSerie.
        Dim msSerie As String = "1"
        msFonte = "Arial"
        Dim mnVlrTotal As Single = 0
        Dim mnVlrFatura As Single = 0
        mnQtdFat = 0
        msCNPJCPFEnt = ""
        msEmp_EstEnt = ""
        Dim mnSubTot As Single
        Dim mnIni As Single
        Dim mnFim As Single
        Dim msEmp_Bai As String
        Dim msEmp_CEP As String
        Dim msEmp_Cpl As String
        Dim msEmp_Email As String
        Dim msEmp_Fax As String
        Dim msEmp_Fone As String
        Dim msEmp_End As String
        Dim msEmp_Cid As String = ""
        Dim msEmp_RazSoc As String = ""
        Dim msNomEmp As String
        msNomEmp = ""
        msEmp_End = ""
        Dim msEmp_Num As String = ""
        msEmp_Cpl = ""
        msEmp_Bai = ""
        msEmp_CEP = ""
        msEmp_Fone = ""
        msEmp_Fax = ""
        msEmp_Email = ""
        Dim msEmp_Site As String = ""
        msDocIES = ""
        msCodIBGE = ""
        msCodCla = ""
        mnVlrDes = 0
        mnSubTot = 0
        msDes_Estado = ""
        mnAliICMSNF = 0
        msCNF = ""
        msSerieNf = ""
        msEndNomEnt = ""
        msObs = ""
        mnFlaImpFam = 0
        mbNaoAutorizada = False
        mnFlaTotDev = 0
        mnFlaImpFat = 0
        msAuxChv = ""
        mnY = 0
        ' Origins are the configured margins less 0.25 units, and every later offset is added to
        ' them. For example, a top margin of 1 gives a top origin of 0.75 × gCen2Pix().
        mnTop = CInt(-0.25 * gCen2Pix() + gMargTop * gCen2Pix())
        mnLef = -0.25 * gCen2Pix() + gMargEsq * gCen2Pix()
        mnIni = 0
        mnFim = 0
        mnQtdCas = 4
        mnQtdCas2 = 4
        mnAuxCCe = 1

        ' Vertical cursor: the top of the current row in the item table. It is reused as the top
        ' of the current row in the installment list.
        Dim mnPrtIniVIP1 As Single
        ' Bottom of the tallest cell in the current item row, taken from mpPct.Y after each cell
        ' prints. The installment block reuses it as the X of the current list column. A value of
        ' zero just before the item loop means no regular item has printed on this page yet.
        Dim mnPosItens As Single
        ' Extra height of 0.4 units reserved under an item that will get an additional-data line,
        ' so that the fit test accounts for that line as well.
        Dim mnSubTot2 As Single
        Dim sizeEnd As SizeF
        Dim penLinha As Pen
        Dim mnLinTop As Single
        Dim mnLinBot As Single

        ' With 0, the code column shows CodMat; with any other value it shows CodInt. The
        ' measuring loop, the pre-pass and the printing loops all follow this setting, so the
        ' column width matches what is printed.
        mnParImpNumProd = CInt(gFunPegaParametro("gParCodMatInt", "1"))
        ' Decimal places for quantities, read through gFunPegaRegistro. A value of 3 formats 2.5
        ' as 2.500, and 0 uses the plain "0" pattern with no decimals. The same value drives
        ' measuring and printing.
        mnQtdCas3 = CInt(Val(gFunPegaRegistro("DecQtde", "2", 1)))
        mnQtdCas = CInt(Val(gFunPegaParametro("gParQtdCasaDec", "2")))
        mnQtdCas2 = CInt(Val(gFunPegaParametro("gParMatCasaDecVend", "2")))

        ' Contingency fields are cleared on every call. A note whose header has no ContdhCont
        ' therefore leaves them empty instead of keeping what an earlier note set.
        msContdhCont = ""
        msContxJust = ""
        mnContig2 = False

        ' Header flags for the note: status, item source, grouped-lines mode and contingency data.
        ' SysNatOperacao is LEFT JOINed on CfoOpr, so FlaComp and FlaImp may be absent for a CFOP
        ' that has no row there.
        sSql = ""
        sSql = sSql & "SELECT "
        sSql = sSql & "   A.StatusNFE,  "
        sSql = sSql & "   A.FlaImpFam,  "
        sSql = sSql & "   A.ContxJust,  "
        sSql = sSql & "   A.ContdhCont,  "
        sSql = sSql & "   A.FlaNFComp, "
        sSql = sSql & "   B.FlaComp, "
        sSql = sSql & "   B.FlaImp  "
        sSql = sSql & "FROM "
        sSql = sSql & "   StMovNotaVda A "
        sSql = sSql & "   LEFT JOIN SysNatOperacao B "
        sSql = sSql & "      ON B.CodCFO = A.CfoOpr  "
        sSql = sSql & "WHERE "
        sSql = sSql & "   A.SeqReg = " & Trim(mnSeqRegImp) & " "

        If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then
            If RdoCab.Read Then
                If gFunMostra(RdoCab, "StatusNFE", 0) < 5 Then
                    mbNaoAutorizada = True
                Else
                    mbNaoAutorizada = False
                End If

                mnFlaImpFam = CInt(gFunMostra(RdoCab, "FlaImpFam", 0))

                ' FlaNFComp = 1 forces mnFlaTotDev to 0. Such a note never prints grouped lines,
                ' whatever FlaComp the operation carries.
                If gFunMostra(RdoCab, "FlaNFComp", 0) = 1 Then
                    mnFlaTotDev = 0
                Else
                    mnFlaTotDev = CInt(gFunMostra(RdoCab, "FlaComp", 0))
                End If

                mnFlaImpFat = CInt(gFunMostra(RdoCab, "FlaImp", 0))

                msContdhCont = gFunMostra(RdoCab, "ContdhCont", "")
                msContxJust = gFunMostra(RdoCab, "ContxJust", "")

                ' mnContig2 is only ever raised here. The reset before the query is what returns
                ' it to False for a note without ContdhCont.
                If gFunMostra(RdoCab, "ContdhCont", "") <> "" Then
                    mnContig2 = True
                End If
            End If
            RdoCab.Close()
        End If

        ' Page index across calls. It is 1 on the first call of a run, and every first-page-only
        ' block keys off that value.
        mnIndPag += 1

        ' Layout pre-pass. It runs only while mnQtdPag is 0 and always leaves mnQtdPag at 1 or
        ' more. Later calls therefore skip it and reuse the column widths and starting positions
        ' it stores in the mnPrtLar* and mnPrtIni* fields. mnQtdPag is read elsewhere only for the
        ' page counter in the header.
        If mnQtdPag = 0 Then

            ' Minimum column widths in units. They add up to 13.1, which leaves the description
            ' column 20.1 − 13.1 − 0.25 = 6.75 units when no measured value needs more room.
            mnPrtLarCod = 1.2 * gCen2Pix()
            mnPrtLarCFi = 1.0 * gCen2Pix()
            mnPrtLarCst = 0.6 * gCen2Pix()
            mnPrtLarCfo = 0.8 * gCen2Pix()
            mnPrtLarUND = 0.7 * gCen2Pix()
            mnPrtLarQtd = 1.0 * gCen2Pix()
            mnPrtLarVUn = 1.3 * gCen2Pix()
            mnPrtLarVTo = 1.5 * gCen2Pix()
            mnPrtLarBIc = 1.5 * gCen2Pix()
            mnPrtLarIcm = 1.3 * gCen2Pix()
            mnPrtLarVIP = 1.0 * gCen2Pix()
            mnPrtLarAIc = 0.6 * gCen2Pix()
            mnPrtLarAIp = 0.6 * gCen2Pix()

            ' mnFlaImpFam chooses the item source: 'VDAF' item rows taken as stored, or 'VEND'
            ' rows joined to StCadPro for code, internal code and unit. The same choice recurs in
            ' the pre-pass layout query and in the printing query, and all three must stay in step
            ' so that the widths and page count match what prints.
            If mnFlaImpFam Then

                sSql = ""
                sSql = sSql & "SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc       AS SeqOrdDoc,"
                sSql = sSql & "    StMovItemVda.CodMat          AS CodMat,"
                sSql = sSql & "    StMovItemVda.CodMat          AS CodInt,"
                sSql = sSql & "    StMovItemVda.Descricao       AS Descricao, "
                sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt,"
                sSql = sSql & "    StMovItemVda.SitTrib   AS SitTrib,"
                sSql = sSql & "    StMovItemVda.UN        AS UN, "
                sSql = sSql & "    StMovItemVda.Qtde      AS Qtde, "
                sSql = sSql & "    StMovItemVda.VlrUnit   AS VlrUnit, "
                sSql = sSql & "    StMovItemVda.VlrTotal  AS VlrTotal, "
                sSql = sSql & "    StMovItemVda.VlrICMS   AS VlrICMS, "
                sSql = sSql & "    StMovItemVda.PerIcms   AS PerIcms, "
                sSql = sSql & "    StMovItemVda.VlrIPI    AS VlrIPI, "
                sSql = sSql & "    StMovItemVda.PerIPI    AS PerIPI, "
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                ' IPI is computed on the item total plus VlrFreteIPI plus VlrII. For example, a
                ' total of 100 with freight of 10, no VlrII and 5% IPI gives 5.5.
                sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0))* StMovItemVda.PerIPI / 100 AS VlrTotalIPI  "

                sSql = sSql & " FROM  "

                sSql = sSql & "    stMovNotaVda  "

                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VDAF' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                sSql = sSql & "   LEFT JOIN SysClasFiscal "
                sSql = sSql & "      ON SysClasFiscal.CodClas = StMovItemVda.ClasFis "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " "

                sSql = sSql & " ORDER BY "
                sSql = sSql & "     SeqOrdDoc"

            Else
                sSql = ""
                sSql = sSql & "SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                sSql = sSql & "    StCadPro.CodPrd AS CodMat, "
                sSql = sSql & "    StCadPro.CodInt , "

                ' With mnFlaImpDescricao = 1, the StCadPro description is preferred. Otherwise the
                ' description stored on the item wins, and the registry only fills nulls.
                If mnFlaImpDescricao = 1 Then
                    sSql = sSql & "    COALESCE(StCadPro.Descricao, StMovItemVda.Descricao)  AS Descricao, "
                Else
                    sSql = sSql & "    COALESCE(StMovItemVda.Descricao, StCadPro.Descricao)  AS Descricao, "
                End If

                sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                sSql = sSql & "    StMovItemVda.SitTrib AS SitTrib, "
                sSql = sSql & "    StCadPro.UN,  "
                sSql = sSql & "    StMovItemVda.Qtde,  "
                sSql = sSql & "    StMovItemVda.VlrUnit, "
                sSql = sSql & "    StMovItemVda.VlrTotal, "
                sSql = sSql & "    StMovItemVda.VlrICMS, "
                sSql = sSql & "    StMovItemVda.PerIcms, "
                sSql = sSql & "    StMovItemVda.VlrIPI, "
                sSql = sSql & "    StMovItemVda.PerIPI, "
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0)) * StMovItemVda.PerIPI / 100 AS VlrTotalIPI "

                sSql = sSql & " FROM  "

                sSql = sSql & "    stMovNotaVda  "

                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                sSql = sSql & "    LEFT JOIN StCadPro "
                sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "

                sSql = sSql & "    LEFT JOIN SysClasFiscal "
                sSql = sSql & "      ON SysClasFiscal.CodClas = StMovItemVda.ClasFis "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " AND "

                ' The first branch takes regular products. It leaves out code '9999', rows with a
                ' nonzero CodMovSeq (which appear as grouped lines) and service rows. The second
                ' branch brings back the '9999' rows, which take code, unit and description from
                ' the item row because that branch has no StCadPro join. UNION also drops any row
                ' that is identical across both branches.
                sSql = sSql & "     StMovItemVda.CodMat <> '9999' AND       "
                sSql = sSql & "     COALESCE(StMovItemVda.CodMovSeq, 0) = 0 AND  "
                sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                sSql = sSql & "  "
                sSql = sSql & " UNION "
                sSql = sSql & "  "
                sSql = sSql & " SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                sSql = sSql & "    StMovItemVda.CodMat, "
                sSql = sSql & "    StMovItemVda.CodMat AS CodInt, "
                sSql = sSql & "    StMovItemVda.Descricao, "
                sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                sSql = sSql & "    StMovItemVda.SitTrib AS SitTrib, "
                sSql = sSql & "    StMovItemVda.UN, "
                sSql = sSql & "    StMovItemVda.Qtde, "
                sSql = sSql & "    StMovItemVda.VlrUnit, "
                sSql = sSql & "    StMovItemVda.VlrTotal, "
                sSql = sSql & "    StMovItemVda.VlrICMS, "
                sSql = sSql & "    StMovItemVda.PerIcms, "
                sSql = sSql & "    StMovItemVda.VlrIPI, "
                sSql = sSql & "    StMovItemVda.PerIPI, "
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0)) * StMovItemVda.PerIPI / 100 AS VlrTotalIPI "

                sSql = sSql & " FROM  "

                sSql = sSql & "    stMovNotaVda  "

                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                sSql = sSql & "    LEFT JOIN SysClasFiscal "
                sSql = sSql & "      ON SysClasFiscal.CodClas = StMovItemVda.ClasFis "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " AND "

                sSql = sSql & "     StMovItemVda.CodMat = '9999' AND       "
                sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                sSql = sSql & " ORDER BY "
                sSql = sSql & "     StMovItemVda.SeqOrdDoc            "
            End If

            ' Measuring loop. Every column except the description grows to the widest formatted
            ' value plus 0.2 units of padding. Values are measured with e.Graphics.MeasureString
            ' in the same 7-point font the item rows print in, so changing that font in one place
            ' without the other makes the widths wrong.
            If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                Dim size As SizeF = New SizeF()

                fonte = New Font(msFonte, 7, FontStyle.Regular)

                Do While RdoCab.Read

                    If mnParImpNumProd = 0 Then
                        msTex = Trim(gFunMostra(RdoCab, "CodMat", ""))
                    Else
                        msTex = Trim(gFunMostra(RdoCab, "CodInt", ""))
                    End If

                    size = e.Graphics.MeasureString(msTex, fonte)

                    ' The code column widens only while the padded width stays under 2.5 units.
                    ' Text 1.5 units wide gives 1.7, which is taken. Text 2.4 units wide gives
                    ' 2.6, so the width stays as it was.
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarCod And size.Width + 0.2 * gCen2Pix() < 2.5 * gCen2Pix() Then
                        mnPrtLarCod = size.Width + 0.2 * gCen2Pix()
                    End If

                    msTex = Trim(gFunMostra(RdoCab, "CodClasExt", ""))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    ' Unlike the code column, this column and the ones after it have no upper
                    ' bound. Whatever width they gain comes out of the description column.
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarCFi Then
                        mnPrtLarCFi = size.Width + 0.2 * gCen2Pix()
                    End If

                    msTex = Trim(gFunMostra(RdoCab, "SitTrib", ""))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarCst Then
                        mnPrtLarCst = size.Width + 0.2 * gCen2Pix()
                    End If

                    msTex = Trim(gFunMostra(RdoCab, "UN", ""))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarUND Then
                        mnPrtLarUND = size.Width + 0.2 * gCen2Pix()
                    End If

                    ' Quantity is measured with the pattern the printing loop uses: mnQtdCas3
                    ' zeros after the decimal point, or the plain "0" pattern when mnQtdCas3 is 0.
                    If mnQtdCas3 <> 0 Then
                        msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0." & gFunString("0", mnQtdCas3)))
                    Else
                        msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0"))
                    End If

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarQtd Then
                        mnPrtLarQtd = size.Width + 0.2 * gCen2Pix()
                    End If

                    ' The unit value uses gParNfeDecVlrUnit decimals with thousands grouping, the
                    ' same pattern as the printed cell.
                    msTex = Trim(Format(gFunMostra(RdoCab, "VlrUnit", 0), "#,##0." & gFunString("0", gParNfeDecVlrUnit)))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarVUn Then
                        mnPrtLarVUn = size.Width + 0.2 * gCen2Pix()
                    End If

                    msTex = Trim(Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00"))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarVTo Then
                        mnPrtLarVTo = size.Width + 0.2 * gCen2Pix()
                    End If

                    ' The ICMS base column is sized from VlrTotal, like the total column just
                    ' above.
                    msTex = Trim(Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00"))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarBIc Then
                        mnPrtLarBIc = size.Width + 0.2 * gCen2Pix()
                    End If

                    'LARGURA DO ICM
                    If gFunMostra(RdoCab, "PerIcms", 0) = 0 And gFunMostra(RdoCab, "VlrIcms", 0) <> 0 Then
                        ' The stored VlrIcms is measured only when PerIcms is 0 and VlrIcms is
                        ' not. Otherwise the value measured is VlrTotal × PerIcms / 100, so 250 at
                        ' 18% is measured as 45.00.
                        msTex = Trim(Format(gFunMostra(RdoCab, "VlrIcms", 0), "#,##0.00"))
                    Else
                        msTex = Trim(Format(gFunMostra(RdoCab, "VlrTotal", 0) * gFunMostra(RdoCab, "PerIcms", 0) / 100, "#,##0.00"))
                    End If

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarIcm Then
                        mnPrtLarIcm = size.Width + 0.2 * gCen2Pix()
                    End If

                    ' The value is rounded to 2 places before formatting, exactly as the printing
                    ' loop rounds it.
                    msTex = Trim(Format(Math.Round(gFunMostra(RdoCab, "VlrTotalIPI", 0), 2), "#,##0.00"))

                    size = e.Graphics.MeasureString(msTex, fonte)
                    If size.Width + 0.2 * gCen2Pix() > mnPrtLarVIP Then
                        mnPrtLarVIP = size.Width + 0.2 * gCen2Pix()
                    End If

                Loop

                RdoCab.Close()

            End If

            ' The description width is what remains of the 20.1-unit table after every other
            ' column and a 0.25-unit left inset. Any width gained elsewhere is taken from the
            ' description, and rows with long descriptions wrap into more height.
            mnPrtLarVDe = 20.1 * gCen2Pix() - mnPrtLarCod - mnPrtLarCFi - mnPrtLarCst - mnPrtLarCfo - mnPrtLarUND - mnPrtLarQtd - mnPrtLarVUn - mnPrtLarVTo - mnPrtLarIcm - mnPrtLarBIc - mnPrtLarVIP - mnPrtLarAIc - mnPrtLarAIp - 0.25 * gCen2Pix()

            ' Each column starts where the previous one ends, after the 0.25 inset and the code
            ' column. With the default widths, the description starts at 1.45 and the last column
            ' ends at exactly 20.1, which is the right end of every row separator.
            mnPrtIniVDe = 0.25 * gCen2Pix() + mnPrtLarCod
            mnPrtIniCFi = mnPrtIniVDe + mnPrtLarVDe
            mnPrtIniCst = mnPrtIniCFi + mnPrtLarCFi
            mnPrtIniCfo = mnPrtIniCst + mnPrtLarCst
            mnPrtIniUND = mnPrtIniCfo + mnPrtLarCfo
            mnPrtIniQtd = mnPrtIniUND + mnPrtLarUND
            mnPrtIniVUn = mnPrtIniQtd + mnPrtLarQtd
            mnPrtIniVTo = mnPrtIniVUn + mnPrtLarVUn
            mnPrtIniBIc = mnPrtIniVTo + mnPrtLarVTo
            mnPrtIniIcm = mnPrtIniBIc + mnPrtLarBIc
            mnPrtIniVIP = mnPrtIniIcm + mnPrtLarIcm
            mnPrtIniAIc = mnPrtIniVIP + mnPrtLarVIP
            mnPrtIniAIp = mnPrtIniAIc + mnPrtLarAIc

            ' Marks the pre-pass as done and starts the page count at one. Each overflow found
            ' below adds a page.
            mnQtdPag = 1

            ' Notes printed after the items are built from ObsNatCorp, passed through
            ' gFunTrataObs. ObsCorpNota is appended after CR LF, or stands alone when the first
            ' part is empty. The header query later rebuilds msObs the same way on every page.
            sSql = ""
            sSql = sSql & "SELECT "
            sSql = sSql & "   A.ObsCorpNota,  "
            sSql = sSql & "   A.ObsNatCorp  "
            sSql = sSql & "FROM "
            sSql = sSql & "   StMovNotaVda A "
            sSql = sSql & "WHERE "
            sSql = sSql & "   A.SeqReg = " & Trim(mnSeqRegImp) & " "

            If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then
                If RdoCab.Read Then
                    msObs = gFunTrataObs(gFunMostra(RdoCab, "ObsNatCorp", ""))

                    If gFunMostra(RdoCab, "ObsCorpNota", "") <> "" Then

                        If msObs <> "" Then
                            msObs = msObs + vbCr + vbLf + gFunMostra(RdoCab, "ObsCorpNota", "")
                        Else
                            msObs = gFunMostra(RdoCab, "ObsCorpNota", "")
                        End If

                    End If
                End If
                RdoCab.Close()
            End If

            ' Pre-pass item list carrying just the columns the layout needs. Unlike the printing
            ' query, it has no SeqOrdDoc filter, since the layout always covers the whole note
            ' from its first item.
            If mnFlaImpFam Then

                sSql = ""
                sSql = sSql & "SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc AS SeqOrdDoc,"
                sSql = sSql & "    StMovItemVda.CodMat    AS CodMat,"
                sSql = sSql & "    StMovItemVda.CodMat    AS CodInt,"
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                sSql = sSql & "    StMovItemVda.Descricao AS Descricao  "
                sSql = sSql & " FROM  "

                sSql = sSql & "    stMovNotaVda  "

                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VDAF' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " "

                sSql = sSql & " ORDER BY "
                sSql = sSql & "     SeqOrdDoc"

            Else

                sSql = ""
                sSql = sSql & "SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                sSql = sSql & "    StCadPro.CodPrd AS CodMat, "
                sSql = sSql & "    StCadPro.CodInt , "
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                sSql = sSql & "    StMovItemVda.Descricao AS Descricao "
                sSql = sSql & " FROM  "
                sSql = sSql & "    stMovNotaVda  "
                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "
                sSql = sSql & "    LEFT JOIN StCadPro "
                sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg     =  " & Trim(mnSeqRegImp) & " AND "

                sSql = sSql & "     StMovItemVda.CodMat <> '9999' AND       "
                sSql = sSql & "     COALESCE(StMovItemVda.CodMovSeq, 0) = 0 AND  "
                sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                sSql = sSql & " UNION "

                sSql = sSql & " SELECT  "
                sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                sSql = sSql & "    StMovItemVda.CodMat, "
                sSql = sSql & "    StMovItemVda.CodMat AS CodInt, "
                sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                sSql = sSql & "    StMovItemVda.Descricao "
                sSql = sSql & " FROM  "
                sSql = sSql & "    stMovNotaVda  "
                sSql = sSql & "    LEFT JOIN StMovItemVda "
                sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "
                sSql = sSql & "    LEFT JOIN StCadPro "
                sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "

                sSql = sSql & " WHERE  "
                sSql = sSql & "     stMovNotaVda.SeqReg    =  " & Trim(mnSeqRegImp) & " AND "

                sSql = sSql & "     StMovItemVda.CodMat = '9999' AND       "
                sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                sSql = sSql & " ORDER BY "
                sSql = sSql & "     StMovItemVda.SeqOrdDoc "

            End If

            ' Lays out the rows as the printing loop will, without drawing them. A page is counted
            ' each time a row would cross the bottom of the item box.
            If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                ' The first page's item box starts at mnTopQuadProd. After a page break the cursor
                ' moves to mnTopQuadProd2, the box top used on later pages.
                mnPrtIniVIP1 = mnTop + mnTopQuadProd * gCen2Pix()
                mnPosItens = 0

                fonte = New Font(msFonte, 7, FontStyle.Regular)

                ' In mode 2 regular items are not printed, so they are not counted here either.
                If mnFlaTotDev <> 2 Then

                    Do While RdoCab.Read

                        If mnParImpNumProd = 0 Then
                            msTex = gFunMostra(RdoCab, "CodMat", "")
                        Else
                            msTex = gFunMostra(RdoCab, "CodInt", "")
                        End If

                        'Calcula se o tamanho estoura
                        mnY = mnPrtIniVIP1

                        ' Row height is that of the taller of description and code, both measured
                        ' at the description width, the same way the printing loop measures it.
                        If gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) > gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) Then
                            mnY += gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                        Else
                            mnY += gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                        End If

                        mnSubTot2 = 0
                        If mnFlaPrtDadAdic <> 0 And gFunMostra(RdoCab, "VlrIcmsSub", 0) <> 0 Then
                            mnSubTot2 = 0.4 * gCen2Pix()
                        End If

                        ' A row that would pass mnBotQuadProd counts one more page and restarts at
                        ' the top of the next box. This mirrors the printing loop, which ends the
                        ' page at that row and prints it first on the next one.
                        If mnY + mnSubTot2 > mnTop + mnBotQuadProd * gCen2Pix() Then
                            mnQtdPag = mnQtdPag + 1
                            mnPrtIniVIP1 = mnTop + mnTopQuadProd2 * gCen2Pix()
                        End If

                        If mnParImpNumProd = 0 Then
                            msTex = gFunMostra(RdoCab, "CodMat", "")
                        Else
                            msTex = gFunMostra(RdoCab, "CodInt", "")
                        End If

                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        ' gfunPrintTextoDum receives the same arguments as the real print. The
                        ' code only reads mpPct.Y back from it to find how far the cell reached.
                        gfunPrintTextoDum(msTex, mpPct, mnPrtLarCod, fonte, Brushes.Black, "L", e, False)

                        ' The row bottom starts at the code cell and is raised to the
                        ' description's bottom when that reaches lower.
                        mnPosItens = mpPct.Y

                        '   DESCRICAO
                        msTex = gFunMostra(RdoCab, "Descricao", "")
                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnLef + mnPrtIniVDe + 0.1 * gCen2Pix()
                        gfunPrintTextoDum(msTex, mpPct, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                        If mnPosItens < mpPct.Y Then mnPosItens = mpPct.Y

                        ' Reserves the additional-data line the printing loop adds for such rows,
                        ' so the count stays in step with it.
                        If mnFlaPrtDadAdic <> 0 And gFunMostra(RdoCab, "VlrIcmsSub", 0) <> 0 Then
                            mnPosItens = mnPosItens + 0.4 * gCen2Pix()
                        End If

                        ' The 0.3 assignment is immediately replaced by 0.4. The printing loop
                        ' draws its separator at +0.3 and starts the next row at +0.4, and only
                        ' the +0.4 affects the layout.
                        mnPrtIniVIP1 = mnPosItens + 0.3 * gCen2Pix()
                        mnIni = mnLef + 0.25 * gCen2Pix()
                        mnFim = mnLef + 20.1 * gCen2Pix()
                        mnPrtIniVIP1 = mnPosItens + 0.4 * gCen2Pix()

                    Loop
                End If

                RdoCab.Close()

                ' Grouped lines follow the regular items in modes 1 and 2. This block also adds
                ' their values into mnSubTot, which the first page uses for the product and note
                ' totals.
                If mnFlaTotDev = 1 Or mnFlaTotDev = 2 Then

                    ' Leaves the same gap the printing pass leaves before the grouped lines: 0.3
                    ' units to the separator, then 0.1 more.
                    mnPrtIniVIP1 = mnPrtIniVIP1 + 0.3 * gCen2Pix()
                    mnIni = mnLef + 0.25 * gCen2Pix()
                    mnFim = mnLef + 20.1 * gCen2Pix()
                    mnPrtIniVIP1 = mnPrtIniVIP1 + 0.1 * gCen2Pix()

                    sSql = ""
                    sSql = sSql & "SELECT  "
                    sSql = sSql & "    StCadPro.CodPrd AS CodMat, "
                    sSql = sSql & "    StCadPro.CodInt , "
                    sSql = sSql & "    StCadPro.Descricao  AS Descricao, "
                    sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                    ' Only CodMat, CodInt, Descricao and VlrTotal are read from this result. The
                    ' remaining literal columns keep its shape close to the printing query.
                    sSql = sSql & "    '050' AS SitTrib, "
                    sSql = sSql & "    StCadPro.UN,  "
                    sSql = sSql & "    ROUND(SUM(StMovItemVda.Qtde),1) AS Qtde,  "
                    sSql = sSql & "    ROUND(MAX(StMovItemVda.VlrUnit),3) AS VlrUnit, "
                    ' Quantities are summed and rounded to 1 place, and the unit value is the
                    ' largest one rounded to 3 places. For example, 2.24 + 1.3 gives 3.5, and 3.5
                    ' times 10.1234 (rounded to 10.123) gives 35.4305.
                    sSql = sSql & "    ROUND(SUM(StMovItemVda.Qtde),1) * ROUND(MAX(StMovItemVda.VlrUnit),3) AS VlrTotal, "
                    sSql = sSql & "    0        AS PerIcms, "
                    sSql = sSql & "    0        AS PerIPI, "
                    sSql = sSql & "    0        AS vlrMVA, "
                    sSql = sSql & "    0        AS vlrBase, "
                    sSql = sSql & "    0        AS vlrICMS, "
                    sSql = sSql & "    0        AS vlrBaseSub, "
                    sSql = sSql & "    0        AS vlrICMSSub, "
                    sSql = sSql & "    0        AS vlrBaseSubCpa, "
                    sSql = sSql & "    0        AS vlrICMSSubCpa, "
                    sSql = sSql & "    0        AS vlrDesconto, "
                    sSql = sSql & "    0        AS vlrFrete, "
                    sSql = sSql & "    0        AS vlrSeguro, "
                    sSql = sSql & "    0        AS vlrOutro, "
                    sSql = sSql & "    0        AS FlaNaoTot, "
                    ' Mode 2 keeps the note's own CfoOpr. Mode 1 keeps only its first character
                    ' and appends '902', so a CfoOpr starting with 6 becomes '6902'.
                    If mnFlaTotDev = 2 Then
                        sSql = sSql & "    MAX(stMovNotaVda.CfoOpr)   AS CfoOprNot,"
                        sSql = sSql & "    MAX(stMovNotaVda.CfoOpr)   AS CfoOpr, "
                    Else
                        sSql = sSql & "    substring(MAX(stMovNotaVda.CfoOpr),1,1) + '902'   AS CfoOprNot,"
                        sSql = sSql & "    substring(MAX(stMovNotaVda.CfoOpr),1,1) + '902'   AS CfoOpr, "
                    End If
                    sSql = sSql & "    0        AS VlrTotalIPI "
                    sSql = sSql & " FROM  "
                    sSql = sSql & "    stMovNotaVda  "
                    sSql = sSql & "    LEFT JOIN StMovItemVda "
                    sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                    sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                    sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                    sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "
                    sSql = sSql & "    LEFT JOIN StCadPro "
                    sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "
                    sSql = sSql & "    LEFT JOIN SysClasFiscal "
                    sSql = sSql & "      ON SysClasFiscal.CodClas = StCadPro.ClasFis "
                    sSql = sSql & " WHERE  "
                    sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " AND "
                    sSql = sSql & "     StMovItemVda.CodMat <> '9999' AND       "
                    ' The complement of the regular-item filter: only rows with a nonzero
                    ' CodMovSeq are grouped here.
                    sSql = sSql & "     COALESCE(StMovItemVda.CodMovSeq, 0) <> 0 AND  "
                    sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "

                    ' One line per StCadPro product. Items whose code has no StCadPro row fall
                    ' into a group with null keys.
                    sSql = sSql & "GROUP BY "
                    sSql = sSql & "     StCadPro.CodPrd, "
                    sSql = sSql & "     StCadPro.CodInt, "
                    sSql = sSql & "     StCadPro.Descricao, "
                    sSql = sSql & "     SysClasFiscal.CodClasExt, "
                    sSql = sSql & "     StCadPro.SitTrib, "
                    sSql = sSql & "     StCadPro.UN "

                    If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                        Do While RdoCab.Read

                            If mnParImpNumProd = 0 Then
                                msTex = gFunMostra(RdoCab, "CodMat", "")
                            Else
                                msTex = gFunMostra(RdoCab, "CodInt", "")
                            End If

                            'Calcula se o tamanho estoura
                            mnY = mnPrtIniVIP1

                            If gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) > gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) Then
                                mnY += gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                            Else
                                mnY += gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                            End If

                            ' No room is reserved for an additional-data line here, since grouped
                            ' lines never get one in the printing pass.
                            If mnY > mnTop + mnBotQuadProd * gCen2Pix() Then
                                mnQtdPag = mnQtdPag + 1
                                mnPrtIniVIP1 = mnTop + mnTopQuadProd2 * gCen2Pix()
                            End If

                            If mnParImpNumProd = 0 Then
                                msTex = gFunMostra(RdoCab, "CodMat", "")
                            Else
                                msTex = gFunMostra(RdoCab, "CodInt", "")
                            End If

                            mpPct.Y = mnPrtIniVIP1
                            mpPct.X = mnLef + 0.28 * gCen2Pix()
                            gfunPrintTextoDum(msTex, mpPct, mnPrtLarCod, fonte, Brushes.Black, "L", e, False)

                            mnPosItens = mpPct.Y

                            '   DESCRICAO
                            msTex = gFunMostra(RdoCab, "Descricao", "")
                            mpPct.Y = mnPrtIniVIP1
                            mpPct.X = mnLef + mnPrtIniVDe + 0.1 * gCen2Pix()
                            gfunPrintTextoDum(msTex, mpPct, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                            If mnPosItens < mpPct.Y Then mnPosItens = mpPct.Y

                            mnPrtIniVIP1 = mnPosItens + 0.3 * gCen2Pix()
                            mnIni = mnLef + 0.25 * gCen2Pix()
                            mnFim = mnLef + 20.1 * gCen2Pix()
                            mnPrtIniVIP1 = mnPosItens + 0.4 * gCen2Pix()

                            ' mnSubTot is a local filled only here. The first-page totals read it
                            ' later in this same call.
                            mnSubTot = mnSubTot + gFunMostra(RdoCab, "VlrTotal", 0)
                        Loop

                        RdoCab.Close()
                    End If

                End If

                ' The notes need room down to 0.3 units above the box bottom. If they would pass
                ' that point, one more page is counted for them.
                If msObs <> "" Then

                    mnY = mnPrtIniVIP1
                    mnY += gfunGetHeight(msObs, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                    If mnY > mnTop + (mnBotQuadProd - 0.3) * gCen2Pix() Then
                        mnQtdPag = mnQtdPag + 1
                    End If

                End If

            End If

            ' Counts the correction events, each of which later prints on its own page. It also
            ' sets mnTemCCe so the item pass knows to switch to them when it finishes.
            If mnAuxCCe = 1 Then

                ' tpEvento '110110' with FlaOK = 1 selects the events printed under the "Carta de
                ' Correção" heading. The correction query uses the same filter.
                sSql = "SELECT COUNT(*) AS Qtde FROM StMovNotaVdaEvento WHERE SeqRegNFe = " & Trim(mnSeqRegImp) & " AND tpEvento = '110110' AND FlaOK = 1 "

                If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then
                    If RdoCab.Read Then
                        ' Each event adds one page to the counter shown in the header.
                        mnQtdPag += gFunMostra(RdoCab, "Qtde", 0)
                        If gFunMostra(RdoCab, "Qtde", 0) > 0 Then
                            mnTemCCe = True
                        End If
                    End If
                    RdoCab.Close()
                End If

            End If

        End If

        ' Draws the form frame. Once correction printing has begun, gSubImprimeMascaraDanfe gets
        ' True for both flags. Otherwise the second argument is False only on the first page.
        If mnFlaImpCCe Then
            gSubImprimeMascaraDanfe(e, True, mnFlaImpFat, True)
        Else
            If mnIndPag = 1 Then
                gSubImprimeMascaraDanfe(e, False, mnFlaImpFat, False)
            Else
                gSubImprimeMascaraDanfe(e, True, mnFlaImpFat, False)
            End If
        End If

        ' - - - - - - - - - - - - - - - - - - - - - - - - - -
        ' Dados Do Emitente Da Nota
        ' - - - - - - - - - - - - - - - - - - - - - - - - - -
        sSql = ""
        ' Emitter data from SysEmpresa for gnSeqEmp, plus the IBGE code of its state from
        ' SysEstado. Str() puts a leading space before a non-negative number, which the SQL text
        ' tolerates.
        sSql = sSql & "SELECT "
        sSql = sSql & "   SysEmpresa.*, "
        sSql = sSql & "   SysEstado.CodIBGE "
        sSql = sSql & "FROM "
        sSql = sSql & "   SysEmpresa "
        sSql = sSql & "   LEFT JOIN SysEstado  "
        sSql = sSql & "      ON SysEstado.UF = SysEmpresa.EndUFE "
        sSql = sSql & "WHERE "
        sSql = sSql & "   SysEmpresa.SeqReg = " & Str(gnSeqEmp) & " "

        If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then
            If RdoCab.Read Then

                ' The emitter's DocCGC is printed as the emitter document and is also one part of
                ' the contingency code.
                msCNPJCPFEnt = gFunMostra(RdoCab, "DocCGC", "")

                msEmp_EstEnt = UCase(gFunMostra(RdoCab, "EndUFE", ""))

                msEmp_Cid = gFunMostra(RdoCab, "EndCid", "")
                msEmp_RazSoc = gFunMostra(RdoCab, "RazSoc", "")
                msNomEmp = gFunMostra(RdoCab, "NomEmp", "")
                msEmp_End = gFunMostra(RdoCab, "EndNom", "")
                msEmp_Num = gFunMostra(RdoCab, "EndNum", "")
                msEmp_Cpl = gFunMostra(RdoCab, "EndCpl", "")
                msEmp_Bai = gFunMostra(RdoCab, "EndBai", "")
                msEmp_CEP = gFunMostra(RdoCab, "EndCEP", "")
                msEmp_Fone = gFunMostra(RdoCab, "NumTelEmp", "")
                msEmp_Fax = gFunMostra(RdoCab, "NumFaxEmp", "")
                msDocIES = gFunMostra(RdoCab, "DocIES", "")
                msEmp_Email = gFunMostra(RdoCab, "EmailNFe", "")
                msEmp_Site = gFunMostra(RdoCab, "SiteNFe", "")
                msCodIBGE = gFunMostra(RdoCab, "CodIBGE", "")

            End If

            RdoCab.Close()

        End If

        sSql = ""
        ' Main note query: numbering, dates, access key, recipient, delivery address, totals,
        ' transport, notes, protocol and, when installments are printed, their count as QtdFat. It
        ' runs on every page because the number, series, page counter, key and barcode repeat on
        ' each one.
        sSql = sSql & "SELECT "
        sSql = sSql & "   A.ChaveAcesso, "
        sSql = sSql & "   A.CodNot, "
        sSql = sSql & "   A.cNF, "
        sSql = sSql & "   A.DtaEnt, "
        sSql = sSql & "   A.DtaSai, "
        sSql = sSql & "   A.HorSai, "
        sSql = sSql & "   A.TipNot, "
        sSql = sSql & "   A.CodSerie, "
        sSql = sSql & "   A.CfoOpr, "
        sSql = sSql & "   A.nRec, "
        sSql = sSql & "   A.tMed, "
        sSql = sSql & "   A.idLote, "
        sSql = sSql & "   A.NatOperacao, "
        sSql = sSql & "   A.AliICMSNF, "
        sSql = sSql & "   B.NomCFO, "
        sSql = sSql & "   C.CodCgcCpf, "
        sSql = sSql & "   C.RazSoc, "
        ' Builds the recipient street line from EndLog, EndNom and EndNum, each trimmed and turned
        ' from null into empty, joined by single spaces.
        sSql = sSql & "   RTRIM(COALESCE(C.EndLog,'')) + ' ' + RTRIM(COALESCE(C.EndNom,'')) + ' ' + RTRIM(COALESCE(C.EndNum,'')) As EndNom ,  "
        sSql = sSql & "   C.EndBai, "
        sSql = sSql & "   C.EndCid, "
        sSql = sSql & "   C.EndUF, "
        sSql = sSql & "   C.EndCEP, "
        sSql = sSql & "   C.NumTel, "
        sSql = sSql & "   C.CodReg, "
        sSql = sSql & "   A.FlaRetira , "
        ' Delivery address. When the note has no EndNomPEnt at all, the client's 'EN' address is
        ' used with a '.: ' prefix. When EndNomPEnt is non-blank, the note's own delivery fields
        ' are used. A blank but non-null value yields an empty string. Both CEPs are split as
        ' 12345-678.
        sSql = sSql & "   CASE "
        sSql = sSql & "       WHEN A.EndNomPEnt IS NULL THEN "
        sSql = sSql & "           '.: ' + RTRIM(COALESCE(D.EndLog,'')) + ' ' + RTRIM(COALESCE(D.EndNom,'')) + ' ' + RTRIM(COALESCE(D.EndNum,'')) + '-' + "
        sSql = sSql & "           RTRIM(COALESCE(D.EndBai,'')) + "
        sSql = sSql & "           ' C.E.P ' +  substring(COALESCE(D.EndCEP,''),1,5) + '-' + substring(COALESCE(D.EndCEP,''),6,3) + '-' + "
        sSql = sSql & "           RTRIM(COALESCE(D.EndCid,'')) + '-' + "
        sSql = sSql & "           RTRIM(COALESCE(D.EndUF,''))"
        sSql = sSql & "       WHEN RTRIM(COALESCE(A.EndNomPEnt,'')) <> '' THEN "
        sSql = sSql & "           RTRIM(COALESCE(A.EndLogPEnt,'')) + ' ' + RTRIM(COALESCE(A.EndNomPEnt,'')) + ' ' + RTRIM(COALESCE(A.EndNumPEnt,'')) + '-' + "
        sSql = sSql & "           RTRIM(COALESCE(A.EndBaiPEnt,''))    + "
        sSql = sSql & "           ' C.E.P ' +  SUBSTRING(COALESCE(A.EndCEPPEnt,'') ,1 ,5) + '-' + SUBSTRING(COALESCE(A.EndCEPPEnt,''),6,3) + '-' + "
        sSql = sSql & "           RTRIM(COALESCE(A.EndCidPEnt,'')) + '-' +  "
        sSql = sSql & "           RTRIM(COALESCE(A.EndUFPEnt,'')) "
        sSql = sSql & "       ELSE '' "
        sSql = sSql & "   END AS EndNomEnt, "
        sSql = sSql & "   A.VlrBaseICM AS ValorBaseICMS,      "
        sSql = sSql & "   COALESCE(A.VlrBruVenda,0) AS ValorTotalProd,"
        sSql = sSql & "   A.VlrTotal,  "
        sSql = sSql & "   A.VlrFatura,  "
        sSql = sSql & "   A.VlrICMS,  "
        sSql = sSql & "   A.VlrBaseICMSSub,  "
        sSql = sSql & "   A.VlrICMSSub,  "
        sSql = sSql & "   A.VlrFrete,  "
        sSql = sSql & "   A.VlrServico,"
        sSql = sSql & "   A.VlrSeguro,  "
        sSql = sSql & "   A.VlrOutros,  "
        sSql = sSql & "   A.VlrDesc,  "
        sSql = sSql & "   A.VlrIPI,  "
        sSql = sSql & "   A.VlrII,  "
        sSql = sSql & "   A.VlrISS,  "
        ' AliqISS is a fixed text: empty when VlrServico is null or 0, and '5%' otherwise.
        sSql = sSql & "   CASE "
        sSql = sSql & "      WHEN COALESCE(A.VlrServico,0) = 0 THEN ''"
        sSql = sSql & "      ELSE '5%'"
        sSql = sSql & "   END AS AliqISS,           "
        sSql = sSql & "   A.FreRazSoc AS FreNom,"
        sSql = sSql & "   A.FreCta,"
        sSql = sSql & "   A.FrePlaca, "
        sSql = sSql & "   A.FreUfPlaca,"
        sSql = sSql & "   A.FreCGCCPF,"
        sSql = sSql & "   A.FreEndNom,"
        sSql = sSql & "   A.FreEndMun,"
        sSql = sSql & "   A.FreEndUf,"
        sSql = sSql & "   A.FreIE,"
        sSql = sSql & "   A.FreQtd,"
        sSql = sSql & "   A.FreEsp,"
        sSql = sSql & "   A.FreMarca,"
        sSql = sSql & "   A.FreNum,"
        sSql = sSql & "   A.PesBru,"
        sSql = sSql & "   A.PesLiq,"
        sSql = sSql & "   A.ObsCorpNota , "
        sSql = sSql & "   A.ObsNatCorp,  "
        sSql = sSql & "   A.ObsNatOpe, "
        sSql = sSql & "   A.ObsNota, "
        sSql = sSql & "   A.vnProt, "
        sSql = sSql & "   A.dhRecbto, "

        ' QtdFat counts installments from both sources the listing later reads, so the listing
        ' only runs when at least one exists. Without mnFlaImpFatura the count is the constant 0.
        If mnFlaImpFatura <> 0 Then
            sSql = sSql & "   ( "
            sSql = sSql & "   SELECT "
            sSql = sSql & "      COUNT(*) "
            sSql = sSql & "   FROM "
            sSql = sSql & "      stMovNotaVda X "
            sSql = sSql & "      LEFT JOIN StMovPedVenda Y "
            sSql = sSql & "         ON Y.SeqEmp = X.SeqEmpOrc AND "
            sSql = sSql & "            Y.CodLoj = X.CodLojOrc AND "
            sSql = sSql & "            Y.CodMov = X.CodMovOrc "
            sSql = sSql & "      LEFT JOIN FinOprRecCobr Z "
            sSql = sSql & "        ON Z.SeqEmp = X.SeqEmp AND "
            sSql = sSql & "           Z.CodLoj = X.CodLoj AND "
            sSql = sSql & "           ( "
            sSql = sSql & "             ( "
            sSql = sSql & "               Y.SeqReg IS NULL AND "
            ' CodRec links a receivable to this note in one of two ways. Without an order, it is
            ' 'NF' plus the note's SeqReg; with an order, it is 'PV' plus the order's SeqReg. For
            ' example, 'NF00001234' matches note SeqReg 1234.
            sSql = sSql & "               SUBSTRING(Z.CodRec,1,2) = 'NF' AND "
            sSql = sSql & "               CONVERT(int,SUBSTRING(Z.CodRec,3,8)) = X.SeqReg "
            sSql = sSql & "             ) OR ( "
            sSql = sSql & "               Y.SeqReg IS NOT NULL AND "
            sSql = sSql & "               SUBSTRING(Z.CodRec,1,2) = 'PV' AND "
            sSql = sSql & "               CONVERT(int, SUBSTRING(Z.CodRec,3,7)) = Y.SeqReg "
            sSql = sSql & "             ) "
            sSql = sSql & "           ) "
            sSql = sSql & "    WHERE "
            sSql = sSql & "       X.SeqReg = A.SeqReg AND "
            ' With mnFlaFaturaVista = 0, only installments dated after DtaEnt are counted. An
            ' installment due on the entry date then does not cause the block to print.
            If mnFlaFaturaVista = 0 Then
                sSql = sSql & "       Z.Data > A.DtaEnt AND "
            End If
            sSql = sSql & "       COALESCE(Z.Valor,0) <> 0 "
            sSql = sSql & "   ) + "
            sSql = sSql & "   ( "
            sSql = sSql & "   SELECT "
            sSql = sSql & "      COUNT(*) "
            sSql = sSql & "   FROM "
            sSql = sSql & "      StMovFatura X "
            sSql = sSql & "    WHERE "
            sSql = sSql & "       X.SeqNot = A.SeqReg AND "
            If mnFlaFaturaVista = 0 Then
                sSql = sSql & "       X.Data > A.DtaEnt AND "
            End If
            sSql = sSql & "       COALESCE(X.Valor,0) <> 0 "
            sSql = sSql & "   ) AS QtdFat "
        Else
            sSql = sSql & "   0 AS QtdFat "
        End If

        sSql = sSql & "FROM "
        sSql = sSql & "   StMovNotaVda A "
        sSql = sSql & "   LEFT JOIN SysNatOperacao B "
        sSql = sSql & "      ON B.CodCFO = A.CfoOpr "
        sSql = sSql & "   LEFT JOIN StCliente C "
        sSql = sSql & "      ON C.SeqReg = A.SeqCli "
        sSql = sSql & "   LEFT JOIN StClienteEnd D "
        sSql = sSql & "      ON D.SeqCli = C.SeqReg AND  "
        sSql = sSql & "         D.TipEnd = 'EN'  "
        sSql = sSql & "WHERE "
        sSql = sSql & "   A.SeqReg = " & Trim(mnSeqRegImp) & " "

        If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

            If RdoCab.Read Then

                mdDtaEnt = gFunMostra(RdoCab, "DtaEnt", "")

                msSerieNf = gFunMostra(RdoCab, "CodSerie", "")
                msCodNot = gFunMostra(RdoCab, "CodNot", "")

                msCNF = gFunMostra(RdoCab, "cNF", "")

                mnVlrDes = gFunMostra(RdoCab, "VlrDesc", 0)

                ' First four characters of the note's CFOP, the last fallback for an item's CFOP
                ' column.
                msCodCla = Mid(gFunMostra(RdoCab, "CfoOpr", ""), 1, 4)

                ' Rebuilt on every page, since the pre-pass that also builds msObs runs only once.
                msObs = gFunTrataObs(gFunMostra(RdoCab, "ObsNatCorp", ""))

                msEndNomEnt = gFunMostra(RdoCab, "EndNomEnt", "")

                ' Recipient UF. The item queries below embed it to choose the state-specific MVA
                ' from SysClasEst, so this query must run before them.
                msDes_Estado = gFunMostra(RdoCab, "EndUF", "")

                mnAliICMSNF = gFunMostra(RdoCab, "AliICMSNF", 0)

                If gFunMostra(RdoCab, "ObsCorpNota", "") <> "" Then

                    If msObs <> "" Then
                        msObs = msObs + vbCr + vbLf + gFunMostra(RdoCab, "ObsCorpNota", "")
                    Else
                        msObs = gFunMostra(RdoCab, "ObsCorpNota", "")
                    End If
                End If

                msChave = gFunMostra(RdoCab, "ChaveAcesso", "")

                'CALCULA O CÓDIGO DE BARRA DE CONTINGÊNCIA
                If mnContig Then

                    ' Contingency code, built from these parts in order: the state IBGE code, the
                    ' fixed series, the emitter document, the note total in cents padded to 14
                    ' digits, two literal '2' digits, the two-digit entry day, and a check digit.
                    ' mFunDigVerMod11 computes the check digit over everything before it.
                    msAuxChv = ""
                    msAuxChv = msAuxChv + msCodIBGE
                    msAuxChv = msAuxChv + msSerie
                    msAuxChv = msAuxChv + msCNPJCPFEnt

                    ' A total of 1234.56 becomes 123456 and is written as 00000000123456.
                    msAuxChv = msAuxChv + Format(Math.Round(gFunMostra(RdoCab, "VlrTotal", 0) * 100, 0), "00000000000000")

                    msAuxChv = msAuxChv & "2"
                    msAuxChv = msAuxChv & "2"

                    msAuxChv = msAuxChv & Format(mdDtaEnt, "dd")

                    mvDV = mFunDigVerMod11(msAuxChv)

                    msAuxChv = msAuxChv & mvDV

                End If

                ' Number and series in the first page's receipt area. With mnFlaPrtFreCanh set,
                ' they print twice, centred in 2-unit boxes at X 8.05 and 18.1, with the series
                ' above the number. Otherwise they print once, in a 4.5-unit box at X 16.1.
                If mnIndPag = 1 Then

                    If mnFlaPrtFreCanh <> 0 Then

                        fonte = New Font("Arial", 7, FontStyle.Bold)

                        ' Val of an empty or non-numeric CodSerie is 0 as well, so those values
                        ' also print as ÚNICA.
                        If Val(gFunMostra(RdoCab, "CodSerie", "")) = 0 Then
                            msTex = "Série: ÚNICA"
                        Else
                            msTex = "Série: " + gFunMostra(RdoCab, "CodSerie", "")
                        End If

                        mpPct.Y = mnTop + 1.25 * gCen2Pix()
                        mpPct.X = mnLef + 8.05 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "C", e, False)

                        mpPct.Y = mnTop + 1.25 * gCen2Pix()
                        mpPct.X = mnLef + 18.1 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "C", e, False)

                        fonte = New Font(msFonte, 10, FontStyle.Bold)

                        msTex = gFunMostra(RdoCab, "CodNot", "")
                        mpPct.Y = mnTop + 1.6 * gCen2Pix()
                        mpPct.X = mnLef + 8.05 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "C", e, False)

                        mpPct.Y = mnTop + 1.6 * gCen2Pix()
                        mpPct.X = mnLef + 18.1 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "C", e, False)

                    Else
                        fonte = New Font(msFonte, 10, FontStyle.Bold)

                        msTex = gFunMostra(RdoCab, "CodNot", "")
                        mpPct.Y = mnTop + 0.9 * gCen2Pix()
                        mpPct.X = mnLef + 16.1 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, (4.5 * gCen2Pix()), fonte, Brushes.Black, "C", e, False)

                        fonte = New Font("Arial", 8, FontStyle.Bold)

                        If Val(gFunMostra(RdoCab, "CodSerie", "")) = 0 Then
                            msTex = "ÚNICA"
                        Else
                            msTex = gFunMostra(RdoCab, "CodSerie", "")
                        End If

                        mpPct.Y = mnTop + 1.4 * gCen2Pix()
                        mpPct.X = mnLef + 16.1 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, (4.5 * gCen2Pix()), fonte, Brushes.Black, "C", e, False)

                    End If

                End If

                ' The number, series and page counter in the main header box repeat on every page,
                ' including correction pages.
                fonte = New Font(msFonte, 10, FontStyle.Bold)

                msTex = gFunMostra(RdoCab, "CodNot", "")
                mpPct.Y = mnTop + 5.2 * gCen2Pix()
                mpPct.X = mnLef + 10.45 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, (4.5 * gCen2Pix()), fonte, Brushes.Black, "L", e, False)

                fonte = New Font(msFonte, 8, FontStyle.Bold)
                If Val(gFunMostra(RdoCab, "CodSerie", "")) = 0 Then
                    msTex = "ÚNICA"
                Else
                    msTex = gFunMostra(RdoCab, "CodSerie", "")
                End If
                mpPct.Y = mnTop + 5.6 * gCen2Pix()
                mpPct.X = mnLef + 10.65 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, (4.5 * gCen2Pix()), fonte, Brushes.Black, "L", e, False)

                fonte = New Font(msFonte, 9, FontStyle.Bold)

                ' The counter appears only when the pre-pass found more than one page. For
                ' example, the second page of three shows 002/003.
                If mnQtdPag > 1 Then
                    msTex = Format(mnIndPag, "000") + "/" + Format(mnQtdPag, "000")
                    mpPct.Y = mnTop + 5.95 * gCen2Pix()
                    mpPct.X = mnLef + 10.65 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, (4.5 * gCen2Pix()), fonte, Brushes.Black, "L", e, False)
                End If

                ' TipNot '1' prints 0, and any other value prints 1.
                If gFunMostra(RdoCab, "TipNot", "") = "1" Then
                    msTex = "0"
                Else
                    msTex = "1"
                End If

                mpPct.Y = mnTop + 4.27 * gCen2Pix()
                mpPct.X = mnLef + 11.7 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                ' With gParImpRasc set, the access key, the protocol or contingency text and both
                ' barcodes are left out.
                If Not gParImpRasc Then

                    fonte = New Font(msFonte, 7, FontStyle.Regular)

                    ' The 44-character key prints as 11 groups of four, with a double space after
                    ' the second group.
                    msTex = Mid(msChave, 1, 4) + " " + Mid(msChave, 5, 4) + "  " + Mid(msChave, 9, 4) + " " + Mid(msChave, 13, 4) + " " + Mid(msChave, 17, 4) + " " + Mid(msChave, 21, 4) + " " + Mid(msChave, 25, 4) + " " + Mid(msChave, 29, 4) + " " + Mid(msChave, 33, 4) + " " + Mid(msChave, 37, 4) + " " + Mid(msChave, 41, 4)
                    mpPct.Y = mnTop + 4.45 * gCen2Pix()
                    mpPct.X = mnLef + 12.52 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    If mnContig Then
                        ' Only the first 36 characters of the contingency code are shown, as 9
                        ' groups of four. The barcode call below receives the whole string.
                        msTex = Mid(msAuxChv, 1, 4) + " " + Mid(msAuxChv, 5, 4) + "  " + Mid(msAuxChv, 9, 4) + " " + Mid(msAuxChv, 13, 4) + " " + Mid(msAuxChv, 17, 4) + " " + Mid(msAuxChv, 21, 4) + " " + Mid(msAuxChv, 25, 4) + " " + Mid(msAuxChv, 29, 4) + " " + Mid(msAuxChv, 33, 4)
                        mpPct.Y = mnTop + 6.9 * gCen2Pix()
                        mpPct.X = mnLef + 13.22 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    Else

                        ' Without contingency, this area holds two centred lines of consultation
                        ' text in 320-unit boxes. Lower down, the protocol number prints followed
                        ' by its receipt time.
                        msTex = "Consulta de autenticidade no portal nacional da NF-e"

                        mpPct.Y = mnTop + 5.3 * gCen2Pix()
                        mpPct.X = mnLef + 12.32 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 320, fonte, Brushes.Black, "C", e, False)

                        msTex = "www.nfe.fazenda.gov.br/portal ou no site da Sefaz Autorizadora"

                        mpPct.Y = mnTop + 5.7 * gCen2Pix()
                        mpPct.X = mnLef + 12.32 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 320, fonte, Brushes.Black, "C", e, False)

                        ' Protocol number and receipt time, the time formatted day-first with
                        ' seconds.
                        msTex = gFunMostra(RdoCab, "vnProt", "") + " " + Format(gFunMostra(RdoCab, "dhRecbto", ""), "dd/MM/yyyy HH:mm:ss")

                        mpPct.Y = mnTop + 6.9 * gCen2Pix()
                        mpPct.X = mnLef + 13.22 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    End If

                    'CODIGO BARRA DA NOTA
                    mSubPrintCodBar128C(msChave, e, mnLef + 13.02 * gCen2Pix(), mnTop + 2.7 * gCen2Pix())

                    If mnContig Then
                        ' The second barcode carries the contingency code, placed below and
                        ' slightly right of the key's barcode.
                        mSubPrintCodBar128C(msAuxChv, e, mnLef + 13.42 * gCen2Pix(), mnTop + 5.1 * gCen2Pix())
                    End If

                End If

                'NOME DO EMITENTE
                fonte = New Font(msFonte, 8, FontStyle.Bold)
                msTex = msEmp_RazSoc
                mpPct.Y = mnTop + 2.77 * gCen2Pix()
                mpPct.X = mnLef + 3.8 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                fonte = New Font(msFonte, 6, FontStyle.Bold)

                'ENDERECO
                msTex = msEmp_End + " " + msEmp_Num + " " + msEmp_Cpl + " - " + msEmp_Bai + " - CEP:" + Mid(msEmp_CEP, 1, 5) + "-" + Mid(msEmp_CEP, 6, 3)
                mpPct.Y = mpPct.Y + 0.4 * gCen2Pix()
                mpPct.X = mnLef + 3.8 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                mnIni = mnIni + 0.3
                msTex = "MUNICÍPIO:" + msEmp_Cid + " - " + msEmp_EstEnt
                mpPct.Y = mpPct.Y + 0.3 * gCen2Pix()
                mpPct.X = mnLef + 3.8 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                'Telefone/Fax
                mnIni = mnIni + 0.3
                msTex = ""
                msTex = msTex + "FONE:" + msEmp_Fone
                ' The fax is appended to the phone line only when present.
                If msEmp_Fax <> "" Then
                    msTex = msTex + " FAX:" + msEmp_Fax
                End If
                mpPct.Y = mpPct.Y + 0.3 * gCen2Pix()
                mpPct.X = mnLef + 3.8 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                If msEmp_Email <> "" Then
                    mnIni = mnIni + 0.3
                    msTex = "EMail:" + msEmp_Email
                    mpPct.Y = mpPct.Y + 0.3 * gCen2Pix()
                    mpPct.X = mnLef + 3.8 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)
                End If

                If msEmp_Site <> "" Then
                    mnIni = mnIni + 0.3
                    msTex = "Site:" + msEmp_Site
                    mpPct.Y = mpPct.Y + 0.3 * gCen2Pix()
                    mpPct.X = mnLef + 3.8 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 5.7 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)
                End If

                fonte = New Font(msFonte, 8, FontStyle.Regular)

                ' NatOperacao stored on the note wins. Otherwise the NomCFO of the note's CFOP
                ' prints.
                If gFunMostra(RdoCab, "NatOperacao", "") <> "" Then
                    'NATUREZA DA OPERACAO
                    msTex = gFunMostra(RdoCab, "NatOperacao", "")
                Else
                    'CFO-CFOP
                    msTex = gFunMostra(RdoCab, "NomCFO", "")
                End If

                mpPct.Y = mnTop + 6.79 * gCen2Pix()
                mpPct.X = mnLef + 0.28 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                'I N S C R I C A O   E S T A D U A L
                If UCase(Trim(msEmp_EstEnt)) = "SP" Then
                    ' For SP, the IE prints as four dotted groups of three, so 123456789012
                    ' becomes 123.456.789.012. For other states it prints as stored.
                    msTex = Mid(msDocIES, 1, 3) + "." + Mid(msDocIES, 4, 3) + "." + Mid(msDocIES, 7, 3) + "." + Mid(msDocIES, 10, 3)
                Else
                    msTex = msDocIES
                End If

                mpPct.Y = mnTop + 7.64 * gCen2Pix()
                mpPct.X = mnLef + 0.28 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                msTex = gFunFormataCGCCPF(msCNPJCPFEnt)

                mpPct.Y = mnTop + 7.64 * gCen2Pix()
                mpPct.X = mnLef + 14 * gCen2Pix()
                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                ' Recipient, tax totals, transport and additional data print on the first page
                ' only. Later pages skip these blocks.
                If mnIndPag = 1 Then

                    '---------------------------------------------------------
                    'Imprime os dados de destinatario da nota
                    '---------------------------------------------------------
                    msTex = gFunMostra(RdoCab, "RazSoc", "")
                    mpPct.Y = mnTop + 8.91 * gCen2Pix()
                    mpPct.X = mnLef + 0.28 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunFormataCGCCPF(gFunMostra(RdoCab, "CodCgcCpf", ""))
                    mpPct.Y = mnTop + 8.91 * gCen2Pix()
                    mpPct.X = mnLef + 12.6 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = Format(gFunMostra(RdoCab, "DtaEnt", ""), "dd/MM/yyyy")
                    mpPct.Y = mnTop + 8.91 * gCen2Pix()
                    mpPct.X = mnLef + 17.93 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "EndNom", "")
                    sizeEnd = New SizeF()
                    sizeEnd = e.Graphics.MeasureString(msTex, fonte)
                    ' A street line wider than 9.9 units starts 0.16 units higher. Both cases
                    ' print it into a 9.9-unit width.
                    If sizeEnd.Width <= 9.9 * gCen2Pix() Then
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        mpPct.Y = mnTop + 9.76 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 9.9 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)
                    Else
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        mpPct.Y = mnTop + 9.6 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 9.9 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)
                    End If

                    msTex = gFunMostra(RdoCab, "EndBai", "")
                    mpPct.Y = mnTop + 9.76 * gCen2Pix()
                    mpPct.X = mnLef + 10.44 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' The recipient CEP is split as 12345-678 from its first eight characters.
                    msTex = Mid(gFunMostra(RdoCab, "EndCep", ""), 1, 5) + "-" + Mid(gFunMostra(RdoCab, "EndCep", ""), 6, 3)
                    mpPct.Y = mnTop + 9.76 * gCen2Pix()
                    mpPct.X = mnLef + 15.27 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' Departure date and time print only when mnFlaPrtDtaSai is set.
                    If mnFlaPrtDtaSai <> 0 Then
                        msTex = Format(gFunMostra(RdoCab, "DtaSai", ""), "dd/MM/yyyy")
                        mpPct.Y = mnTop + 9.76 * gCen2Pix()
                        mpPct.X = mnLef + 17.93 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)
                    End If

                    msTex = gFunMostra(RdoCab, "EndCid", "")
                    mpPct.Y = mnTop + 10.61 * gCen2Pix()
                    mpPct.X = mnLef + 0.28 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "NumTel", "")
                    mpPct.Y = mnTop + 10.61 * gCen2Pix()
                    mpPct.X = mnLef + 7.39 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "EndUF", "")
                    mpPct.Y = mnTop + 10.61 * gCen2Pix()
                    mpPct.X = mnLef + 11.45 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "CodReg", "")
                    mpPct.Y = mnTop + 10.61 * gCen2Pix()
                    mpPct.X = mnLef + 12.59 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' The departure time prints with ':00' appended, so '14:30' becomes
                    ' '14:30:00'.
                    If mnFlaPrtDtaSai And gFunMostra(RdoCab, "HorSai", "") <> "" Then
                        msTex = gFunMostra(RdoCab, "HorSai", "") + ":00"
                        mpPct.Y = mnTop + 10.61 * gCen2Pix()
                        mpPct.X = mnLef + 17.93 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)
                    End If

                    'CALCULO DO IMPOSTO
                    msTex = Format(gFunMostra(RdoCab, "ValorBaseICMS", 0), "#,##0.00")
                    mpPct.Y = mnTop + 13.08 * gCen2Pix()
                    mpPct.X = mnLef + 4.01 * gCen2Pix()
                    ' Width 0 with alignment "R" makes X the right edge of the value. All money
                    ' fields in these rows are right-aligned this way.
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    msTex = Format(gFunMostra(RdoCab, "VlrICMS", 0), "#,##0.00")
                    mpPct.Y = mnTop + 13.08 * gCen2Pix()
                    mpPct.X = mnLef + 8.07 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    msTex = Format(gFunMostra(RdoCab, "VlrBaseICMSSub", 0), "#,##0.00")
                    mpPct.Y = mnTop + 13.08 * gCen2Pix()
                    mpPct.X = mnLef + 12.13 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    msTex = Format(gFunMostra(RdoCab, "VlrICMSSub", 0), "#,##0.00")
                    mpPct.Y = mnTop + 13.08 * gCen2Pix()
                    mpPct.X = mnLef + 16.19 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    ' In mode 2, the grouped-lines sum replaces ValorTotalProd as the product
                    ' total.
                    If mnFlaTotDev = 2 Then
                        msTex = Format(mnSubTot, "#,##0.00")
                    Else
                        msTex = Format(gFunMostra(RdoCab, "ValorTotalProd", 0), "#,##0.00")
                    End If
                    mpPct.Y = mnTop + 13.08 * gCen2Pix()
                    mpPct.X = mnLef + 19.9 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    ' mnFlaImpFat = 1 selects a seven-field row that starts with VlrII. Any other
                    ' value drops VlrII and spreads the remaining six fields over the same width.
                    If mnFlaImpFat = 1 Then

                        msTex = Format(gFunMostra(RdoCab, "VlrII", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 2.98 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrFrete", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 5.81 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrSeguro", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 8.64 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrDesc", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 11.47 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrOutros", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 14.3 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrIPI", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 17.13 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        ' Note total. Mode 2 shows only mnSubTot. Otherwise it shows VlrTotal plus
                        ' mnSubTot when grouped lines exist, so a total of 500 with 35.43 in
                        ' grouped lines shows 535.43.
                        If mnFlaTotDev = 2 Then
                            msTex = Format(mnSubTot, "#,##0.00")
                        ElseIf mnSubTot = 0 Then
                            msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00")
                        Else
                            msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0) + mnSubTot, "#,##0.00")
                        End If
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 19.9 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    Else

                        msTex = Format(gFunMostra(RdoCab, "VlrFrete", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 3.25 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrSeguro", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 6.55 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrDesc", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 9.85 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrOutros", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 13.15 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        msTex = Format(gFunMostra(RdoCab, "VlrIPI", 0), "#,##0.00")
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 16.45 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        If mnFlaTotDev = 2 Then
                            msTex = Format(mnSubTot, "#,##0.00")
                        ElseIf mnSubTot = 0 Then
                            msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00")
                        Else
                            msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0) + mnSubTot, "#,##0.00")
                        End If
                        mpPct.Y = mnTop + 13.93 * gCen2Pix()
                        mpPct.X = mnLef + 19.9 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    End If

                    ' Kept for the installment block, which needs the invoice value and the QtdFat
                    ' count after this reader is closed.
                    mnVlrFatura = gFunMostra(RdoCab, "VlrFatura", 0)
                    mnVlrTotal = gFunMostra(RdoCab, "VlrTotal", 0)
                    mnQtdFat = CInt(gFunMostra(RdoCab, "QtdFat", 0))

                    'TRANSPORTADOR
                    msTex = gFunMostra(RdoCab, "FreNom", "")
                    mpPct.Y = mnTop + 15.23 * gCen2Pix()
                    mpPct.X = mnLef + 0.28 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' An empty FreCta or a value of 1 prints 0, 2 prints 1, and any other value
                    ' prints nothing.
                    If gFunMostra(RdoCab, "FreCta", "") = "" Then
                        msTex = "0"
                    ElseIf gFunMostra(RdoCab, "FreCta", "") = 1 Then
                        msTex = "0"
                    ElseIf gFunMostra(RdoCab, "FreCta", "") = 2 Then
                        msTex = "1"
                    Else
                        msTex = ""
                    End If
                    mpPct.Y = mnTop + 15.11 * gCen2Pix()
                    mpPct.X = mnLef + 11.55 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FrePlaca", "")
                    mpPct.Y = mnTop + 15.23 * gCen2Pix()
                    mpPct.X = mnLef + 13.87 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreUfPlaca", "")
                    mpPct.Y = mnTop + 15.23 * gCen2Pix()
                    mpPct.X = mnLef + 16.16 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunFormataCGCCPF(gFunMostra(RdoCab, "FreCGCCPF", ""))
                    mpPct.Y = mnTop + 15.23 * gCen2Pix()
                    mpPct.X = mnLef + 17.22 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreEndNom", "")
                    mpPct.Y = mnTop + 16.08 * gCen2Pix()
                    mpPct.X = mnLef + 0.28 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreEndMun", "")
                    mpPct.Y = mnTop + 16.08 * gCen2Pix()
                    mpPct.X = mnLef + 9.33 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreEndUf", "")
                    mpPct.Y = mnTop + 16.08 * gCen2Pix()
                    mpPct.X = mnLef + 16.16 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreIE", "")
                    mpPct.Y = mnTop + 16.08 * gCen2Pix()
                    mpPct.X = mnLef + 17.22 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' Volume count with two decimals; the weights below use three.
                    msTex = Format(gFunMostra(RdoCab, "FreQtd", 0), "0.00")
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 2.67 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    msTex = gFunMostra(RdoCab, "FreEsp", "")
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 3.23 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = gFunMostra(RdoCab, "FreMarca", "")
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 6.28 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    ' With mnFlaPrtNfFrete = 1, the volume-number field shows the note number
                    ' instead of FreNum.
                    If mnFlaPrtNfFrete = 1 Then
                        msTex = msCodNot
                    Else
                        msTex = gFunMostra(RdoCab, "FreNum", "")
                    End If
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 9.33 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                    msTex = Format(gFunMostra(RdoCab, "PesBru", 0), "0.000")
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 16.95 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    msTex = Format(gFunMostra(RdoCab, "PesLiq", 0), "0.000")
                    mpPct.Y = mnTop + 16.93 * gCen2Pix()
                    mpPct.X = mnLef + 19.9 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                    'DADOS ADICIONAIS
                    fonte = New Font(msFonte, 6, FontStyle.Regular)

                    ' Additional data: ObsNatOpe through gFunTrataObs, followed by ObsNota when
                    ' gParNfeImpDadAdic is set. Without ObsNatOpe, ObsNota prints alone under the
                    ' same flag. A delivery address, when present, goes in front on its own line.
                    If gFunTrataObs(gFunMostra(RdoCab, "ObsNatOpe", "")) <> "" Then
                        If gParNfeImpDadAdic <> 0 Then
                            msTex = gFunTrataObs(gFunMostra(RdoCab, "ObsNatOpe", "")) + vbNewLine + gFunTrataObs(gFunMostra(RdoCab, "ObsNota", ""))
                        Else
                            msTex = gFunTrataObs(gFunMostra(RdoCab, "ObsNatOpe", ""))
                        End If
                    ElseIf gParNfeImpDadAdic <> 0 Then
                        msTex = gFunMostra(RdoCab, "ObsNota", "")
                    Else
                        msTex = ""
                    End If

                    If msEndNomEnt <> "" Then
                        msTex = "End. Entrega: " + msEndNomEnt + vbNewLine + msTex
                    End If

                    mpPct.Y = mnTop + 26.66 * gCen2Pix()
                    mpPct.X = mnLef + 0.31 * gCen2Pix()
                    gfunPrintTexto(msTex, mpPct, 12 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                End If

            End If

            ' Closes the note query. The installment queries below reuse the reader.
            RdoCab.Close()

            '       F A T U R A S
            If mnIndPag = 1 AndAlso (mnFlaImpFatura And (mnQtdFat >= 1) And Not (mnFlaTotDev = 2)) Then

                ' Installments from both sources, ordered by date. The block runs only on the
                ' first page, when mnFlaImpFatura is set, QtdFat is at least one and the note is
                ' not in mode 2.
                sSql = ""
                sSql = sSql & "SELECT "
                sSql = sSql & "   FinOprRecCobr.SeuNum , "
                sSql = sSql & "   FinOprRecCobr.Data, "
                sSql = sSql & "   FinOprRecCobr.Valor "
                sSql = sSql & "FROM "
                sSql = sSql & "   stMovNotaVda "
                sSql = sSql & "   LEFT JOIN StMovPedVenda "
                sSql = sSql & "      ON StMovPedVenda.SeqEmp = stMovNotaVda.SeqEmpOrc AND "
                sSql = sSql & "         StMovPedVenda.CodLoj = stMovNotaVda.CodLojOrc AND "
                sSql = sSql & "         StMovPedVenda.CodMov = stMovNotaVda.CodMovOrc "

                sSql = sSql & "   LEFT JOIN FinOprRecCobr "
                sSql = sSql & "     ON FinOprRecCobr.SeqEmp = stMovNotaVda.SeqEmp AND "
                sSql = sSql & "        FinOprRecCobr.CodLoj = stMovNotaVda.CodLoj AND "
                sSql = sSql & "        ( "
                sSql = sSql & "          ( "
                sSql = sSql & "            StMovPedVenda.SeqReg IS NULL AND "
                sSql = sSql & "            SUBSTRING(FinOprRecCobr.CodRec,1,2) = 'NF' AND "
                sSql = sSql & "            CONVERT(int,SUBSTRING(FinOprRecCobr.CodRec,3,8)) = stMovNotaVda.SeqReg "
                sSql = sSql & "          ) OR ( "
                sSql = sSql & "            StMovPedVenda.SeqReg IS NOT NULL AND "
                sSql = sSql & "            SUBSTRING(FinOprRecCobr.CodRec,1,2) = 'PV' AND "
                sSql = sSql & "            CONVERT(int, SUBSTRING(FinOprRecCobr.CodRec,3,7)) = StMovPedVenda.SeqReg "
                sSql = sSql & "          ) "
                sSql = sSql & "        ) "

                sSql = sSql & "WHERE "
                sSql = sSql & "    stMovNotaVda.SeqReg = " & Trim(mnSeqRegImp) & " AND "
                sSql = sSql & "    COALESCE(FinOprRecCobr.Valor,0) <> 0 "

                sSql = sSql & " "
                sSql = sSql & "UNION "
                sSql = sSql & " "
                sSql = sSql & "SELECT  "
                sSql = sSql & "   StMovFatura.SeuNum,  "
                sSql = sSql & "   StMovFatura.Data,  "
                sSql = sSql & "   StMovFatura.Valor  "
                sSql = sSql & "FROM "
                sSql = sSql & "   StMovFatura "
                sSql = sSql & "WHERE "
                sSql = sSql & "   StMovFatura.SeqNot = " & Trim(mnSeqRegImp) & "  "
                sSql = sSql & "ORDER BY "
                sSql = sSql & "   Data "

                If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                    ' mnConFat numbers the current row from 1. mnSomParFat and mnQtdParFat total
                    ' and count the rows. mnSomVlrParFat sums the split values already printed, so
                    ' the last row can take the remainder.
                    Dim mnConFat As Integer = 1, mnVlrFatParc As Single = 0, mnSomParFat As Single = 0, mnQtdParFat As Integer = 0, mnSomVlrParFat As Single = 0

                    ' The first pass only totals and counts the rows, because the split rule needs
                    ' both before the first row prints.
                    Do While RdoCab.Read
                        mnSomParFat = mnSomParFat + gFunMostra(RdoCab, "Valor", 0)
                        mnQtdParFat = mnQtdParFat + 1
                    Loop

                    RdoCab.Close()

                    ' Reopens the same query to print the rows.
                    gSubOpenDynaset(gDbSys, sSql, RdoCab)

                    ' The list starts at 11.51 units down. Each column has a number, a date and a
                    ' value right-aligned 4.5 units from the column's left edge.
                    mnPrtIniVIP1 = mnTop + 11.51 * gCen2Pix()

                    mnPosItens = mnLef + 0.5 * gCen2Pix()

                    '   FONTE LISTA DE FATURAS
                    fonte = New Font(msFonte, 7, FontStyle.Regular)

                    Do While RdoCab.Read

                        msTex = gFunMostra(RdoCab, "SeuNum", "")
                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnPosItens
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        msTex = Format(gFunMostra(RdoCab, "Data", ""), "dd/MM/yyyy")
                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnPosItens + 1.3 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 2 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        ' When the rows' sum differs from VlrFatura at one decimal, the invoice
                        ' value is split evenly and the last row takes the remainder. For example,
                        ' 100 over three rows prints 33.33, 33.33 and 33.34. The division happens
                        ' only inside the loop, where the count is at least 1.
                        If Math.Round(mnSomParFat, 1) <> Math.Round(mnVlrFatura, 1) Then

                            mnVlrFatParc = Math.Round(mnVlrFatura / mnQtdParFat, 2)

                            If mnConFat = mnQtdParFat Then
                                mnVlrFatParc = mnVlrFatura - mnSomVlrParFat
                            Else
                                mnSomVlrParFat = mnSomVlrParFat + mnVlrFatParc
                            End If

                            msTex = "R$" + Format(mnVlrFatParc, "#,##0.00")

                        Else
                            msTex = "R$" + Format(gFunMostra(RdoCab, "Valor", 0), "#,##0.00")
                        End If

                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnPosItens + 4.5 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                        ' Rows are 0.26 units apart, so a column holds three, at 11.51, 11.77 and
                        ' 12.03. The next row would be at 12.29, past 12.2, so the list moves 5
                        ' units right and back to the top.
                        mnPrtIniVIP1 = mnPrtIniVIP1 + 0.26 * gCen2Pix()

                        If mnPrtIniVIP1 > mnTop + 12.2 * gCen2Pix() Then
                            mnPrtIniVIP1 = mnTop + 11.51 * gCen2Pix()
                            mnPosItens = mnPosItens + 5 * gCen2Pix()
                        End If

                        mnConFat = mnConFat + 1
                    Loop

                    RdoCab.Close()

                End If

            End If

            ' Item page: regular items from the resume point, then grouped lines, then the notes,
            ' then the switch to correction pages when events exist.
            If Not mnFlaImpCCe Then

                ' Printing query. It uses the same sources and filters as the pre-pass, plus the
                ' per-item tax columns, the MVA and three CFOP candidates. It is limited to
                ' SeqOrdDoc from mnSeqOrdImp onward.
                If mnFlaImpFam Then

                    sSql = ""
                    sSql = sSql & "SELECT  "
                    sSql = sSql & "    StMovItemVda.SeqOrdDoc AS SeqOrdDoc,"
                    sSql = sSql & "    StMovItemVda.CodMat    AS CodMat,"
                    sSql = sSql & "    StMovItemVda.CodMat    AS CodInt,"
                    sSql = sSql & "    StMovItemVda.Descricao AS Descricao, "
                    sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt,"
                    sSql = sSql & "    StMovItemVda.SitTrib   AS SitTrib,"
                    sSql = sSql & "    StMovItemVda.UN        AS UN, "
                    sSql = sSql & "    StMovItemVda.Qtde      AS Qtde, "
                    sSql = sSql & "    StMovItemVda.VlrUnit   AS VlrUnit, "
                    sSql = sSql & "    StMovItemVda.VlrTotal  AS VlrTotal, "
                    sSql = sSql & "    StMovItemVda.vlrBase   AS vlrBase, "
                    sSql = sSql & "    StMovItemVda.VlrIcms   AS VlrIcms, "
                    sSql = sSql & "    StMovItemVda.PerIcms   AS PerIcms, "
                    sSql = sSql & "    StMovItemVda.VlrIPI    AS VlrIPI, "
                    sSql = sSql & "    StMovItemVda.PerIPI    AS PerIPI, "
                    ' MVA comes from the item, otherwise from the classification's row for the
                    ' recipient state, otherwise from the classification itself.
                    sSql = sSql & "    COALESCE(StMovItemVda.VlrMVA, SysClasEst.VlrMVA, SysClasFiscal.VlrMVA) AS VlrMVA, "
                    sSql = sSql & "    StMovItemVda.AliICMSST, "
                    sSql = sSql & "    StMovItemVda.VlrBaseSub, "
                    sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                    sSql = sSql & "    SUBSTRING(StMovItemVda.codcfo,1,4)      as CodCfoIte, "
                    sSql = sSql & "    SUBSTRING(StMovNotaCST.CodCFOP,1,4)     as CodCfoCST, "
                    sSql = sSql & "    SUBSTRING(stMovNotaVda.CfoOpr,1,4)      as CodCfoNFE, "
                    sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0)) * StMovItemVda.PerIPI / 100 AS VlrTotalIPI  "

                    sSql = sSql & " FROM  "

                    sSql = sSql & "    stMovNotaVda  "

                    sSql = sSql & "    LEFT JOIN StMovItemVda "
                    sSql = sSql & "      ON StMovItemVda.TipMov =  'VDAF' AND "
                    sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                    sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                    sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                    sSql = sSql & "   LEFT JOIN SysClasFiscal "
                    sSql = sSql & "      ON SysClasFiscal.CodClas = StMovItemVda.ClasFis "

                    sSql = sSql & "   LEFT JOIN SysClasEst "
                    sSql = sSql & "      ON SysClasEst.CodClas = StMovItemVda.ClasFis AND "
                    sSql = sSql & "         SysClasEst.UF = '" & Replace(msDes_Estado, "'", "''") & "' "

                    sSql = sSql & "    LEFT JOIN StMovNotaCST  "
                    sSql = sSql & "      ON StMovNotaCST.SeqRegNot = stMovNotaVda.SeqReg AND "
                    ' CST link: a three-character SitTrib keeps its last two characters, so '040'
                    ' gives '40'. A blank SitTrib becomes '00' and '01' becomes '10'.
                    ' Two-character values pass unchanged, and anything else becomes '00'.
                    sSql = sSql & "         StMovNotaCST.CodCST = CASE "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 3 THEN SUBSTRING(StMovItemVda.SitTrib,2,2) "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '' THEN '00' "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '01' THEN '10' "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 2 THEN StMovItemVda.SitTrib "
                    sSql = sSql & "                                    ELSE '00' "
                    sSql = sSql & "                                  END "

                    sSql = sSql & " WHERE  "
                    sSql = sSql & "     stMovNotaVda.SeqReg     =  " & Trim(mnSeqRegImp) & " AND "
                    ' Resume point: rows from the item that did not fit on the previous page
                    ' onward.
                    sSql = sSql & "     StMovItemVda.SeqOrdDoc >=  " & mnSeqOrdImp & " "

                    sSql = sSql & " ORDER BY "
                    sSql = sSql & "     SeqOrdDoc"

                Else
                    sSql = ""
                    sSql = sSql & "SELECT  "
                    sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                    sSql = sSql & "    StCadPro.CodPrd AS CodMat, "
                    sSql = sSql & "    StCadPro.CodInt , "
                    If mnFlaImpDescricao = 1 Then
                        sSql = sSql & "    COALESCE(StCadPro.Descricao, StMovItemVda.Descricao)  AS Descricao, "
                    Else
                        sSql = sSql & "    COALESCE(StMovItemVda.Descricao, StCadPro.Descricao)  AS Descricao, "
                    End If
                    sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                    sSql = sSql & "    StMovItemVda.SitTrib AS SitTrib, "
                    sSql = sSql & "    StCadPro.UN,  "
                    sSql = sSql & "    StMovItemVda.Qtde,  "
                    sSql = sSql & "    StMovItemVda.VlrUnit, "
                    sSql = sSql & "    StMovItemVda.VlrTotal, "
                    sSql = sSql & "    StMovItemVda.vlrBase, "
                    sSql = sSql & "    StMovItemVda.VlrIcms, "
                    sSql = sSql & "    StMovItemVda.PerIcms, "
                    sSql = sSql & "    StMovItemVda.VlrIPI, "
                    sSql = sSql & "    StMovItemVda.PerIPI, "
                    sSql = sSql & "    COALESCE(StMovItemVda.VlrMVA, SysClasEst.VlrMVA, SysClasFiscal.VlrMVA) AS VlrMVA, "
                    sSql = sSql & "    StMovItemVda.AliICMSST, "
                    sSql = sSql & "    StMovItemVda.VlrBaseSub, "
                    sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                    sSql = sSql & "    SUBSTRING(StMovItemVda.codcfo,1,4)      as CodCfoIte, "
                    sSql = sSql & "    SUBSTRING(StMovNotaCST.CodCFOP,1,4)     as CodCfoCST, "
                    sSql = sSql & "    SUBSTRING(stMovNotaVda.CfoOpr,1,4)      as CodCfoNFE, "
                    sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0)) * StMovItemVda.PerIPI / 100 AS VlrTotalIPI "
                    sSql = sSql & " FROM  "
                    sSql = sSql & "    stMovNotaVda  "
                    sSql = sSql & "    LEFT JOIN StMovItemVda "
                    sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                    sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                    sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                    sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                    sSql = sSql & "    LEFT JOIN StCadPro "
                    sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "

                    sSql = sSql & "    LEFT JOIN SysClasFiscal "
                    ' SysClasFiscal prefers the product's ClasFis, and SysClasEst prefers the
                    ' item's. Each falls back to the other.
                    sSql = sSql & "      ON SysClasFiscal.CodClas = COALESCE(StCadPro.ClasFis, StMovItemVda.ClasFis) "

                    sSql = sSql & "   LEFT JOIN SysClasEst "
                    sSql = sSql & "      ON SysClasEst.CodClas = COALESCE(StMovItemVda.ClasFis, StCadPro.ClasFis) AND "
                    sSql = sSql & "         SysClasEst.UF = '" & Replace(msDes_Estado, "'", "''") & "' "

                    sSql = sSql & "    LEFT JOIN StMovNotaCST  "
                    sSql = sSql & "      ON StMovNotaCST.SeqRegNot = stMovNotaVda.SeqReg AND "
                    sSql = sSql & "         StMovNotaCST.CodCST = CASE "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 3 THEN SUBSTRING(StMovItemVda.SitTrib,2,2) "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '' THEN '00' "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '01' THEN '10' "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 2 THEN StMovItemVda.SitTrib "
                    sSql = sSql & "                                    ELSE '00' "
                    sSql = sSql & "                                  END "

                    sSql = sSql & " WHERE  "
                    sSql = sSql & "     stMovNotaVda.SeqReg     =  " & Trim(mnSeqRegImp) & " AND "
                    sSql = sSql & "     StMovItemVda.SeqOrdDoc >=  " & mnSeqOrdImp & " AND "

                    sSql = sSql & "     COALESCE(StMovItemVda.CodMovSeq, 0) = 0 AND  "
                    sSql = sSql & "     StMovItemVda.CodMat <> '9999' AND       "
                    sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "

                    sSql = sSql & "  "
                    sSql = sSql & " UNION "
                    sSql = sSql & "  "

                    sSql = sSql & " SELECT  "
                    sSql = sSql & "    StMovItemVda.SeqOrdDoc, "
                    sSql = sSql & "    StMovItemVda.CodMat, "
                    sSql = sSql & "    StMovItemVda.CodMat AS CodInt, "
                    sSql = sSql & "    StMovItemVda.Descricao, "
                    sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                    sSql = sSql & "    StMovItemVda.SitTrib AS SitTrib, "
                    sSql = sSql & "    StMovItemVda.UN, "
                    sSql = sSql & "    StMovItemVda.Qtde, "
                    sSql = sSql & "    StMovItemVda.VlrUnit, "
                    sSql = sSql & "    StMovItemVda.VlrTotal, "
                    sSql = sSql & "    StMovItemVda.vlrBase, "
                    sSql = sSql & "    StMovItemVda.VlrIcms, "
                    sSql = sSql & "    StMovItemVda.PerIcms, "
                    sSql = sSql & "    StMovItemVda.VlrIPI, "
                    sSql = sSql & "    StMovItemVda.PerIPI, "
                    sSql = sSql & "    COALESCE(StMovItemVda.VlrMVA, SysClasEst.VlrMVA, SysClasFiscal.VlrMVA) AS VlrMVA, "
                    sSql = sSql & "    StMovItemVda.AliICMSST, "
                    sSql = sSql & "    StMovItemVda.VlrBaseSub, "
                    sSql = sSql & "    StMovItemVda.VlrIcmsSub, "
                    sSql = sSql & "    SUBSTRING(StMovItemVda.codcfo,1,4)      as CodCfoIte, "
                    sSql = sSql & "    SUBSTRING(StMovNotaCST.CodCFOP,1,4)     as CodCfoCST, "
                    sSql = sSql & "    SUBSTRING(stMovNotaVda.CfoOpr,1,4)      as CodCfoNFE, "
                    sSql = sSql & "    (StMovItemVda.VlrTotal + COALESCE(StMovItemVda.VlrFreteIPI,0) + COALESCE(StMovItemVda.VlrII,0)) * StMovItemVda.PerIPI / 100 AS VlrTotalIPI "

                    sSql = sSql & " FROM  "

                    sSql = sSql & "    stMovNotaVda  "

                    sSql = sSql & "    LEFT JOIN StMovItemVda "
                    sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                    sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                    sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                    sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "

                    sSql = sSql & "    LEFT JOIN SysClasFiscal "
                    sSql = sSql & "      ON SysClasFiscal.CodClas = StMovItemVda.ClasFis "

                    sSql = sSql & "   LEFT JOIN SysClasEst "
                    sSql = sSql & "      ON SysClasEst.CodClas = StMovItemVda.ClasFis AND "
                    sSql = sSql & "         SysClasEst.UF = '" & Replace(msDes_Estado, "'", "''") & "' "

                    sSql = sSql & "    LEFT JOIN StMovNotaCST  "
                    sSql = sSql & "      ON StMovNotaCST.SeqRegNot = stMovNotaVda.SeqReg AND "
                    sSql = sSql & "         StMovNotaCST.CodCST = CASE "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 3 THEN SUBSTRING(StMovItemVda.SitTrib,2,2) "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '' THEN '00' "
                    sSql = sSql & "                                    WHEN RTRIM(StMovItemVda.SitTrib) = '01' THEN '10' "
                    sSql = sSql & "                                    WHEN DATALENGTH(RTRIM(StMovItemVda.SitTrib)) = 2 THEN StMovItemVda.SitTrib "
                    sSql = sSql & "                                    ELSE '00' "
                    sSql = sSql & "                                  END "

                    sSql = sSql & " WHERE  "
                    sSql = sSql & "     stMovNotaVda.SeqReg    =  " & Trim(mnSeqRegImp) & " AND "
                    sSql = sSql & "     StMovItemVda.SeqOrdDoc >=  " & mnSeqOrdImp & " AND "

                    sSql = sSql & "     StMovItemVda.CodMat = '9999' AND       "
                    sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                    sSql = sSql & " ORDER BY "
                    sSql = sSql & "     StMovItemVda.SeqOrdDoc            "

                End If

                If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                    ' Items start at mnTopQuadProd on the first page and at mnTopQuadProd2 on
                    ' later pages.
                    If mnIndPag = 1 Then
                        mnPrtIniVIP1 = mnTop + mnTopQuadProd * gCen2Pix()
                    Else
                        mnPrtIniVIP1 = mnTop + mnTopQuadProd2 * gCen2Pix()
                    End If

                    ' Cleared so the grouped-lines block can tell whether any regular item printed
                    ' on this page.
                    mnPosItens = 0

                    '   FONTE DOS ITENS DA LISTA
                    fonte = New Font(msFonte, 7, FontStyle.Regular)

                    If mnFlaTotDev <> 2 Then

                        Do While RdoCab.Read

                            ' Stored before the fit test, so a row that does not fit is the first
                            ' one selected on the next page.
                            mnSeqOrdImp = Trim(gFunMostra(RdoCab, "SeqOrdDoc", 0))

                            If mnParImpNumProd = 0 Then
                                msTex = gFunMostra(RdoCab, "CodMat", "")
                            Else
                                msTex = gFunMostra(RdoCab, "CodInt", "")
                            End If

                            'Calcula se o tamanho estoura
                            mnY = mnPrtIniVIP1

                            If gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) > gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) Then
                                mnY += gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                            Else
                                mnY += gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                            End If

                            mnSubTot2 = 0
                            ' A row that will carry an additional-data line needs 0.4 more units
                            ' to fit.
                            If mnFlaPrtDadAdic <> 0 And gFunMostra(RdoCab, "VlrIcmsSub", 0) <> 0 Then
                                mnSubTot2 = 0.4 * gCen2Pix()
                            End If

                            ' Ends the page before any part of the row that does not fit is drawn.
                            If mnY + mnSubTot2 > mnTop + mnBotQuadProd * gCen2Pix() Then
                                e.HasMorePages = True
                                RdoCab.Close()
                                Exit Sub
                            End If

                            'Imprime a linha do item
                            '------------------------
                            If Not (gFunMostra(RdoCab, "CodMat", "") = "9999" And gFunMostra(RdoCab, "VlrTotal", 0) = 0) Then

                                ' Code '9999' rows with a zero total print only their description.
                                ' The code and every value cell stay blank, though a separator is
                                ' still drawn.
                                If mnParImpNumProd = 0 Then
                                    msTex = gFunMostra(RdoCab, "CodMat", "")
                                Else
                                    msTex = gFunMostra(RdoCab, "CodInt", "")
                                End If

                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + 0.28 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, mnPrtLarCod, fonte, Brushes.Black, "L", e, False)

                                mnPosItens = mpPct.Y
                            End If

                            '   DESCRICAO
                            msTex = gFunMostra(RdoCab, "Descricao", "")
                            mpPct.Y = mnPrtIniVIP1
                            mpPct.X = mnLef + mnPrtIniVDe + 0.1 * gCen2Pix()
                            gfunPrintTexto(msTex, mpPct, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                            If mnPosItens < mpPct.Y Then mnPosItens = mpPct.Y

                            If Not (gFunMostra(RdoCab, "CodMat", "") = "9999" And gFunMostra(RdoCab, "VlrTotal", 0) = 0) Then

                                msTex = gFunMostra(RdoCab, "CodClasExt", "")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCFi + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                ' COD SIT TRIBUTARIA
                                If gFunMostra(RdoCab, "SitTrib", "") = "" Then
                                    ' An empty SitTrib prints as '000'.
                                    msTex = "000"
                                Else
                                    msTex = gFunMostra(RdoCab, "SitTrib", "")
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCst + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                ' CFOP: the item's own, else the one linked through its CST, else
                                ' the note's, else msCodCla.
                                If gFunMostra(RdoCab, "CodCfoIte", "") <> "" Then
                                    msTex = gFunMostra(RdoCab, "CodCfoIte", "")
                                ElseIf gFunMostra(RdoCab, "CodCfoCST", "") <> "" Then
                                    msTex = gFunMostra(RdoCab, "CodCfoCST", "")
                                ElseIf gFunMostra(RdoCab, "CodCfoNFE", "") <> "" Then
                                    msTex = gFunMostra(RdoCab, "CodCfoNFE", "")
                                Else
                                    msTex = msCodCla
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCfo + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                msTex = gFunMostra(RdoCab, "UN", "")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniUND + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                If mnQtdCas3 <> 0 Then
                                    msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0." & gFunString("0", mnQtdCas3)))
                                Else
                                    msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0"))
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                ' Right-aligned values end 0.1 units before the next column
                                ' starts, which keeps them inside their own column. The quantity
                                ' ends at the unit-value start, the unit value at the total start,
                                ' and so on up to the IPI rate at the table's right edge.
                                mpPct.X = mnLef + mnPrtIniVUn - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Trim(Format(gFunMostra(RdoCab, "VlrUnit", 0), "#,##0." & gFunString("0", gParNfeDecVlrUnit)))
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVTo - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniBIc - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Format(gFunMostra(RdoCab, "vlrBase", 0), "#,##0.00")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniIcm - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                ' ICMS value: the stored one when PerIcms is 0 and VlrIcms is not.
                                ' Otherwise it is vlrBase × PerIcms / 100, so a base of 200 at 12%
                                ' prints 24.00.
                                If gFunMostra(RdoCab, "PerIcms", 0) = 0 And gFunMostra(RdoCab, "VlrIcms", 0) <> 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "vlrIcms", 0), "#,##0.00")
                                Else
                                    msTex = Format(gFunMostra(RdoCab, "vlrBase", 0) * gFunMostra(RdoCab, "PerIcms", 0) / 100, "#,##0.00")
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVIP - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                ' IPI value: computed from PerIPI when PerIPI is set, else the
                                ' stored VlrIPI when it is nonzero. With neither, the cell stays
                                ' empty.
                                If gFunMostra(RdoCab, "PerIPI", 0) <> 0 Then
                                    msTex = Format(Math.Round(gFunMostra(RdoCab, "VlrTotalIPI", 0), 2), "#,##0.00")
                                    mpPct.Y = mnPrtIniVIP1
                                    mpPct.X = mnLef + mnPrtIniAIc - 0.1 * gCen2Pix()
                                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)
                                ElseIf gFunMostra(RdoCab, "VlrIPI", 0) <> 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "VlrIPI", 0), "#,##0.00")
                                    mpPct.Y = mnPrtIniVIP1
                                    mpPct.X = mnLef + mnPrtIniAIc - 0.1 * gCen2Pix()
                                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)
                                End If

                                mpPct.Y = mnPrtIniVIP1
                                ' ICMS rate with gParNfeDecICMS decimals. When decimals are shown,
                                ' it is right-aligned on the column edge itself, without the 0.1
                                ' inset.
                                If gParNfeDecICMS = 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "PerIcms", 0), "0")
                                    mpPct.X = mnLef + mnPrtIniAIp - 0.1 * gCen2Pix()
                                Else
                                    msTex = Format(gFunMostra(RdoCab, "PerIcms", 0), "0." & gFunString("0", gParNfeDecICMS))
                                    mpPct.X = mnLef + mnPrtIniAIp
                                End If
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                If gFunMostra(RdoCab, "PerIPI", 0) <> 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "PerIPI", 0), "0")
                                    mpPct.Y = mnPrtIniVIP1
                                    mpPct.X = mnLef + 20.1 * gCen2Pix() - 0.1 * gCen2Pix()
                                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)
                                End If

                            End If

                            ' Grey separators: black at alpha 96, one unit wide.
                            penLinha = New Pen(Color.FromArgb(96, 0, 0, 0), 1)

                            ' Additional-data line for an item with ICMS-ST. Column separators run
                            ' from just above the row to below its cells, and the ST detail prints
                            ' under them. A full-width separator follows the detail, before the
                            ' row's own separator.
                            If mnFlaPrtDadAdic <> 0 And gFunMostra(RdoCab, "VlrIcmsSub", 0) <> 0 Then

                                mnLinTop = mnPrtIniVIP1 - 0.1 * gCen2Pix()
                                mnLinBot = mnPosItens + 0.3 * gCen2Pix()

                                mnIni = mnLef + mnPrtIniVDe
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniCFi
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniCst
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniCfo
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniUND
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniQtd
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniVUn
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniVTo
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniBIc
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniIcm
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniVIP
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniAIc
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)
                                mnIni = mnLef + mnPrtIniAIp
                                e.Graphics.DrawLine(penLinha, mnIni, mnLinTop, mnIni, mnLinBot)

                                fonte = New Font(msFonte, 6, FontStyle.Regular)

                                ' ST detail: MVA, ST base, the note's mnAliICMSNF rate and the ST
                                ' value, in a 6-point font that is set back to 7 right after.
                                msTex = "Dados Adicionais: MVA: " + Format(gFunMostra(RdoCab, "VlrMVA", 0), "0.00") + "% Valor Base ST: R$" + Format(gFunMostra(RdoCab, "VlrBaseSub", 0), "#,##0.00") + " ICMS-ST(%) " + Format(mnAliICMSNF, "0.00") + "% Valor ICMS ST: R$" + Format(gFunMostra(RdoCab, "VlrIcmsSub", 0), "#,##0.00")
                                mpPct.Y = mnPosItens + 0.37 * gCen2Pix()
                                mpPct.X = mnLef + 0.28 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 500, fonte, Brushes.Black, "L", e, False)
                                fonte = New Font(msFonte, 7, FontStyle.Regular)

                                mnPrtIniVIP1 = mnPosItens + 0.3 * gCen2Pix()
                                mnIni = mnLef + 0.25 * gCen2Pix()
                                mnFim = mnLef + 20.1 * gCen2Pix()
                                e.Graphics.DrawLine(penLinha, mnIni, mnPrtIniVIP1, mnFim, mnPrtIniVIP1)

                                ' Moves the row's bottom past the detail text, using the 0.4 units
                                ' the fit test reserved.
                                mnPosItens = mnPosItens + 0.4 * gCen2Pix()

                            End If

                            ' Draws a separator 0.3 units below the row's tallest cell across the
                            ' full width; the next row starts 0.4 units below that cell.
                            mnPrtIniVIP1 = mnPosItens + 0.3 * gCen2Pix()
                            mnIni = mnLef + 0.25 * gCen2Pix()
                            mnFim = mnLef + 20.1 * gCen2Pix()
                            e.Graphics.DrawLine(penLinha, mnIni, mnPrtIniVIP1, mnFim, mnPrtIniVIP1)
                            mnPrtIniVIP1 = mnPosItens + 0.4 * gCen2Pix()

                        Loop
                    End If

                    ' All regular items are printed. From now on, a call that continues with
                    ' grouped lines or notes selects no item whose SeqOrdDoc is below 10000.
                    mnSeqOrdImp = "10000"

                    If mnFlaTotDev = 1 Or mnFlaTotDev = 2 Then

                        sSql = ""
                        sSql = sSql & "SELECT  "
                        sSql = sSql & "    StCadPro.CodPrd AS CodMat, "
                        sSql = sSql & "    StCadPro.CodInt , "
                        sSql = sSql & "    StCadPro.Descricao  AS Descricao, "
                        sSql = sSql & "    COALESCE(SysClasFiscal.CodClasExt ,'') AS CodClasExt, "
                        sSql = sSql & "    StCadPro.SitTrib AS SitTrib, "
                        sSql = sSql & "    StCadPro.UN,  "
                        sSql = sSql & "    ROUND(SUM(StMovItemVda.Qtde),1) AS Qtde,  "
                        sSql = sSql & "    ROUND(MAX(StMovItemVda.VlrUnit),3) AS VlrUnit, "
                        sSql = sSql & "    ROUND(SUM(StMovItemVda.Qtde),1) * ROUND(MAX(StMovItemVda.VlrUnit),3) AS VlrTotal, "
                        sSql = sSql & "    0        AS PerIcms, "
                        sSql = sSql & "    0        AS PerIPI, "
                        sSql = sSql & "    0        AS vlrMVA, "
                        sSql = sSql & "    0        AS vlrBase, "
                        sSql = sSql & "    0        AS vlrICMS, "
                        sSql = sSql & "    0        AS vlrBaseSub, "
                        sSql = sSql & "    0        AS vlrICMSSub, "
                        sSql = sSql & "    0        AS vlrBaseSubCpa, "
                        sSql = sSql & "    0        AS vlrICMSSubCpa, "
                        sSql = sSql & "    0        AS vlrDesconto, "
                        sSql = sSql & "    0        AS vlrFrete, "
                        sSql = sSql & "    0        AS vlrSeguro, "
                        sSql = sSql & "    0        AS vlrOutro, "
                        sSql = sSql & "    0        AS FlaNaoTot, "
                        If mnFlaTotDev = 2 Then
                            sSql = sSql & "    MAX(stMovNotaVda.CfoOpr)   AS CfoOprNot,"
                            sSql = sSql & "    MAX(stMovNotaVda.CfoOpr)   AS CfoOpr, "
                        Else
                            sSql = sSql & "    substring(MAX(stMovNotaVda.CfoOpr),1,1) + '902'   AS CfoOprNot,"
                            sSql = sSql & "    substring(MAX(stMovNotaVda.CfoOpr),1,1) + '902'   AS CfoOpr, "
                        End If
                        sSql = sSql & "    0         AS VlrTotalIPI "
                        sSql = sSql & " FROM  "
                        sSql = sSql & "    stMovNotaVda  "
                        sSql = sSql & "    LEFT JOIN StMovItemVda "
                        sSql = sSql & "      ON StMovItemVda.TipMov =  'VEND' AND "
                        sSql = sSql & "         StMovItemVda.SeqEmp = stMovNotaVda.SeqEmp AND "
                        sSql = sSql & "         StMovItemVda.CodLoj = stMovNotaVda.CodLoj AND "
                        sSql = sSql & "         StMovItemVda.CodMov = stMovNotaVda.CodMov  "
                        sSql = sSql & "    LEFT JOIN StCadPro "
                        sSql = sSql & "      ON StCadPro.CodPrd = StMovItemVda.CodMat  "
                        sSql = sSql & "    LEFT JOIN SysClasFiscal "
                        sSql = sSql & "      ON SysClasFiscal.CodClas = StCadPro.ClasFis "
                        sSql = sSql & " WHERE  "
                        sSql = sSql & "     stMovNotaVda.SeqReg =  " & Trim(mnSeqRegImp) & " AND "
                        ' Resume key: grouped lines are ordered by trimmed description plus code
                        ' and restart from msDescComp. The loop updates msDescComp for each row
                        ' before its fit test.
                        sSql = sSql & "     RTRIM(StCadPro.Descricao) + RTRIM(StCadPro.CodPrd) >= '" & Replace(Trim(msDescComp), "'", "''") & "' AND "
                        sSql = sSql & "     StMovItemVda.CodMat <> '9999' AND       "
                        sSql = sSql & "     COALESCE(StMovItemVda.CodMovSeq, 0) <> 0 AND  "
                        sSql = sSql & "     COALESCE(StMovItemVda.FlaServ,0) = 0 "
                        sSql = sSql & "GROUP BY "
                        sSql = sSql & "     StCadPro.CodPrd, "
                        sSql = sSql & "     StCadPro.CodInt, "
                        sSql = sSql & "     StCadPro.Descricao, "
                        sSql = sSql & "     SysClasFiscal.CodClasExt, "
                        sSql = sSql & "     StCadPro.SitTrib, "
                        sSql = sSql & "     StCadPro.UN "
                        sSql = sSql & "ORDER BY "
                        sSql = sSql & "     RTRIM(StCadPro.Descricao) + RTRIM(StCadPro.CodPrd) "

                        If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then

                            ' On the first page, or below regular items printed on this page,
                            ' the grouped lines start after an extra separator. Otherwise they
                            ' start at the top of the box.
                            If mnIndPag = 1 Or mnPosItens <> 0 Then
                                mnPrtIniVIP1 = mnPrtIniVIP1 + 0.3 * gCen2Pix()
                                mnIni = mnLef + 0.25 * gCen2Pix()
                                mnFim = mnLef + 20.1 * gCen2Pix()
                                penLinha = New Pen(Color.FromArgb(96, 0, 0, 0), 1)
                                e.Graphics.DrawLine(penLinha, mnIni, mnPrtIniVIP1, mnFim, mnPrtIniVIP1)
                                mnPrtIniVIP1 = mnPrtIniVIP1 + 0.1 * gCen2Pix()
                            Else
                                mnPrtIniVIP1 = mnTop + mnTopQuadProd2 * gCen2Pix()
                            End If

                            fonte = New Font(msFonte, 7, FontStyle.Regular)

                            Do While RdoCab.Read

                                ' Stored before the fit test, so a line that does not fit is the
                                ' first one printed on the next page.
                                msDescComp = Trim(gFunMostra(RdoCab, "Descricao", "")) + Trim(gFunMostra(RdoCab, "CodMat", ""))

                                If mnParImpNumProd = 0 Then
                                    msTex = gFunMostra(RdoCab, "CodMat", "")
                                Else
                                    msTex = gFunMostra(RdoCab, "CodInt", "")
                                End If

                                'Calcula se o tamanho estoura
                                mnY = mnPrtIniVIP1

                                If gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) > gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False) Then
                                    mnY += gfunGetHeight(gFunMostra(RdoCab, "Descricao", ""), mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                                Else
                                    mnY += gfunGetHeight(msTex, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)
                                End If

                                If mnY > mnTop + mnBotQuadProd * gCen2Pix() Then
                                    e.HasMorePages = True
                                    RdoCab.Close()
                                    Exit Sub
                                End If

                                If mnParImpNumProd = 0 Then
                                    msTex = gFunMostra(RdoCab, "CodMat", "")
                                Else
                                    msTex = gFunMostra(RdoCab, "CodInt", "")
                                End If

                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + 0.28 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, mnPrtLarCod, fonte, Brushes.Black, "L", e, False)

                                mnPosItens = mpPct.Y

                                '   DESCRICAO
                                msTex = gFunMostra(RdoCab, "Descricao", "")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVDe + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                                If mnPosItens < mpPct.Y Then mnPosItens = mpPct.Y

                                msTex = gFunMostra(RdoCab, "CodClasExt", "")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCFi + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                If gFunMostra(RdoCab, "SitTrib", "") = "" Then
                                    ' For grouped lines, an empty SitTrib prints as '0400'.
                                    msTex = "0400"
                                Else
                                    msTex = gFunMostra(RdoCab, "SitTrib", "")
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCst + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                ' CFOP from the query: the note's own in mode 2, or its first
                                ' digit followed by '902' in mode 1.
                                msTex = Mid(gFunMostra(RdoCab, "CfoOpr", ""), 1, 4)
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniCfo + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                msTex = gFunMostra(RdoCab, "UN", "")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniUND + 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 600, fonte, Brushes.Black, "L", e, False)

                                If mnQtdCas3 <> 0 Then
                                    msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0." & gFunString("0", mnQtdCas3)))
                                Else
                                    msTex = Trim(Format(gFunMostra(RdoCab, "Qtde", 0), "0"))
                                End If
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVUn - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Trim(Format(gFunMostra(RdoCab, "VlrUnit", 0), "#,##0." & gFunString("0", gParNfeDecVlrUnit)))
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVTo - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Format(gFunMostra(RdoCab, "VlrTotal", 0), "#,##0.00")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniBIc - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                msTex = Format(gFunMostra(RdoCab, "vlrBase", 0), "#,##0.00")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniIcm - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                ' The query returns zeros for these columns. Base and ICMS print
                                ' as 0.00, the ICMS rate as 0, and the IPI cells stay empty.
                                msTex = Format(gFunMostra(RdoCab, "vlrBase", 0) * gFunMostra(RdoCab, "PerIcms", 0) / 100, "#,##0.00")
                                mpPct.Y = mnPrtIniVIP1
                                mpPct.X = mnLef + mnPrtIniVIP - 0.1 * gCen2Pix()
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                If gFunMostra(RdoCab, "PerIPI", 0) <> 0 Then
                                    msTex = Format(Math.Round(gFunMostra(RdoCab, "VlrTotalIPI", 0), 2), "#,##0.00")
                                    mpPct.Y = mnPrtIniVIP1
                                    mpPct.X = mnLef + mnPrtIniAIc - 0.1 * gCen2Pix()
                                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)
                                End If

                                mpPct.Y = mnPrtIniVIP1
                                If gParNfeDecICMS = 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "PerIcms", 0), "0")
                                    mpPct.X = mnLef + mnPrtIniAIp - 0.1 * gCen2Pix()
                                Else
                                    msTex = Format(gFunMostra(RdoCab, "PerIcms", 0), "0." & gFunString("0", gParNfeDecICMS))
                                    mpPct.X = mnLef + mnPrtIniAIp
                                End If
                                gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)

                                If gFunMostra(RdoCab, "PerIPI", 0) <> 0 Then
                                    msTex = Format(gFunMostra(RdoCab, "PerIPI", 0), "0")
                                    mpPct.Y = mnPrtIniVIP1
                                    mpPct.X = mnLef + 20.1 * gCen2Pix() - 0.1 * gCen2Pix()
                                    gfunPrintTexto(msTex, mpPct, 0, fonte, Brushes.Black, "R", e, False)
                                End If

                                penLinha = New Pen(Color.FromArgb(96, 0, 0, 0), 1)
                                mnPrtIniVIP1 = mnPosItens + 0.3 * gCen2Pix()
                                mnIni = mnLef + 0.25 * gCen2Pix()
                                mnFim = mnLef + 20.1 * gCen2Pix()
                                e.Graphics.DrawLine(penLinha, mnIni, mnPrtIniVIP1, mnFim, mnPrtIniVIP1)
                                mnPrtIniVIP1 = mnPosItens + 0.4 * gCen2Pix()

                            Loop
                            ' All grouped lines are printed: a key just past the last one keeps
                            ' a call that only continues the notes from printing it again.
                            msDescComp = msDescComp & "0"

                            RdoCab.Close()
                        End If

                    End If

                    ' Notes print in the description column below the last row. If they would pass
                    ' the point 0.3 units above the box bottom, the page ends, and the next call
                    ' prints them after whatever rows its queries still return.
                    If msObs <> "" Then

                        mnY = mnPrtIniVIP1
                        mnY += gfunGetHeight(msObs, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                        If mnY > mnTop + (mnBotQuadProd - 0.3) * gCen2Pix() Then
                            e.HasMorePages = True
                            RdoCab.Close()
                            Exit Sub
                        End If

                        msTex = msObs
                        mpPct.Y = mnPrtIniVIP1
                        mpPct.X = mnLef + mnPrtIniVDe + 0.1 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, mnPrtLarVDe, fonte, Brushes.Black, "L", e, False)

                    End If

                    RdoCab.Close()

                End If

                ' With correction events pending, the following calls print them instead of items.
                If mnTemCCe Then
                    mnFlaImpCCe = True
                    e.HasMorePages = True
                    Exit Sub
                End If

            Else

                '-----------------------------------------
                'Imprime a carta de correcao
                '-----------------------------------------
                sSql = ""
                ' Selects the next correction event after mnSeqEvento. ProxEvento is 1 when
                ' another qualifying event exists after it.
                sSql = sSql & "SELECT "
                sSql = sSql & "   A.*, "
                sSql = sSql & "   CASE "
                sSql = sSql & "      WHEN EXISTS (SELECT * FROM StMovNotaVdaEvento Y  "
                sSql = sSql & "                   WHERE "
                sSql = sSql & "                       Y.SeqRegNFe = " & Trim(mnSeqRegImp) & " AND "
                sSql = sSql & "                       Y.nSeqEvento > A.nSeqEvento AND "
                sSql = sSql & "                       Y.tpEvento = '110110' AND "
                sSql = sSql & "                       Y.FlaOK = 1) THEN 1 "
                sSql = sSql & "     ELSE 0 "
                sSql = sSql & "  END as ProxEvento "
                sSql = sSql & "FROM "
                sSql = sSql & "   StMovNotaVdaEvento A "
                sSql = sSql & "WHERE "
                sSql = sSql & "   A.SeqRegNFe = " & Trim(mnSeqRegImp) & " AND "
                sSql = sSql & "   A.nSeqEvento > " & Trim(mnSeqEvento) & " AND "
                sSql = sSql & "   A.tpEvento = '110110' AND "
                sSql = sSql & "   A.FlaOK = 1 "

                If gSubOpenDynaset(gDbSys, sSql, RdoCab) Then
                    If RdoCab.Read Then

                        ' Remembered so the next call starts after this event. A missing
                        ' nSeqEvento yields 99999.
                        mnSeqEvento = CInt(gFunMostra(RdoCab, "nSeqEvento", 99999))

                        fonte = New Font(msFonte, 8, FontStyle.Bold)

                        ' Event heading: type, sequence number, the "Carta de Correção" label and
                        ' the event time. Now is passed as the default for dhEvento.
                        msTex = "110110-" + Trim(gFunMostra(RdoCab, "nSeqEvento", 0)) + " - Carta de Correção - " + Format(gFunMostra(RdoCab, "dhEvento", Now), "dd/MM/yyyy HH:mm:ss")
                        mpPct.Y = mnTop + 9.78 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 8 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        ' Protocol, registration time and xMotivo, centred in a 12-unit box on the
                        ' same line as the heading.
                        msTex = Trim(gFunMostra(RdoCab, "nProt", "")) + " - " + Format(gFunMostra(RdoCab, "dhRegEvento", ""), "dd/MM/yyyy HH:mm:ss") + " - " + gFunMostra(RdoCab, "xMotivo", "")
                        mpPct.X = mnLef + 7.78 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 12 * gCen2Pix(), fonte, Brushes.Black, "C", e, False)

                        ' Fixed explanatory paragraphs, each at its own offset and wrapped to 19.5
                        ' units. The correction text itself follows below them.
                        msTex = "A Carta de Correcao e disciplinada pelo paragrafo 1o-A do art. 7o do Convenio S/N, de 15 de dezembro de 1970 e pode ser utilizada para regularizacao de erro ocorrido na emissao de documento fiscal, desde que o erro nao esteja relacionado com: "
                        mpPct.Y = mnTop + 10.75 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 19.5 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        msTex = "I - as variaveis que determinam o valor do imposto tais como: base de calculo, aliquota, diferenca de preco, quantidade, valor da operacao ou da prestacao; "
                        mpPct.Y = mnTop + 11.55 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 19.5 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        msTex = "II - a correcao de dados cadastrais que implique mudanca do remetente ou do destinatario; "
                        mpPct.Y = mnTop + 12.35 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 19.5 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        msTex = "III - a data de emissao ou de saida."
                        mpPct.Y = mnTop + 12.95 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 19.5 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        msTex = gFunMostra(RdoCab, "xCorrecao", "")
                        mpPct.Y = mnTop + 14.07 * gCen2Pix()
                        mpPct.X = mnLef + 0.28 * gCen2Pix()
                        gfunPrintTexto(msTex, mpPct, 19.5 * gCen2Pix(), fonte, Brushes.Black, "L", e, False)

                        ' Another event remains, so this page ends with a request for one more.
                        If gFunMostra(RdoCab, "ProxEvento", 0) = 1 Then
                            RdoCab.Close()
                            e.HasMorePages = True
                            Exit Sub
                        End If

                    End If
                    RdoCab.Close()
                End If

            End If

        End If

        ' Reached when the items, notes and correction events are all done, or when the note query
        ' fails to open.
        e.HasMorePages = False

    End Sub

End Class
